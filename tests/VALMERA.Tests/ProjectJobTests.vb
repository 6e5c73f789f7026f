''' <summary>
''' P3 save, P4 save as, P5 exit and P34 clean-up on open, driven as the user drives them (menus and
''' toolbar of frmMain, the project manager, the input box), then the rules they rest on.
''' </summary>
<Collection("Program")>
Public Class ProjectJobTests

    ''' <summary>
    ''' Runs Body while a timer on this thread hands each shown modal dialog to Handle (True: done
    ''' with it); the others get their answer from Program.Answers, as in every test.
    ''' </summary>
    Private Shared Sub WithDialogs(ByVal Handle As Func(Of Form, Boolean), ByVal Body As Action)
        ' Dialogs already handled are remembered, so one still closing is not handled again on a
        ' later tick.
        Dim done As New HashSet(Of Form)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               ' OpenForms is copied first, because a handler that closes a form
                               ' changes the collection during the loop.
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                   If Not f.Modal OrElse Not f.Visible OrElse done.Contains(f) Then Continue For
                                   If Handle(f) Then done.Add(f)
                               Next
                           End Sub
        t.Start()
        Try
            Body()
        Finally
            ' Disposing in Finally stops the timer even when Body throws, so it cannot answer
            ' dialogs in later tests.
            t.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs Body with every message box answered Answer here alone, and returns how many were shown.
    ''' </summary>
    Friend Shared Function CountMessageBoxes(ByVal Answer As DialogResult, ByVal Body As Action) As Integer
        Dim boxes As Integer = 0
        ' Removing the default answer leaves message boxes open for the handler below; Finally
        ' restores No, which the other tests expect as the standing answer.
        Program.Answers.Remove("MessageBoxForm")
        Try
            WithDialogs(Function(f As Form)
                            ' Matched by type name; every other dialog is left to the rest of the
                            ' handler chain.
                            If f.GetType.Name <> "MessageBoxForm" Then Return False
                            boxes += 1
                            f.DialogResult = Answer
                            Return True
                        End Function, Body)
        Finally
            Program.Answers("MessageBoxForm") = DialogResult.No
        End Try
        Return boxes
    End Function

    ''' <summary>
    ''' Types Text into the input box (frmInputBox) and confirms it.
    ''' </summary>
    Private Shared Function TypeInInputBox(ByVal Text As String) As Func(Of Form, Boolean)
        Return Function(f As Form)
                   Dim dlg As frmInputBox = TryCast(f, frmInputBox)
                   If dlg Is Nothing Then Return False
                   dlg.Textbox1.Text = Text
                   dlg.DialogResult = DialogResult.OK
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' Toolbar button 1 opens the project manager, where Name is typed and "Create new project" clicked.
    ''' </summary>
    Private Shared Sub NewProjectByManager(ByVal Name As String)
        Program.Start()
        ' The standing answer for the project manager is saved and removed so the dialog really
        ' shows, then restored in Finally.
        Dim old As DialogResult = Program.Answers("frmOpenDialog")
        Program.Answers.Remove("frmOpenDialog")
        Try
            WithDialogs(Function(f As Form)
                            Dim dlg As frmOpenDialog = TryCast(f, frmOpenDialog)
                            If dlg Is Nothing Then Return False
                            ' BeginInvoke queues the typing and the click onto the dialog's
                            ' message loop to run after this tick handler has returned.
                            dlg.BeginInvoke(Sub()
                                                dlg.txtNewName.Text = Name
                                                dlg.btnNew.PerformClick()
                                            End Sub)
                            Return True
                        End Function, Sub() Program.MainForm.ToolStripButton1.PerformClick())
        Finally
            Program.Answers("frmOpenDialog") = old
        End Try
        ' The current project folder must now carry the typed name.
        Assert.Equal(Name, Common.AktProjectPath.Name)
    End Sub

    Private Shared Sub WaitFor(ByVal Condition As Func(Of Boolean))
        Dim sw As Stopwatch = Stopwatch.StartNew
        ' Up to 10 s, for network and engine work that runs off this thread.
        Do Until Condition() OrElse sw.ElapsedMilliseconds > 10000
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Assert.True(Condition())
    End Sub

    <Fact>
    Public Sub P3_SaveWritesProjectAndControllerConfig()
        NewProjectByManager(Program.NewName("p3"))
        Dim weps As String = Path.Combine(Common.AktProjectPath.FullName, "project.weps")
        Dim cfg As String = Path.Combine(Common.AktProjectPath.FullName, "wecs_config.xml")
        ' The config file is deleted first, so its presence after saving shows that the save wrote
        ' it.
        File.Delete(cfg)
        PROJECT.Layer.Add(New TWPSLayer With {.Name = "Stage3"})

        Program.MainForm.ToolStripButton2.PerformClick()

        Assert.True(File.Exists(cfg))
        ' The new layer must appear as a Name attribute in the saved project file.
        Assert.Contains("Name=""Stage3""", File.ReadAllText(weps))
    End Sub

    <Fact>
    Public Sub P4_SaveAsCopiesTheFolderAndSavesUnderTheNewName()
        NewProjectByManager(Program.NewName("p4"))
        Dim oldDir As String = Common.AktProjectPath.FullName
        ' A file the project never references, to show that save as copies the whole folder.
        File.WriteAllText(Path.Combine(oldDir, "music.mp3"), "audio")
        PROJECT.Layer.Add(New TWPSLayer With {.Name = "Stage4"})
        Dim NewName As String = Program.NewName("p4as")

        WithDialogs(TypeInInputBox(NewName), Sub() Program.MainForm.SaveAsToolStripMenuItem.PerformClick())

        Dim newDir As String = Path.Combine(VALMERA.My.Settings.ProjectPath, NewName)
        Assert.Equal(newDir, Common.AktProjectPath.FullName)
        Assert.Equal("Project : " & NewName, Program.MainForm.lblProjectName.Text)
        Assert.True(File.Exists(Path.Combine(newDir, "music.mp3")))
        Assert.Contains("Name=""Stage4""", File.ReadAllText(Path.Combine(newDir, "project.weps")))
        ' The old project file is expected to lack the layer added afterwards, so save as writes
        ' only the copy.
        Assert.DoesNotContain("Name=""Stage4""", File.ReadAllText(Path.Combine(oldDir, "project.weps")))
    End Sub

    <Fact>
    Public Sub P5_ExitAsksToSaveResetsDmxAndDisposesTheEngine()
        NewProjectByManager(Program.NewName("p5"))
        Dim oldLocal As String = VALMERA.My.Settings.WECS_LocalIP
        Dim oldController As String = VALMERA.My.Settings.WECS_ControllerIP
        ' An address range of this test alone, so no other program on the machine answers.
        Dim net As String = "127." & New Random().Next(10, 250) & "." & New Random().Next(10, 250) & "."
        Dim c As New WecsController.WecsControllerStandIn
        Try
            c.Start(net & "2")
            VALMERA.My.Settings.WECS_LocalIP = net & "1"
            VALMERA.My.Settings.WECS_ControllerIP = net & "2"
            ENGINE.Network.Close()
            ' The network is closed and reopened to use the addresses just written to the
            ' settings.
            ENGINE.Network.Begin()
            WaitFor(Function() ENGINE.Network.AvaiableWECS_IP = net & "2")
            ENGINE.Network.EXT_SendWECSData(New List(Of Byte) From {5, 0, 200})
            WaitFor(Function() c.GetDmxValue(5) = 200)
            ' The engine is kept here because its channel list is checked after exit.
            Dim eng As TEngine = ENGINE

            ' "Save all changed Projectdata?" answered No.
            Assert.Equal(1, CountMessageBoxes(DialogResult.No, Sub() Program.MainForm.ExitToolStripMenuItem.PerformClick()))
            Assert.True(Program.MainForm.IsDisposed)
            ' Exiting is expected to set DMX channel 5 back to 0 on the controller.
            WaitFor(Function() c.GetDmxValue(5) = 0)
            Assert.Null(eng.CHANNELLIST)
            ' The poll thread ends after at most one more poll.
            Threading.Thread.Sleep(1500)
            ' Polls counted after the first wait must equal those counted 2.5 s later, so no poll
            ' thread is still running.
            Dim polls As Integer = c.PacketCount(WecsController.WecsControllerStandIn.Poll)
            Threading.Thread.Sleep(2500)
            Assert.Equal(polls, c.PacketCount(WecsController.WecsControllerStandIn.Poll))
        Finally
            c.Stop()
            VALMERA.My.Settings.WECS_LocalIP = oldLocal
            VALMERA.My.Settings.WECS_ControllerIP = oldController
            ' The disposed main form is dropped and the program started again so later tests find
            ' it running.
            Program.MainForm = Nothing
            Program.Start()
        End Try
    End Sub

    <Fact>
    Public Sub P34_OpenOffersEffectsInNoGroupForDeletionWithTheirFiles()
        Program.Start()
        Dim Name As String = Program.NewName("p34")
        Assert.True(Common.Project_New(Name))
        Dim dir As String = Common.AktProjectPath.FullName
        Dim child As New TWPSEffectGroups With {.Name = "Shows", .Parent = PROJECT.EffectGroups(0)}
        PROJECT.EffectGroups(0).ChildGroups.Add(child)
        PROJECT.Effects.Add(New TEffect_Audio With {.Name = "kept", .ParentGUID = child.GUID, .AudioFilename = Path.Combine(dir, "kept.mp3")})
        ' "no group" matches no effect group's GUID, so this effect belongs to no group.
        PROJECT.Effects.Add(New TEffect_Audio With {.Name = "orphan", .ParentGUID = "no group", .AudioFilename = Path.Combine(dir, "orphan.mp3")})
        File.WriteAllText(Path.Combine(dir, "kept.mp3"), "a")
        File.WriteAllText(Path.Combine(dir, "orphan.mp3"), "b")
        Assert.True(Common.Project_Save())

        ' Yes answers the clean-up question asked while opening; No is restored in Finally.
        Program.Answers("MessageBoxForm") = DialogResult.Yes
        Try
            Assert.True(Common.Project_Open(Name))
        Finally
            Program.Answers("MessageBoxForm") = DialogResult.No
        End Try

        Assert.Equal({"kept"}, PROJECT.Effects.Select(Function(x) x.Name).ToArray)
        Assert.False(File.Exists(Path.Combine(dir, "orphan.mp3")))
        Assert.True(File.Exists(Path.Combine(dir, "kept.mp3")))
    End Sub

    <Fact>
    Public Sub NextProjectStopsTheClosedProjectsSketchRedrawing()
        Program.Start()
        Assert.True(Common.Project_New(Program.NewName("tv1")))
        ' The sketch panel of the first project, found before the second project replaces it.
        Dim oldSketch As Control = Screens.GetArea(Screens.ScreenAreas.TopLeft).Controls.Find("pDraw", True).Single
        Assert.True(Common.Project_New(Program.NewName("tv2")))
        Dim Pump As Action(Of Integer) = Sub(ms)
                                             Dim sw As Stopwatch = Stopwatch.StartNew
                                             Do While sw.ElapsedMilliseconds < ms
                                                 Application.DoEvents()
                                                 Threading.Thread.Sleep(10)
                                             Loop
                                         End Sub
        ' A paint still queued when the project closed may come first.
        Pump(100)
        Dim paints As Integer = 0
        ' The handler is attached only after the queue has been drained, so any paint it counts
        ' comes from the closed project.
        AddHandler oldSketch.Paint, Sub() paints += 1
        Pump(300)
        Assert.Equal(0, paints)
    End Sub

    <Fact>
    Public Sub ProjectFileKeepsLayersAggregatesEffectGroupsAndEffects()
        Program.Start()
        Dim Name As String = Program.NewName("rt")
        Assert.True(Common.Project_New(Name))
        Dim root As TWPSEffectGroups = PROJECT.EffectGroups(0)
        Dim child As New TWPSEffectGroups With {.Name = "Scenes", .Parent = root}
        root.ChildGroups.Add(child)
        Dim layer As New TWPSLayer With {.Name = "Stage"}
        PROJECT.Layer.Add(layer)
        Dim agg As New TWPSAggregat With {.Name = "Pumps", .LayerGUID = layer.GUID, .Left = 12, .Top = 34}
        agg.FixtureGUIDs.Add("fix-1")
        PROJECT.Aggregats.Add(agg)
        Dim scene As New TEffect_Scene With {.Name = "Blue", .ParentGUID = child.GUID, .FadeTime = 2.5}
        Dim seq As New TEffect_Sequence With {.Name = "Intro", .ParentGUID = root.GUID}
        seq.Blocks.Add(New TEffect_Sequence.TBlock With {.EffectGUID = scene.GUID, .StartTime = 3})
        PROJECT.Effects.AddRange(New TBaseEffect() {scene, seq,
            New TEffect_Audio With {.Name = "Music", .ParentGUID = child.GUID, .AudioFilename = "music.mp3"},
            New TEffect_WDSFile With {.Name = "Show", .ParentGUID = root.GUID, .Filename = "show.wds"},
            New TDayplan With {.Name = "Day", .ParentGUID = root.GUID},
            New TWeekplan With {.Name = "Week", .ParentGUID = root.GUID},
            New TYearplan With {.Name = "Year", .ParentGUID = root.GUID}})
        ' Type, name, GUID and parent of every effect, taken before saving, so order and identity
        ' can be compared after reopening.
        Dim Expected As String() = PROJECT.Effects.Select(Function(x) x.GetType.Name & "|" & x.Name & "|" & x.GUID & "|" & x.ParentGUID).ToArray
        Assert.True(Common.Project_Save())

        Assert.True(Common.Project_Open(Name))

        ' "Main" is the layer Project_New creates; the added layer follows it.
        Assert.Equal({"Main", "Stage"}, PROJECT.Layer.Select(Function(x) x.Name).ToArray)
        Assert.Equal(layer.GUID, PROJECT.Layer(1).GUID)
        Dim a As TWPSAggregat = PROJECT.Aggregats.Single
        Assert.Equal({agg.GUID, "Pumps", layer.GUID, "fix-1"}, {a.GUID, a.Name, a.LayerGUID, a.FixtureGUIDs.Single})
        Assert.Equal(34.0F, a.Top)
        Dim g As TWPSEffectGroups = PROJECT.EffectGroups.Single
        Assert.Equal({root.GUID, child.GUID, "Scenes"}, {g.GUID, g.ChildGroups.Single.GUID, g.ChildGroups.Single.Name})
        Assert.Same(g, g.ChildGroups.Single.Parent)
        Assert.Equal(Expected, PROJECT.Effects.Select(Function(x) x.GetType.Name & "|" & x.Name & "|" & x.GUID & "|" & x.ParentGUID).ToArray)
        Assert.Equal(2.5, CType(PROJECT.Effects(0), TEffect_Scene).FadeTime)
        Dim blk As TEffect_Sequence.TBlock = CType(PROJECT.Effects(1), TEffect_Sequence).Blocks.Single
        ' The block stores only the effect's GUID, yet after opening it must point to the very
        ' scene object loaded at index 0.
        Assert.Same(PROJECT.Effects(0), blk.Effect)
        Assert.Equal(3.0, blk.StartTime)
        Assert.Equal("music.mp3", CType(PROJECT.Effects(2), TEffect_Audio).AudioFilename)
    End Sub

    <Fact>
    Public Sub CleanUpOnOpenKeepsAFileStillUsedAndDeletesAnUnusedSequenceFile()
        Program.Start()
        Dim Name As String = Program.NewName("p34b")
        Assert.True(Common.Project_New(Name))
        Dim dir As String = Common.AktProjectPath.FullName
        Dim sharedFile As String = Path.Combine(dir, "shared.mp3")
        File.WriteAllText(sharedFile, "a")
        File.WriteAllText(Path.Combine(dir, "Intro.wds"), "b")
        PROJECT.Effects.Add(New TEffect_Audio With {.Name = "used", .ParentGUID = PROJECT.EffectGroups(0).GUID, .AudioFilename = sharedFile})
        ' Both audio effects use one file; only "unused" is in no group, so the file is expected
        ' to survive because "used" still needs it.
        PROJECT.Effects.Add(New TEffect_Audio With {.Name = "unused", .ParentGUID = "", .AudioFilename = sharedFile})
        ' A sequence in no group; the file named after it, Intro.wds, is expected to be deleted
        ' with it.
        PROJECT.Effects.Add(New TEffect_Sequence With {.Name = "Intro", .ParentGUID = ""})
        Assert.True(Common.Project_Save())

        Program.Answers("MessageBoxForm") = DialogResult.Yes
        Try
            Assert.True(Common.Project_Open(Name))
        Finally
            Program.Answers("MessageBoxForm") = DialogResult.No
        End Try

        Assert.Equal({"used"}, PROJECT.Effects.Select(Function(x) x.Name).ToArray)
        Assert.True(File.Exists(sharedFile))
        Assert.False(File.Exists(Path.Combine(dir, "Intro.wds")))
    End Sub

    <Fact>
    Public Sub CleanUpOnOpenAnsweredNoKeepsEffectsAndFiles()
        Program.Start()
        Dim Name As String = Program.NewName("p34c")
        Assert.True(Common.Project_New(Name))
        Dim orphan As String = Path.Combine(Common.AktProjectPath.FullName, "orphan.mp3")
        File.WriteAllText(orphan, "a")
        PROJECT.Effects.Add(New TEffect_Audio With {.Name = "orphan", .ParentGUID = "", .AudioFilename = orphan})
        Assert.True(Common.Project_Save())

        ' The standing answer No declines the clean-up, so the effect and its file are kept.
        Assert.True(Common.Project_Open(Name))

        Assert.Equal("orphan", PROJECT.Effects.Single.Name)
        Assert.True(File.Exists(orphan))
    End Sub

    <Fact>
    Public Sub SaveAsRefusesAnEmptyOrExistingName()
        Program.Start()
        Dim other As String = Program.NewName("sa2")
        Assert.True(Common.Project_New(other))
        File.WriteAllText(Path.Combine(Common.AktProjectPath.FullName, "keep.txt"), "x")
        Dim Name As String = Program.NewName("sa")
        Assert.True(Common.Project_New(Name))

        ' An empty name and the name of an existing project must both make save as return False.
        WithDialogs(TypeInInputBox(""), Sub() Assert.False(Common.Project_SaveAs()))
        WithDialogs(TypeInInputBox(other), Sub() Assert.False(Common.Project_SaveAs()))

        Assert.Equal(Name, Common.AktProjectPath.Name)
        ' The other project's folder is expected to keep its file, so it is not written over.
        Assert.True(File.Exists(Path.Combine(VALMERA.My.Settings.ProjectPath, other, "keep.txt")))
    End Sub

    <Fact>
    Public Sub NewProjectRefusesAnEmptyNameOrAFolderHoldingFiles()
        Program.Start()
        Dim used As String = Program.NewName("used")
        Dim dir As String = Path.Combine(VALMERA.My.Settings.ProjectPath, used)
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "notes.txt"), "x")
        ' A folder that already holds files is refused, and no project file is written into it.
        Assert.False(Common.Project_New(used))
        Assert.False(File.Exists(Path.Combine(dir, "project.weps")))

        Dim before As Integer = Directory.GetDirectories(VALMERA.My.Settings.ProjectPath).Length
        Dim dlg As New frmOpenDialog
        ' Shown without a modal loop, so the click runs at once and its result can be read on the
        ' next line.
        dlg.Show()
        Try
            dlg.txtNewName.Text = "   "
            dlg.btnNew.PerformClick()
            ' A name of only spaces leaves DialogResult at None, so the dialog stays open and no
            ' folder is created.
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            Assert.Equal(before, Directory.GetDirectories(VALMERA.My.Settings.ProjectPath).Length)
        Finally
            dlg.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ExitCancelledKeepsTheProgramRunning()
        Program.Start()
        Assert.True(Common.Project_New(Program.NewName("cancel")))
        ' Cancel answers the "save changes" question asked on exit.
        Program.Answers("MessageBoxForm") = DialogResult.Cancel
        Try
            Program.MainForm.ExitToolStripMenuItem.PerformClick()
        Finally
            Program.Answers("MessageBoxForm") = DialogResult.No
        End Try
        Assert.False(Program.MainForm.IsDisposed)
        ' A cancelled exit must leave the engine's channel list in place as well as the main form.
        Assert.NotNull(ENGINE.CHANNELLIST)
    End Sub

    <Fact>
    Public Sub StartCleansTheFixtureTempFolderWithoutAMessage()
        Program.Start()
        Dim tmp As String = Path.Combine(Path.GetTempPath(), "RentelinTempData")
        Directory.CreateDirectory(tmp)
        File.WriteAllText(Path.Combine(tmp, "fixture.tmp"), "x")
        ' A new, empty library folder for this test alone.
        Dim libDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Program.NewName("lib"))).FullName
        ' The second run finds no temp folder, as on a fresh machine.
        Assert.Equal(0, CountMessageBoxes(DialogResult.OK, Sub()
                                                              FixtureLibrary.Init(libDir)
                                                              Assert.False(Directory.Exists(tmp))
                                                              FixtureLibrary.Init(libDir)
                                                          End Sub))
    End Sub

End Class
