''' <summary>
''' A named list that pairs patch IDs with selection indexes; each new instance gets a fresh GUID
''' string.
''' </summary>
Public Class TSelectionOrder
    Public Property GUID As String = System.Guid.NewGuid.ToString
    Public Property Name As String = "Unnamed"
    Public Property PatchIDList As New List(Of TSelectionOrderItem)
End Class

Public Class TSelectionOrderItem
    Public Property PatchID As Integer
    Public Property SelectionIndex As Integer
End Class
