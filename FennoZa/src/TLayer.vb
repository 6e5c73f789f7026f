''' <summary>
''' Holds a layer's name, visibility and colour. Each constructor assigns a fresh GUID string, and
''' the second constructor then replaces the default name. Clone copies memberwise, so the copy
''' keeps the same GUID.
''' </summary>
Public Class TLayer
    Public Property GUID As String
    Public Property Name As String
    Public Property Visible As Boolean = True
    Public Property [Color] As Color = Color.White

    Public Sub New()
        Me.GUID = System.Guid.NewGuid.ToString
        Me.Name = "Layer"
    End Sub

    Public Sub New(LayerName As String)
        Me.GUID = System.Guid.NewGuid.ToString
        Me.Name = "Layer"
        Name = LayerName
    End Sub

    Public Overrides Function ToString() As String
        Return Me.Name
    End Function

    Function Clone() As [Object]
        Return Me.MemberwiseClone
    End Function
End Class
