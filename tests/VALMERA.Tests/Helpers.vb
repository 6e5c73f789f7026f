''' <summary>
''' Starts the program once for all tests as a user does (New frmMain), on a temporary work
''' folder set through the program's registry key. Modal dialogs that a test does not drive
''' itself are answered by the timer below: the answer is looked up by the dialog's type name
''' (MessageBoxForm is Mono's message box).
''' </summary>
Friend Module Program

    Friend MainForm As frmMain
    Friend ReadOnly Answers As New Dictionary(Of String, DialogResult) From {{"frmOpenDialog", DialogResult.Cancel}, {"MessageBoxForm", DialogResult.No}}
    Private WithEvents AnswerTimer As Timer

    Friend Sub Start()
        If MainForm IsNot Nothing Then Exit Sub
        Dim wp As String = Path.Combine(Path.GetTempPath(), "weps-tests-" & Guid.NewGuid.ToString("N"))
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Tools.REGISTRY_KEY).SetValue(Tools.REGISTRY_VALUE_WORKPATH, wp)
        AnswerTimer = New Timer With {.Interval = 50, .Enabled = True}
        MainForm = New frmMain
    End Sub

    Private Sub AnswerTimer_Tick(sender As Object, e As EventArgs) Handles AnswerTimer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If f.Modal AndAlso Answers.ContainsKey(f.GetType.Name) Then f.DialogResult = Answers(f.GetType.Name)
        Next
    End Sub

    ''' <summary>
    ''' A project folder name not used before.
    ''' </summary>
    Friend Function NewName(ByVal Prefix As String) As String
        Return Prefix & "_" & Guid.NewGuid.ToString("N").Substring(0, 8)
    End Function

End Module
