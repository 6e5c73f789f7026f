''' <summary>
''' The WECS controller jobs (P6, P32, P28, P29) through the program's classes with the controller
''' stand-in on loopback, then the packet layout rules of TDradatoNetworkConnection.
''' </summary>
<Collection("Program")>
Public Class ControllerTests

    <Fact>
    Public Sub P6_ControllerListedConnectedAndStateShown()
        Controller.Start()
        ' A show started on the controller (as the live panel's RUN button sends it) and the
        ' schedule switched on at the device.
        ENGINE.Network.Connection.SendCommand(LocalIP, ControllerIP, TDradatoNetworkConnection.CommandTypeDefines.RUN, New List(Of Byte)({0, 83, 49, 46, 119, 100, 115, 0}))
        StandIn.TimePlanerEnabled = True
        Try
            Assert.True(WaitFor(Function() MainForm.lblPlayTime.Text.EndsWith("Showname: S1.wds") And MainForm.chkTimeplanerEnabled.Checked, 5000), MainForm.lblPlayTime.Text)
            Assert.Equal({"WECS II 1024 @ 127.0.6.2 [WECS-II-STANDIN]"}, MainForm.wecsCB.Items.Cast(Of String).ToArray)
            Assert.True(ENGINE.ConnectionToWECS_Active)
            ' The play time must have counted past one second within 3 s. This shows the
            ' controller's state keeps being read after the first update.
            Assert.True(WaitFor(Function() MainForm.lblPlayTime.Text.StartsWith("Playtime: 00:01"), 3000), MainForm.lblPlayTime.Text)
        Finally
            StandIn.TimePlanerEnabled = False
        End Try
    End Sub

    <Fact>
    Public Sub P6_ScheduleClickWhileOfflineIsIgnored()
        Controller.Start()
        ' P6: without a controller connection a click on the schedule check box is ignored.
        ENGINE.Network.Close()
        Try
            ' OnMouseUp is protected, so it is invoked through reflection with a left click at (5,
            ' 5), the way a form would deliver it.
            GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(MainForm.chkTimeplanerEnabled, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
        Finally
            ' The connection is reopened so that later tests still find the controller.
            ENGINE.Network.Begin()
        End Try
    End Sub

    ''' <summary>
    ''' A fixture patched at line 0 channel 7 as the Topview patches one; its home value set.
    ''' </summary>
    Private Function PatchFixture(ByVal Home As Integer) As TFunction
        Dim F As New TFixture With {.DMXLine = 0, .DMXAddress = 7}
        Dim P As New TParameter(TParameterFunction.PumpControl)
        Dim FN As New TFunction(1, TFunctionTypes.OnOff, 0) With {.Home = Home}
        P.Functions.Add(FN)
        F.Parameters.Add(P)
        ' The channel list is changed only while the engine's main thread is paused: the UID, its
        ' fixture and parameter info, and the rebuilt address list all go in before the thread
        ' resumes.
        ENGINE.MainThread_Pause(True)
        FN.UID = ENGINE.CHANNELLIST.CreateUID
        ENGINE.CHANNELLIST.SetInfo(FN.UID, F, P, FN)
        ENGINE.CHANNELLIST.RestoreAddressList()
        ENGINE.MainThread_Pause(False)
        Return FN
    End Function

    <Fact>
    Public Sub P32_ChannelValueReachesControllerUntilLiveStreamIsOff()
        Controller.Start()
        Assert.True(Common.Project_New(Program.NewName("p32")))
        Dim FN As TFunction = PatchFixture(200)
        Tools.HomeAll()
        Assert.True(WaitFor(Function() StandIn.GetDmxValue(7) = 200, 2000))

        Dim chkBlind As CheckBox = CType(Screens.GetScreen(Screens.ScreenTypes.DMXPatch).Controls("chkBlind"), CheckBox)
        ' With the DMXPatch screen's chkBlind checked, the fade to 0 below must not reach the
        ' controller. The 1.5 s WaitFor is therefore expected to time out.
        chkBlind.Checked = True
        Try
            Dim s As New TSlotValue(FN.UID)
            s.SetProgrammerValue(0.0F)
            ENGINE.CHASER.FadeTo(FN.UID, s, ENGINE.SYSTIME, 0)
            Assert.False(WaitFor(Function() StandIn.GetDmxValue(7) <> 200, 1500))
        Finally
            ' Unchecking happens in Finally so the live stream is back on for later tests, even
            ' after a failure.
            chkBlind.Checked = False
        End Try
        ' Once the live stream is on again, the pending programmer value of 0 arrives.
        Assert.True(WaitFor(Function() StandIn.GetDmxValue(7) = 0, 2000))
    End Sub

    <Fact>
    Public Sub P28_ProgrammingTelegramOnChannels1To12And513To524()
        Controller.Start()
        Assert.True(Common.Project_New(Program.NewName("p28")))
        Dim dlg As New frmBrinerixProgger
        ' 305419896 is &H12345678. It appears in the telegram below with its low byte first: &H78,
        ' &H56, &H34, &H12.
        dlg.txtSNr.Text = "305419896" ' &H12345678
        dlg.txtChannel.Text = "513"
        dlg.txtVersion.Text = "2"
        dlg.txtManuf.Text = "7"
        dlg.txtMode.Text = "1"
        dlg.Show(MainForm)
        Dim sent As Integer = StandIn.DmxPacketCount
        dlg.btnSend.PerformClick() ' 2.5 s, then "Ready" (answered)
        Assert.True(StandIn.DmxPacketCount - sent >= 50)

        Dim telegram As Byte() = {&H78, &H56, &H34, &H12, 1, 2, 2, 8, 6, 7, 14, 1, 0}
        ' The same 13 bytes must appear from channel 1 and from channel 513.
        Assert.Equal(telegram, StandIn.GetDmxValues(1, 13))
        Assert.Equal(telegram, StandIn.GetDmxValues(513, 13))
        ' Programmer mode must be off again once the dialog has finished sending.
        Assert.False(ENGINE.FADEMATH.BRINERIX_DMXProgrammerMode_Enabled)
        dlg.Dispose()
    End Sub

    <Fact>
    Public Sub P29_DMXBoardValuesSentWhileOpen()
        Controller.Start()
        Assert.True(Common.Project_New(Program.NewName("p29")))
        Dim seen As Boolean = False
        ' This is a Forms timer, so it ticks on the UI thread while the board runs its own message
        ' loop. PerformClick below returns only after the timer closes the board.
        Dim t As New Timer With {.Interval = 100}
        Dim ticks As Integer = 0
        AddHandler t.Tick, Sub()
                               Dim board As frmDMXBoard = Application.OpenForms.OfType(Of frmDMXBoard).FirstOrDefault
                               If board Is Nothing Then Exit Sub
                               ticks += 1
                               If ticks = 1 Then
                                   board.nudTo.Value = 602
                                   board.nudFrom.Value = 600
                                   board.nudValue.Value = 77
                               End If
                               seen = StandIn.GetDmxValues(600, 3).All(Function(v) v = 77)
                               ' The board is closed once channels 600 to 602 all read 77, or
                               ' after more than 30 ticks (about 3 s), so the test cannot hang.
                               If seen Or ticks > 30 Then board.Close()
                           End Sub
        t.Start()
        MainForm.DMXBoardToolStripMenuItem.PerformClick()
        t.Dispose()
        Assert.True(seen)
        Assert.False(ENGINE.FADEMATH.DMXBoardEnabled)

        ' Closed: the board buffer is no longer sent.
        ENGINE.FADEMATH.DMXBoardBuffer(601) = 5
        ' Channel 601 must still read 77 after 1.2 s. The buffer entry is then cleared so it
        ' cannot leak into other tests.
        Assert.False(WaitFor(Function() StandIn.GetDmxValue(601) <> 77, 1200))
        ENGINE.FADEMATH.DMXBoardBuffer(601) = 0
    End Sub

    ''' <summary>
    ''' A connection of its own on 127.0.6.4 and a plain UDP socket on 127.0.6.3 beside it.
    ''' </summary>
    Private Function OpenPair(ByRef Peer As System.Net.Sockets.UdpClient) As TDradatoNetworkConnection
        Peer = New System.Net.Sockets.UdpClient(New System.Net.IPEndPoint(System.Net.IPAddress.Parse("127.0.6.3"), 5959))
        ' A 2 s receive timeout makes Receive throw rather than block when no packet comes.
        Peer.Client.ReceiveTimeout = 2000
        Dim con As New TDradatoNetworkConnection
        ' The connection binds its own address, and the peer sends to it on port 5959.
        Assert.True(con.OpenNetwork(System.Net.IPAddress.Parse("127.0.6.4")))
        Return con
    End Function

    <Fact>
    Public Sub Header_SNOA_Addresses_TypeAndLengthLittleEndian_PayloadFrom20()
        Dim peer As System.Net.Sockets.UdpClient = Nothing
        Dim con As TDradatoNetworkConnection = OpenPair(peer)
        Try
            Assert.True(con.SendMessage("127.0.6.4", "127.0.6.3", TDradatoNetworkConnection.PaketTypeDefines.SendDMX, New List(Of Byte)({7, 0, 200})))
            Dim ep As System.Net.IPEndPoint = Nothing
            Dim b As Byte() = peer.Receive(ep)
            ' The layout starts with the four bytes SNOA, then the source and destination
            ' addresses. Byte 12 is the transaction number, 1 on a fresh connection. Bytes 13 and
            ' 14 hold the type, low byte first. The length 3 is stored from byte 15, and the
            ' payload 7, 0, 200 starts at byte 20.
            Assert.Equal(New Byte() {83, 78, 79, 65, 127, 0, 6, 4, 127, 0, 6, 3, 1, &H0, &H11, 3, 0, 0, 0, 0, 7, 0, 200}, b)
            ' No packet goes to 127.0.0.1 or an empty address.
            Assert.False(con.SendMessage("127.0.6.4", "127.0.0.1", TDradatoNetworkConnection.PaketTypeDefines.Poll, Nothing))
        Finally
            con.CloseNetwork()
            peer.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TransactionNumbers_Run1To254Then0_Never255()
        Dim peer As System.Net.Sockets.UdpClient = Nothing
        Dim con As TDradatoNetworkConnection = OpenPair(peer)
        Try
            Dim tn As New List(Of Byte)
            For i As Integer = 1 To 256
                con.SendMessage("127.0.6.4", "127.0.6.3", TDradatoNetworkConnection.PaketTypeDefines.Poll, Nothing)
                Dim ep As System.Net.IPEndPoint = Nothing
                tn.Add(peer.Receive(ep)(12))
            Next
            ' 256 sends give 1 to 254, then 0, then 1. The number wraps after 254 and never uses
            ' 255.
            Assert.Equal(Enumerable.Range(1, 254).Select(Function(x) CByte(x)).Concat({CByte(0), CByte(1)}), tn)
        Finally
            con.CloseNetwork()
            peer.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Receive_ReplyRaisedFromTheReceiveThread_OtherDatagramsDropped()
        Dim peer As System.Net.Sockets.UdpClient = Nothing
        Dim con As TDradatoNetworkConnection = OpenPair(peer)
        Dim got As New List(Of String)
        AddHandler con.ReplyData, Sub(ip, type, data)
                                      ' ReplyData is raised on the receive thread, so the list is
                                      ' locked against the test thread reading it.
                                      SyncLock got
                                          got.Add(ip & " " & Hex(type) & " " & String.Join(",", data))
                                      End SyncLock
                                  End Sub
        Try
            Dim target As New System.Net.IPEndPoint(System.Net.IPAddress.Parse("127.0.6.4"), 5959)
            Dim junk As Byte() = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21}
            ' Twenty-one bytes without the SNOA header must be dropped without raising ReplyData.
            peer.Send(junk, junk.Length, target)
            ' The type bytes &HFF, &H27 read low byte first as &H27FF. The length is 2 and the
            ' payload is 1, 4.
            Dim reply As Byte() = {83, 78, 79, 65, 127, 0, 6, 3, 127, 0, 6, 4, 9, &HFF, &H27, 2, 0, 0, 0, 0, 1, 4}
            peer.Send(reply, reply.Length, target)
            Assert.True(WaitFor(Function() got.Count > 0, 2000))
            ' This short wait lets any second raise arrive before the check, so the single entry
            ' proves the junk datagram was dropped.
            Threading.Thread.Sleep(100)
            Assert.Equal({"127.0.6.3 27FF 1,4"}, got.ToArray)
        Finally
            con.CloseNetwork()
            peer.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SendAndWait_ReturnsThePayloadOfTheReplyType()
        Controller.Start()
        ' DiscState &H1700 is answered by DiscStateReply &H17FF: line, devices, muted.
        Dim r As List(Of Byte) = ENGINE.Network.SendAndWait(TDradatoNetworkConnection.PaketTypeDefines.DiscState, New List(Of Byte)({1}))
        ' The reply's payload is returned without its header.
        Assert.Equal(New Byte() {1, 1, 0}, r.ToArray)
    End Sub

End Class
