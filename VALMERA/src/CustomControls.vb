' Declares a delegate taking one TreeNode and an enumeration of single- and multi-select modes.
Imports FennoZa

Public Delegate Sub TreeNodeEventHandler(ByVal tn As TreeNode)

Public Enum TreeViewSelectionMode
    SingleSelect
    MultiSelect
    MultiSelectSameRootBranch
    MultiSelectSameLevel
    MultiSelectSameLevelAndRootBranch
    MultiSelectSameParent
End Enum
