''' <summary>
''' Shows the build label and the configured data path when the form loads; its close button only
''' closes the form.
''' </summary>
Public Class frmSplash

    Private Sub frmSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblVersion.Text = "V1.1 Build 20171130-2"
        lblWorkPath.Text = My.Settings.DataPath
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
