Imports System.Reflection

''' <summary>
''' The show library screen (frmShowLibrary): jobs P15, P16, P18, P19, P23, P25 through the
''' screen's own handlers on a temporary project, then the rules they rest on.
''' </summary>
<Collection("Program")>
Public Class ShowLibraryTests

    ''' <summary>
    ''' Both the screen's handlers and its fields are non-public instance members.
    ''' </summary>
    Private Shared ReadOnly Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    Private Shared ReadOnly Property SL As frmShowLibrary
        Get
            Return Screens.Screen_ShowLib
        End Get
    End Property

    ''' <summary>Calls a handler or routine of the library screen.</summary>
    Private Shared Sub Run(ByVal Name As String, ByVal ParamArray Args() As Object)
        ' GetMethod returns Nothing for an unknown name, which then throws. A name with overloads
        ' throws AmbiguousMatchException.
        GetType(frmShowLibrary).GetMethod(Name, Flags).Invoke(SL, Args)
    End Sub

    Private Shared Sub Click(ByVal Handler As String)
        ' The arguments have the shape of an event handler: no sender, and empty event arguments.
        Run(Handler, Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>Selects the list entry of Tag (only it), as a click on it does.</summary>
    Private Shared Sub SelectItem(ByVal Tag As Object)
        Dim li As ListViewItem = Nothing
        For Each it As ListViewItem In SL.ListView1.Items
            ' Every other item is deselected, so only Tag's entry stays selected.
            it.Selected = it.Tag Is Tag
            If it.Tag Is Tag Then li = it
        Next
        Assert.NotNull(li)
        ' The private LastItem field is set as a click on the entry would set it, because the
        ' handlers read the entry from there.
        GetType(frmShowLibrary).GetField("LastItem", Flags).SetValue(SL, li)
    End Sub

    Private Shared Function NewProject() As String
        Program.Start()
        Dim Name As String = Program.NewName("lib")
        Assert.True(Common.Project_New(Name))
        Return Name
    End Function

    Private Shared Function GroupNamed(ByVal Parent As TWPSEffectGroups, ByVal Name As String) As TWPSEffectGroups
        ' Only direct children are searched. The first match is returned, or Nothing when no child
        ' has that name.
        Return Parent.ChildGroups.FirstOrDefault(Function(g) g.Name = Name)
    End Function

    Private Shared Function Root() As TWPSEffectGroups
        Return PROJECT.EffectGroups.Item(0)
    End Function

    ''' <summary>
    ''' A selected assembly of Count fixtures with one dimmer each, patched as the patch wizard does.
    ''' </summary>
    Private Shared Function AddAssembly(ByVal Count As Integer) As List(Of TFunction)
        Dim Agg As New TWPSAggregat With {.Name = "A", .Selected = True, .SelectedIndex = 1}
        Dim ret As New List(Of TFunction)
        For i As Integer = 1 To Count
            Dim F As New TFixture With {.Name = "F" & i, .DMXLine = 0, .DMXAddress = 100 + i, .FixGUID = Guid.NewGuid.ToString}
            Dim P As New TParameter(TParameterFunction.Other)
            Dim Fn As New TFunction(1, TFunctionTypes.Dimmer, 0) With {.Name = "Dimmer", .UID = ENGINE.CHANNELLIST.CreateUID}
            P.Functions.Add(Fn)
            F.Parameters.Add(P)
            ' Each function is registered under its UID so the engine's output and the masters can
            ' reach it.
            ENGINE.CHANNELLIST.SetInfo(Fn.UID, F, P, Fn)
            Agg.TempListFixtures.Add(F)
            ' The group refers to its fixtures both through the object list and through their
            ' GUIDs.
            Agg.FixtureGUIDs.Add(F.FixGUID)
            ret.Add(Fn)
        Next
        PROJECT.Aggregats.Add(Agg)
        ' The list's selection is kept by its window, which the shown screen has.
        Assert.NotEqual(IntPtr.Zero, SL.ListView2.Handle)
        ' This rebuilds the screen's function list from the selected group, as a change of
        ' selection does.
        Run("AfterSelectionChange", New Object() {Nothing})
        Return ret
    End Function

    Private Shared Function Value(ByVal UID As Integer, ByVal Later As Double) As Single
        ' The value is read at the engine's time plus Later seconds.
        Return ENGINE.CHASER.GetValue(UID, 0, ENGINE.SYSTIME + Later, False)
    End Function

    <Fact>
    Public Sub P15_GroupCreateCopyPasteRenameDelete()
        NewProject()
        Typing.Say("Pumps")
        Click("CreateNewGroupToolStripMenuItem_Click")
        Dim G As TWPSEffectGroups = GroupNamed(Root, "Pumps")
        Assert.NotNull(G)

        SelectItem(G)
        Click("CopyToolStripMenuItem_Click")
        Click("PasteToolStripMenuItem_Click")
        ' Paste names the copy "copy of" plus the original name. The copy is also listed in the
        ' project's EffectGroups.
        Dim C As TWPSEffectGroups = GroupNamed(Root, "copy of Pumps")
        Assert.NotNull(C)
        Assert.Contains(C, PROJECT.EffectGroups)

        SelectItem(C)
        Typing.Say("Valves")
        Click("RenameToolStripMenuItem_Click")
        Assert.Equal("Valves", C.Name)

        ' Both selected groups (C clicked last, and G) are deleted; H, not selected, stays.
        Dim H As New TWPSEffectGroups With {.Name = "H", .Parent = Root()}
        Root.ChildGroups.Add(H)
        SelectItem(C)
        SL.ListView1.Items.Cast(Of ListViewItem).First(Function(x) x.Tag Is G).Selected = True
        Program.Answers("MessageBoxForm") = DialogResult.Yes
        Try
            Click("DeleteToolStripMenuItem_Click")
        Finally
            Program.Answers("MessageBoxForm") = DialogResult.No
        End Try
        Assert.Equal({H}, Root.ChildGroups)
    End Sub

    <Fact>
    Public Sub P16_SceneCreatedStartedAndStopped()
        NewProject()
        Dim Fn As TFunction = AddAssembly(1)(0)
        Dim S As New TSlotValue(Fn.UID)
        S.SetProgrammerValue(1.0F)
        S.Selected = True
        ' The scene is built from the programmer, so the slot is set there at full and selected.
        ENGINE.CHASER.Programmer_SetSlot(S)

        Typing.Say("Full")
        Click("CreateSceneToolStripMenuItem_Click")
        Dim Scene As TEffect_Scene = PROJECT.Effects.OfType(Of TEffect_Scene).Single(Function(x) x.Name = "Full")
        Assert.Equal(Root.GUID, Scene.ParentGUID)
        ' The programmer is cleared so the value read below can only come from the running scene.
        ENGINE.CHASER.Programmer_ClearAll()

        SelectItem(Scene)
        Click("EffectStartToolStripMenuItem_Click")
        Assert.Equal(1.0F, Value(Fn.UID, 0.1))

        Click("EffectStopToolStripMenuItem_Click")
        Assert.Equal(0.0F, Value(Fn.UID, 0.1))

        ' Edit loads the scene back into the programmer and selects its slot again.
        Click("EditToolStripMenuItem_Click")
        Assert.True(ENGINE.CHASER.Programmer_IsSlotSelected(Fn.UID))
    End Sub

    <Fact>
    Public Sub P18_AudioImportedIntoProject()
        NewProject()
        Dim Src As String = Path.Combine(Path.GetTempPath(), Program.NewName("song") & ".mp3")
        ' Three bytes are enough here because the import only copies the file into the project.
        File.WriteAllBytes(Src, New Byte() {1, 2, 3})
        Typing.Pick(Src)
        Click("ImportAudiofileToolStripMenuItem_Click")

        Dim A As TEffect_Audio = PROJECT.Effects.OfType(Of TEffect_Audio).Single()
        Assert.Equal(Path.Combine(Common.AktProjectPath.FullName, Path.GetFileName(Src)), A.AudioFilename)
        Assert.True(File.Exists(A.AudioFilename))
        Assert.Equal(Root.GUID, A.ParentGUID)

        ' A file that cannot be copied (held open by another writer) adds no audio effect.
        Dim Src2 As String = Path.Combine(Path.GetTempPath(), Program.NewName("song") & ".mp3")
        ' FileShare.None keeps the file locked while the import runs, so copying it fails.
        Using Writer As New FileStream(Src2, FileMode.Create, FileAccess.Write, FileShare.None)
            Typing.Pick(Src2)
            Click("ImportAudiofileToolStripMenuItem_Click")
        End Using
        ' After the failed import, the first audio effect is still the only one.
        Assert.Same(A, PROJECT.Effects.OfType(Of TEffect_Audio).Single())
    End Sub

    <Fact>
    Public Sub P19_WdsShowImportedWithItsAudio()
        NewProject()
        Dim Dir As DirectoryInfo = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Program.NewName("wds")))
        File.WriteAllBytes(Path.Combine(Dir.FullName, "song.mp3"), New Byte() {1, 2, 3})
        Dim Header As List(Of Byte) = New TExportShowStream(ENGINE).CreateHeader("Show", 20, True, 0, "song.mp3", 100)
        Dim Wds As String = Path.Combine(Dir.FullName, "show.wds")
        File.WriteAllBytes(Wds, Header.ToArray)

        Typing.Pick(Wds)
        Click("ImportWdsFileToolStripMenuItem_Click")

        Dim W As TEffect_WDSFile = PROJECT.Effects.OfType(Of TEffect_WDSFile).Single()
        ' A header made with a length of 20 reads back as a length of 21.0.
        Assert.Equal(21.0, W.Lenght)
        Assert.True(File.Exists(W.Filename))
        Dim A As TEffect_Audio = PROJECT.Effects.OfType(Of TEffect_Audio).Single()
        Assert.True(File.Exists(A.AudioFilename))
        ' The audio file named in the header is copied into the project folder itself.
        Assert.Equal(Common.AktProjectPath.FullName, Path.GetDirectoryName(A.AudioFilename))
    End Sub

    ''' <summary>
    ''' Rule (P19): a .wds whose audio file is already in the project and loaded by a sequence is
    ''' imported over that file, which stays whole.
    ''' </summary>
    <Fact>
    Public Sub WdsImportOverALoadedAudioFileLeavesItWhole()
        NewProject()
        Dim Loaded As String = SequencerTests.ToneFile()
        Dim LoadedLength As Long = New FileInfo(Loaded).Length
        Dim Seq As New TEffect_Sequence With {.Name = "show", .AudioFilename = Loaded}
        ' InitAudio opens the project copy for playback, so that file is in use when the import
        ' runs.
        Seq.InitAudio(Common.AktProjectPath)
        Assert.NotNull(Seq.GetAudioObject)
        Dim Dir As DirectoryInfo = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Program.NewName("wds")))
        ' The copy in the show folder has the same name as the loaded file, so the import targets
        ' the loaded file.
        File.Copy(Loaded, Path.Combine(Dir.FullName, "tone2s.mp3"))
        Dim Wds As String = Path.Combine(Dir.FullName, "show.wds")
        File.WriteAllBytes(Wds, New TExportShowStream(ENGINE).CreateHeader("Show", 20, True, 0, "tone2s.mp3", 100).ToArray)

        Typing.Pick(Wds)
        Click("ImportWdsFileToolStripMenuItem_Click")

        ' The file length is unchanged, so the loaded file stays whole.
        Assert.Equal(LoadedLength, New FileInfo(Loaded).Length)
    End Sub

    <Fact>
    Public Sub P23_MastersAndDmxRangeSetOnSelectedFunctions()
        Dim Name As String = NewProject()
        Dim Fns As List(Of TFunction) = AddAssembly(2)
        ' The first selected function entry is tagged with the string "Dimmer1".
        Assert.Equal("Dimmer1", SL.ListView2.SelectedItems(0).Tag)

        ' Each box or range change is written at once into every selected function, which is why
        ' both fixtures are checked.
        SL.chkGrand.Checked = True
        SL.chkSub5.Checked = True
        SL.nudMinDMX.Value = 10
        SL.nudMaxDMX.Value = 200
        For Each F As TFunction In Fns
            Assert.Equal(VirtualMasterDefines.vNano_Grandmaster, F.Master1)
            Assert.Equal(VirtualMasterDefines.vNano_Windprofile_2, F.Master2)
            Assert.Equal(10, F.MinDMX)
            Assert.Equal(200, F.MaxDMX)
        Next

        ' The export's master table: grand master bit 1, the master behind Sub master 5 bit 64.
        Dim Header As List(Of Byte) = New TExportShowStream(ENGINE).CreateHeader("Show", 1, False, 0, "", 0)
        ' The byte at index 199 holds 1 Or 64 = 65.
        Assert.Equal(65, Header(99 + 100))
    End Sub

    <Fact>
    Public Sub P25_DigitalInputSavedAndLoadedWithProject()
        Dim Name As String = NewProject()
        PROJECT.Effects.Add(New TEffect_Sequence With {.Name = "Intro", .ParentGUID = Root.GUID})
        Dim Row As InputConnectorRow = SL.InputConnectorRow1
        ' No action on the negative trigger: its fields cannot be edited.
        Assert.False(Row.txtHint2.Enabled)
        Assert.False(Row.cmbParameter2.Enabled)
        ' Connector index 2 and command index 1 are the same input and action that are read back
        ' through DigitalInputs(2).Actions(1) below.
        Row.cmbConnector.SelectedIndex = 2
        Row.cmbCommand2.SelectedIndex = 1
        ' The parameter list offers the sequence "Intro" as "Intro.wds".
        Assert.Contains("Intro.wds", Row.cmbParameter2.Items.Cast(Of String))
        Row.cmbParameter2.SelectedItem = "Intro.wds"
        Assert.True(Common.Project_Save())

        ' The command is blanked before the project is reopened, so "StartShow" can only come back
        ' from the saved project.
        ENGINE.DigitalInputs.DigitalInputs(2).Actions(1).Cmd = ""
        Assert.True(Common.Project_Open(Name))
        Dim Act As TWecsNodeConfigActions = ENGINE.DigitalInputs.DigitalInputs(2).Actions(1)
        Assert.Equal("StartShow", Act.Cmd)
        Assert.Equal("Intro.wds", Act.Param1)
    End Sub

    <Fact>
    Public Sub Delete_RemovesAudioFileOnlyWhenNoOtherEffectUsesIt()
        NewProject()
        Dim FileName As String = Path.Combine(Common.AktProjectPath.FullName, "song.mp3")
        File.WriteAllBytes(FileName, New Byte() {1})
        Dim A1 As New TEffect_Audio With {.Name = "a1", .AudioFilename = FileName, .ParentGUID = Root.GUID}
        Dim A2 As New TEffect_Audio With {.Name = "a2", .AudioFilename = FileName, .ParentGUID = Root.GUID}
        PROJECT.Effects.Add(A1)
        PROJECT.Effects.Add(A2)
        ' The list is refreshed so that SelectItem can find the two new effects.
        Run("ShowItems")

        Program.Answers("MessageBoxForm") = DialogResult.Yes
        Try
            SelectItem(A1)
            Click("DeleteToolStripMenuItem_Click")
            Assert.DoesNotContain(A1, PROJECT.Effects)
            ' The file stays because A2 still uses it. The second delete removes it once no effect
            ' refers to it.
            Assert.True(File.Exists(FileName))

            SelectItem(A2)
            Click("DeleteToolStripMenuItem_Click")
            Assert.False(File.Exists(FileName))
        Finally
            Program.Answers("MessageBoxForm") = DialogResult.No
        End Try
    End Sub

    <Fact>
    Public Sub Paste_CopiesGroupContentsWithChildGroups()
        NewProject()
        Dim G As New TWPSEffectGroups With {.Name = "G", .Parent = Root()}
        Dim Child As New TWPSEffectGroups With {.Name = "Child", .Parent = G}
        G.ChildGroups.Add(Child)
        Root.ChildGroups.Add(G)
        PROJECT.Effects.Add(New TEffect_Scene With {.Name = "s1", .ParentGUID = G.GUID})
        PROJECT.Effects.Add(New TEffect_Scene With {.Name = "s2", .ParentGUID = Child.GUID})
        Run("ShowItems")

        SelectItem(G)
        Click("CopyToolStripMenuItem_Click")
        Click("PasteToolStripMenuItem_Click")

        Dim C As TWPSEffectGroups = GroupNamed(Root, "copy of G")
        Dim CC As TWPSEffectGroups = GroupNamed(C, "Child")
        Assert.NotEqual(G.GUID, C.GUID)
        Assert.NotEqual(Child.GUID, CC.GUID)
        ' Each scene is copied into the matching copied group, and the copied groups get new
        ' GUIDs.
        Assert.Equal("s1", PROJECT.Effects.Single(Function(x) x.ParentGUID = C.GUID).Name)
        Assert.Equal("s2", PROJECT.Effects.Single(Function(x) x.ParentGUID = CC.GUID).Name)
        ' The original group still holds only s1, so the paste copied the scene and did not move
        ' it.
        Assert.Single(PROJECT.Effects.Where(Function(x) x.ParentGUID = G.GUID))
    End Sub

    <Fact>
    Public Sub MasterFlags_SetInFreeSlotClearedEverywhereAndShownMixed()
        NewProject()
        Dim Fns As List(Of TFunction) = AddAssembly(2)
        Fns(0).Master1 = VirtualMasterDefines.Virtualmaster_20
        Fns(0).Master3 = VirtualMasterDefines.vNano_Submaster_2
        Run("ShowMasters")
        ' Only the first of the two selected functions has Submaster 2, so the box shows mixed.
        Assert.Equal(CheckState.Indeterminate, SL.chkSub2.CheckState)

        SL.chkSub2.Checked = True
        ' Fns(0) already holds Submaster 2 in Master3, so it is not added a second time and
        ' Master2 stays None. Fns(1) gets it in its first free slot, Master1.
        Assert.Equal(VirtualMasterDefines.vNano_Submaster_2, Fns(0).Master3)
        Assert.Equal(VirtualMasterDefines.None, Fns(0).Master2)
        Assert.Equal(VirtualMasterDefines.vNano_Submaster_2, Fns(1).Master1)

        ' Fns(1) now holds Submaster 2 twice, in Master1 and Master5.
        Fns(1).Master5 = VirtualMasterDefines.vNano_Submaster_2
        ' Unchecking the box clears every slot that holds Submaster 2, in both functions, while
        ' leaving Virtualmaster_20 in Fns(0).Master1.
        SL.chkSub2.Checked = False
        Assert.Equal(VirtualMasterDefines.Virtualmaster_20, Fns(0).Master1)
        Assert.Equal(VirtualMasterDefines.None, Fns(0).Master3)
        Assert.Equal(VirtualMasterDefines.None, Fns(1).Master1)
        Assert.Equal(VirtualMasterDefines.None, Fns(1).Master5)
    End Sub

End Class
