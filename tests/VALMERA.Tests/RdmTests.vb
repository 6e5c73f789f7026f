''' <summary>
''' RDM through the controller (P24, P10, P12, P13, P33) with the stand-in's simulated devices
''' (7F.F0.00.00.00.01/.02 pumps at 1 and 5, .03 a light at 20 on line 0; .04 valves on line 1).
''' </summary>
<Collection("Program")>
Public Class RdmTests

    ''' <summary>
    ''' Raises a control's Click as a user's click does (the handler joined by Handles runs).
    ''' </summary>
    Private Shared Sub Click(ByVal C As Control)
        ' Control.OnClick is protected, so it is called through reflection. Calling it raises the
        ' control's Click event, which runs any handler attached with Handles, just as a real
        ' click does.
        C.GetType.GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(C, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' A new project, then RDM tab > Discovery > "new discovery" on line 0.
    ''' </summary>
    Private Shared Function Discover() As frmShowLibrary
        Controller.Start()
        Assert.True(Common.Project_New(Program.NewName("rdm")))
        Dim lib1 As frmShowLibrary = Screens.Screen_ShowLib
        ' The Click below opens a dialog and waits until it closes. Because of that wait, this
        ' timer is the only way to act in the dialog: every 50 ms it presses "new discovery" on
        ' each open discovery-type form.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               ' ToList takes a copy of the open forms, so a form that closes
                               ' under the click does not change the collection being walked.
                               For Each f As frmRDMDicoveryType In Application.OpenForms.OfType(Of frmRDMDicoveryType).ToList
                                   f.btnNewDisc.PerformClick()
                               Next
                           End Sub
        t.Start()
        Click(lib1.btnDiscovery)
        ' The timer stays alive until the discovery click returns, so it covers the whole time the
        ' dialog is up. It is disposed only afterwards.
        t.Dispose()
        Return lib1
    End Function

    ''' <summary>
    ''' First throws when no device has that UID, so a missing device fails the test here.
    ''' </summary>
    Private Shared Function Device(ByVal UID As String) As RDMDevice
        Return PROJECT.RDMDevices.First(Function(d) d.UniqueID = UID)
    End Function

    <Fact>
    Public Sub P24_DiscoveryTreeIdentifyAndSensors()
        Dim lib1 As frmShowLibrary = Discover()
        Assert.Equal({"7F.F0.00.00.00.01", "7F.F0.00.00.00.02", "7F.F0.00.00.00.03"}, PROJECT.RDMDevices.Select(Function(d) d.UniqueID).OrderBy(Function(u) u).ToArray)
        Dim pump As RDMDevice = Device("7F.F0.00.00.00.02")
        Assert.Equal(5, pump.DeviceInformations.DMXStartAddress)
        Assert.Equal("Fountain pump VFD", pump.DeviceInformations.DeviceModelDescription)
        Assert.Equal(2, pump.SensorInformations.Count)
        ' The tree has one top-level node per device found on the shown line.
        Assert.Equal(3, lib1.TV1.Nodes.Count)
        ' The node text opens with the start address as three digits in brackets, so address 5
        ' shows as "[005]", followed by the model description.
        Assert.StartsWith("[005] Fountain pump VFD", lib1.TV1.Nodes.Cast(Of TreeNode).First(Function(n) n.Tag Is pump).Text)

        ' The RDM tab shown, then its line 2 tab: no device found there yet.
        lib1.TabControl1.SelectedIndex = 2
        ' DoEvents lets the tab switch be processed before the inner tab control is used.
        Application.DoEvents()
        ' Reading Handle creates the inner tab control's window if it does not exist yet. Only
        ' then does setting SelectedIndex actually switch tabs and raise its events.
        Assert.NotEqual(IntPtr.Zero, lib1.TabControl2.Handle)
        lib1.TabControl2.SelectedIndex = 1
        Assert.Equal(0, lib1.TV1.Nodes.Count)
        lib1.TabControl2.SelectedIndex = 0
        Assert.Equal(3, lib1.TV1.Nodes.Count)

        ' A right click selects the device under the pointer for its menu.
        Dim last As TreeNode = lib1.TV1.Nodes(2)
        ' Node 0 is selected first so the assert can show that the right click moves the
        ' selection, rather than finding it already there.
        lib1.TV1.SelectedNode = lib1.TV1.Nodes(0)
        ' The pointer is placed 2 pixels inside the last node's bounds, with the right button, so
        ' the tree's own mouse-up code decides which node is under the pointer.
        lib1.TV1.GetType.GetMethod("OnMouseUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(lib1.TV1, {New MouseEventArgs(MouseButtons.Right, 1, last.Bounds.X + 2, last.Bounds.Y + 2, 0)})
        ' The right click opens the context menu, which is closed so it does not stay open for
        ' later steps.
        lib1.CM2.Close()
        Assert.Same(last, lib1.TV1.SelectedNode)

        ' Identify the selected device, then all off.
        lib1.TV1.SelectedNode = lib1.TV1.Nodes.Cast(Of TreeNode).First(Function(n) n.Tag Is pump)
        Click(lib1.btnIdentifyOn)
        ' StandIn.RdmSide holds the simulated devices, so this checks what actually reached device
        ' .02.
        Assert.True(StandIn.RdmSide.FindDevice("7F.F0.00.00.00.02").IdentifyOn)
        Click(lib1.btnIdentifyOff)
        ' Identify off is checked across every simulated device, not only the selected one.
        Assert.False(StandIn.RdmSide.Devices.Any(Function(d) d.IdentifyOn))
        ' Leaving the RDM tab switches identify off too.
        Click(lib1.btnIdentifyOn)
        Assert.True(StandIn.RdmSide.FindDevice("7F.F0.00.00.00.02").IdentifyOn)
        ' Index 0 leaves the RDM tab, which sits at index 2.
        lib1.TabControl1.SelectedIndex = 0
        Assert.False(StandIn.RdmSide.Devices.Any(Function(d) d.IdentifyOn))

        ' Sensor values read and shown with their units.
        Click(lib1.btnGetSensorValues)
        ' The sensor's text lies two levels below the pump's node: the first child node, then that
        ' node's first child.
        Dim sensorNode As TreeNode = lib1.TV1.Nodes.Cast(Of TreeNode).First(Function(n) n.Tag Is pump).Nodes(0).Nodes(0)
        ' The pattern expects the sensor name, " : ", a whole number that may be negative, and the
        ' unit °C.
        Assert.Matches("^Motor temperature : -?\d+ °C$", sensorNode.Text)
    End Sub

    <Fact>
    Public Sub P24_PersonalityAndParameterChangedAndReadBack()
        Discover()
        Dim pump As RDMDevice = Device("7F.F0.00.00.00.01")
        Dim sim = StandIn.RdmSide.FindDevice("7F.F0.00.00.00.01")
        ' The Finally block resets the simulated device, because these devices are used again by
        ' the other tests in the "Program" collection.
        Try
            Dim pers As New frmChangePersonality(ENGINE)
            Dim t0 As New Timer With {.Interval = 50}
            AddHandler t0.Tick, Sub()
                                    ' The timer stops itself on its first tick, so the choice is
                                    ' made exactly once while the modal dialog is up.
                                    t0.Stop()
                                    ' Index 2 is the third entry in the list, which is why
                                    ' personality 3 is asserted below.
                                    pers.lstPersonalities.SelectedIndex = 2
                                    pers.btnOK.PerformClick()
                                End Sub
            t0.Start()
            Assert.Equal(DialogResult.OK, pers.ShowDialog(MainForm, pump))
            Assert.Equal(3, sim.Personality)
            ' DMXPersonality reads "3 / 3" after the change, and the footprint becomes 3.
            Assert.Equal("3 / 3", pump.DeviceInformations.DMXPersonality)
            Assert.Equal(3, pump.DeviceInformations.DMXFootprint)

            ' RDM parameters dialog: the manufacturer parameter "Max speed %" written and read back.
            Dim dlg As New frmRDMParameter
            Dim t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   t.Stop()
                                   ' The list shows the parameter ID in hex, so "0x8001" is the
                                   ' same ID that is compared as &H8001 below. First throws if the
                                   ' dialog does not list that parameter.
                                   Dim li As ListViewItem = dlg.lvParameters.Items.Cast(Of ListViewItem).First(Function(x) x.Text = "0x8001")
                                   li.Selected = True
                                   dlg.txtValue.Text = "55"
                                   dlg.btnWrite.PerformClick()
                                   dlg.btnReadValues.PerformClick()
                                   ' Closing the dialog from inside the tick is what lets
                                   ' ShowDialog below return.
                                   dlg.Close()
                               End Sub
            t.Start()
            dlg.ShowDialog(MainForm, pump)
            ' The value 55 is checked on the simulated device itself, so it must really have been
            ' written.
            Assert.Equal(55, sim.Parameters.First(Function(p) p.PID = &H8001).Value)
        Finally
            sim.Personality = 1
            ' Personality 1 and the value 80 restore the device to the state the other tests
            ' expect.
            sim.Parameters.First(Function(p) p.PID = &H8001).Value = 80
        End Try
    End Sub

    ''' <summary>
    ''' A group with one fixture at line 0, the given address, linked to the device as a drop on
    ''' the Topview links it.
    ''' </summary>
    Private Shared Function LinkedFixture(ByVal Dev As RDMDevice, ByVal Address As Integer) As TFixture
        ' The link is made from both sides: the device sits in the fixture's RDM_Devices list, and
        ' the device stores the fixture's GUID. The group is added to the project so the menu
        ' commands that walk the project can find the fixture.
        Dim F As New TFixture With {.DMXLine = 0, .DMXAddress = Address}
        Dim Agg As New TWPSAggregat
        Agg.TempListFixtures.Add(F)
        PROJECT.Aggregats.Add(Agg)
        F.RDM_Devices.Add(Dev)
        Dev.ConnectedFixtureGUID = F.FixGUID
        Return F
    End Function

    <Fact>
    Public Sub P12_P13_AddressesWrittenToTheFieldAndTakenIntoThePatch()
        Discover()
        Dim light As RDMDevice = Device("7F.F0.00.00.00.03")
        Dim sim = StandIn.RdmSide.FindDevice("7F.F0.00.00.00.03")
        Dim F As TFixture = LinkedFixture(light, 40)
        ' The confirmation box is answered Yes for the menu commands below. The Finally block sets
        ' it back to No so later tests do not get Yes.
        Program.Answers("MessageBoxForm") = DialogResult.Yes
        Try
            MainForm.WriteDMXAddressesOnFieldToolStripMenuItem.PerformClick()
            Assert.Equal(40, sim.StartAddress)
            ' WaitFor polls for up to 2000 ms until the device's own information shows the new
            ' address.
            Assert.True(WaitFor(Function() light.DeviceInformations.DMXStartAddress = 40, 2000)) ' verify replies

            ' Set at the device itself, read again, taken into the patch.
            sim.StartAddress = 33
            ' The device's RDM commands are routed to the network only for this read. The handler
            ' is removed afterwards so it is not attached twice if the test sequence adds it
            ' again.
            AddHandler light.RDM_COMMAND, AddressOf ENGINE.Network.RouteRDMCommand
            light.Start_ReadDeviceInfo(0, TNetwork.CONTROLLER_UID)
            RemoveHandler light.RDM_COMMAND, AddressOf ENGINE.Network.RouteRDMCommand
            ' The fixture takes the address that was read back, 33, not the 40 it was patched
            ' with.
            MainForm.WriteDMXAddressesFromFieldToPatchToolStripMenuItem.PerformClick()
            Assert.Equal(33, F.DMXAddress)
        Finally
            Program.Answers("MessageBoxForm") = DialogResult.No
            ' The light's address is set back to 20, its value at the start.
            sim.StartAddress = 20
        End Try
    End Sub

    <Fact>
    Public Sub P10_DeviceDroppedOnGroupIsLinked_LinksRemoved_DevicesDeleted()
        Discover()
        Dim pump As RDMDevice = Device("7F.F0.00.00.00.01")
        Dim F As New TFixture With {.DMXLine = 0, .DMXAddress = 1}
        ' The group spans -100000 to 100000 on both axes and lies on the current layer. That way
        ' the drop point falls inside it whatever the Topview's scale and scroll position.
        Dim Agg As New TWPSAggregat With {.LayerGUID = ENGINE.AktLayer.GUID, .Left = -100000, .Top = -100000, .Width = 200000, .Height = 200000}
        Agg.TempListFixtures.Add(F)
        PROJECT.Aggregats.Add(Agg)

        ' Dropped on the group in the Topview; the fixture picked in the list.
        Dim pDraw As Control = Screens.GetScreen(Screens.ScreenTypes.TopView).Controls.Find("pDraw", True)(0)
        ' The timer answers the fixture-choice list that the drop opens, picking the first entry.
        ' It keeps running across both drops below.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f1 As frmGetFromList In Application.OpenForms.OfType(Of frmGetFromList).ToList
                                   f1.ListBox1.SelectedIndex = 0
                                   f1.bOK.PerformClick()
                               Next
                           End Sub
        t.Start()
        ' The data object carries the RDMDevice itself, as a drag from the device tree does. The
        ' same DragEventArgs is reused for the second drop.
        Dim drop As New DragEventArgs(New DataObject(pump), 0, 10, 10, DragDropEffects.Move Or DragDropEffects.Link, DragDropEffects.Move)
        pDraw.GetType.GetMethod("OnDragDrop", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(pDraw, {drop})
        Assert.Same(pump, F.RDM_Devices.Single)
        Assert.Equal(F.FixGUID, pump.ConnectedFixtureGUID)

        ' Dropped on another group (drawn on top), the device leaves the first fixture.
        Dim F2 As New TFixture With {.DMXLine = 0, .DMXAddress = 9}
        Dim Agg2 As New TWPSAggregat With {.LayerGUID = ENGINE.AktLayer.GUID, .Left = -100000, .Top = -100000, .Width = 200000, .Height = 200000}
        Agg2.TempListFixtures.Add(F2)
        PROJECT.Aggregats.Add(Agg2)
        ' Both groups cover the drop point. Agg2 was added last, so it is drawn on top and is the
        ' one that receives the drop.
        pDraw.GetType.GetMethod("OnDragDrop", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(pDraw, {drop})
        t.Dispose()
        Assert.Same(pump, F2.RDM_Devices.Single)
        Assert.Empty(F.RDM_Devices)

        Program.Answers("MessageBoxForm") = DialogResult.Yes
        Try
            ' Removing the connections clears both sides of each link but keeps all three devices.
            ' Deleting them afterwards empties both the project list and the tree.
            MainForm.RemoveAllRDMDeviceConnectionsToolStripMenuItem.PerformClick()
            Assert.Empty(F.RDM_Devices)
            Assert.Equal("", pump.ConnectedFixtureGUID)
            Assert.Equal(3, PROJECT.RDMDevices.Count)
            MainForm.DeleteAllRDMDevicesToolStripMenuItem.PerformClick()
            Assert.Empty(PROJECT.RDMDevices)
            Assert.Equal(0, Screens.Screen_ShowLib.TV1.Nodes.Count)
        Finally
            Program.Answers("MessageBoxForm") = DialogResult.No
        End Try
    End Sub

    <Fact>
    Public Sub P33_HiddenButtonReadsParametersThroughTheController()
        Discover()
        Dim first As RDMDevice = PROJECT.RDMDevices(0)
        ' The parameter list is emptied first, so the assert can only pass if the hidden button
        ' filled it again.
        first.ParameterInformations.Clear()
        Click(MainForm.Button1)
        Assert.Contains(first.ParameterInformations, Function(p) p.PID = &H8001 AndAlso p.Description.StartsWith("Max speed %"))
    End Sub

    <Fact>
    Public Sub Merge_KnownDeviceKeptWithItsLink_NewAdded()
        Dim known As New RDMDevice("7F.F0.00.00.00.09", 0) With {.ConnectedFixtureGUID = "fix"}
        Dim subDev As New RDMDevice("7F.F0.00.00.00.0A", 1)
        Dim list As New List(Of RDMDevice)({known, subDev})
        Dim found = frmShowLibrary.MergeDiscoveredDevices(list, {"7f.f0.00.00.00.09", "7F.F0.00.00.00.0A"}, 1)
        Assert.Same(known, found(0))
        Assert.Equal("fix", found(0).ConnectedFixtureGUID)
        Assert.Equal(1, found(0).FoundOnDMXLine)
        ' The entry built with 1 as the second constructor argument is not reused for the same
        ' UID. A new entry with SubDeviceID 0 is added instead, which takes the list from 2 to 3
        ' entries.
        Assert.Equal(0, found(1).SubDeviceID) ' the sub-device 1 entry is another device
        Assert.Equal(3, list.Count)
    End Sub

    <Fact>
    Public Sub Identify_UidThenSubDeviceLowByteFirstThenState()
        Program.Start()
        Dim peer As New System.Net.Sockets.UdpClient(New System.Net.IPEndPoint(System.Net.IPAddress.Parse("127.0.6.5"), 5959))
        peer.Client.ReceiveTimeout = 2000
        ' This network object is separate from the program's own engine network, so the poll below
        ' comes from it.
        Dim net As New TNetwork(ENGINE)
        VALMERA.My.Settings.WECS_ControllerIP = "127.0.6.5"
        Try
            ' A TNetwork of its own that knows 127.0.6.5 as its controller through a poll reply.
            VALMERA.My.Settings.WECS_LocalIP = "127.0.6.6"
            net.Begin()
            net.PollDevices()
            Dim ep As System.Net.IPEndPoint = Nothing
            ' The poll's sender endpoint is kept so the reply goes back to the same socket.
            Dim poll As Byte() = peer.Receive(ep)
            ' The reply copies the poll's byte 12 into it.
            Dim reply As Byte() = {83, 78, 79, 65, 127, 0, 6, 5, 127, 0, 6, 6, poll(12), &HFF, &H10, 2, 0, 0, 0, 0, 2, 0}
            peer.Send(reply, reply.Length, ep)
            ' WaitFor waits up to 2000 ms for the reply to be processed and the peer to be
            ' recorded as the available controller.
            Assert.True(WaitFor(Function() net.AvaiableWECS_IP = "127.0.6.5", 2000))

            ' 258 is &H0102. Sent low byte first, it becomes 2 then 1, which is why the expected
            ' payload reads 7F F0 00 00 01 02, then 02 01, then the state 1.
            net.WecsRDM.SetIdentify("7f.f0.00.00.01.02", 258, 1)
            ' The program's own engine polls the same address now: its polls carry no payload.
            Dim got As Byte()
            Do
                ' Only the bytes after the first 20 are compared. A datagram with nothing after
                ' them is skipped, and each Receive can throw after the 2000 ms timeout.
                got = peer.Receive(ep).Skip(20).ToArray
            Loop While got.Length = 0
            Assert.Equal(New Byte() {&H7F, &HF0, 0, 0, 1, 2, 2, 1, 1}, got)
        Finally
            ' LocalIP and ControllerIP are restored in Finally even when an assert fails, and both
            ' sockets are closed.
            VALMERA.My.Settings.WECS_LocalIP = LocalIP
            VALMERA.My.Settings.WECS_ControllerIP = ControllerIP
            net.Close()
            peer.Close()
        End Try
    End Sub

End Class
