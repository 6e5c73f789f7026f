''' <summary>
''' Lets the user build a template assembly of library fixtures and then stamp out a row or grid of
''' copies of it at a given position on a layer. The form switches between the panels pn1 to pn4 by
''' swapping which one fills pnMain. The assembly held in AktAggregat collects library prototypes,
''' either by drag and drop from View1 or with the add button. It can be saved to or loaded from a
''' .wpa file. On start, CreateEmptyAggregats places the empty aggregates, GetArrange orders them,
''' and one of the two Patch methods fills each with cloned fixtures, requests DMX addresses and
''' registers every channel while the engine threads are paused.
''' </summary>
Public Class frmPatchWizzard
    Private ImageList1 As New ImageList
    Private ImageList2 As New ImageList
    ''' <summary>
    ''' Layer that receives every aggregate and fixture created by the patch; set on each ShowDialog
    ''' call.
    ''' </summary>
    Private AktLayerGUID As String
    ''' <summary>
    ''' The template assembly being edited; its TempListFixtures holds the library prototype objects
    ''' themselves, and copies are made only while patching.
    ''' </summary>
    Private AktAggregat As New TWPSAggregat
    ''' <summary>
    ''' Origin passed to ShowDialog, to which the arranged grid offsets are added in
    ''' CreateEmptyAggregats.
    ''' </summary>
    Private memPosX As Single = 0
    Private memPosY As Single = 0

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        AktAggregat.Name = "Unnamed Aggregat"
        ' Each list view uses one image list for all three views, so the image index given to an
        ' item is valid in any view mode.
        View1.StateImageList = ImageList1
        View1.LargeImageList = ImageList1
        View1.SmallImageList = ImageList1
        View2.StateImageList = ImageList2
        View2.LargeImageList = ImageList2
        View2.SmallImageList = ImageList2
        ' Pushes the default name into the text box, because CreateEmptyAggregat later names new
        ' aggregates from that text box.
        ShowValues()
        ' Setting the index raises the arrange-type handler, so the preview picture is shown from
        ' the start.
        cmbArrangeType.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Always opens on the first panel and records where and on which layer the patch will place
    ''' its aggregates.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal Owner As Form, ByVal LayerGUID As String, ByVal cmX As Single, ByVal cmY As Single) As System.Windows.Forms.DialogResult
        pnMain.Controls.Clear()
        pnMain.Controls.Add(pn1)
        pn1.Dock = DockStyle.Fill
        memPosX = cmX
        memPosY = cmY
        AktLayerGUID = LayerGUID
        Return MyBase.ShowDialog(Owner)
    End Function
    Private Sub chkMatrix_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMatrix.CheckedChanged
        pnMatrix.Visible = chkMatrix.Checked
    End Sub

    ''' <summary>
    ''' Index 0 to 7 selects the preview image; GetArrange reads the same index to choose the
    ''' ordering, so both lists must stay in step.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbArrangeType.SelectedIndexChanged
        If cmbArrangeType.SelectedIndex = 0 Then picArrPreview.BackgroundImage = My.Resources.Arrange1
        If cmbArrangeType.SelectedIndex = 1 Then picArrPreview.BackgroundImage = My.Resources.Arrange2
        If cmbArrangeType.SelectedIndex = 2 Then picArrPreview.BackgroundImage = My.Resources.Arrange3
        If cmbArrangeType.SelectedIndex = 3 Then picArrPreview.BackgroundImage = My.Resources.Arrange4
        If cmbArrangeType.SelectedIndex = 4 Then picArrPreview.BackgroundImage = My.Resources.Arrange5
        If cmbArrangeType.SelectedIndex = 5 Then picArrPreview.BackgroundImage = My.Resources.Arrange6
        If cmbArrangeType.SelectedIndex = 6 Then picArrPreview.BackgroundImage = My.Resources.Arrange7
        If cmbArrangeType.SelectedIndex = 7 Then picArrPreview.BackgroundImage = My.Resources.Arrange8
    End Sub
#Region "Button 1 - BRINERIX Library"
#Region "Actual BRINERIX Library - List"
    ''' <summary>
    ''' Nothing shows the group level: every group gets the single folder image at index 0, and the
    ''' Up button is disabled. A group shows its prototype fixtures.
    ''' </summary>
    Private Sub FillLibraryView(ByVal Area As FixtureLibrary.TFixtureTypes)
        If Area Is Nothing Then
            btnUp.Enabled = False
            ImageList1.Images.Clear()
            ImageList1.ImageSize = New System.Drawing.Size(24, 24)
            ImageList1.ColorDepth = ColorDepth.Depth32Bit
            ImageList1.Images.Add(My.Resources.folder)
            View1.Items.Clear()
            For Each grp As FixtureLibrary.TFixtureTypes In FixtureLibrary.LibraryByGroups
                Dim Item As New ListViewItem(grp.GroupName, 0)
                Item.Tag = grp
                View1.Items.Add(Item)
            Next
        Else
            btnUp.Enabled = True
            ImageList1.Images.Clear()
            ImageList1.ImageSize = New System.Drawing.Size(24, 24)
            ImageList1.ColorDepth = ColorDepth.Depth32Bit
            View1.Items.Clear()
            Dim i As Integer = 0
            ' Fixtures without a thumbnail are skipped and add no image, so i counts only added
            ' images and keeps each item's image index matched to its thumbnail.
            For Each fix As FennoZa.TFixture In Area.ProtoTypeFixtures
                If fix.TempThumbImage IsNot Nothing Then
                    ImageList1.Images.Add(fix.TempThumbImage)
                    Dim Item As New ListViewItem(fix.Name, i)
                    Item.Tag = fix
                    View1.Items.Add(Item)
                    i += 1
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Adding is possible only while a fixture item is selected; a group item, a deselection or no
    ''' item disables the button.
    ''' </summary>
    Private Sub View1_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles View1.ItemSelectionChanged
        If e.IsSelected Then
            If Not e.Item Is Nothing Then
                If TypeOf (e.Item.Tag) Is FennoZa.TFixture Then
                    btnAddToAssembly.Enabled = True
                Else
                    btnAddToAssembly.Enabled = False
                End If
            Else
                btnAddToAssembly.Enabled = False
            End If
        Else
            btnAddToAssembly.Enabled = False
        End If
    End Sub
    Private Sub View1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles View1.MouseDoubleClick
        Dim Itm As ListViewItem = View1.GetItemAt(e.X, e.Y)
        If Itm Is Nothing Then Exit Sub
        ' Double-clicking a group descends into it. Double-clicking a fixture does nothing.
        If TypeOf (Itm.Tag) Is FixtureLibrary.TFixtureTypes Then
            Dim Area As FixtureLibrary.TFixtureTypes = CType(Itm.Tag, FixtureLibrary.TFixtureTypes)
            FillLibraryView(Area)
        ElseIf TypeOf (Itm.Tag) Is FennoZa.TFixture Then
        End If
    End Sub
    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        FillLibraryView(Nothing)
    End Sub
    Private Sub ShowValues()
        txtAggregatName.Text = AktAggregat.Name
    End Sub
    Private memX As Integer
    Private memY As Integer
    Private DragFixture As FennoZa.TFixture

    ''' <summary>
    ''' Remembers the press point for the drag threshold in MouseMove and the fixture under the
    ''' cursor as the drag payload.
    ''' </summary>
    Private Sub View1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles View1.MouseDown

        memX = e.X
        memY = e.Y
        Dim Itm As ListViewItem = View1.GetItemAt(e.X, e.Y)
        If Not Itm Is Nothing Then
            If TypeOf Itm.Tag Is FennoZa.TFixture Then
                DragFixture = CType(Itm.Tag, FennoZa.TFixture)
            End If
        End If
    End Sub

    Private Sub View1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles View1.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left And Not DragFixture Is Nothing Then
            Dim xsum As Integer = e.X - memX
            Dim ysum As Integer = e.Y - memY
            ' Straight-line distance from the press point, for example a move of 3 right and 4
            ' down gives 5, which does not start a drag, while 4 and 4 gives about 5.66, which
            ' does.
            Dim Dist As Single = Math.Sqrt((xsum ^ 2) + (ysum ^ 2))
            If Dist > 5 Then
                ' Copy is the only effect offered, so the library item stays in View1 and View2
                ' decides whether to accept it.
                View1.DoDragDrop(DragFixture, DragDropEffects.Copy)
            End If
        End If
    End Sub
    Private Sub btnAddToAssembly_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddToAssembly.Click
        ' Works only with exactly one selected item and only if that item is a fixture, not a
        ' group.
        If Not View1.SelectedItems.Count = 1 Then Exit Sub
        If Not TypeOf View1.SelectedItems(0).Tag Is FennoZa.TFixture Then Exit Sub
        Dim Fix As FennoZa.TFixture = CType(View1.SelectedItems(0).Tag, FennoZa.TFixture)
        ' The prototype reference itself is added; adding the same fixture again puts it in the
        ' list twice.
        AktAggregat.TempListFixtures.Add(Fix)
        ShowAggregatView2()
    End Sub

#End Region
#Region "Actual Assembly - List"
    ''' <summary>
    ''' Setting Effect to Copy here and in DragOver shows the copy cursor; if Effect is not set, the
    ''' drop is refused.
    ''' </summary>
    Private Sub View2_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles View2.DragEnter
        If e.Data.GetDataPresent(GetType(FennoZa.TFixture)) Then
            If (e.AllowedEffect And DragDropEffects.Copy = DragDropEffects.Copy) Then
                Dim Fixture As FennoZa.TFixture = CType(e.Data.GetData(GetType(FennoZa.TFixture)), FennoZa.TFixture)
                If Fixture IsNot Nothing Then
                    e.Effect = DragDropEffects.Copy
                End If
            End If
        End If
    End Sub
    Private Sub View2_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles View2.DragLeave

    End Sub
    Private Sub View2_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles View2.DragOver
        If e.Data.GetDataPresent(GetType(FennoZa.TFixture)) Then
            If (e.AllowedEffect And DragDropEffects.Copy = DragDropEffects.Copy) Then
                Dim Fixture As FennoZa.TFixture = CType(e.Data.GetData(GetType(FennoZa.TFixture)), FennoZa.TFixture)
                If Fixture IsNot Nothing Then
                    e.Effect = DragDropEffects.Copy
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds the dropped prototype to the assembly and rebuilds View2 from the list, so the view
    ''' always mirrors TempListFixtures.
    ''' </summary>
    Private Sub View2_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles View2.DragDrop
        If e.Data.GetDataPresent(GetType(FennoZa.TFixture)) Then
            If (e.AllowedEffect And DragDropEffects.Copy = DragDropEffects.Copy) Then
                Dim Fixture As FennoZa.TFixture = CType(e.Data.GetData(GetType(FennoZa.TFixture)), FennoZa.TFixture)
                If Fixture IsNot Nothing Then
                    AktAggregat.TempListFixtures.Add(Fixture)
                    ShowAggregatView2()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds View2 and its images from the assembly list. Missing thumbnails get a placeholder,
    ''' so every fixture appears and its image index equals its position in the list. Patching is
    ''' enabled only for a non-empty assembly.
    ''' </summary>
    Private Sub ShowAggregatView2()
        View2.Items.Clear()
        ImageList2.Images.Clear()
        ImageList2.ImageSize = New System.Drawing.Size(24, 24)
        ImageList2.ColorDepth = ColorDepth.Depth32Bit
        View2.Items.Clear()
        Dim i As Integer = 0
        For Each fix As FennoZa.TFixture In AktAggregat.TempListFixtures
            Dim GDI_IMage As Image = fix.TempThumbImage
            If GDI_IMage Is Nothing Then GDI_IMage = My.Resources.NoThumbnail
            ImageList2.Images.Add(GDI_IMage)
            Dim Item As New ListViewItem(fix.Name, i)
            Item.Tag = fix
            View2.Items.Add(Item)
            i += 1
        Next
        If AktAggregat.TempListFixtures.Count > 0 Then
            btnStartPatch.Enabled = True
        Else
            btnStartPatch.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Empties the template assembly after confirmation and refreshes the view, which also disables
    ''' the patch button.
    ''' </summary>
    Private Sub btnClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearAll.Click
        If MsgBox("Remove all components from the assembly?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            AktAggregat.TempListFixtures.Clear()
            ShowAggregatView2()
        End If
    End Sub
    Private Sub btnRemoveFixture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveFixture.Click
        If MsgBox("Remove all selected components from the assembly?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            ' Each selected item's Tag is the fixture object placed there by ShowAggregatView2, so
            ' the matching entry is removed from the assembly before the view is rebuilt once.
            For Each Item As ListViewItem In View2.SelectedItems
                Dim Fix As FennoZa.TFixture = CType(Item.Tag, FennoZa.TFixture)
                AktAggregat.TempListFixtures.Remove(Fix)
            Next
            ShowAggregatView2()
        End If
    End Sub
    ''' <summary>
    ''' The patch runs before the dialog closes with OK, so the caller sees the new aggregates
    ''' already in PROJECT.Aggregats.
    ''' </summary>
    Private Sub btnStartPatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartPatch.Click
        StartPatch()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' The sensor thread and the engine main thread are paused around the patch and resumed
    ''' afterwards. If neither radio button is checked, nothing is created.
    ''' </summary>
    Private Sub StartPatch()
        Screens.Screen_ShowLib.PauseSensorThread = True
        ENGINE.MainThread_Pause(True)
        If rbSortByType.Checked Then PatchByFixtureType()
        If rbSortByAgg.Checked Then PatchByAggregat()
        ENGINE.MainThread_Pause(False)
        Screens.Screen_ShowLib.PauseSensorThread = False
    End Sub
    ''' <summary>
    ''' Loops fixture-major: every aggregate gets the first template fixture before any gets the
    ''' second, so addresses are requested type by type. For example, templates A and B in three
    ''' aggregates are requested as A1 A2 A3 B1 B2 B3.
    ''' </summary>
    Private Sub PatchByFixtureType()

        Dim Empty_Aggregats As List(Of TWPSAggregat) = CreateEmptyAggregats()
        Dim Anz As Integer = nudNumAggHor.Value * nudNumAggVert.Value
        Dim Fixture_Pool As New List(Of FennoZa.TFixture)
        For Each fix As FennoZa.TFixture In AktAggregat.TempListFixtures
            For Each EmptyAgg As TWPSAggregat In Empty_Aggregats
                ' Each copy gets fresh GUIDs and the aggregate's top-left position, so copies do
                ' not share identity with the prototype or with each other.
                Dim NewFix As FennoZa.TFixture = CType(fix.Clone, FennoZa.TFixture)
                NewFix.GUID = Guid.NewGuid.ToString
                NewFix.FixGUID = Guid.NewGuid.ToString
                NewFix.X = EmptyAgg.Left
                NewFix.Z = EmptyAgg.Top
                NewFix.LayerGUID = AktLayerGUID
                EmptyAgg.TempListFixtures.Add(NewFix)
                EmptyAgg.FixtureGUIDs.Add(NewFix.FixGUID)
                Fixture_Pool.Add(NewFix)
                '
                '--!--!--!-- DMX-Patching !--!--!--!--!--!-
                '
                If NewFix.Parameters.Count > 0 Then
                    Dim NextAddr As FennoZa.DMXAddress = Tools.GetNextFreeAddress(nudUniverse.Value - 1, nudChannel.Value, NewFix.GetRange)
                    ' If no valid address is found, this copy stays in its aggregate unpatched and
                    ' the loop moves on to the next aggregate.
                    If Not NextAddr.IsValid Then Continue For
                    NewFix.DMXLine = NextAddr.DMXLine
                    NewFix.DMXAddress = NextAddr.DMXChannel
                    PatchChannels(NewFix)
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Identical to PatchByFixtureType except for the loop order: each aggregate is filled
    ''' completely before the next. Templates A and B in three aggregates are requested as A1 B1 A2
    ''' B2 A3 B3.
    ''' </summary>
    Private Sub PatchByAggregat()
        Dim Empty_Aggregats As List(Of TWPSAggregat) = CreateEmptyAggregats()
        Dim Anz As Integer = nudNumAggHor.Value * nudNumAggVert.Value
        Dim Fixture_Pool As New List(Of FennoZa.TFixture)
        For Each EmptyAgg As TWPSAggregat In Empty_Aggregats
            For Each fix As FennoZa.TFixture In AktAggregat.TempListFixtures
                Dim NewFix As FennoZa.TFixture = CType(fix.Clone, FennoZa.TFixture)
                NewFix.GUID = Guid.NewGuid.ToString
                NewFix.FixGUID = Guid.NewGuid.ToString
                NewFix.X = EmptyAgg.Left
                NewFix.Z = EmptyAgg.Top
                NewFix.LayerGUID = AktLayerGUID
                EmptyAgg.TempListFixtures.Add(NewFix)
                EmptyAgg.FixtureGUIDs.Add(NewFix.FixGUID)
                Fixture_Pool.Add(NewFix)
                '
                '--!--!--!-- DMX-Patching !--!--!--!--!--!-
                '
                If NewFix.Parameters.Count > 0 Then
                    Dim NextAddr As FennoZa.DMXAddress = Tools.GetNextFreeAddress(nudUniverse.Value - 1, nudChannel.Value, NewFix.GetRange)
                    If Not NextAddr.IsValid Then Continue For
                    NewFix.DMXLine = NextAddr.DMXLine
                    NewFix.DMXAddress = NextAddr.DMXChannel
                    PatchChannels(NewFix)
                End If
            Next

        Next

    End Sub
    ''' <summary>
    ''' Builds the aggregates row by row, columns inner. When the matrix box is off, only one row is
    ''' built. For example, 3 by 2 with the matrix on gives 6 aggregates numbered 1 to 6, and with
    ''' it off gives 3. Each one is added to PROJECT.Aggregats immediately and marked selected with
    ''' its running number.
    ''' </summary>
    Private Function CreateEmptyAggregats() As List(Of TWPSAggregat)
        Dim AnzHor As Integer = nudNumAggHor.Value
        Dim AnzVer As Integer = nudNumAggVert.Value
        If chkMatrix.Checked = False Then AnzVer = 1
        Dim Ret As New List(Of TWPSAggregat)
        Dim ind As Integer = 1
        For i As Integer = 0 To AnzVer - 1
            For t As Integer = 0 To AnzHor - 1
                Dim retX As Integer
                Dim retY As Integer
                ' Maps the loop cell to its arranged grid cell, which is then scaled by 40 per
                ' cell from the dialog origin. For example, retX 3 with memPosX 100 gives X 220.
                GetArrange(t, i, retX, retY)
                Dim X As Single = (retX * 40) + memPosX
                Dim Y As Single = (retY * 40) + memPosY
                Dim Obj As TWPSAggregat = CreateEmptyAggregat(X, Y)
                Obj.AggIndex = ind
                Obj.LayerGUID = AktLayerGUID
                ' The display flags come from the visibility check boxes and are copied onto every
                ' aggregate in this run.
                Obj.ShowLightColor = chkVisRGB.Checked
                Obj.ShowPumpOnOff = chkVisPumpOnOff.Checked
                Obj.ShowPumpSpeed = chkVisPumpSpeed.Checked
                Obj.ShowValve = chkVisibleValve.Checked
                Obj.ShowPanTilt = chkVisiblePanTilt.Checked
                Obj.Selected = True
                Obj.SelectedIndex = ind
                Ret.Add(Obj)
                PROJECT.Aggregats.Add(Obj)
                ind += 1
            Next
        Next
        Return Ret

    End Function
    ''' <summary>
    ''' Each new aggregate is 30 by 30, which leaves a gap of 10 on the 40-unit grid pitch and takes
    ''' its name from the text box.
    ''' </summary>
    Private Function CreateEmptyAggregat(ByVal posX As Single, ByVal posY As Single)
        Dim Ret As New TWPSAggregat
        Ret.Name = txtAggregatName.Text
        Ret.Left = posX
        Ret.Top = posY
        Ret.Width = 30
        Ret.Height = 30
        Return Ret

    End Function
    ''' <summary>
    ''' Gives every function of every parameter a new UID from the engine channel list and registers
    ''' it with its fixture and parameter. This runs after cloning so that copies do not keep the
    ''' prototype's UIDs.
    ''' </summary>
    Private Sub PatchChannels(ByVal F As FennoZa.TFixture)
        For Each P As FennoZa.TParameter In F.Parameters
            For Each call_Channel As FennoZa.TFunction In P.Functions
                Dim NewUID As Integer = ENGINE.CHANNELLIST.CreateUID
                call_Channel.UID = NewUID
                ENGINE.CHANNELLIST.SetInfo(NewUID, F, P, call_Channel)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Hor and Ver are the highest column and row indices read from the spin boxes; Ver is read
    ''' even when only one row is built. Cases 1 to 3 mirror horizontally, vertically or both. Cases
    ''' 4 to 7 swap the axes and then mirror. For example, with 4 columns (Hor 3), cell x 0 becomes
    ''' retX 3 in case 1.
    ''' </summary>
    Private Sub GetArrange(ByVal x As Integer, ByVal y As Integer, ByRef retX As Integer, ByRef retY As Integer)
        Dim Hor As Integer = nudNumAggHor.Value - 1
        Dim Ver As Integer = nudNumAggVert.Value - 1
        Dim ay As Integer = y
        Dim ax As Integer = x
        Select Case cmbArrangeType.SelectedIndex
            ' No selection falls back to the unchanged order of case 0.
            Case -1
                retX = x
                retY = y
            Case 0
                retX = x
                retY = y
            Case 1
                retX = Hor - x
                retY = y
            Case 2
                retX = x
                retY = Ver - y
            Case 3
                retX = Hor - x
                retY = Ver - y
            ' Swap of axes: column x becomes row and row y becomes column.
            Case 4
                retX = ay
                retY = ax
            Case 5
                retX = Ver - ay
                retY = ax
            Case 6
                retX = ay
                retY = Hor - ax
            Case 7
                retX = Ver - ay
                retY = Hor - ax
        End Select
    End Sub
    Private Sub btnOpenAggregat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub
    ''' <summary>
    ''' Reached from Button6_Click. The Aggregats folder under the library path is created if
    ''' needed, and a failure is reported and ends the save.
    ''' </summary>
    Private Sub btnSaveAggregat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim NewDir As New IO.DirectoryInfo(IO.Path.Combine(My.Settings.LibPath, "Aggregats"))
        Try
            If Not NewDir.Exists Then NewDir.Create()
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
        Dim SFD As New SaveFileDialog
        SFD.Filter = "WEPS Components *.wpa|*.wpa"
        SFD.FileName = AktAggregat.Name
        SFD.InitialDirectory = NewDir.FullName
        If SFD.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub
        Dim FI As New IO.FileInfo(SFD.FileName)
        ' Any existing file is deleted first, so the export always writes a new file.
        If FI.Exists Then FI.Delete()
        Datei.ExportAggregat(AktAggregat, FI)
    End Sub

    ''' <summary>
    ''' Returns False when the folder cannot be created or the dialog is cancelled. If the chosen
    ''' file no longer exists, the current assembly is kept, but the views are still refreshed and
    ''' True is returned.
    ''' </summary>
    Private Function OpenComponente() As Boolean
        Dim NewDir As New IO.DirectoryInfo(IO.Path.Combine(My.Settings.LibPath, "Aggregats"))
        Try
            If Not NewDir.Exists Then NewDir.Create()
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
        Dim OFD As New OpenFileDialog
        OFD.Filter = "WEPS Components *.wpa|*.wpa"
        OFD.InitialDirectory = NewDir.FullName
        If OFD.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Return False
        Dim FI As New IO.FileInfo(OFD.FileName)
        If FI.Exists Then
            AktAggregat = Nothing
            ' Replaces the template entirely with the imported assembly, so later edits and
            ' patches work on the loaded contents.
            AktAggregat = Datei.ImportAggregat(FI)
        End If
        ShowAggregatView2()
        ShowValues()
        Return True
    End Function
    ''' <summary>
    ''' After a load, Cancel leaves the current panel, Yes opens the editing panel at the library's
    ''' group level, and any other answer goes to pn3.
    ''' </summary>
    Private Sub OpenComponente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If OpenComponente() Then
            Dim dr As DialogResult = MsgBox("Do you want to edit the assembly?", MsgBoxStyle.Question + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.OkCancel)
            If dr = Windows.Forms.DialogResult.Cancel Then Exit Sub
            If dr = Windows.Forms.DialogResult.Yes Then
                pnMain.Controls.Clear()
                pnMain.Controls.Add(pn2)
                pn2.Dock = DockStyle.Fill
                FillLibraryView(Nothing)
            Else
                pnMain.Controls.Clear()
                pnMain.Controls.Add(pn3)
                pn3.Dock = DockStyle.Fill
            End If
        End If
    End Sub
#End Region
#End Region
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' An empty answer, which is also what a cancelled input box returns, aborts before
        ' anything changes.
        Dim Name As String = InputBox("Insert a new assembly name", True, "", "")
        If Name = "" Then Exit Sub
        AktAggregat.Name = Name
        txtAggregatName.Text = Name
        pnMain.Controls.Clear()
        pnMain.Controls.Add(pn2)
        pn2.Dock = DockStyle.Fill
        FillLibraryView(Nothing)
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Takes any name edited in the text box into the assembly before the optional save, so the
        ' file gets that name.
        AktAggregat.Name = txtAggregatName.Text
        Dim dr As DialogResult = MsgBox("Do you want to save the assembly?", MsgBoxStyle.Question + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.OkCancel)
        ' Cancel stays on the editor, Yes saves first, and any other answer moves on to pn3
        ' without saving.
        If dr = Windows.Forms.DialogResult.Cancel Then Exit Sub
        If dr = Windows.Forms.DialogResult.Yes Then
            btnSaveAggregat_Click(Nothing, Nothing)
        End If
        pnMain.Controls.Clear()
        pnMain.Controls.Add(pn3)
        pn3.Dock = DockStyle.Fill
    End Sub

    ''' <summary>
    ''' Panel navigation only; the assembly and its list are not touched.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        pnMain.Controls.Clear()
        pnMain.Controls.Add(pn4)
        pn4.Dock = DockStyle.Fill
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub View2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles View2.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Returns to the start panel; the assembly built so far stays in AktAggregat.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        pnMain.Controls.Clear()
        pnMain.Controls.Add(pn1)
        pn1.Dock = DockStyle.Fill
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        pnMain.Controls.Clear()
        pnMain.Controls.Add(pn3)
        pn3.Dock = DockStyle.Fill
    End Sub

    ''' <summary>
    ''' Reopens the editor panel without rebuilding View1, so it shows whatever group level was last
    ''' displayed.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        pnMain.Controls.Clear()
        pnMain.Controls.Add(pn2)
        pn2.Dock = DockStyle.Fill
    End Sub
End Class
