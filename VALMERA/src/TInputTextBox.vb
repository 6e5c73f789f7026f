''' <summary>
''' Text box of the input dialog. With AllowFullInput False it takes no character that a file or
''' folder name cannot hold (\ / : * ? " &lt; &gt; | and control characters), because such input
''' becomes a folder or file name.
''' </summary>
Public Class TInputTextBox
    Inherits System.Windows.Forms.TextBox

    Private Const FORBIDDEN_CHARS As String = "\/:*?""<>|"

    Private _AllowFullInput As Boolean = True

    Public Property AllowFullInput As Boolean
        Get
            Return _AllowFullInput
        End Get
        Set(ByVal value As Boolean)
            _AllowFullInput = value
            If Not value Then Me.Text = CleanText(Me.Text)
        End Set
    End Property

    ''' <summary>
    ''' The text without the characters a file name cannot hold.
    ''' </summary>
    Public Shared Function CleanText(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In s
            If FORBIDDEN_CHARS.IndexOf(c) >= 0 Then Continue For
            If Char.IsControl(c) Then Continue For
            sb.Append(c)
        Next
        Return sb.ToString
    End Function

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not _AllowFullInput Then
            ' Control keys (backspace, copy, paste) still work; pasted text is cleaned in OnTextChanged.
            If FORBIDDEN_CHARS.IndexOf(e.KeyChar) >= 0 Then e.Handled = True
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        If Not _AllowFullInput Then
            Dim clean As String = CleanText(Me.Text)
            If clean <> Me.Text Then
                Dim pos As Integer = Me.SelectionStart
                Me.Text = clean
                Me.SelectionStart = Math.Min(pos, clean.Length)
                Exit Sub
            End If
        End If
        MyBase.OnTextChanged(e)
    End Sub
End Class
