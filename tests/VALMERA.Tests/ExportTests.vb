Imports System.Reflection

''' <summary>
''' The show export (frmExport, job P26): to a local folder and by FTP to the controller stand-in
''' (Debian's pyftpdlib on the stand-in's loopback address), then the .wds layout rules.
''' </summary>
<Collection("Program")>
Public Class ExportTests

    Private Const CONTROLLER As String = VALMERA.Tests.Controller.ControllerIP

    ''' <summary>
    ''' A new project with one dimmer at DMX line 0, address 101, the scene "Full" (dimmer at full),
    ''' the sequence "Intro" (10 s, the scene faded in over 1 s from 1 s on, audio song.mp3) and
    ''' a day plan that plays it.
    ''' </summary>
    Private Shared Function NewShow() As TEffect_Sequence
        Program.Start()
        Assert.True(Common.Project_New(Program.NewName("exp")))
        Dim F As New TFixture With {.Name = "F", .DMXLine = 0, .DMXAddress = 101, .FixGUID = Guid.NewGuid.ToString}
        Dim P As New TParameter(TParameterFunction.Other)
        Dim Fn As New TFunction(1, TFunctionTypes.Dimmer, 0) With {.Name = "Dimmer", .UID = ENGINE.CHANNELLIST.CreateUID}
        P.Functions.Add(Fn)
        F.Parameters.Add(P)
        ENGINE.CHANNELLIST.SetInfo(Fn.UID, F, P, Fn)
        Dim Agg As New TWPSAggregat With {.Name = "A"}
        Agg.TempListFixtures.Add(F)
        Agg.FixtureGUIDs.Add(F.FixGUID)
        PROJECT.Aggregats.Add(Agg)

        Dim Root As String = PROJECT.EffectGroups.Item(0).GUID
        Dim Scene As New TEffect_Scene With {.Name = "Full", .ParentGUID = Root}
        Dim S As New TSlotValue(Fn.UID)
        S.SetProgrammerValue(1.0F)
        Scene.Values.Add(S)
        Scene.RestoreBufferIndex()
        PROJECT.Effects.Add(Scene)

        Dim Song As String = Path.Combine(Common.AktProjectPath.FullName, "song.mp3")
        File.WriteAllBytes(Song, New Byte() {1, 2, 3})
        Dim Seq As New TEffect_Sequence With {.Name = "Intro", .ParentGUID = Root, .SequenceLenght = 10, .AudioFilename = Song, .AudioStartTime = 0.5}
        Seq.Blocks.Add(New TEffect_Sequence.TBlock With {.Effect = Scene, .EffectGUID = Scene.GUID, .StartTime = 1, .FadeTime = 1})
        PROJECT.Effects.Add(Seq)

        Dim Day As New TDayplan With {.Name = "Monday", .ParentGUID = Root}
        Day.Items.Add(New TDayplanItem With {.EventName = "Intro", .StartBy = "20:00:00", .ContentGUID = Seq.GUID})
        PROJECT.Effects.Add(Day)
        Return Seq
    End Function

    Private Shared Sub Click(ByVal frm As frmExport, ByVal Handler As String)
        GetType(frmExport).GetMethod(Handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, New Object() {Nothing, EventArgs.Empty})
    End Sub

    Private Shared Sub WaitFor(ByVal Condition As Func(Of Boolean), ByVal Seconds As Integer)
        Dim Until As Date = Now.AddSeconds(Seconds)
        Do Until Condition() OrElse Now > Until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Assert.True(Condition())
    End Sub

    Private Shared Function Names(ByVal Folder As String) As String()
        Return Directory.GetFiles(Folder).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x, StringComparer.Ordinal).ToArray
    End Function

    ''' <summary>The frame records after the header: (time in ms, channel records).</summary>
    Private Shared Function Frames(ByVal Wds As Byte()) As List(Of KeyValuePair(Of Integer, Dictionary(Of Integer, Byte)))
        Dim ret As New List(Of KeyValuePair(Of Integer, Dictionary(Of Integer, Byte)))
        Dim i As Integer = 17507
        Do While i < Wds.Length
            Dim T As Integer = BitConverter.ToInt32(Wds, i)
            Dim Count As Integer = BitConverter.ToInt16(Wds, i + 4)
            Assert.Equal(0, Count Mod 3)
            Dim Ch As New Dictionary(Of Integer, Byte)
            For r As Integer = i + 6 To i + 6 + Count - 1 Step 3
                Ch(BitConverter.ToInt16(Wds, r)) = Wds(r + 2)
            Next
            ret.Add(New KeyValuePair(Of Integer, Dictionary(Of Integer, Byte))(T, Ch))
            i += 6 + Count
        Loop
        Assert.Equal(Wds.Length, i)
        Return ret
    End Function

    <Fact>
    Public Sub P26_ShowExportedToFolderAndByFtpToController()
        NewShow()
        File.WriteAllText(Path.Combine(Common.AktProjectPath.FullName, "wecs_script.txt"), "RUN Intro.wds")
        Dim Expected As String() = {"Intro.wds", "TimePlaner.xml", "project.weps", "song.mp3", "wecs_config.xml", "wecs_script.txt"}

        ' Export to local folder
        Dim frm As New frmExport
        Click(frm, "btnSelAll_Click")
        Dim Target As DirectoryInfo = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Program.NewName("sd")))
        Folders.Pick(Target.FullName)
        Click(frm, "btnExportToSD_Click")
        Assert.Equal(Expected, Names(Target.FullName))
        Assert.Contains("Monday", File.ReadAllText(Path.Combine(Target.FullName, "TimePlaner.xml")))
        Assert.True(Frames(File.ReadAllBytes(Path.Combine(Target.FullName, "Intro.wds"))).Count > 1)

        ' Export over the network: FTP server and controller stand-in on one loopback address
        Dim Sd As DirectoryInfo = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Program.NewName("ftp"), "sdcard"))
        Dim Ftp As Process = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i " & CONTROLLER & " -p 21 -w -d " & Sd.Parent.FullName) With {.UseShellExecute = False})
        ' The program's own controller (the shared stand-in) with its FTP server on the same address.
        VALMERA.Tests.Controller.Start()
        Dim Wecs As WecsController.WecsControllerStandIn = VALMERA.Tests.Controller.StandIn
        Wecs.TimePlanerEnabled = True
        Dim Reloads As Integer = Wecs.TimePlanerReloadCount
        Try
            WaitFor(Function() ENGINE.Network.WECS_TIMEPLANER_ENABLED, 15)

            frm = New frmExport
            frm.Show()
            Click(frm, "btnSelAll_Click")
            Click(frm, "btnExportOverNetwork_Click")
            WaitFor(Function() Wecs.TimePlanerReloadCount = Reloads + 1 AndAlso Wecs.TimePlanerEnabled AndAlso frm.btnExportOverNetwork.Enabled, 60)

            Assert.Equal(Expected.Concat({"ftp.png"}).OrderBy(Function(x) x, StringComparer.Ordinal).ToArray, Names(Sd.FullName))
            For Each n As String In {"Intro.wds", "song.mp3", "wecs_script.txt"}
                Assert.Equal(File.ReadAllBytes(Path.Combine(Target.FullName, n)), File.ReadAllBytes(Path.Combine(Sd.FullName, n)))
            Next
            Dim Log As String = String.Join(vbLf, Wecs.GetLog())
            Dim Off As Integer = Log.LastIndexOf("TIMEPLANER 0"), Abort As Integer = Log.IndexOf("ABORT", Math.Max(Off, 0))
            Assert.True(0 <= Off AndAlso Off < Abort AndAlso Abort < Log.IndexOf("TIMEPLANER 2", Abort))

            ' A file the server refuses (a folder has its name) is reported; a refused flag file
            ' ends the upload; either way the timeplaner is switched back on. (Under Mono a second
            ' upload from the same dialog waits for ever on its first Invoke: a new dialog each.)
            For Each n As String In {"song.mp3", "ftp.png"}
                File.Delete(Path.Combine(Sd.FullName, n))
                Directory.CreateDirectory(Path.Combine(Sd.FullName, n))
                WaitFor(Function() ENGINE.Network.WECS_TIMEPLANER_ENABLED, 15)
                frm.Close()
                frm = New frmExport
                frm.Show()
                Click(frm, "btnSelAll_Click")
                Click(frm, "btnExportOverNetwork_Click")
                WaitFor(Function() Not Wecs.TimePlanerEnabled, 15)
                WaitFor(Function() Wecs.TimePlanerEnabled AndAlso frm.btnExportOverNetwork.Enabled, 60)
                Assert.NotEqual("Finish Uploading Ready!", frm.ProgressLabel.Text)
            Next
        Finally
            frm.Close()
            Ftp.Kill()
            Ftp.WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub Header_HoldsNameLengthAudioAndMasterTable()
        Dim Seq As TEffect_Sequence = NewShow()
        Dim Wds As New FileInfo(Path.Combine(Common.AktProjectPath.FullName, "Intro.wds"))
        Assert.True(New TExportShowStream(ENGINE).BeginExport(Seq, Seq.GetAudioObject, Wds, New DirectoryInfo(Common.AktProjectPath.FullName)))

        Dim b As Byte() = File.ReadAllBytes(Wds.FullName)
        Assert.Equal("OA", Text.Encoding.ASCII.GetString(b, 0, 2))
        Assert.Equal("Intro.wds", Text.Encoding.ASCII.GetString(b, 6, 40).TrimEnd(Chr(0)))
        Assert.Equal(New Byte() {0, 0, 11}, b.Skip(46).Take(3).ToArray)
        Assert.Equal(1, b(49))
        Assert.Equal("song.mp3", Text.Encoding.ASCII.GetString(b, 50, 40).TrimEnd(Chr(0)))
        Assert.Equal(500, BitConverter.ToInt32(b, 90))
        Assert.Equal(100, b(94))
        Assert.True(b.Skip(95).Take(17507 - 95).All(Function(x) x = 0))
        Assert.Equal(0, Frames(b)(0).Key)
    End Sub

    <Fact>
    Public Sub Frames_At25FpsHoldChangedChannelsAndEverySecondAll()
        Dim Seq As TEffect_Sequence = NewShow()
        Dim Wds As New FileInfo(Path.Combine(Path.GetTempPath(), Program.NewName("f") & ".wds"))
        Call New TExportShowStream(ENGINE).BeginExport(Seq, Nothing, Wds, Nothing)
        Dim Fr As List(Of KeyValuePair(Of Integer, Dictionary(Of Integer, Byte))) = Frames(File.ReadAllBytes(Wds.FullName))

        Assert.All(Fr, Sub(f) Assert.Equal(0, f.Key Mod 40))
        Assert.Equal(Fr.Select(Function(f) f.Key).Distinct.OrderBy(Function(t) t), Fr.Select(Function(f) f.Key))
        Assert.Equal(10000, Fr.Last.Key)
        ' Channel 101 at home at 0, rising during the fade from 1 s to 2 s, full from then on;
        ' between whole seconds only frames with a change are written.
        Dim V As Func(Of Integer, Byte) = Function(ms) Fr.Last(Function(f) f.Key <= ms AndAlso f.Value.ContainsKey(101)).Value(101)
        Assert.Equal(0, V(0))
        Assert.InRange(V(1500), 100, 155)
        Assert.Equal(255, V(2000))
        Assert.Equal({0, 1000, 2000, 3000, 4000, 5000, 6000, 7000, 8000, 9000, 10000}, Fr.Where(Function(f) f.Key <= 1000 OrElse f.Key >= 2000).Select(Function(f) f.Key))
    End Sub

End Class
