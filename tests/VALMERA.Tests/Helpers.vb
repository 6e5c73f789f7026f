''' <summary>
''' Starts the program once for all tests as a user does (New frmMain), on a temporary work
''' folder set through the program's registry key. Modal dialogs that a test does not drive
''' itself are answered by the timer below: the answer is looked up by the dialog's type name
''' (MessageBoxForm is Mono's message box).
''' </summary>
Friend Module Program

    Friend MainForm As frmMain
    Friend ReadOnly Answers As New Dictionary(Of String, DialogResult) From {{"frmOpenDialog", DialogResult.Cancel}, {"MessageBoxForm", DialogResult.No}}
    Private ReadOnly Responders As New List(Of Action(Of Form))
    Private AnswerTimer As Threading.Timer

    Friend Sub Start()
        If MainForm IsNot Nothing AndAlso Not MainForm.InvokeRequired Then Exit Sub
        If ENGINE IsNot Nothing Then
            ' After an exit (P5), or when the program was made on another thread (closing or
            ' owning a form waits for the thread that made it), it is started anew on this
            ' test's thread, and the one before lets go of its engine and its port.
            ENGINE.Network.Close()
            If ENGINE.CHANNELLIST IsNot Nothing Then ENGINE.Dispose()
        Else
            Dim wp As String = Path.Combine(Path.GetTempPath(), "weps-tests-" & Guid.NewGuid.ToString("N"))
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Tools.REGISTRY_KEY).SetValue(Tools.REGISTRY_VALUE_WORKPATH, wp)
            Respond(Sub(f) If Answers.ContainsKey(f.GetType.Name) Then f.DialogResult = Answers(f.GetType.Name))
        End If
        MainForm = New frmMain
    End Sub

    ''' <summary>
    ''' Every 50 ms each shown modal dialog is handed to the responders on the thread that made
    ''' it, whatever that thread is doing.
    ''' </summary>
    Friend Sub Respond(ByVal Responder As Action(Of Form))
        SyncLock Responders
            If Responders.Contains(Responder) Then Exit Sub
            Responders.Add(Responder)
        End SyncLock
        If AnswerTimer IsNot Nothing Then Exit Sub
        AnswerTimer = New Threading.Timer(Sub()
                                              Try
                                                  For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                                      If f.IsHandleCreated AndAlso f.Modal Then f.BeginInvoke(Sub() If f.Modal AndAlso f.Visible Then Responders.ToList.ForEach(Sub(r) If f.Modal Then r(f)))
                                                  Next
                                              Catch ex As InvalidOperationException
                                              End Try
                                          End Sub, Nothing, 50, 50)
    End Sub

    ''' <summary>
    ''' A project folder name not used before.
    ''' </summary>
    Friend Function NewName(ByVal Prefix As String) As String
        Return Prefix & "_" & Guid.NewGuid.ToString("N").Substring(0, 8)
    End Function

End Module

''' <summary>
''' Answers the next frmInputBox with a queued text (OK), and the next file dialog (Mono's
''' CommonDialog form "DialogForm") with a queued file name (Open), while anything is queued.
''' </summary>
Friend Module Typing

    Friend ReadOnly Texts As New Queue(Of String)
    Friend ReadOnly Files As New Queue(Of String)

    Friend Sub Say(ByVal ParamArray Answers() As String)
        For Each a As String In Answers
            Texts.Enqueue(a)
        Next
        Program.Respond(AddressOf Answer)
    End Sub

    Friend Sub Pick(ByVal FileName As String)
        Files.Enqueue(FileName)
        Program.Respond(AddressOf Answer)
    End Sub

    Private Sub Answer(ByVal f As Form)
        If TypeOf f Is frmInputBox AndAlso Texts.Count > 0 Then
            DirectCast(f, frmInputBox).Textbox1.Text = Texts.Dequeue()
            f.DialogResult = DialogResult.OK
        ElseIf f.GetType.Name = "DialogForm" AndAlso Files.Count > 0 Then
            Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            Dim dlg As Object = f.GetType.GetField("owner", Flags).GetValue(f)
            CType(GetType(FileDialog).GetField("fileNameComboBox", Flags).GetValue(dlg), ComboBox).Text = Files.Dequeue()
            CType(GetType(FileDialog).GetField("openSaveButton", Flags).GetValue(dlg), Button).PerformClick()
        End If
    End Sub

End Module

''' <summary>
''' The controller stand-in on its own loopback address, with the program's connection opened on
''' another (set through My.Settings as a user does), so other runs on 127.0.0.1/2 do not interfere.
''' </summary>
Friend Module Controller

    Friend Const LocalIP As String = "127.0.6.1"
    Friend Const ControllerIP As String = "127.0.6.2"
    Friend StandIn As WecsController.WecsControllerStandIn

    Friend Sub Start()
        Program.Start()
        If StandIn Is Nothing Then
            StandIn = New WecsController.WecsControllerStandIn
            StandIn.Start(ControllerIP)
            VALMERA.My.Settings.WECS_LocalIP = LocalIP
            VALMERA.My.Settings.WECS_ControllerIP = ControllerIP
            ENGINE.Network.Close()
            ENGINE.Network.Begin()
        End If
        Assert.True(WaitFor(Function() ENGINE.Network.AvaiableWECS_IP = ControllerIP, 5000))
    End Sub

    ''' <summary>
    ''' Pumps the UI (timers) until the condition holds or the time is up.
    ''' </summary>
    Friend Function WaitFor(ByVal Condition As Func(Of Boolean), ByVal TimeoutMs As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        Do
            If Condition() Then Return True
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop While sw.ElapsedMilliseconds < TimeoutMs
        Return Condition()
    End Function

End Module

''' <summary>
''' Answers the next folder dialog (Mono's CommonDialog form "DialogForm" of a FolderBrowserDialog)
''' with a queued folder (OK), while anything is queued.
''' </summary>
Friend Module Folders

    Friend ReadOnly Queue As New Queue(Of String)

    Friend Sub Pick(ByVal Folder As String)
        Queue.Enqueue(Folder)
        Program.Respond(AddressOf Answer)
    End Sub

    Private Sub Answer(ByVal f As Form)
        If f.GetType.Name <> "DialogForm" OrElse Queue.Count = 0 Then Exit Sub
        Dim dlg As Object = f.GetType.GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
        If TypeOf dlg Is FolderBrowserDialog Then
            DirectCast(dlg, FolderBrowserDialog).SelectedPath = Queue.Dequeue()
            f.DialogResult = DialogResult.OK
        End If
    End Sub

End Module
