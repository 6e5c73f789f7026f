''' <summary>
''' Lets the user pick from a list. OK, or a double-click on a selected item, closes the dialog with
''' an OK result.
''' </summary>
Public Class frmGetFromList

    Private Sub bOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub ListBox1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDoubleClick
        If Me.ListBox1.SelectedItems.Count > 0 Then
            bOK_Click(Nothing, Nothing)
        End If
    End Sub
End Class
