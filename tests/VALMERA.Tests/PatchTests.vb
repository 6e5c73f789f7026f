''' <summary>
''' Patch wizard (P7), assembly files (P8), schematic sketch (P9), DMX patch grid (P11) and the
''' patch rules they rest on.
''' </summary>
<Collection("Program")>
Public Class PatchTests

    ''' <summary>
    ''' The program runs under de-DE (frmMain sets it on its thread), so its files are read that way.
    ''' </summary>
    Public Sub New()
        ' xUnit builds a new instance for each test, so every test in the class runs with this
        ' culture on its thread.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.GetCultureInfo("de-DE")
    End Sub

    ''' <summary>
    ''' A fixture of the shipped library. The test host's start folder is not the program's, so the
    ''' shipped library is copied into the work library as the program's start does.
    ''' </summary>
    Private Shared Function LibGroup(ByVal Name As String) As FixtureLibrary.TFixtureTypes
        ' The library is loaded once per test process. When no groups are known, the shipped
        ' library folder next to the test binaries is copied into the configured library path and
        ' read from there.
        If FixtureLibrary.LibraryByGroups.Count = 0 Then
            Tools.CopyFolder(New DirectoryInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "library")), New DirectoryInfo(VALMERA.My.Settings.LibPath))
            FixtureLibrary.Init(VALMERA.My.Settings.LibPath)
        End If
        ' First throws if no group has this name, so a missing fixture group fails the test at
        ' once.
        Return FixtureLibrary.LibraryByGroups.First(Function(g) g.GroupName = Name)
    End Function

    Private Shared Sub Run(ByVal Obj As Object, ByVal Name As String, ParamArray Args() As Object)
        ' Calls a non-public instance method by name with the given arguments. GetMethod returns
        ' Nothing for an unknown name, and the call then fails with a null reference.
        Obj.GetType.GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Obj, Args)
    End Sub

    ''' <summary>
    ''' A new project with Count assemblies of one library group (its first fixture dropped on the
    ''' assembly list) patched by the wizard from channel 1.
    ''' </summary>
    Friend Shared Sub NewProjectWithAssemblies(ByVal Group As String, ByVal Count As Integer)
        Program.Start()
        Assert.True(Common.Project_New(Program.NewName("p7")))
        Dim PW As New frmPatchWizzard
        ' Fills the wizard's library list with the group's fixtures; the Tag of View1.Items(0) is
        ' then the group's first fixture.
        Run(PW, "FillLibraryView", LibGroup(Group))
        Dim Data As New DataObject(PW.View1.Items(0).Tag)
        ' The drag-drop handler is called directly with that Tag as the dragged data, as if it
        ' were dropped on the assembly list View2.
        Run(PW, "View2_DragDrop", PW.View2, New DragEventArgs(Data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        ' The horizontal assembly count sets how many assemblies StartPatch creates, for example
        ' three in the P7 test.
        PW.nudNumAggHor.Value = Count
        Run(PW, "StartPatch")
    End Sub

    Private Shared Sub AnswerYes(ByVal Action As Action)
        ' Program.Answers gives the form keyed MessageBoxForm this result, so the confirmed action
        ' goes ahead.
        Program.Answers("MessageBoxForm") = DialogResult.Yes
        Try
            Action()
        Finally
            ' Set back to No in Finally even if the action throws, so later tests are answered No
            ' again.
            Program.Answers("MessageBoxForm") = DialogResult.No
        End Try
    End Sub

    <Fact>
    Public Sub P7_WizardPatchesCopiesOfLibraryFixturesOnFreeAddresses()
        NewProjectWithAssemblies("Pumps", 3)

        Assert.Equal(3, PROJECT.Aggregats.Count)
        Dim Fixes As List(Of TFixture) = PROJECT.Aggregats.Select(Function(a) a.TempListFixtures(0)).ToList
        ' Each pump takes two channels, so three of them patched from channel 1 land on 1, 3 and
        ' 5.
        Assert.Equal(New Integer() {1, 3, 5}, Fixes.Select(Function(f) f.DMXAddress))
        ' The patched fixtures are copies; the library prototype itself is not among them.
        Assert.DoesNotContain(LibGroup("Pumps").ProtoTypeFixtures(0), Fixes)
        Assert.Equal(Fixes(2).FixGUID, PROJECT.Aggregats(2).FixtureGUIDs(0))
        Assert.Same(Fixes(1), ENGINE.CHANNELLIST.Fixture(New DMXAddress(0, 4)))
    End Sub

    <Fact>
    Public Sub P8_AssemblyFileIsWrittenAndReadBack()
        Program.Start()
        Dim Agg As New TWPSAggregat With {.Name = "Jet"}
        ' One pump and one RGB light from the library make up the assembly that is written.
        Agg.TempListFixtures.Add(LibGroup("Pumps").ProtoTypeFixtures(0))
        Agg.TempListFixtures.Add(LibGroup("Lights").ProtoTypeFixtures(0))
        ' The file goes in an Aggregats folder under the library path, with a fresh name from
        ' Program.NewName.
        Dim FI As New FileInfo(Path.Combine(VALMERA.My.Settings.LibPath, "Aggregats", Program.NewName("jet") & ".wpa"))
        FI.Directory.Create()

        Datei.ExportAggregat(Agg, FI)
        Dim Back As TWPSAggregat = Datei.ImportAggregat(FI)

        Assert.Equal("Jet", Back.Name)
        Assert.Equal(New String() {"Pump", "RGB Light"}, Back.TempListFixtures.Select(Function(f) f.Name))
        ' Equal FullFilename values show that the fixture read back refers to the same library
        ' file as the one written.
        Assert.Equal(Agg.TempListFixtures(1).FullFilename, Back.TempListFixtures(1).FullFilename)
    End Sub

    <Fact>
    Public Sub P9_DuplicateGetsNewGuidsUidsAndTheNextFreeAddress()
        NewProjectWithAssemblies("Lights", 1)
        Dim A As TWPSAggregat = PROJECT.Aggregats(0)
        Dim TV As New frmTopView

        ' Duplicate asks for confirmation, which is answered Yes; the handler gets Nothing as
        ' sender and empty args.
        AnswerYes(Sub() Run(TV, "DuplicateToolStripMenuItem_Click", Nothing, EventArgs.Empty))

        Dim B As TWPSAggregat = PROJECT.Aggregats(1)
        Assert.NotEqual(A.GUID, B.GUID)
        Assert.NotEqual(A.TempListFixtures(0).FixGUID, B.TempListFixtures(0).FixGUID)
        Assert.Equal(B.TempListFixtures(0).FixGUID, B.FixtureGUIDs(0))
        ' The light occupies channels 1 to 3, so the copy gets the next free address, 4.
        Assert.Equal(4, B.TempListFixtures(0).DMXAddress)
        ' Function UIDs inside the copied fixture are renewed too, not only the fixture and
        ' assembly GUIDs.
        Assert.NotEqual(A.TempListFixtures(0).Parameters(0).Functions(0).UID, B.TempListFixtures(0).Parameters(0).Functions(0).UID)
        Assert.Same(B.TempListFixtures(0), ENGINE.CHANNELLIST.Fixture(New DMXAddress(0, 4)))
    End Sub

    <Fact>
    Public Sub P9_LayerDelKeepsTheLastAndNonEmptyLayers()
        Program.Start()
        Assert.True(Common.Project_New(Program.NewName("p9")))
        Dim TV As New frmTopView
        Dim First As TWPSLayer = ENGINE.AktLayer

        ' Without a Yes answer, the only layer stays.
        Run(TV, "btnDelLayer_Click", Nothing, EventArgs.Empty)
        Assert.Equal(1, PROJECT.Layer.Count)

        Dim L2 As New TWPSLayer
        PROJECT.Layer.Add(L2)
        ENGINE.AktLayer = L2
        PROJECT.Aggregats.Add(New TWPSAggregat With {.LayerGUID = L2.GUID})
        ' L2 holds an assembly, so even a Yes answer keeps it.
        AnswerYes(Sub() Run(TV, "btnDelLayer_Click", Nothing, EventArgs.Empty))
        Assert.Equal(2, PROJECT.Layer.Count)

        PROJECT.Aggregats.Clear()
        ' Once empty, L2 is deleted on Yes. Only the first layer is left, and it becomes the
        ' current layer again.
        AnswerYes(Sub() Run(TV, "btnDelLayer_Click", Nothing, EventArgs.Empty))
        Assert.Equal(New TWPSLayer() {First}, PROJECT.Layer)
        Assert.Same(First, ENGINE.AktLayer)
    End Sub

    <Fact>
    Public Sub P9_DigitalOutputNumberIsKeptBySaveAndOpen()
        Program.Start()
        Dim Name As String = Program.NewName("p9do")
        Assert.True(Common.Project_New(Name))
        ' Name, flag and layer are set as for a digital output; only DigitalOutputID is checked
        ' after saving and reopening.
        PROJECT.Aggregats.Add(New TWPSAggregat With {.Name = "DOut:3", .IsDigitalOutput = True, .DigitalOutputID = 2, .LayerGUID = ENGINE.AktLayer.GUID})

        Assert.True(Common.Project_Save())
        Assert.True(Common.Project_Open(Name))

        Assert.Equal(2, PROJECT.Aggregats.Single(Function(a) a.IsDigitalOutput).DigitalOutputID)
    End Sub

    <Fact>
    Public Sub P9_FrameSelectsGroupsInTheOrderOfTheSelection()
        Program.Start()
        Assert.True(Common.Project_New(Program.NewName("p9")))
        ' Selected before in the other order.
        Dim A As New TWPSAggregat With {.Left = 0, .Top = 0, .Width = 10, .Height = 10, .LayerGUID = ENGINE.AktLayer.GUID, .SelectedIndex = 2}
        ' A has the later old index, 2, and B has 1, so by the old order B would come first.
        Dim B As New TWPSAggregat With {.Left = 20, .Top = 0, .Width = 10, .Height = 10, .LayerGUID = ENGINE.AktLayer.GUID, .SelectedIndex = 1}
        PROJECT.Aggregats.AddRange({A, B})
        Dim TV As New frmTopView

        ' The frame from -5, -5, 50 wide and 20 high, covers A at 0..10 and B at 20..30 on the
        ' current layer. The result A, B shows that the frame set a new order instead of keeping
        ' the old indexes.
        TV.SelectFromFrame(ENGINE.AktLayer, New RectangleF(-5, -5, 50, 20))

        Assert.Equal({A, B}, ENGINE.GetSelectedAggregatsOrderBySelection)
    End Sub

    <Fact>
    Public Sub P11_DragMovesSelectedAddressesAndAnOverlapRollsBack()
        NewProjectWithAssemblies("Pumps", 2)
        Dim F1 As TFixture = PROJECT.Aggregats(0).TempListFixtures(0)
        Dim F2 As TFixture = PROJECT.Aggregats(1).TempListFixtures(0)
        ' One patch grid follows the engine's selection, as in the program: the project's screens go.
        Screens.DisposeScreens()
        ' A fresh patch window is shown and given one DoEvents so that pDraw has its laid-out
        ' width before the cell size is computed.
        Dim DP As New frmDMXPatch
        DP.Show()
        Application.DoEvents()
        Try
            ' There are 32 cells per row across the drawing width less one pixel; for a 641 px
            ' panel, CellW is (641 - 1) / 32 = 20.
            Dim CellW As Single = (DP.pDraw.Width - 1) / 32.0F
            Dim Y As Integer = 5
            Dim Drag = Sub(FromCell As Integer, Cells As Integer)
                           ' X is the middle of cell FromCell, counting cells from 1: cell 3 is at
                           ' 2.5 cells.
                           Dim X As Integer = CInt((FromCell - 0.5) * CellW)
                           Run(DP, "pDraw_MouseDown", DP.pDraw, New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0))
                           ' A first small move of 3 px comes before the move to the target, as
                           ' the mouse passes on its way.
                           Run(DP, "pDraw_MouseMove", DP.pDraw, New MouseEventArgs(MouseButtons.Left, 0, X + 3, Y, 0))
                           ' Cells + 0.4 cells past the middle of the start cell lands inside the
                           ' target cell: moving from cell 3 by 1 puts the pointer at 3.9 cells,
                           ' in cell 4.
                           Run(DP, "pDraw_MouseMove", DP.pDraw, New MouseEventArgs(MouseButtons.Left, 0, CInt(X + (Cells + 0.4) * CellW), Y, 0))
                           Run(DP, "pDraw_MouseUp", DP.pDraw, New MouseEventArgs(MouseButtons.Left, 1, CInt(X + (Cells + 0.4) * CellW), Y, 0))
                       End Sub

            ' The pump at 3 moves one cell to 4 and now covers channels 4 and 5; F1 is untouched.
            Drag(3, 1)
            Assert.Equal(New Integer() {1, 4}, {F1.DMXAddress, F2.DMXAddress})

            ' Moving F1 from 1 to 3 would cover channel 4 of F2, so the drop is rolled back: F1
            ' keeps address 1 and stays patched.
            Drag(1, 2)
            Assert.Equal(New Integer() {1, 4}, {F1.DMXAddress, F2.DMXAddress})
            Assert.True(F1.IsPatched)
        Finally
            ' Closed in Finally so that a failed assert leaves no window open for later tests.
            DP.Close()
        End Try
    End Sub

    <Fact>
    Public Sub P11_ClickOnTheLastColumnHitsTheRowsLastCell()
        NewProjectWithAssemblies("Pumps", 1)
        Dim F As TFixture = PROJECT.Aggregats(0).TempListFixtures(0)
        ' At the start of the second row; the first row's last cell is free.
        F.DMXAddress = 33
        ' Rebuilds the channel list after the address was set directly, so the list matches the
        ' new address.
        ENGINE.CHANNELLIST.RestoreAddressList()
        Screens.DisposeScreens()
        Dim DP As New frmDMXPatch
        DP.Show()
        Application.DoEvents()
        Try
            ' X is the rightmost pixel, Width - 1, where the 32 cells end. The click must fall
            ' into cell 32 of row 1, not wrap into row 2, where F starts at 33.
            Dim X As Integer = DP.pDraw.Width - 1
            Run(DP, "pDraw_MouseDown", DP.pDraw, New MouseEventArgs(MouseButtons.Left, 1, X, 5, 0))
            Run(DP, "pDraw_MouseUp", DP.pDraw, New MouseEventArgs(MouseButtons.Left, 1, X, 5, 0))
            ' F stays unselected, so the click hit the free cell 32 rather than F's first cell.
            Assert.False(F.Selected)
        Finally
            DP.Close()
        End Try
    End Sub

    <Fact>
    Public Sub P11_SwapToTheOtherLineKeepsAFreeAddress()
        NewProjectWithAssemblies("Pumps", 1)
        Dim F As TFixture = PROJECT.Aggregats(0).TempListFixtures(0)
        F.Selected = True
        Dim DP As New frmDMXPatch

        Run(DP, "SwapLine", Nothing, EventArgs.Empty)

        Assert.Equal(1, F.DMXLine)
        Assert.Equal(1, F.DMXAddress)
        Assert.Same(F, ENGINE.CHANNELLIST.Fixture(New DMXAddress(1, 2)))
    End Sub

    <Fact>
    Public Sub Rule_NextFreeAddressSkipsOverlapsAndEndsOnTheLine()
        NewProjectWithAssemblies("Lights", 1)
        Dim F As TFixture = PROJECT.Aggregats(0).TempListFixtures(0)
        F.DMXAddress = 6
        ' The three-channel light now sits on 6 to 8, and the list is rebuilt to match.
        ENGINE.CHANNELLIST.RestoreAddressList()

        Assert.Equal(1, Tools.GetNextFreeAddress(0, 1, 3).DMXChannel)
        ' Channels 4 to 6 would overlap the light at 6, so the search goes past its end at 8 to 9.
        Assert.Equal(9, Tools.GetNextFreeAddress(0, 4, 3).DMXChannel)
        Assert.Equal(6, Tools.GetNextFreeAddress(1, 6, 3).DMXChannel)
        ' Channels 510 to 512 still fit on the 512-channel line.
        Assert.Equal(510, Tools.GetNextFreeAddress(0, 510, 3).DMXChannel)
        ' Channels 511 to 513 would run past channel 512, so the result is marked invalid.
        Assert.False(Tools.GetNextFreeAddress(0, 511, 3).IsValid)
    End Sub

End Class
