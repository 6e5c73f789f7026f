''' <summary>
''' Asks for one line of text (Common.InputBox): prompt in Label1, text in Textbox1, OK or Cancel.
''' </summary>
Public Class frmInputBox

    Private Sub frmInputBox_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Textbox1.Focus()
        Textbox1.SelectAll()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
