Namespace LivePanel
    ''' <summary>
    ''' One page of the live panel: its colours, name and the controls placed on it.
    ''' </summary>
    Public Class TLivePanelPage
        Public Property Backcolor As Color = Color.Black
        Public Property Forecolor As Color = Color.White
        Public Property GUID As String = System.Guid.NewGuid.ToString
        Public Property Name As String = "Page"
        Public Property ShowOnServer As Boolean = False
        Public Property Controls As New List(Of TLivePanelControl)
    End Class
End Namespace
