' Main window of the program: it opens or creates a project at start, keeps the project menus and
' toolbar buttons enabled only while a project is loaded, and routes menu and toolbar clicks to
' screens, dialogs and project commands. A timer polls the network on each tick to fill the device
' combo box, pick the current node and refresh the time planner and playtime display. The live
' panel tab shows the current page's buttons and pictures from PROJECT.LivePanelControls. In edit
' mode the mouse handlers select, move and resize those objects through FindObject and
' MoveLivepanelObjects, sharing the last pointer position, the found object and its hit zone in
' form fields. Outside edit mode, button presses become network commands through ExecuteCommand,
' and the RDM menu items pause the engine and sensor threads while they push or pull DMX
' addresses.
Imports System.IO
Imports FennoZa

Public Class frmMain
    ''' <summary>
    ''' Created in the constructor rather than by the designer; ShowWECSType refills its items and
    ''' overwrites its text on every timer tick.
    ''' </summary>
    Public wecsCB As ComboBox
    ''' <summary>
    ''' True while the edit check box is ticked; LivePanelCreate disables every panel object then,
    ''' and the mouse and paint handlers only act on objects in this mode.
    ''' </summary>
    Private EditMode As Boolean = False
    ''' <summary>
    ''' Page shown on the live panel; every lookup, move, delete and frame drawing only considers
    ''' objects whose OnPageID equals it.
    ''' </summary>
    Private AktLivePanelPage As Integer = 0
    ''' <summary>
    ''' Last pointer position on the live panel in client coordinates, set on mouse down, on
    ''' right-click mouse up and during drags; new objects are placed here and drag deltas are
    ''' measured from it.
    ''' </summary>
    Private lpx As Single
    Private lpy As Single

    ''' <summary>
    ''' Object hit by the last left press or right click in edit mode; a drag only moves anything
    ''' while it is set, and the properties dialog edits it.
    ''' </summary>
    Private FoundLPO As TLivePanelBaseControl
    ''' <summary>
    ''' Hit zone returned by FindObject for FoundLPO: 0 inside, 1 to 8 the corners and edges
    ''' clockwise from the top left.
    ''' </summary>
    Private FoundEck As Integer
    ''' <summary>
    ''' One dialog instance created with the form; every DMX programming menu click shows this same
    ''' instance again.
    ''' </summary>
    Private dlgBrinerixProgger As New frmBrinerixProgger

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()


        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        wecsCB = New ComboBox()
        wecsCB.Name = "wecsCB"
        wecsCB.Text = "---"
        Me.Controls.Add(wecsCB)

        ' Placed beside the hidden type label it replaces; the bottom-left anchor keeps it at the
        ' lower edge when the form resizes.
        wecsCB.Left = lblWECSType.Left + 30
        wecsCB.Top = 736
        wecsCB.Width = 400
        wecsCB.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
        wecsCB.FlatStyle = FlatStyle.Flat

        lblWECSType.Visible = False
        picFoundWECS.Width = 60

        ' Any German Culture
        My.Application.ChangeCulture("de-DE")


        ' Splash View
        Dim frm As New frmSplash
        ' The splash is shown modeless and refreshed by hand because the constructor keeps the UI
        ' thread busy until it closes the splash further down.
        frm.Show(Me)
        frm.Refresh()

        ' The AfterLoadProject handler is attached after InitAfterStart, so each later project
        ' load rebuilds the live panel button links.
        InitAfterStart(Me)
        AddHandler ENGINE.AfterLoadProject, AddressOf EVENT_AfterLoadProject

        Me.Text = "WEPS for WECS II 512/1024 Brinerix GmbH V1.1 Build 20171130-2"
        Me.Visible = True
        Me.Refresh()

        AllowTransparency = False

        ' Menus stay disabled until a project opens successfully below.
        Menue_Enabled = False

        ' wait for splash
        System.Threading.Thread.Sleep(1500)

        ' The preceding sleep blocks the UI thread for 1.5 s so the splash stays visible; it is
        ' then closed and released.
        frm.Close()
        frm = Nothing

        ' Polling starts here: each tick refreshes the device combo box and the time planner
        ' status.
        Timer1.Enabled = True

        ' for flowing controls
        MyBase.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint, True)
        Me.UpdateStyles()

        ' Only when Project_OpenAndNew succeeds are the panel objects built and their button
        ' events hooked; otherwise the menus stay off.
        If Common.Project_OpenAndNew() Then
            Menue_Enabled = True
            LivePanelCreate()
            ReorgAllLivePanelEvents()
        Else
            Menue_Enabled = False
        End If
        ShowProjectName()
    End Sub

    ''' <summary>
    ''' Asks once whether to save: Yes saves and then shuts down, No shuts down without saving,
    ''' Cancel keeps the form open. With no project loaded the form closes without any DMX reset or
    ''' engine disposal.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If PROJECT Is Nothing Then Exit Sub

        Dim res As DialogResult = MsgBox("Save all changed Projectdata?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question)
        If res = Windows.Forms.DialogResult.Yes Then
            StoreChangesToolStripMenuItem_Click(Nothing, Nothing)
        End If

        If res = Windows.Forms.DialogResult.Cancel Then
            e.Cancel = True
        Else
            ' DMX output is reset first, while the engine still exists, and only then is the
            ' engine disposed.
            ENGINE.FADEMATH.FullDMXReset()
            ENGINE.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Turns the project-dependent menus and toolbar buttons on or off together; New Project is
    ''' always enabled so a project can still be created or opened from the disabled state.
    ''' </summary>
    Private WriteOnly Property Menue_Enabled() As Boolean
        Set(ByVal value As Boolean)
            Me.NewProjectToolStripMenuItem.Enabled = True
            Me.StoreChangesToolStripMenuItem.Enabled = value
            Me.PatchingToolStripMenuItem.Enabled = value
            Me.ShowToolStripMenuItem.Enabled = value
            Me.WECSToolStripMenuItem.Enabled = value

            Me.ToolStripButton2.Enabled = value
            Me.ToolStripButton3.Enabled = value
            Me.ToolStripButton5.Enabled = value
            Me.ToolStripButton7.Enabled = value
            Me.ToolStripButton9.Enabled = value
            Me.ToolStripButton10.Enabled = value
            Me.ToolStripButton11.Enabled = value
            Me.ToolStripButton12.Enabled = value

            Me.ToolStripButton13.Enabled = value
            Me.ToolStripButton14.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Clears the selection, opens the patch wizard for the active layer, then raises AfterSelect
    ''' so the other views pick up the result.
    ''' </summary>
    Private Sub PatchingToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles PatchingToolStripMenuItem1.Click
        ENGINE.DeSelectAll(Me)
        Dim frm As New frmPatchWizzard
        frm.ShowDialog(Me, ENGINE.AktLayer.GUID, 0, 0)
        ENGINE.Raise_AfterSelect(Me)
    End Sub

    ''' <summary>
    ''' Both calls read the network state, keeping the combo box and planner display in step with
    ''' the devices found.
    ''' </summary>
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        ShowWECSType()

        CheckTimePlanerEnabled()
    End Sub

    ''' <summary>
    ''' Each screen item shows its screen in a fixed area, checks itself and unchecks the other
    ''' items for that area: bottom right holds the patch grid or the sequencer, top left the
    ''' schematic view or one of the planners.
    ''' </summary>
    Private Sub DMXPatchgridToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DMXPatchgridToolStripMenuItem.Click
        ShowScreen(GetArea(ScreenAreas.BottomRight), GetScreen(ScreenTypes.DMXPatch))
        DMXPatchgridToolStripMenuItem.Checked = True
        SequencerToolStripMenuItem.Checked = False
    End Sub

    Private Sub SequencerToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SequencerToolStripMenuItem.Click
        ShowScreen(GetArea(ScreenAreas.BottomRight), GetScreen(ScreenTypes.Sequencer))
        DMXPatchgridToolStripMenuItem.Checked = False
        SequencerToolStripMenuItem.Checked = True
    End Sub

    Private Sub ChematicViewToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ChematicViewToolStripMenuItem.Click
        ShowScreen(GetArea(ScreenAreas.TopLeft), GetScreen(ScreenTypes.TopView))
        ChematicViewToolStripMenuItem.Checked = True
        DayplanerToolStripMenuItem.Checked = False
        WeekplanerToolStripMenuItem.Checked = False
        YearplanerToolStripMenuItem.Checked = False
    End Sub

    Private Sub DayplanerToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DayplanerToolStripMenuItem.Click
        ShowScreen(GetArea(ScreenAreas.TopLeft), GetScreen(ScreenTypes.Dayplaner))
        ChematicViewToolStripMenuItem.Checked = False
        DayplanerToolStripMenuItem.Checked = True
        WeekplanerToolStripMenuItem.Checked = False
        YearplanerToolStripMenuItem.Checked = False
    End Sub

    Private Sub WeekplanerToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles WeekplanerToolStripMenuItem.Click
        ShowScreen(GetArea(ScreenAreas.TopLeft), GetScreen(ScreenTypes.Weekplaner))
        ChematicViewToolStripMenuItem.Checked = False
        DayplanerToolStripMenuItem.Checked = False
        WeekplanerToolStripMenuItem.Checked = True
        YearplanerToolStripMenuItem.Checked = False
    End Sub

    Private Sub YearplanerToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles YearplanerToolStripMenuItem.Click
        ShowScreen(GetArea(ScreenAreas.TopLeft), GetScreen(ScreenTypes.Yearplaner))
        ChematicViewToolStripMenuItem.Checked = False
        DayplanerToolStripMenuItem.Checked = False
        WeekplanerToolStripMenuItem.Checked = False
        YearplanerToolStripMenuItem.Checked = True
    End Sub

    ''' <summary>
    ''' Raised by ENGINE after a project load so button events are hooked on the newly loaded panel
    ''' objects.
    ''' </summary>
    Private Sub EVENT_AfterLoadProject(ByVal sender As Object)
        ReorgAllLivePanelEvents()
    End Sub

    ''' <summary>
    ''' Returns True when the caller may go on: there is no project, or the user answered Yes (after
    ''' saving) or No; Cancel returns False.
    ''' </summary>
    Private Function AskSaveCurrentPrject() As Boolean
        If PROJECT Is Nothing Then Return True
        Dim res As MsgBoxResult = MsgBox("Save current Project?", MsgBoxStyle.YesNoCancel)
        If res = MsgBoxResult.Yes Then
            StoreChangesToolStripMenuItem_Click(Nothing, Nothing)
            Return True
        End If
        If res = MsgBoxResult.No Then Return True
        Return False
    End Function

    ''' <summary>
    ''' After the open dialog returns OK, the menus are enabled and the device display, panel events
    ''' and panel objects are rebuilt for the new project. On any other result the menus are only
    ''' turned off when no project is loaded.
    ''' </summary>
    Private Sub NewProjectToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles NewProjectToolStripMenuItem.Click
        If AskSaveCurrentPrject() = False Then Exit Sub

        Dim frm As New frmOpenDialog
        If frm.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then
            If PROJECT Is Nothing Then Menue_Enabled = False
            Exit Sub
        End If

        Menue_Enabled = True
        ' Blocks the UI thread for 250 ms before ShowWECSType reads the network node list.
        System.Threading.Thread.Sleep(250)
        ShowWECSType()
        ReorgAllLivePanelEvents()
        LivePanelCreate()
        ShowProjectName()

        ResetMenues()
    End Sub

    ''' <summary>
    ''' Puts the menu checks back to the pairing used after opening a project: schematic view top
    ''' left and sequencer bottom right.
    ''' </summary>
    Private Sub ResetMenues()
        ChematicViewToolStripMenuItem.Checked = True
        DayplanerToolStripMenuItem.Checked = False
        WeekplanerToolStripMenuItem.Checked = False
        YearplanerToolStripMenuItem.Checked = False
        SequencerToolStripMenuItem.Checked = True
        DMXPatchgridToolStripMenuItem.Checked = False
    End Sub


    ''' <summary>
    ''' The project name label only updates when Project_Save reports success; FormClosing and
    ''' AskSaveCurrentPrject call this handler directly.
    ''' </summary>
    Private Sub StoreChangesToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles StoreChangesToolStripMenuItem.Click
        If Common.Project_Save() = False Then Exit Sub
        ShowProjectName()
    End Sub

    Private Sub SaveAsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SaveAsToolStripMenuItem.Click
        If Common.Project_SaveAs() = False Then Exit Sub
        ShowProjectName()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows the last part of AktProjectPath; when either value is missing the label keeps its
    ''' previous text.
    ''' </summary>
    Private Sub ShowProjectName()
        If PROJECT IsNot Nothing And AktProjectPath IsNot Nothing Then
            lblProjectName.Text = "Project : " & AktProjectPath.Name
        End If
    End Sub

    ''' <summary>
    ''' Clears the RDM device links of every fixture in every aggregate, empties the project's RDM
    ''' device list, then asks every view to redraw.
    ''' </summary>
    Private Sub DeleteAllRDMDevicesToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DeleteAllRDMDevicesToolStripMenuItem.Click
        If MsgBox("Delete all RDM-Devices and all connections?", vbQuestion Or vbYesNo) <> MsgBoxResult.Yes Then Exit Sub

        For Each Agr In PROJECT.Aggregats
            For Each fixt In Agr.TempListFixtures
                fixt.RDM_Devices.Clear()
            Next
        Next
        PROJECT.RDMDevices.Clear()

        ENGINE.Raise_RefreshAllViews(Me)
    End Sub

    ''' <summary>
    ''' Unlike the delete item, the devices stay in the project. The fixture links are cleared on
    ''' one side and each device's fixture GUID is blanked on the other, so neither side refers to
    ''' the other afterwards.
    ''' </summary>
    Private Sub RemoveAllRDMDeviceConnectionsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles RemoveAllRDMDeviceConnectionsToolStripMenuItem.Click
        If MsgBox("Remove all RDM <-> Fixture connections?", vbQuestion Or vbYesNo) <> MsgBoxResult.Yes Then Exit Sub

        For Each Agr In PROJECT.Aggregats
            For Each fixt In Agr.TempListFixtures
                fixt.RDM_Devices.Clear()
            Next
        Next
        For Each rdm In PROJECT.RDMDevices
            rdm.ConnectedFixtureGUID = ""
        Next

        ENGINE.Raise_RefreshAllViews(Me)
    End Sub

    ''' <summary>
    ''' Sends the patched addresses of every fixture that has RDM devices to those devices, then
    ''' queries each device again with a short discovery message while a progress dialog runs.
    ''' </summary>
    Private Sub WriteDMXAddressesOnFieldToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles WriteDMXAddressesOnFieldToolStripMenuItem.Click

        If MsgBox("Write all DMX-Addresses in RDM-Fixtures?", vbQuestion Or vbYesNo) <> MsgBoxResult.Yes Then Exit Sub

        ' Only fixtures with at least one RDM device are collected; an empty list skips the verify
        ' loop, which therefore never divides by its count.
        Dim list As New List(Of TFixture)
        For Each Agr In PROJECT.Aggregats
            For Each fixt In Agr.TempListFixtures
                If fixt.RDM_Devices.Count > 0 Then
                    list.Add(fixt)
                End If
            Next
        Next


        ' Main-Threads & SensorThread pausieren
        Screen_ShowLib.PauseSensorThread = True
        ' The sensor flag and the engine main thread are paused before any network traffic. They
        ' are resumed in reverse order at the end, after RestoreAddressList.
        ENGINE.MainThread_Pause(True)

        Cursor.Current = Cursors.WaitCursor

        ENGINE.Network.WecsRDM.WriteDMXAddress(list)

        Dim wait As New frmWaitDialog
        wait.Show(MainForm)
        wait.Refresh()

        For Each lampe In list
            ' Progress in percent from the fixture's position in the list: with 4 fixtures, the
            ' third (index 2) gives 100 / 4 * 2 = 50.
            Dim info As Single = 100.0F / list.Count * list.IndexOf(lampe)
            wait.ShowInfo("Verify DMX-Addresses in field", info)

            For Each dev In lampe.RDM_Devices
                Dim send As New List(Of Byte)
                ' The payload is the device UID bytes followed by its sub-device bytes, sent as a
                ' DiscShortMessage to the available WECS address; the 30 ms sleep spaces the
                ' messages apart.
                send.AddRange(dev.GetUIDBytes)
                send.AddRange(dev.GetSubIDBytes)
                ENGINE.Network.Connection.SendMessage(ENGINE.Network.MyLocalIP, ENGINE.Network.AvaiableWECS_IP, TDradatoNetworkConnection.PaketTypeDefines.DiscShortMessage, send, True)
                System.Threading.Thread.Sleep(30)
            Next
        Next
        ' A final 1 s wait runs before the dialog closes and the address list is restored.
        System.Threading.Thread.Sleep(1000)
        wait.Close()
        wait = Nothing

        ENGINE.CHANNELLIST.RestoreAddressList()
        ' Main-Threads & SensorThread RESUMEN
        ENGINE.MainThread_Pause(False)
        Screen_ShowLib.PauseSensorThread = False

        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Copies into the patch the DMX start address reported by each fixture's first RDM device;
    ''' other devices on the same fixture are ignored.
    ''' </summary>
    Private Sub WriteDMXAddressesFromFieldToPatchToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles WriteDMXAddressesFromFieldToPatchToolStripMenuItem.Click
        If MsgBox("Write all RDM-DMX-Addresses from Field to Patch?", vbQuestion Or vbYesNo) <> MsgBoxResult.Yes Then Exit Sub

        Cursor.Current = Cursors.WaitCursor

        ' Main-Threads pausieren
        Screen_ShowLib.PauseSensorThread = True

        Dim list As New List(Of TFixture)
        For Each Agr In PROJECT.Aggregats
            For Each fixt In Agr.TempListFixtures
                If fixt.RDM_Devices.Count > 0 Then
                    list.Add(fixt)
                End If
            Next
        Next

        ' The main thread is paused only around the address writes and RestoreAddressList; the
        ' sensor flag is set earlier, before the list is built.
        ENGINE.MainThread_Pause(True)

        For Each lampe In list
            If lampe.RDM_Devices.Count > 0 Then
                lampe.DMXAddress = lampe.RDM_Devices(0).DeviceInformations.DMXStartAddress
            End If
        Next

        ENGINE.CHANNELLIST.RestoreAddressList()
        ENGINE.MainThread_Pause(False)
        ENGINE.Raise_RefreshAllViews(Me)

        Screen_ShowLib.PauseSensorThread = False
        Cursor.Current = Cursors.Default

    End Sub


    ''' <summary>
    ''' Called from each timer tick and after opening a project. It rebuilds the list of nodes of
    ''' the four WECS types, maps the combo choice to a node index, keeps the current index in range
    ''' and shows the connection state.
    ''' </summary>
    Private Sub ShowWECSType()
        ' Auswahl Wecs ComboBox
        If ENGINE Is Nothing Then Exit Sub
        Static LastWecsIndex As Integer = 0
        If LastWecsIndex <> wecsCB.SelectedIndex Then
            LastWecsIndex = wecsCB.SelectedIndex
        End If


        Dim wecsList As New List(Of String)
        Dim wecsNodeIndex As New List(Of Integer)
        ' Every node is counted, matching or not, so nodeIndex is the position in
        ' AllFoundWECS_Nodes. Example: nodes [WECS512, other type, WECS1024] give two combo
        ' entries with wecsNodeIndex = [0, 2].
        Dim nodeIndex As Integer = -1
        Dim WecsText As String = ""
        For Each wecs In ENGINE.Network.AllFoundWECS_Nodes
            nodeIndex += 1
            If wecs.Type = TNetwork.WECSTYPES.WECS1024 Or wecs.Type = TNetwork.WECSTYPES.WECS512 Or wecs.Type = TNetwork.WECSTYPES.WECS1024_Rentelin Or wecs.Type = TNetwork.WECSTYPES.WECS512_Rentelin Then
                WecsText = ""
                ' Only the two plain types get a name prefix; the other two accepted types keep an
                ' empty WecsText, so their entry starts with " @ ".
                If wecs.Type = TNetwork.WECSTYPES.WECS1024 Then WecsText = "WECS II 1024"
                If wecs.Type = TNetwork.WECSTYPES.WECS512 Then WecsText = "WECS II 512"
                WecsText = WecsText & " @ " & wecs.IPAddress & " [" & wecs.GeräteName & "]"
                wecsList.Add(WecsText)
                wecsNodeIndex.Add(nodeIndex)
            End If
        Next
        ' Items are rebuilt only when the number of entries changes, which keeps the user's
        ' selection across ticks. An entry whose address or name changes while the count stays the
        ' same keeps its old text.
        If wecsList.Count <> wecsCB.Items.Count Then
            wecsCB.Items.Clear()
            For Each zeile In wecsList
                wecsCB.Items.Add(zeile)
            Next
        End If
        ' The combo index is mapped to the node's position in AllFoundWECS_Nodes before it goes to
        ' SetWecsIndex, so nodes of other types are skipped.
        If wecsCB.SelectedIndex >= 0 AndAlso wecsCB.SelectedIndex < wecsNodeIndex.Count AndAlso wecsNodeIndex(wecsCB.SelectedIndex) <> ENGINE.Network.CurrentWecsIndex Then ENGINE.Network.SetWecsIndex(wecsNodeIndex(wecsCB.SelectedIndex))


        Dim wecs1024 As TWECS = Nothing
        If ENGINE.Network.AllFoundWECS_Nodes.Count > 0 Then

            ' CurrentWecsIndex falls back to 0 when the node list has shrunk below it, so the
            ' indexing on the next line stays in range.
            If ENGINE.Network.CurrentWecsIndex >= ENGINE.Network.AllFoundWECS_Nodes.Count Then ENGINE.Network.SetWecsIndex(0)
            ' The current node may be of any type; any found node counts as an active connection,
            ' and its name and address overwrite the combo text on every tick.
            Dim wecs = ENGINE.Network.AllFoundWECS_Nodes(ENGINE.Network.CurrentWecsIndex)
            wecs1024 = wecs
        End If

        If wecs1024 IsNot Nothing Then
            wecsCB.Text = wecs1024.GeräteName & " @ " & wecs1024.IPAddress
            picFoundWECS.BackgroundImage = My.Resources.ob2
            ENGINE.ConnectionToWECS_Active = True
        Else
            wecsCB.Text = "No WECS II found."
            picFoundWECS.BackgroundImage = My.Resources.ob1
            ENGINE.ConnectionToWECS_Active = False
        End If
    End Sub


    ''' <summary>
    ''' Opens the export dialog modally.
    ''' </summary>
    Private Sub WECSToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles WECSToolStripMenuItem.Click
        Dim frm = New frmExport()
        frm.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Ctrl+D raises the aggregate duplicate event; every key, that one included, is then passed on
    ''' through Raise_UserKeyDown.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Control And e.KeyCode = Windows.Forms.Keys.D Then ENGINE.Raise_Aggregats_Duplicate(Me)

        ENGINE.Raise_UserKeyDown(Me, e)
    End Sub

    '-------------------------------- LIVEPACEL -------------------------------------
    Private Sub ReorgAllLivePanelEvents()
        ' Events hinzufügen, die Commands ausführen
        For Each lpb In PROJECT.LivePanelControls
            ' Only buttons get handlers. Each handler is removed before it is added, so repeated
            ' calls (after adding objects or loading a project) leave one subscription per event;
            ' removing a handler that was never attached does nothing.
            If TypeOf lpb Is TLivePanelButton Then
                Dim lpo As TLivePanelButton = CType(lpb, TLivePanelButton)
                RemoveHandler lpo.SwitchOn, AddressOf LivePanelControl_OnActivate
                RemoveHandler lpo.SwitchOff, AddressOf LivePanelControl_OnDeactivate
                RemoveHandler lpo.MouseUp, AddressOf LivePanelControl_OnMouseUp

                AddHandler lpo.SwitchOn, AddressOf LivePanelControl_OnActivate
                AddHandler lpo.SwitchOff, AddressOf LivePanelControl_OnDeactivate
                AddHandler lpo.MouseUp, AddressOf LivePanelControl_OnMouseUp
            End If
        Next
    End Sub


    ''' <summary>
    ''' Runs the button's activate command for its effect. When ExecuteCommand returns False, a
    ''' button is unchecked again so its look shows the command did not run, and the panel repaints.
    ''' </summary>
    Private Sub LivePanelControl_OnActivate(ByVal sender As Object)
        Dim TLPBC As TLivePanelBaseControl = CType(sender, TLivePanelBaseControl)
        If ExecuteCommand(TLPBC.CommandActivate, TLPBC.EffectContentGUID) = False Then
            If TypeOf sender Is TLivePanelButton Then
                Dim TLPBut As TLivePanelButton = CType(sender, TLivePanelButton)
                TLPBut.VisibleObject.Checked = False
            End If
            LivePanel.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' The result is ignored, so a failed deactivate leaves the button as it is.
    ''' </summary>
    Private Sub LivePanelControl_OnDeactivate(ByVal sender As Object)
        Dim TLPBC As TLivePanelBaseControl = CType(sender, TLivePanelBaseControl)
        ExecuteCommand(TLPBC.CommandDeactivate, TLPBC.EffectContentGUID)
    End Sub


    Private Sub LivePanelControl_OnMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
    End Sub

    ''' <summary>
    ''' Returns False when no node is found or no connection exists (showing a message only for
    ''' RUN), or when RUN names an effect GUID not in the project. Every other path returns True,
    ''' including LISTCOUNT and LISTENTRY, which send nothing.
    ''' </summary>
    Private Function ExecuteCommand(ByVal CMD As TDradatoNetworkConnection.CommandTypeDefines, ByVal EffectGUID As String) As Boolean
        If ENGINE.Network.AllFoundWECS_Nodes.Count <= 0 Or ENGINE.Network.Connection Is Nothing Then
            If CMD = TDradatoNetworkConnection.CommandTypeDefines.RUN Then
                MsgBox("WECS Device is not connected." & vbCrLf & " Livepanel is only for remote control!", MsgBoxStyle.Information)
            End If
            Return False
        End If

        ' if RUN
        Dim eff As TBaseEffect = Nothing
        ' Linear search by GUID: the first effect with a matching GUID wins, and eff stays Nothing
        ' when none matches.
        For Each effect In PROJECT.Effects
            If effect.GUID = EffectGUID Then
                eff = effect
                Exit For
            End If
        Next

        Select Case CMD
            Case TDradatoNetworkConnection.CommandTypeDefines.RUN
                If eff Is Nothing Then Return False

                ' The remote file name is the effect name without extension plus ".wds". Example:
                ' "Intro.xml" becomes "Intro.wds", sent as a 0 byte, the nine character codes from
                ' Asc, then a 0 byte: eleven bytes in all.
                Dim fileName As String = Path.GetFileNameWithoutExtension(eff.Name) & ".wds"
                ' Write to WECS
                Dim sendBytes As New List(Of Byte)
                sendBytes.Add(0)
                For charCouny = 1 To fileName.Length
                    sendBytes.Add(Asc(Mid(fileName, charCouny, 1)))
                Next
                sendBytes.Add(0)

                ENGINE.Network.Connection.SendCommand(ENGINE.Network.MyLocalIP, ENGINE.Network.AvaiableWECS_IP, CMD, sendBytes)
            Case TDradatoNetworkConnection.CommandTypeDefines.ABORT
                ' ABORT carries an empty payload.
                ENGINE.Network.Connection.SendCommand(ENGINE.Network.MyLocalIP, ENGINE.Network.AvaiableWECS_IP, TDradatoNetworkConnection.CommandTypeDefines.ABORT, New List(Of Byte))
            Case TDradatoNetworkConnection.CommandTypeDefines.LISTCOUNT

            Case TDradatoNetworkConnection.CommandTypeDefines.LISTENTRY

            ' TIMEPLANER from a panel button always sends 1, the value the time planner check box
            ' sends when checked.
            Case TDradatoNetworkConnection.CommandTypeDefines.TIMEPLANER
                Dim send As New List(Of Byte)
                send.Add(1)
                ENGINE.Network.Connection.SendCommand(ENGINE.Network.MyLocalIP, ENGINE.Network.AvaiableWECS_IP, TDradatoNetworkConnection.CommandTypeDefines.TIMEPLANER, send)
        End Select

        Return True
    End Function


    ''' <summary>
    ''' A new button goes at the last pointer position, 80 x 30, disabled like every object in edit
    ''' mode, and selected. Everything else is deselected first, so the front move at the end only
    ''' moves the new button.
    ''' </summary>
    Private Sub AddButtonToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles AddButtonToolStripMenuItem.Click
        DeSelectAllLivePanelObjects()
        Dim obj As New TLivePanelButton() With {.Left = lpx, .Top = lpy, .Width = 80, .Height = 30, .Enabled = False, .Selected = True}
        PROJECT.LivePanelControls.Add(obj)
        LivePanel.Controls.Add(obj.VisibleObject)
        LivePanel.Refresh()

        ReorgAllLivePanelEvents()
        ToFrontToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Copies the chosen image into the project folder unless a file of that name is already there.
    ''' In that case nothing is copied and fi still points to the chosen file, whose path is then
    ''' stored.
    ''' </summary>
    Private Sub AddPictureToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles AddPictureToolStripMenuItem.Click
        DeSelectAllLivePanelObjects()
        Dim myDialog As OpenFileDialog = New OpenFileDialog()
        myDialog.Filter = "All Formats |*.bmp;*.jpg;*.png;*.gif;*.tif"
        If myDialog.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub
        Dim fi As New FileInfo(myDialog.FileName)
        If fi.Exists = False Then Exit Sub

        Dim OutImage As Image = Nothing

        Try
            Dim TargetImageFile As New FileInfo(System.IO.Path.Combine(AktProjectPath.FullName, fi.Name))
            If TargetImageFile.Exists = False Then
                fi.CopyTo(TargetImageFile.FullName)
                fi = New FileInfo(TargetImageFile.FullName)
            End If

            ' The panel keeps the clone; the loaded original is disposed right away.
            Dim FromImage As Image = Image.FromFile(fi.FullName)
            OutImage = CType(FromImage.Clone(), Image)
            FromImage.Dispose()
            FromImage = Nothing
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Exit Sub
        End Try

        ' Starts at 80 x 30 like a new button, whatever the image size.
        Dim obj As New TLivePanelPicture() With {.Left = lpx, .Top = lpy, .Width = 80, .Height = 30, .Enabled = False, .Selected = True}

        obj.VisibleObject.BackgroundImage = OutImage
        obj.PictureFilename = fi.FullName

        PROJECT.LivePanelControls.Add(obj)
        LivePanel.Controls.Add(obj.VisibleObject)
        LivePanel.Refresh()

        ReorgAllLivePanelEvents()
        ToFrontToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Edits FoundLPO, the object last right-clicked or pressed in edit mode.
    ''' </summary>
    Private Sub EditPropertiesToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles EditPropertiesToolStripMenuItem.Click
        Dim frm As New VALMERA.frmConfigLivepanelControls
        frm.ShowDialog(Me, FoundLPO)
    End Sub

    ''' <summary>
    ''' Deletes only selected objects on the current page, after confirmation, then rebuilds the
    ''' panel from the list.
    ''' </summary>
    Private Sub DeleteToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DeleteToolStripMenuItem.Click
        Dim SelOBJ As New List(Of TLivePanelBaseControl)
        For Each eff In PROJECT.LivePanelControls
            If eff.OnPageID = AktLivePanelPage And eff.Selected Then SelOBJ.Add(eff)
        Next

        If SelOBJ.Count <= 0 Then Exit Sub
        If MsgBox("Delete all selected Objects?", vbQuestion Or vbYesNo) <> MsgBoxResult.Yes Then Exit Sub

        For Each eff In SelOBJ
            PROJECT.LivePanelControls.Remove(eff)
        Next

        LivePanelCreate()
    End Sub


    ''' <summary>
    ''' Rebuilds the panel's child controls from PROJECT.LivePanelControls in list order. Enabled is
    ''' set on objects of every page, but only buttons and pictures on the current page are added.
    ''' List order becomes z-order, with the first item on top.
    ''' </summary>
    Private Sub LivePanelCreate()
        If PROJECT Is Nothing Then Exit Sub
        LivePanel.Controls.Clear()
        For Each ccont In PROJECT.LivePanelControls
            If EditMode = True Then
                ccont.Enabled = False
            Else
                ccont.Enabled = True
            End If
            If ccont.OnPageID = AktLivePanelPage Then
                If TypeOf ccont Is TLivePanelButton Then
                    Dim lpbt As TLivePanelButton = CType(ccont, TLivePanelButton)
                    LivePanel.Controls.Add(lpbt.VisibleObject)
                ElseIf TypeOf ccont Is TLivePanelPicture Then
                    Dim lppic As TLivePanelPicture = CType(ccont, TLivePanelPicture)
                    LivePanel.Controls.Add(lppic.VisibleObject)
                End If
            End If
        Next
        LivePanel.Refresh()
    End Sub


    Private Sub LivePanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LivePanel.MouseDown
        If PROJECT Is Nothing Then Exit Sub
        ' The press is read from the cursor: Mono hands a press on a disabled object (all objects
        ' in edit mode) to the panel with the object's own coordinates.
        Dim pt As Point = LivePanel.PointToClient(MousePosition)
        lpx = pt.X
        lpy = pt.Y

        ' Each press clears FoundLPO first, so a press on empty space or outside edit mode leaves
        ' nothing to drag.
        FoundLPO = Nothing
        Select Case EditMode
            Case False
            Case True
                ' A plain left press picks one object, while Shift keeps the earlier selection and
                ' adds the hit object. Ctrl presses are left to MouseUp, which toggles the
                ' selection.
                If e.Button = Windows.Forms.MouseButtons.Left And My.Computer.Keyboard.CtrlKeyDown = False Then
                    If My.Computer.Keyboard.ShiftKeyDown = False Then
                        DeSelectAllLivePanelObjects()
                        LivePanel.Refresh()
                    End If

                    Dim fo As TLivePanelBaseControl = Nothing
                    Dim fe As Integer
                    If FindObject(lpx, lpy, fo, fe) Then
                        FoundLPO = fo
                        FoundEck = fe
                        If fo IsNot Nothing Then fo.Selected = True
                        LivePanel.Refresh()
                    End If
                End If
        End Select
    End Sub

    Private Sub LivePanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LivePanel.MouseMove
        If PROJECT Is Nothing Then Exit Sub
        Select Case EditMode
            Case False
                LivePanel.Cursor = Cursors.Default
            Case True
                If e.Button = Windows.Forms.MouseButtons.None Then
                    Dim Cursor_Out As Cursor = Cursors.Default

                    Dim fo As TLivePanelBaseControl = Nothing
                    Dim fe As Integer = 0
                    If FindObject(e.X, e.Y, fo, fe) Then
                        ' Zone to cursor: inside moves; corners 1 and 5 and corners 3 and 7 get
                        ' the diagonal cursors; edges 2 and 6 get the vertical cursor, edges 4 and
                        ' 8 the horizontal one.
                        If fe = 0 Then Cursor_Out = Cursors.Hand
                        If fe = 1 Or fe = 5 Then Cursor_Out = Cursors.SizeNWSE
                        If fe = 2 Or fe = 6 Then Cursor_Out = Cursors.SizeNS
                        If fe = 3 Or fe = 7 Then Cursor_Out = Cursors.SizeNESW
                        If fe = 4 Or fe = 8 Then Cursor_Out = Cursors.SizeWE

                    End If
                    LivePanel.Cursor = Cursor_Out

                End If
                ' During a drag, the step since the last point is applied to all selected objects
                ' on the page, using the zone of the pressed object, and the stored point moves
                ' on. Example: from (100,50) to (104,47) gives dx = 4, dy = -3.
                If e.Button = Windows.Forms.MouseButtons.Left And FoundLPO IsNot Nothing Then
                    Dim dx As Single = e.X - lpx
                    Dim dy As Single = e.Y - lpy
                    lpx = e.X
                    lpy = e.Y
                    MoveLivepanelObjects(dx, dy, FoundEck)
                    LivePanel.Refresh()
                End If
        End Select
    End Sub


    Private Sub LivePanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LivePanel.MouseUp
        If PROJECT Is Nothing Then Exit Sub
        Select Case EditMode
            Case False
            Case True
                ' Ctrl+left toggles the object under the pointer in or out of the selection; this
                ' FindObject overload uses the object's exact bounds, without the edge band.
                If e.Button = Windows.Forms.MouseButtons.Left And My.Computer.Keyboard.CtrlKeyDown = True Then
                    Dim fo As TLivePanelBaseControl = FindObject(e.X, e.Y)
                    If fo IsNot Nothing Then fo.Selected = Not fo.Selected
                    LivePanel.Refresh()
                End If
                ' A right click stores the point for the add items. It then opens the empty-space
                ' menu, or sets FoundLPO and opens the object menu.
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    lpx = e.X
                    lpy = e.Y
                    Dim fo As TLivePanelBaseControl = FindObject(e.X, e.Y)
                    If fo Is Nothing Then
                        cm_LivePanel1.Show(MousePosition)
                    Else
                        FoundLPO = fo
                        cmLivePanel2.Show(MousePosition)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Returns the first object on the current page whose bounds contain the point, edges included.
    ''' Because it searches in list order, the topmost object wins where objects overlap.
    ''' </summary>
    Private Function FindObject(ByVal x As Single, ByVal y As Single) As TLivePanelBaseControl
        For Each lpbc In PROJECT.LivePanelControls
            If lpbc.OnPageID = AktLivePanelPage Then
                If x >= lpbc.left And x <= lpbc.left + lpbc.width And y >= lpbc.top And y <= lpbc.top + lpbc.height Then Return lpbc
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Hit test with zones: r is the object grown by 3 px on each side, and bw = 3 forms a 6 px
    ''' band along each side of r. Example: Left 100, Top 50, Width 80, Height 30 gives r from
    ''' (97,47) to (183,83); zone 0 is x 100..180, y 50..80, and zone 1 is x 94..100, y 44..50.
    ''' </summary>
    Private Function FindObject(ByVal x As Single, ByVal y As Single, ByRef retObject As Object, ByRef EckPoint As Integer) As Boolean
        If PROJECT Is Nothing Then Return False
        Dim bw As Single = 3
        For Each lpbc In PROJECT.LivePanelControls
            If lpbc.OnPageID = AktLivePanelPage Then
                Dim r As New RectangleF(lpbc.Left - 3, lpbc.Top - 3, lpbc.Width + 6, lpbc.Height + 6)
                ' Zones are tested in order 0 to 8 and the first match returns. A point on a
                ' shared border, such as x = 100 in the example, goes to the lower zone number,
                ' and the object loop stops at the first hit.
                If x >= r.Left + bw And x <= r.Right - bw And y >= r.Top + bw And y <= r.Bottom - bw Then
                    retObject = lpbc : EckPoint = 0
                    Return True
                End If

                If x >= r.Left - bw And x <= r.Left + bw And y >= r.Top - bw And y <= r.Top + bw Then
                    retObject = lpbc : EckPoint = 1
                    Return True
                End If

                If x >= r.Left + bw And x <= r.Right - bw And y >= r.Top - bw And y <= r.Top + bw Then
                    retObject = lpbc : EckPoint = 2
                    Return True
                End If

                If x >= r.Right - bw And x <= r.Right + bw And y >= r.Top - bw And y <= r.Top + bw Then
                    retObject = lpbc : EckPoint = 3
                    Return True
                End If

                If x >= r.Right - bw And x <= r.Right + bw And y >= r.Top + bw And y <= r.Bottom - bw Then
                    retObject = lpbc : EckPoint = 4
                    Return True
                End If

                If x >= r.Right - bw And x <= r.Right + bw And y >= r.Bottom - bw And y <= r.Bottom + bw Then
                    retObject = lpbc : EckPoint = 5
                    Return True
                End If

                If x >= r.Left + bw And x <= r.Right - bw And y >= r.Bottom - bw And y <= r.Bottom + bw Then
                    retObject = lpbc : EckPoint = 6
                    Return True
                End If

                If x >= r.Left - bw And x <= r.Left + bw And y >= r.Bottom - bw And y <= r.Bottom + bw Then
                    retObject = lpbc : EckPoint = 7
                    Return True
                End If

                If x >= r.Left - bw And x <= r.Left + bw And y >= r.Top + bw And y <= r.Bottom - bw Then
                    retObject = lpbc : EckPoint = 8
                    Return True
                End If

            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Moves all selected objects on the current page by dx and dy.
    ''' </summary>
    Private Sub MoveLivepanelObjects(ByVal dx As Single, ByVal dy As Single)
        For Each lpbc In PROJECT.LivePanelControls
            If lpbc.OnPageID = AktLivePanelPage And lpbc.Selected = True Then
                lpbc.Left += dx
                lpbc.Top += dy
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resizes all selected objects on the current page from the given zone: dragged sides follow
    ''' the pointer while the opposite sides stay put. Example: zone 1 with dx = 5, dy = -2 adds 5
    ''' to Left and -2 to Top, while Width drops by 5 and Height grows by 2, keeping the
    ''' bottom-right corner fixed.
    ''' </summary>
    Private Sub MoveLivepanelObjects(ByVal dx As Single, ByVal dy As Single, ByVal EckPoint As Integer)
        For Each lpbc In PROJECT.LivePanelControls
            If lpbc.OnPageID = AktLivePanelPage And lpbc.Selected = True Then
                If EckPoint = 0 Then
                    lpbc.Left += dx
                    lpbc.Top += dy
                ElseIf EckPoint = 1 Then
                    lpbc.Left += dx : lpbc.Width -= dx
                    lpbc.Top += dy : lpbc.Height -= dy
                ElseIf EckPoint = 2 Then
                    lpbc.Top += dy : lpbc.Height -= dy
                ElseIf EckPoint = 3 Then
                    lpbc.Top += dy
                    lpbc.Width += dx
                    lpbc.Height -= dy
                ElseIf EckPoint = 4 Then
                    lpbc.Width += dx
                ElseIf EckPoint = 5 Then
                    lpbc.Width += dx
                    lpbc.Height += dy
                ElseIf EckPoint = 6 Then
                    lpbc.Height += dy
                ElseIf EckPoint = 7 Then
                    lpbc.Left += dx : lpbc.Width -= dx
                    lpbc.Height += dy
                ElseIf EckPoint = 8 Then
                    lpbc.Left += dx : lpbc.Width -= dx
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Draws only in edit mode: the grid, then a red frame around each selected object on the
    ''' current page.
    ''' </summary>
    Private Sub LivePanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles LivePanel.Paint
        If PROJECT Is Nothing Then Exit Sub
        If EditMode = False Then Exit Sub

        If EditMode = True Then DrawRaster(e.Graphics)
        For Each lpb In PROJECT.LivePanelControls
            If lpb.Selected And lpb.OnPageID = AktLivePanelPage Then DrawOutsideFrame(e.Graphics, lpb)
        Next
    End Sub

    ''' <summary>
    ''' Grid lines every 30 px from 0 across the panel's full width and height.
    ''' </summary>
    Private Sub DrawRaster(ByVal g As Graphics)
        Dim cW As Single = LivePanel.Width
        Dim x As Single = 0
        Do Until x > cW
            g.DrawLine(Pens.DimGray, x, 0, x, LivePanel.Height)
            x += 30
        Loop
        Dim cH As Single = LivePanel.Height
        Dim y As Single = 0
        Do Until y > cH
            g.DrawLine(Pens.DimGray, 0, y, LivePanel.Width, y)
            y += 30
        Loop
    End Sub

    ''' <summary>
    ''' The frame matches the 3 px margin that FindObject uses; OBJ is Object, so its members are
    ''' resolved at run time.
    ''' </summary>
    Private Sub DrawOutsideFrame(ByVal g As Graphics, ByVal OBJ As Object)
        Dim r As New Rectangle(OBJ.left - 3, OBJ.top - 3, OBJ.width + 6, OBJ.height + 6)

        g.DrawRectangle(Pens.Red, r)

    End Sub

    ''' <summary>
    ''' Clears the selection on every page, not only the current one.
    ''' </summary>
    Private Sub DeSelectAllLivePanelObjects()
        For Each lpb In PROJECT.LivePanelControls
            lpb.Selected = False
        Next
    End Sub

    ''' <summary>
    ''' Rebuilding applies the new Enabled state to every object.
    ''' </summary>
    Private Sub chkEditMode_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkEditMode.CheckedChanged
        EditMode = chkEditMode.Checked
        LivePanelCreate()

    End Sub

    ''' <summary>
    ''' Tab index 1 hides the menu, the toolbar and the project name.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        If TabControl1.SelectedIndex = 1 Then
            ToolStrip1.Visible = False
            MenuStrip1.Visible = False
            lblProjectName.Visible = False
        Else
            ToolStrip1.Visible = True
            MenuStrip1.Visible = True
            lblProjectName.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Selected objects on any page are moved to the start of the list, which LivePanelCreate turns
    ''' into the top of the z-order. Inserting each one at index 0 reverses their order: selected A
    ''' then B end up as B, A.
    ''' </summary>
    Private Sub ToFrontToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ToFrontToolStripMenuItem.Click
        ' alle selektierten Objekte ganz nach oben schieben
        Dim toFront As New List(Of TLivePanelBaseControl)
        For Each lpbc In PROJECT.LivePanelControls
            If lpbc.Selected Then toFront.Add(lpbc)
        Next

        For Each lpbc In toFront
            PROJECT.LivePanelControls.Remove(lpbc)
            PROJECT.LivePanelControls.Insert(0, lpbc)
        Next

        LivePanelCreate()
    End Sub

    ''' <summary>
    ''' Appending keeps the selected objects' relative order at the end of the list, the bottom of
    ''' the z-order.
    ''' </summary>
    Private Sub ToBackToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ToBackToolStripMenuItem.Click
        ' alle selektierten Objekte ganz nach unten schieben
        Dim toFront As New List(Of TLivePanelBaseControl)
        For Each lpbc In PROJECT.LivePanelControls
            If lpbc.Selected Then toFront.Add(lpbc)
        Next

        For Each lpbc In toFront
            PROJECT.LivePanelControls.Remove(lpbc)
            PROJECT.LivePanelControls.Add(lpbc)
        Next

        LivePanelCreate()
    End Sub

    ''' <summary>
    ''' Toolbar buttons forward to the matching menu handlers, with no sender.
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton1.Click
        NewProjectToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    Private Sub ToolStripButton2_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton2.Click
        StoreChangesToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    Private Sub ToolStripButton3_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton3.Click
        PatchingToolStripMenuItem1_Click(Nothing, Nothing)
    End Sub

    Private Sub ToolStripButton5_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton5.Click
        ChematicViewToolStripMenuItem_Click(Nothing, Nothing)
    End Sub


    Private Sub ProgrammerToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)

    End Sub

    Private Sub ToolStripButton6_Click(sender As System.Object, e As System.EventArgs)
        ProgrammerToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    Private Sub ToolStripButton7_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton7.Click
        SequencerToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    Private Sub ShowlibraryToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)

    End Sub

    Private Sub ToolStripButton8_Click(sender As System.Object, e As System.EventArgs)
        ShowlibraryToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    Private Sub ToolStripButton9_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton9.Click
        DMXPatchgridToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    Private Sub ToolStripButton10_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton10.Click
        DayplanerToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    Private Sub ToolStripButton11_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton11.Click
        WeekplanerToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    Private Sub ToolStripButton12_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton12.Click
        YearplanerToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    Private Sub ToolStripButton13_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton13.Click
        WECSToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    Private Sub ScriptEditToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ScriptEditToolStripMenuItem.Click
        Dim frm As New frmScriptEditor
        frm.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Hooks the RDM command event of the first project RDM device to SendReceiveRDM, removing it
    ''' first so it is attached once, and starts a parameter read on that device.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim dev As FennoZa.RDMDevice
        dev = PROJECT.RDMDevices(0)
        RemoveHandler dev.RDM_COMMAND, AddressOf SendReceiveRDM
        AddHandler dev.RDM_COMMAND, AddressOf SendReceiveRDM

        Dim suc As Boolean = dev.Start_ReadParameter(0, "50.50.50.50.50.00")
    End Sub

    ''' <summary>
    ''' Bridges a device's RDM request to the network: the reply returned for the DMX line is passed
    ''' back through ReceiveBytes.
    ''' </summary>
    Private Sub SendReceiveRDM(ByVal dmxLine As Integer, ByVal SendBytes As List(Of Byte), ByRef ReceiveBytes As System.Collections.Generic.List(Of Byte), ByRef StatusResult As Integer)
        ReceiveBytes = ENGINE.Network.SendAndReceive_RdmPaket(dmxLine, SendBytes)
    End Sub

    ''' <summary>
    ''' Sends three state queries with a single 0 byte each, then displays the values ENGINE.Network
    ''' holds at that moment.
    ''' </summary>
    Private Sub CheckTimePlanerEnabled()
        If ENGINE.Network.Connection Is Nothing Then Exit Sub
        Dim send As New List(Of Byte)
        send.Add(0)
        ENGINE.Network.Connection.SendCommand(ENGINE.Network.MyLocalIP, ENGINE.Network.AvaiableWECS_IP, TDradatoNetworkConnection.CommandTypeDefines.GETTIMEPLANERSTATE, send)
        ENGINE.Network.Connection.SendCommand(ENGINE.Network.MyLocalIP, ENGINE.Network.AvaiableWECS_IP, TDradatoNetworkConnection.CommandTypeDefines.GETCURRENTPLAYTIME, send)
        ENGINE.Network.Connection.SendCommand(ENGINE.Network.MyLocalIP, ENGINE.Network.AvaiableWECS_IP, TDradatoNetworkConnection.CommandTypeDefines.GETCURRENTSHOW, send)

        chkTimeplanerEnabled.Checked = ENGINE.Network.WECS_TIMEPLANER_ENABLED
        ' Converts milliseconds to mm:ss. Example: 125400 ms gives 125 s, min = 2 and sec = 5,
        ' shown as 02:05.
        Dim playtime As Double = Int(ENGINE.Network.WECS_CURRENT_PLAYTIME / 1000)
        Dim min As Integer = Int(playtime / 60)
        Dim sec As Integer = playtime - min * 60
        Dim ShowName As String = ENGINE.Network.WECS_CURRENR_SHOWNAME
        Dim Zeit As String = Format(min, "00") & ":" & Format(sec, "00")
        lblPlayTime.Text = "Playtime: " & Zeit & "   Showname: " & ShowName

        ' When enabled, the check box and label are both green; otherwise the check box returns to
        ' the default control color and the label turns red.
        If chkTimeplanerEnabled.Checked = True Then
            chkTimeplanerEnabled.BackColor = System.Drawing.Color.Green
            lblTimePlanerEnable.BackColor = System.Drawing.Color.Green
        Else
            chkTimeplanerEnabled.BackColor = System.Drawing.Color.FromName("control")
            lblTimePlanerEnable.BackColor = System.Drawing.Color.Red
        End If
    End Sub

    Private Sub GetCurrentPlayTime()


    End Sub
    ''' <summary>
    ''' Sends the box's Checked state as 1 or 0 with the TIMEPLANER command; the next timer tick
    ''' sets the box again from WECS_TIMEPLANER_ENABLED.
    ''' </summary>
    Private Sub chkTimeplanerEnabled_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkTimeplanerEnabled.MouseUp
        If ENGINE.Network.Connection Is Nothing Then Exit Sub
        Dim send As New List(Of Byte)

        If chkTimeplanerEnabled.Checked = False Then
            send.Add(0)
        Else
            send.Add(1)
        End If
        Dim rsp As TDradatoNetworkConnection.TMessageResponce = ENGINE.Network.Connection.SendCommand(ENGINE.Network.MyLocalIP, ENGINE.Network.AvaiableWECS_IP, TDradatoNetworkConnection.CommandTypeDefines.TIMEPLANER, send)
    End Sub

    Private Sub DMXProgrammingToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DMXProgrammingToolStripMenuItem.Click
        ' Shows the dialog instance created with the form.
        dlgBrinerixProgger.ShowDialog(Me)
    End Sub

    Private Sub HelpToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles HelpToolStripMenuItem1.Click
        ' Opens the help file in the program folder through the shell's file association.
        System.Diagnostics.Process.Start(System.IO.Path.Combine(Application.StartupPath, "BRALALIO.chm"))
    End Sub

    Private Sub ToolStripButton14_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton14.Click
        HelpToolStripMenuItem1_Click(Nothing, Nothing)
    End Sub

    Private Sub InfoToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles InfoToolStripMenuItem.Click
        ' Reuses the splash form as an info box, with its close button shown and opened modally
        ' this time.
        Dim frm As New frmSplash
        frm.btnClose.Visible = True
        frm.ShowDialog(MainForm)
    End Sub

    Private Sub DMXBoardToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DMXBoardToolStripMenuItem.Click
        Dim dlg As New frmDMXBoard
        ' DMXBoardEnabled is true only while the board dialog is open.
        ENGINE.FADEMATH.DMXBoardEnabled = True
        dlg.ShowDialog(Me)
        ENGINE.FADEMATH.DMXBoardEnabled = False
    End Sub

End Class
