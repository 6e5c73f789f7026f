' Kinds of live panel controls; None is 0 and each following kind counts up by one.
Namespace LivePanel
Public Enum TLivePanelControlType

  None

  SceneButton

  SequenceButton

  Masterfader

  Volumenfader

  Picturebox

  Label

  LED

  GaugeHorizontal

  GaugeVertical

  CommandButton

  CuelistButton

  AllReset

  InteractiveArea

End Enum
End Namespace
