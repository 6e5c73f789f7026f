Imports System.Net
Imports System.Net.Sockets

''' <summary>The show engine (F4-F8, F17, F28, F34, F37) through its public calls, then the rules it rests on.</summary>
Public Class EngineTests

    ' A project with fixture "A" patched at line 0, address 10: dimmer UID 5 (channel 1), red UID 6 (channel 2, fine 3).
    Private Shared Function Rig() As TProject
        Dim p As New TProject
        Dim f = MakeFixture("A", 0, 10, 5, 6)
        p.PatchObjectList.Add(f)
        For Each fn In f.Parameters(0).Functions
            p.ChannelList.SetInfo(fn.UID, f, f.Parameters(0), fn)
        Next
        Return p
    End Function

    Private Shared Function Scene(ParamArray uidCenter() As Integer) As TScene
        Dim s As New TScene
        For i = 0 To uidCenter.Length - 1 Step 2
            s.Items.Add(New TSceneItem(uidCenter(i)) With {.Center = uidCenter(i + 1)})
        Next
        Return s
    End Function

    Private Shared Sub Exec(p As TProject, chaser As String, t As Double, s As TScene, fade As Double, Optional out As Boolean = False, Optional fo As TFadeOptions = Nothing)
        p.FadeMath.Scene_Execute(chaser, p.ChannelList, t, s, New TBlockTiming(fade, 0, False, 0, 0, 0, 0, 0), If(fo, New TFadeOptions), out, 0)
    End Sub

    Private Shared Function Level(p As TProject, uid As Integer, t As Double) As Integer
        Return p.FadeMath.GetValue(t, p.ChannelList.PFunction(uid)).AfterFXValue
    End Function

    ' F4: a sequence with a scene track, a message track and a marker is stored as XML and loads back;
    ' a cue list used by two blocks is stored once and both blocks load with it.
    <Fact>
    Public Sub F4_StoreAndLoadSequence_RoundTrips()
        Dim d = TempDir()
        Dim sq As New TSequence With {.Name = "Show", .SequenceLenght = 12}
        Dim tr As New TTrack With {.TrackType = TTrackTypes.TT_Scene, .objTrackScene = Scene(5, 40000)}
        tr.Blocks.Add(New TBlock With {.Name = "B1", .StartTime = 2, .Lenght = 3, .FadeInTime = 1})
        sq.Tracks.Add(tr)
        Dim mt As New TTrack With {.TrackType = TTrackTypes.TT_Message, .objMessageCue = New TMsgCue With {.Message = "hello", .VirtualMasterID = 4}}
        sq.Tracks.Add(mt)
        Dim cl As New TCueList
        Dim ct As New TTrack With {.TrackType = TTrackTypes.TT_CueList}
        ct.Blocks.Add(New TBlock With {.StartTime = 1, .Lenght = 2, .CueList = cl, .CueListGUID = cl.GUID})
        ct.Blocks.Add(New TBlock With {.StartTime = 6, .Lenght = 2, .CueList = cl, .CueListGUID = cl.GUID})
        sq.Tracks.Add(ct)
        sq.DetailMarker.Add(New TSequenceMarker With {.Name = "M", .OnTime = 7})
        Dim file As New FileInfo(Path.Combine(d.FullName, "fullsequence.xml"))
        Assert.True(FileIO.StoreSequence(file, sq, New TChannelList))
        Dim msg As String = ""
        Dim back = CType(FileIO.LoadSequence(file, False, msg, True), TSequence)
        Assert.Equal(12.0, back.SequenceLenght)
        Assert.Equal(40000, back.Tracks(0).objTrackScene.Items.Single().Center)
        Assert.Equal(2.0, back.Tracks(0).Blocks.Single().StartTime)
        Assert.Equal(1.0F, back.Tracks(0).Blocks.Single().FadeInTime)
        Assert.Equal("hello", back.Tracks(1).objMessageCue.Message)
        Assert.Equal(4, back.Tracks(1).objMessageCue.VirtualMasterID)
        Assert.Equal("M", back.DetailMarker.Single().Name)
        Assert.Same(back.CueLists.Single(), back.Tracks(2).Blocks(1).CueList)
        d.Delete(True)
    End Sub

    ' F5: played to a time, the sequence has started its block's scene and run its message cue;
    ' past the block end the scene has faded out to home; played/stopped events are raised.
    <Fact>
    Public Sub F5_PlaySequence_StartsAndEndsBlocks()
        Dim p = Rig()
        Dim sq As New TSequence With {.SequenceLenght = 10}
        Dim tr As New TTrack With {.TrackType = TTrackTypes.TT_Scene, .objTrackScene = Scene(5, 50000)}
        tr.Blocks.Add(New TBlock With {.StartTime = 1, .Lenght = 4})
        sq.Tracks.Add(tr)
        Dim mt As New TTrack With {.TrackType = TTrackTypes.TT_Message, .objMessageCue = New TMsgCue With {.VirtualMasterID = 3, .VirtualMasterValue = 100}}
        mt.Blocks.Add(New TBlock With {.StartTime = 1.5, .Lenght = 1})
        sq.Tracks.Add(mt)
        Dim events As New List(Of String)
        AddHandler sq.Sequence_Played, Sub() events.Add("played")
        AddHandler sq.Sequence_Stopped, Sub() events.Add("stopped")

        sq.PlaySequence(100, 0, p.ChannelList, False)
        sq.Clock(102, p.FadeMath, p.ChannelList)
        Assert.Equal(2.0, sq.SongPosition)
        Assert.Equal(50000, Level(p, 5, 102.1))
        Assert.Equal(CByte(100), p.ChannelList.VirtualMaster(3))
        sq.Clock(106, p.FadeMath, p.ChannelList)
        Level(p, 5, 106)
        Assert.Equal(0, Level(p, 5, 106.1))
        sq.Clock(111, p.FadeMath, p.ChannelList)
        Assert.Equal({"played", "stopped"}, events.ToArray())
    End Sub

    ' F5: a sub-sequence block with no sequence assigned is passed over; a copy of a sequence
    ' runs its cue lists on its own while the original starts.
    <Fact>
    Public Sub F5_EmptySubSequenceAndCopiedSequence()
        Dim p = Rig()
        Dim sub1 As New TSequence With {.SequenceLenght = 5}
        Dim st As New TTrack With {.TrackType = TTrackTypes.TT_Sequence}
        st.Blocks.Add(New TBlock With {.StartTime = 0, .Lenght = 1})
        sub1.Tracks.Add(st)
        sub1.PlaySequence(0, 0, p.ChannelList, False)
        sub1.Clock(0, p.FadeMath, p.ChannelList)
        sub1.Clock(2, p.FadeMath, p.ChannelList)
        Assert.Equal(2.0, sub1.SongPosition)

        Dim cl As New TCueList With {.Loops = 1}
        cl.Items.Add(New tpCueListItem With {.StartAt = 1, .Tracking = False, .Scene = Scene(5, 30000)})
        Dim sq As New TSequence With {.SequenceLenght = 20}
        Dim tr As New TTrack With {.TrackType = TTrackTypes.TT_CueList}
        tr.Blocks.Add(New TBlock With {.StartTime = 0, .Lenght = 10, .CueList = cl})
        sq.Tracks.Add(tr)
        Dim c = CType(sq.Clone(), TSequence)
        c.PlaySequence(0, 0, p.ChannelList, False)
        c.Clock(0, p.FadeMath, p.ChannelList)
        sq.PlaySequence(0, 0, p.ChannelList, False)
        c.Clock(1, p.FadeMath, p.ChannelList)
        Level(p, 5, 1)
        Assert.Equal(30000, Level(p, 5, 1.1))
    End Sub

    ' F6: a scene executed with a 2 s fade gives the midway value halfway through and the full value at the end.
    <Fact>
    Public Sub F6_SceneFade_MidwayAndEnd()
        Dim p = Rig()
        Exec(p, "X", 10, Scene(5, 40000), 2)
        Assert.Equal(0, Level(p, 5, 10))
        Assert.Equal(20000, Level(p, 5, 11))
        Assert.Equal(40000, Level(p, 5, 12))
    End Sub

    ' F6: a copied user effect is changed through its indexer without changing the original.
    <Fact>
    Public Sub F6_UserEffectCopy_IsIndependent()
        Dim e = TUserEffect.CreateSinus()
        Dim v = e(90)
        Dim c = CType(e.Clone(), TUserEffect)
        c(90) = v - 0.5F
        Assert.Equal(v, e(90))
        Assert.Equal(v - 0.5F, c(90))
    End Sub

    ' F7: Transforming (normal and threaded) puts a function's value at its DMX address in the
    ' universe frame, scaled by its virtual master, and records the change.
    <Fact>
    Public Sub F7_Transforming_WritesScaledValueAtAddress()
        For Each mode In {TTransformer.ComputeModes.Normal, TTransformer.ComputeModes.Threaded}
            Dim p = Rig()
            Dim dimmer = p.ChannelList.PFunction(5)
            dimmer.Master1 = CType(3, VirtualMasterDefines)
            p.ChannelList.VirtualMaster(3) = 128
            Exec(p, "X", 0, Scene(5, 65535, 6, 51400), 0)
            Dim last As Integer
            Dim fr = p.Transformer.Transforming(mode, False, 0.1, p, p.ChannelList, p.FadeMath, last, False, False, False, False)
            Assert.Equal(CByte(128), fr(0).DMXData(10))
            Assert.Equal(CByte(200), fr(0).DMXData(11))
            Assert.Equal(CByte(200), fr(0).DMXData(12))
            Assert.Equal(10, fr(0).SendBytes.Count)
            p.Transformer.Dispose()
        Next
    End Sub

    ' F8: the data setter puts an RGB colour on the selected functions in the programmer, which
    ' overrides the scene; Release hands the channels back.
    <Fact>
    Public Sub F8_DataSetter_ColorAndRelease()
        Dim p = Rig()
        Exec(p, "X", 0, Scene(6, 1000), 0)
        p.DataSet.SetSelectedFunction(p.ChannelList.ListPatchedFixtures(0).Parameters(0).Functions.ToList())
        p.DataSet.ChangeColorRGB(0, New TLightColorDefined With {.red = 200, .intensity = 10})
        Assert.Equal(200 * 257, Level(p, 6, 1))
        Assert.Equal(10 * 257, Level(p, 5, 1))
        p.DataSet.Release()
        Assert.Equal(1000, Level(p, 6, 2))
    End Sub

    ' F17: a network cue sends its colon-separated parts as UDP datagrams to a loopback listener;
    ' a log-file cue appends its message; cue lists are stored and loaded.
    <Fact>
    Public Sub F17_MessageCues_NetworkLogAndStore()
        Dim d = TempDir()
        Using rx As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            rx.Client.ReceiveTimeout = 2000
            Dim port = CType(rx.Client.LocalEndPoint, IPEndPoint).Port
            Dim cue As New TMsgCue With {.CueType = TMsgCueTypes.SendTcpIPMessage, .IPAddress = "127.0.0.1", .NetPort = port, .Message = "go:""a:b""", .AddCR = True}
            Call New TFadeMath(New TProject).MsgCueNetwork_Execute(cue)
            Dim ep As IPEndPoint = Nothing
            Assert.Equal("go" & vbCr, Text.Encoding.ASCII.GetString(rx.Receive(ep)))
            Assert.Equal("a:b" & vbCr, Text.Encoding.ASCII.GetString(rx.Receive(ep)))
        End Using
        Dim log = Path.Combine(d.FullName, "show.log")
        Call New TFadeMath(New TProject).MsgCueLogFile_Execute(New TMsgCue With {.LogFilename = log, .Message = "started"})
        Assert.Equal("""started""", File.ReadAllLines(log).Single())
        Dim f As New FileInfo(Path.Combine(d.FullName, "cues.xml"))
        Assert.True(FileIO.StoreListMessageCues(f, New List(Of TMsgCue) From {New TMsgCue With {.Name = "C1", .NetPort = 7000, .OverTCP = True}}))
        Dim c = FileIO.LoadListMessageCues(f).Single()
        Assert.Equal("C1", c.Name)
        Assert.Equal(7000, c.NetPort)
        Assert.True(c.OverTCP)
        d.Delete(True)
    End Sub

    ' A year plan of this year whose week plan gives every weekday the same day plan.
    Private Shared Function Planner(day As TDayplan) As TTimePlaner
        Dim tp As New TTimePlaner
        Dim wk As New TWeekplan With {.Name = "W"}
        For i = 0 To 6
            wk.Items.Add(New TWeekplanItem With {.DayplanGUID = day.GUID})
        Next
        Dim yp As New TYearplan With {.Yearnumber = Now.Year}
        yp.Items.Add(New TYearPlanItems With {.Daynumber = 1, .MonthNumber = 1, .EventGUID = wk.GUID})
        tp.DayPlans.Add(day)
        tp.WeekPlans.Add(wk)
        tp.YearPlans.Add(yp)
        Return tp
    End Function

    ' The planner acts at most once a wall-clock second: tick until the condition holds (at most 2.5 s).
    Private Shared Sub ClockUntil(tp As TTimePlaner, cond As Func(Of Boolean))
        Dim sw = Stopwatch.StartNew()
        Do
            tp.Clock(0)
            Threading.Thread.Sleep(20)
        Loop Until cond() Or sw.ElapsedMilliseconds > 2500
    End Sub

    ' F28: the running time planner asks to start the day plan's sequence at its start time, and
    ' the plans survive TimePlaner.xml.
    <Fact>
    Public Sub F28_TimePlaner_StartsDayPlanSequence()
        Dim day As New TDayplan With {.Name = "D"}
        day.Items.Add(New TDayPlanItem With {.StartBy = Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture), .EventName = "Evening", .EventType = TDayplanEventTypes.etSequence})
        Dim p As New TProject With {.TimePlaner = Planner(day)}
        Dim d = TempDir()
        Assert.True(FileIO.StoreTimePlaner(d, p))
        p.TimePlaner = New TTimePlaner
        Assert.True(FileIO.LoadTimePlaner(d, p))
        Dim tp = p.TimePlaner
        Dim started As New List(Of String)
        AddHandler tp.StartSequence, Sub(s As Object, name As String, brk As Boolean, ByRef cancel As Boolean) started.Add(name)
        tp.StartTimePlan()
        ClockUntil(tp, Function() started.Count > 0)
        Assert.Equal("Evening", started.FirstOrDefault())
        Assert.Equal("D", tp.ActiveDayplanName)
        d.Delete(True)
    End Sub

    ' Rule: a Counts-1 item starts its sequence once in its three-second window; the next item
    ' takes over from it and asks to break the running sequence.
    <Fact>
    Public Sub TimePlaner_StartsEachCountsOneItemOnce()
        Dim day As New TDayplan With {.Name = "D"}
        For Each item In {("Evening", 1), ("Finale", 4)}
            day.Items.Add(New TDayPlanItem With {.StartBy = Now.AddSeconds(item.Item2).ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture), .EventName = item.Item1, .EventType = TDayplanEventTypes.etSequence})
        Next
        Dim tp = Planner(day)
        Dim started As New List(Of String)
        AddHandler tp.StartSequence, Sub(s As Object, name As String, brk As Boolean, ByRef cancel As Boolean) started.Add(name & " " & brk)
        tp.StartTimePlan()
        Dim sw = Stopwatch.StartNew()
        Do While sw.ElapsedMilliseconds < 8000
            tp.Clock(0)
            Threading.Thread.Sleep(20)
        Loop
        Assert.Equal({"Evening False", "Finale True"}, started)
    End Sub

    ' F34: virtual masters and bridged IDs are stored and loaded; a bridged master is held at full in Transforming.
    <Fact>
    Public Sub F34_VirtualMasters_StoreLoadAndBridge()
        Dim d = TempDir()
        Dim f As New FileInfo(Path.Combine(d.FullName, "vm.xml"))
        Assert.True(FileIO.StoreVirtualMaster(f, New List(Of TVirtualMaster) From {New TVirtualMaster With {.Name = "Fog", .Value = 77, .OnGrandMasterID = 9}}))
        Dim vms As New List(Of TVirtualMaster) From {New TVirtualMaster}
        Assert.True(FileIO.LoadVirtualMaster(New FileInfo(f.FullName), vms))
        Assert.Equal({"Fog", "77", "9"}, {vms(0).Name, CStr(vms(0).Value), CStr(vms(0).OnGrandMasterID)})

        Dim p = Rig()
        p.BridgedVirtualMasterIDs.AddRange({2, 7})
        Dim bf As New FileInfo(Path.Combine(d.FullName, "bridge.xml"))
        Assert.True(FileIO.StoreVirtualMasterBridge(bf, p))
        p.BridgedVirtualMasterIDs.Clear()
        Assert.True(FileIO.LoadVirtualMasterBridge(New FileInfo(bf.FullName), p))
        Assert.Equal({2, 7}, p.BridgedVirtualMasterIDs.ToArray())
        p.ChannelList.VirtualMaster(3) = 0
        p.Transformer.Transforming(TTransformer.ComputeModes.Normal, False, 0, p, p.ChannelList, p.FadeMath, 0, False, False, False, False)
        Assert.Equal(CByte(255), p.ChannelList.VirtualMaster(3))
        d.Delete(True)
    End Sub

    ' F37: an FX preset sampled from a scene spreads its items over a selection, survives save/load
    ' (a save into a missing folder fails) and draws a thumbnail.
    <Fact>
    Public Sub F37_FXPreset_CreateComputeSaveLoad()
        Dim fx As New TFXPreset
        fx.Create(Scene(1, 1000, 2, 60000))
        Dim d = TempDir()
        Dim f As New FileInfo(Path.Combine(d.FullName, "Wave.xml"))
        fx.Save(f)
        Assert.ThrowsAny(Of Exception)(Sub() fx.Save(New FileInfo(Path.Combine(d.FullName, "missing", "Wave.xml"))))
        Dim fx2 As New TFXPreset
        fx2.Load(f)
        Assert.Equal("Wave", fx2.Name)
        Dim sel As New List(Of TSceneItem) From {New TSceneItem(5), New TSceneItem(6), New TSceneItem(7)}
        fx2.Compute(sel)
        Assert.Equal({1000, 1000, 60000}, sel.Select(Function(x) x.Center).ToArray())
        Assert.Equal({5, 6, 7}, sel.Select(Function(x) x.UID).ToArray())
        Using img = fx2.GetThumbnail(50, 20, 10, 0, Drawing.Color.Red)
            Assert.Equal(New Drawing.Size(50, 20), img.Size)
        End Using
        d.Delete(True)
    End Sub

    ' Rule: on an HTP function the highest chaser wins; on an LTP function the latest started wins.
    <Fact>
    Public Sub Merge_HtpHighestLtpLatest()
        Dim p = Rig()
        p.ChannelList.PFunction(5).HTP = True
        Exec(p, "A", 0, Scene(5, 30000, 6, 30000), 0)
        Exec(p, "B", 1, Scene(5, 20000, 6, 20000), 0)
        Assert.Equal(30000, Level(p, 5, 2))
        Assert.Equal(20000, Level(p, 6, 2))
    End Sub

    ' Rule: the programmer sits on top of the chasers unless Blind.
    <Fact>
    Public Sub Programmer_OnTopUnlessBlind()
        Dim p = Rig()
        Exec(p, "A", 0, Scene(5, 30000), 0)
        p.FadeMath.Programmer_SetChannel(0, 5, New TSceneItem(5) With {.Center = 1234})
        Assert.Equal(1234, Level(p, 5, 1))
        p.FadeMath.Blind = True
        Assert.Equal(30000, Level(p, 5, 2))
    End Sub

    ' Rule: the sine curve eases in (a quarter of the time gives (1-cos 45°)/2 of the way), the log curve runs ahead (half the time gives log10 6).
    <Fact>
    Public Sub FadeCurves_SinusAndLog()
        Dim p = Rig()
        Exec(p, "S", 0, Scene(5, 40000), 2, fo:=New TFadeOptions With {.FadeType = TSceneItem.TFadePathType.Sinus})
        Exec(p, "L", 0, Scene(6, 40000), 2, fo:=New TFadeOptions With {.FadeType = TSceneItem.TFadePathType.Log})
        Level(p, 5, 0) : Level(p, 6, 0)
        Assert.InRange(Level(p, 5, 0.5), 5855, 5860)
        Assert.InRange(Level(p, 6, 1), 31120, 31130)
    End Sub

    ' Rule: an out-fade fades the channel to home, then frees it so the base level (matrix) shows again.
    <Fact>
    Public Sub OutFade_ReturnsToHomeAndFrees()
        Dim p = Rig()
        p.FadeMath.Matrix_SetChannel(5, 5000)
        Dim s = Scene(5, 40000)
        Exec(p, "A", 0, s, 0)
        Assert.Equal(40000, Level(p, 5, 0.1))
        Exec(p, "A", 1, s, 2, out:=True)
        Level(p, 5, 1)
        Assert.Equal(20000, Level(p, 5, 2))
        Level(p, 5, 3.5)
        Assert.Equal(5000, Level(p, 5, 3.6))
    End Sub

    ' Rule: a cue list item in a sequence starts at StartAt and fades out at its end (start plus its fades).
    <Fact>
    Public Sub CueList_ItemEndsAfterItsFades()
        Dim p = Rig()
        Dim cl As New TCueList With {.Loops = 1}
        Dim sc = Scene(5, 30000)
        sc.InFadeTime = 1
        cl.Items.Add(New tpCueListItem With {.StartAt = 1, .Tracking = False, .Scene = sc})
        Dim sq As New TSequence With {.SequenceLenght = 20}
        Dim tr As New TTrack With {.TrackType = TTrackTypes.TT_CueList}
        tr.Blocks.Add(New TBlock With {.StartTime = 0, .Lenght = 10, .CueList = cl})
        sq.Tracks.Add(tr)
        sq.PlaySequence(0, 0, p.ChannelList, False)
        sq.Clock(0, p.FadeMath, p.ChannelList)
        sq.Clock(1, p.FadeMath, p.ChannelList)
        Level(p, 5, 1)
        Assert.Equal(30000, Level(p, 5, 2))
        sq.Clock(2.5, p.FadeMath, p.ChannelList)
        Level(p, 5, 2.5)
        Assert.Equal(0, Level(p, 5, 2.6))
    End Sub

    ' Rule: the year plan is the latest not after this year, the week plan comes from it, the
    ' weekday picks the day plan, and a special day in the year plan overrides the week.
    <Fact>
    Public Sub PlanSelection_YearWeekDayAndSpecialDay()
        Dim day As New TDayplan With {.Name = "Normal"}
        Dim tp = Planner(day)
        Dim wd = Weekday(Now, FirstDayOfWeek.Monday) - 1
        Dim today As New TDayplan With {.Name = "Today"}
        tp.DayPlans.Add(today)
        tp.WeekPlans(0).Items(wd).DayplanGUID = today.GUID
        tp.YearPlans.Add(New TYearplan With {.Yearnumber = Now.Year + 1})
        tp.StartTimePlan()
        ClockUntil(tp, Function() tp.ActiveDayplanName <> "")
        Assert.Equal(Now.Year.ToString(), tp.ActiveYearPlanName)
        Assert.Equal("W", tp.ActiveWeekPlanName)
        Assert.Equal("Today", tp.ActiveDayplanName)
        Dim special As New TDayplan With {.Name = "Holiday"}
        tp.DayPlans.Add(special)
        tp.YearPlans(0).Items.Add(New TYearPlanItems With {.EventIsDayplan = True, .Daynumber = Now.Day, .MonthNumber = Now.Month, .EventGUID = special.GUID})
        ClockUntil(tp, Function() tp.ActiveDayplanName = "Holiday")
        Assert.Equal("Holiday", tp.ActiveDayplanName)
    End Sub
End Class
