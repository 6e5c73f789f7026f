Imports System.Net
Imports System.Net.Sockets
Imports FennoZa.Modbus
Imports ModbusUnit

''' <summary>
''' Network and device jobs (F9-F13, F15, F30, F40) through the public calls, against a second
''' peer on loopback or the stand-ins, then the rules they rest on. Only loopback is a target.
''' </summary>
Public Class NetworkTests

    Private Shared ReadOnly CtrlIP As IPAddress = IPAddress.Parse("127.0.0.2")
    Private Shared ReadOnly NodeIP As IPAddress = IPAddress.Parse("127.0.0.3")
    Private Const CtrlUID As String = "47.51.00.00.00.01"

    Private Shared Sub WaitFor(ByVal Cond As Func(Of Boolean))
        Dim Until As Date = Now.AddSeconds(3)
        While Not Cond() AndAlso Now < Until
            Threading.Thread.Sleep(10)
        End While
        Assert.True(Cond(), "timed out")
    End Sub

#Region "RDM responder played by the test"
    Private Class RdmDev
        Public UID As String
        Public StartAddress As Integer = 1
        Public Identify As Boolean
        Public Muted As Boolean
    End Class

    Private ReadOnly Devs As New List(Of RdmDev) From {
        New RdmDev With {.UID = "47.51.00.00.00.05", .StartAddress = 17},
        New RdmDev With {.UID = "47.51.00.00.01.0A"}}

    ''' <summary>The reply frame of a device to request Req: addresses swapped, command class + 1, ACK.</summary>
    Private Shared Function Reply(ByVal Req As IList(Of Byte), ByVal Data() As Byte) As List(Of Byte)
        Dim R As New List(Of Byte) From {&HCC, 1, 0}
        R.AddRange(Req.Skip(9).Take(6))
        R.AddRange(Req.Skip(3).Take(6))
        R.AddRange({Req(15), 0, 0, Req(18), Req(19), CByte(Req(20) + 1), Req(21), Req(22), CByte(Data.Length)})
        R.AddRange(Data)
        R(2) = CByte(R.Count)
        Dim Sum As Integer = R.Sum(Function(b) CInt(b))
        R.AddRange({CByte(Sum >> 8), CByte(Sum And 255)})
        Return R
    End Function

    ''' <summary>Answers GET/SET/DISC_MUTE/DISC_UNMUTE like the devices would; Status is the reply length, -1 without reply.</summary>
    Private Sub Respond(ByVal Line As Integer, ByVal Req As List(Of Byte), ByRef Rec As List(Of Byte), ByRef Status As Integer)
        Dim Dest As String = Helper.BytesToUID(Req.Skip(3).Take(6).ToArray)
        Dim Pid As Integer = Req(21) * 256 + Req(22)
        Status = -1
        If Pid = RDMDefines.PARAMETER_ID.DISC_UNMUTE Then Devs.ForEach(Sub(x) x.Muted = False)
        Dim D As RdmDev = Devs.FirstOrDefault(Function(x) x.UID = Dest)
        If D Is Nothing Then Exit Sub
        Dim Data() As Byte = {}
        Select Case Req(20) * 65536 + Pid
            Case &H100000 + RDMDefines.PARAMETER_ID.DISC_MUTE : D.Muted = True : Data = {0, 0}
            Case &H200000 + RDMDefines.PARAMETER_ID.DEVICE_INFO
                Data = {1, 0, 0, 7, 1, 0, 0, 0, 2, 3, 0, 9, 2, 3, CByte(D.StartAddress >> 8), CByte(D.StartAddress And 255), 0, 0, 0}
            Case &H200000 + RDMDefines.PARAMETER_ID.SOFTWARE_VERSION_LABEL : Data = Text.Encoding.ASCII.GetBytes("V2.3")
            Case &H200000 + RDMDefines.PARAMETER_ID.IDENTIFY_DEVICE : Data = {CByte(If(D.Identify, 1, 0))}
            Case &H300000 + RDMDefines.PARAMETER_ID.DMX_START_ADDRESS : D.StartAddress = Req(24) * 256 + Req(25)
            Case &H300000 + RDMDefines.PARAMETER_ID.IDENTIFY_DEVICE : D.Identify = Req(24) = 1
            Case &H300000 + RDMDefines.PARAMETER_ID.RESET_DEVICE
            Case Else : Exit Sub
        End Select
        Rec = Reply(Req, Data)
        Status = Rec.Count
    End Sub

    ''' <summary>DISC_UNIQUE_BRANCH: no answer (0), one device (6, UID at byte 3) or a collision (-30).</summary>
    Private Sub RespondBranch(ByVal Line As Integer, ByVal Req As List(Of Byte), ByRef Rec As List(Of Byte), ByRef Status As Integer)
        Dim Lo As Long = RDMTools.UID_To_Long(Helper.BytesToUID(Req.Skip(24).Take(6).ToArray))
        Dim Hi As Long = RDMTools.UID_To_Long(Helper.BytesToUID(Req.Skip(30).Take(6).ToArray))
        Dim Hits = Devs.Where(Function(d) Not d.Muted AndAlso RDMTools.UID_To_Long(d.UID) >= Lo AndAlso RDMTools.UID_To_Long(d.UID) <= Hi).ToList
        If Hits.Count = 0 Then Status = 0 : Exit Sub
        If Hits.Count > 1 Then Status = -30 : Exit Sub
        Rec = New List(Of Byte) From {0, 0, 0}
        Rec.AddRange(Helper.UID_To_Bytes(Hits(0).UID))
        Status = 6
    End Sub
#End Region

    ' F9: two Art-Net peers on loopback: poll and poll reply (sent to the set address, not
    ' broadcast), DMX of a universe (0 to 255 are kept), TOD request and TOD data, an RDM command
    ' answered through the node, and the node configuration.
    <Fact>
    Public Sub F9_ArtNetPeersExchangePollDmxTodRdmAndConfig()
        Dim Ctrl As New TArtNet, Node As New TArtNet With {.PollReplyAddress = CtrlIP}
        Assert.True(Ctrl.OpenSocket(CtrlIP.ToString, "CTRL"))
        Assert.True(Node.OpenSocket(NodeIP.ToString, "FOUNTAIN NODE"))
        Try
            Dim PollReply As String = Nothing, Tod As List(Of String) = Nothing, RdmAnswer() As Byte = Nothing, Config As String = Nothing
            AddHandler Node.Node_ReceivePoll, Sub(From) Node.Node_SendPollReply(From, 1, 2, 3, 4, False, False, False, False)
            AddHandler Ctrl.Controller_ReceivedPollReply, Sub(From, Name, U1, U2, U3, U4) PollReply = From.ToString & "|" & Name.Trim & "|" & U1 & U4
            AddHandler Node.RDM_ControllerRequestTod, Sub(s, Univ, From) Node.ArtTodData(CByte(Univ), Devs.Select(Function(d) d.UID).ToList, From)
            AddHandler Ctrl.RDM_TodReceived, Sub(s As Object, Univ As Integer, From As IPAddress, ByRef Lst As List(Of String)) Tod = Lst
            AddHandler Node.RDM_Data, Sub(s As Object, Univ As Byte, ToField() As Byte, ByRef FromField() As Byte)
                                          Dim Rec As List(Of Byte) = Nothing
                                          Respond(Univ, ToField.ToList, Rec, 0)
                                          FromField = Rec.ToArray
                                      End Sub
            AddHandler Ctrl.RDM_Data, Sub(s As Object, Univ As Byte, ToField() As Byte, ByRef FromField() As Byte) RdmAnswer = FromField
            AddHandler Node.Node_ChangeIP, Sub(From, NewIP, Msk, U1, U2, U3, U4, I1, I2, I3, I4) Config = NewIP.ToString & "|" & Msk.ToString & "|" & U1 & U4 & "|" & I1 & I4

            Ctrl.Controller_SendPoll(NodeIP)
            WaitFor(Function() PollReply IsNot Nothing)
            Assert.Equal("127.0.0.3|FOUNTAIN NODE|14", PollReply)
            Assert.Equal("127.0.0.3 FOUNTAIN NODE", Ctrl.GetSenderName(0).TrimEnd())

            Ctrl.WriteDMX(2, 1, 200)
            Ctrl.WriteDMX(2, 512, 7)
            Ctrl.SendUniverse(New List(Of IPAddress) From {NodeIP}, 2)
            WaitFor(Function() Node.ReadDMX(2, 1) = 200)
            Assert.Equal(7, Node.GetDMXbyUniverse(2)(511))
            Ctrl.WriteDMX(255, 1, 9)
            Assert.Equal(9, Ctrl.ReadDMX(255, 1))

            Ctrl.ArtTodRequest(2, NodeIP.ToString)
            WaitFor(Function() Tod IsNot Nothing)
            Assert.Equal(Devs.Select(Function(d) d.UID), Tod)

            Ctrl.ArtCommand(2, Helper.Command(CtrlUID, Devs(0).UID, 0, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.IDENTIFY_DEVICE, Nothing).ToArray, NodeIP)
            WaitFor(Function() RdmAnswer IsNot Nothing)
            Assert.Equal(CtrlUID, Helper.BytesToUID(RdmAnswer.Skip(3).ToArray))
            Assert.Equal(&H21, RdmAnswer(20))

            Ctrl.Server_SendNodeConfig(NodeIP, IPAddress.Parse("127.0.0.9"), IPAddress.Parse("255.0.0.0"), 5, 6, 7, 8, True, False, False, False)
            WaitFor(Function() Config IsNot Nothing)
            Assert.Equal("127.0.0.9|255.0.0.0|58|TrueFalse", Config)
        Finally
            Ctrl.CloseSocket()
            Node.CloseSocket()
        End Try
    End Sub

    ' F10: a UDP connection sends bytes and text to a receiving one (DataReceives); the reply
    ' is taken with BeginReceive on a send-only connection; a broadcast goes out.
    <Fact>
    Public Sub F10_UdpConnectionsSendAndReceive()
        Dim A As New NetworkUDPConnection(CtrlIP, "A", 6480, True)
        Dim B As New NetworkUDPConnection(NodeIP, "B", 6480, False)
        Try
            Assert.True(A.IsConnected And B.IsConnected)
            Dim Got As New List(Of String)
            AddHandler B.DataReceives, Sub(D)
                                           SyncLock Got
                                               Got.Add(String.Join(",", D))
                                           End SyncLock
                                       End Sub
            A.Send(New Byte() {1, 2, 250}, NodeIP.ToString, 6480)
            A.Send("Hi", NodeIP.ToString, 6480)
            WaitFor(Function() Got.Count = 2)
            Assert.Equal({"1,2,250", "72,105"}, Got)

            B.Send(New Byte() {9, 8}, CtrlIP.ToString, 6480)
            Assert.Equal(New Byte() {9, 8}, A.BeginReceive(3))

            ' A broadcast reaches a connection bound to any address; a closed one receives nothing.
            Dim C As New NetworkUDPConnection(IPAddress.Any, "C", 6481, False)
            AddHandler C.DataReceives, Sub(D) Got.Add("C" & D(0))
            A.SendWithPort(New Byte() {7}, 6481)
            WaitFor(Function() Got.Contains("C7"))
            C.Close()
            A.Close()
            Assert.Null(A.BeginReceive(0))
        Finally
            A.Close()
            B.Close()
        End Try
    End Sub

    ' F11: RDMDevice reads device info, sets the DMX address and identify, resets and mutes a
    ' device played by the responder; RDMTools discovery finds both devices by binary search.
    <Fact>
    Public Sub F11_RdmDeviceRequestsAndDiscovery()
        Dim Dev As New RDMDevice(Devs(0).UID, 0)
        AddHandler Dev.RDM_COMMAND, AddressOf Respond
        Assert.True(Dev.Start_ReadDeviceInfo(0, CtrlUID))
        Assert.Equal(17, Dev.DeviceInformations.DMXStartAddress)
        Assert.Equal("2 / 3", Dev.DeviceInformations.DMXPersonality)
        Assert.Equal("V2.3", Dev.DeviceInformations.SoftwareVersionLabel)
        Assert.True(Dev.ChangeDMXAddress(0, CtrlUID, 300))
        Assert.Equal(300, Devs(0).StartAddress)
        Assert.True(Dev.SetIdentify(0, CtrlUID, True))
        Assert.True(Dev.TestDeviceExist(0, CtrlUID))
        Assert.Equal("1", Dev.ReadParameterValue(0, CtrlUID, RDMDefines.GetDefaultParameterDescription(RDMDefines.PARAMETER_ID.IDENTIFY_DEVICE)))
        Assert.True(Dev.ResetDevice(0, CtrlUID))
        Assert.True(Dev.Mute(0, CtrlUID))

        AddHandler RDMTools.RDM_COMMAND, AddressOf Respond
        AddHandler RDMTools.RDM_DISCOVERY, AddressOf RespondBranch
        Try
            RDMTools.StartDiscoveryThread(0, CtrlUID, True)
            WaitFor(Function() Not RDMTools.DiscoveryInProgress)
            Assert.Equal(Devs.Select(Function(d) d.UID).OrderBy(Function(u) u), RDMTools.UniqueIDlist.OrderBy(Function(u) u))
            Assert.True(Devs.All(Function(d) d.Muted))
            RDMTools.UnMuteAllDevice(0, CtrlUID)
            Assert.True(Devs.All(Function(d) Not d.Muted))
            RDMTools.MuteDevice(0, CtrlUID, Devs(1).UID)
            Assert.True(Devs(1).Muted)
        Finally
            RemoveHandler RDMTools.RDM_COMMAND, AddressOf Respond
            RemoveHandler RDMTools.RDM_DISCOVERY, AddressOf RespondBranch
        End Try
    End Sub

    ' F11: a double-word parameter value is sent as four bytes (data length 4), high byte first.
    <Fact>
    Public Sub F11_DwordParameterSentAsFourBytes()
        Dim Dev As New RDMDevice(Devs(0).UID, 0)
        Dim Sent As List(Of Byte) = Nothing
        AddHandler Dev.RDM_COMMAND, Sub(L As Integer, Req As List(Of Byte), ByRef Rec As List(Of Byte), ByRef St As Integer) Sent = Req
        Dim Par As New RDMDefines.PARAMETER_INFO_DESCRIPTION(&H8003, "x", RDMDefines.COMMAND_CLASS_DEFINES.CC_GET_SET, RDMDefines.DATA_TYPE_DEFINES.DS_UNSIGNED_DWORD)
        Assert.True(Dev.WriteParameterValue(0, CtrlUID, Par, "65536"))
        Assert.Equal(New Byte() {4, 0, 1, 0, 0}, Sent.Skip(23).Take(5))
    End Sub

    ' F12: before the card opens, an LED is kept in memory. The DPR card (stand-in with a loop
    ' cable per line): DMX written to a line is read back from its output and its input, display
    ' text and LEDs are kept, a pressed button and a moved fader are reported by the card thread,
    ' and an RDM request with no device on the wire ends without an answer.
    <Fact>
    Public Sub F12_DprCardDmxConsoleAndRdmWire()
        Dim Card As New DPR_RDM
        Card.SetLED(7, DPR_RDM.CONST_LEDSTATES.LED_ON)
        Assert.Equal(DPR_RDM.CONST_LEDSTATES.LED_ON, Card.TestPult_GetLed(7))
        Assert.True(Card.StartCommunication(True))
        Try
            Dim Pressed As Integer = -1, Moved As String = Nothing
            AddHandler Card.ButtonDown, Sub(s, I) Pressed = I
            AddHandler Card.FaderChange, Sub(s, I, Dif) Moved = I & ":" & Dif
            Card.WriteDMX(1, 5, 123)
            Card.WriteDMX(2, New Byte() {10, 20, 30})
            Assert.Equal({123, 123, 20}, {Card.ReadDMXFromOutput(1, 5), Card.ReadDMX(1, 5), Card.ReadDMX(2, 2)})
            Card.WriteDisplayZeile(1, 2, "PUMP 1 ON")
            Assert.Equal("PUMP 1 ON".PadRight(40), Card.TestPult_GetDisplay(1, 2))
            Card.SetLED(7, DPR_RDM.CONST_LEDSTATES.LED_BLINK2)
            Assert.Equal(DPR_RDM.CONST_LEDSTATES.LED_BLINK2, Card.TestPult_GetLed(7))

            Card.TestPult_SetButton(3, 200)
            Card.TestPult_SetFaderValue(2, Card.GetFaderValue(2) + 40)
            WaitFor(Function() Pressed = 3 AndAlso Moved = "2:32")

            Dim Rec As List(Of Byte) = Nothing
            Assert.Equal(RDMDefines.RdmrResults.COLLISION, Card.WriteReadRDMData(0, Helper.Command(CtrlUID, Devs(0).UID, 0, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.DEVICE_INFO, Nothing), Rec))
        Finally
            Card.TestPult_SetButton(3, 0)
            Card.EndCommunication()
        End Try
    End Sub

    ' F13: the SMPTE interface (stand-in: generator looped to the reader): the time generated
    ' is read back, and in receive mode it runs on with the clock.
    <Fact>
    Public Sub F13_SmpteGeneratesAndReceivesTime()
        SMPTE.Config = SMPTE.SmpteCfg.TX25
        Assert.Equal(SMPTE.SmpteCfg.TX25, SMPTE.Config)
        SMPTE.SetSMPTETime(3723.4)
        SMPTE.StartThread()
        Try
            WaitFor(Function() Math.Abs(SMPTE.GetSMPTETime() - 3723.4) < 0.2)
            SMPTE.Config = SMPTE.SmpteCfg.RX
            Threading.Thread.Sleep(600)
            WaitFor(Function() SMPTE.GetSMPTETime() > 3723.8)
            Assert.InRange(SMPTE.GetSMPTETime(), 3723.8, 3725)
        Finally
            SMPTE.EndThread()
        End Try
    End Sub

    ' F15: MIDI out and in (stand-in: output looped to input): a note sent comes back on the
    ' input event and as the last message; Opened tells whether a port opened.
    <Fact>
    Public Sub F15_MidiOutComesBackOnMidiIn()
        Dim Outp As New MIDIControl.MIDIOutputPort(0)
        Dim Inp As New MIDIControl.MIDIInputPort(0)
        Dim Got As String = Nothing
        Dim H As MIDIControl.MIDIInputPort.MidiInMessageEventHandler = Sub(s, M, M1, M2) Got = M & "," & M1 & "," & M2
        AddHandler MIDIControl.MIDIInputPort.MidiInMessage, H
        Try
            Assert.True(Outp.Opened And Inp.Opened)
            Assert.False(New MIDIControl.MIDIInputPort(7).Opened)
            Assert.False(New MIDIControl.MIDIOutputPort(7).Opened)
            Assert.Equal({"MIDI Loopback (stand-in)", "MIDI Loopback (stand-in)"}, {MIDIControl.MIDIOutputPort.DeviceName(0), MIDIControl.MIDIInputPort.DeviceName(0)})
            Outp.SendMsg(&H90, 60, 100)
            Assert.Equal("144,60,100", Got)
            Assert.True(Inp.MidiDataChanged)
            Assert.Equal(60, Inp.GetLastMidiData().Ctrl)
        Finally
            RemoveHandler MIDIControl.MIDIInputPort.MidiInMessage, H
            Inp.CloseDevice()
            Outp.CloseDevice()
        End Try
    End Sub

    ' F30: the 3D bridge (stand-in: commands looped back as pad commands): a property sync sent
    ' for an object comes back and sets the object's property (Z sign flipped there and back);
    ' a ShowPatch command raises its event.
    <Fact>
    Public Sub F30_SyncronizerCommandsComeBack()
        TSyncronizer.CheckChangesFromV3D(Nothing)
        Dim Prj As New TProject
        Dim Fix As TFixture = MakeFixture("Jet", 0, 1, 1, 2)
        Prj.ChannelList.AllObjects.Add(Fix)
        Dim Shown As Boolean = False
        Dim H As TSyncronizer.ShowPatchEventHandler = Sub() Shown = True
        AddHandler TSyncronizer.ShowPatch, H
        Try
            TSyncronizer.SyncPropertie(Fix, "Z", "2.5")
            TSyncronizer.SyncPropertie(Fix, "Name", "Jet 2")
            Assert.True(TSyncronizer.SendV3DCommandEx("ShowPatch"))
            TSyncronizer.CheckChangesFromV3D(Prj)
            Assert.Equal(2.5F, Fix.Z)
            Assert.Equal("Jet 2", Fix.Name)
            Assert.True(Shown)
        Finally
            RemoveHandler TSyncronizer.ShowPatch, H
        End Try
    End Sub

    ' F40: a word output is written to the unit's register, a word input read from it.
    <Fact>
    Public Sub F40_ModbusWritesAndReadsTheUnit()
        Dim Unit As New ModbusUnitServer("127.0.0.4")
        Dim Mb As New TModBus With {.ModbusOutputEnabled = True, .ModbusInputEnabled = True}
        Try
            Mb.Units.Add(New TModbusUnit With {.UnitID = 3, .IP = "127.0.0.4", .OutStart = 100, .OutEnd = 109, .InpStart = 200, .InpEnd = 209})
            Mb.Outputs.Add(New TModbusOutputChannel With {.UnitID = 3, .UID = 11, .OP = TModbusOutputOperators.QW, .Word = 104})
            Mb.Inputs.Add(New TModbusInputChannel With {.UnitID = 3, .OP = TModbusInputOperators.IW, .Word = 202, .DestDMXLine = 0, .DestDMXChan = 8})
            Mb.Reorg()
            Mb.Write(11, 180)
            Assert.Equal(180US, Unit.Register(3, 104))
            Unit.Register(3, 202) = 77
            Assert.Equal(77, Mb.Read(New DMXAddress(0, 8)))
            Mb.Close()
            Assert.Equal(0, Mb.Read(New DMXAddress(0, 8)))
        Finally
            Mb.Close()
            Unit.Stop()
        End Try
    End Sub

    ' Art-Net layout as a plain UDP socket sees it: ArtDmx (opcode 0x5000 low byte first,
    ' version 14, universe at 14, length 512 high byte first, data from 18), ArtPoll (0x2000) and
    ' ArtPollReply (0x2100, node IP at 10, name from 44, output universes at 190).
    <Fact>
    Public Sub ArtNet_PacketLayout()
        Dim Probe As New UdpClient(New IPEndPoint(NodeIP, 6454))
        Dim Net As New TArtNet With {.PollReplyAddress = NodeIP}
        Assert.True(Net.OpenSocket(CtrlIP.ToString, "LAYOUT"))
        Try
            Probe.Client.ReceiveTimeout = 3000
            Dim From As IPEndPoint = Nothing
            Net.WriteDMX(1, 3, 99)
            Net.SendUniverse(New List(Of IPAddress) From {NodeIP}, 1)
            Dim Dmx() As Byte = Probe.Receive(From)
            Assert.Equal(18 + 512, Dmx.Length)
            Assert.Equal("Art-Net" & vbNullChar, Text.Encoding.ASCII.GetString(Dmx, 0, 8))
            Assert.Equal(New Byte() {0, &H50, 0, 14}, Dmx.Skip(8).Take(4))
            Assert.Equal(New Byte() {1, 0, 2, 0}, Dmx.Skip(14).Take(4))
            Assert.Equal(99, Dmx(18 + 2))

            Net.Poll(NodeIP)
            Assert.Equal(New Byte() {0, &H20, 0, 14}, Probe.Receive(From).Skip(8).Take(4))

            Net.Node_SendPollReply(NodeIP, 5, 6, 7, 8, False, False, False, False)
            Dim Rp() As Byte = Probe.Receive(From)
            Assert.Equal(New Byte() {0, &H21, 127, 0, 0, 2}, Rp.Skip(8).Take(6))
            Assert.Equal("LAYOUT", Text.Encoding.ASCII.GetString(Rp, 44, 6))
            Assert.Equal(New Byte() {5, 6, 7, 8}, Rp.Skip(190).Take(4))
        Finally
            Net.CloseSocket()
            Probe.Close()
        End Try
    End Sub

    ' RDM frame: start code, sub-start, length (without the checksum), destination and source
    ' UID bytes, command class, PID high byte first, data length, data, then the 16-bit sum of
    ' all bytes high byte first. UIDs are six dotted hex bytes; UID_To_Long weighs the first
    ' byte 2^40.
    <Fact>
    Public Sub Rdm_FrameChecksumAndUidBytes()
        Dim F As List(Of Byte) = Helper.Command(CtrlUID, "00.10.E0.00.36.42", 258, RDMDefines.RDM_COMMAND.SET_COMMAND, RDMDefines.PARAMETER_ID.DMX_START_ADDRESS, New Byte() {1, 44})
        Assert.Equal(28, F.Count)
        Assert.Equal(New Byte() {&HCC, 1, 26, 0, &H10, &HE0, 0, &H36, &H42, &H47, &H51, 0, 0, 0, 1}, F.Take(15))
        Assert.Equal(New Byte() {1, 0, 1, 2, &H30, 0, &HF0, 2, 1, 44}, F.Skip(16).Take(10))
        Dim Sum As Integer = F.Take(26).Sum(Function(b) CInt(b))
        Assert.Equal(New Byte() {CByte(Sum >> 8), CByte(Sum And 255)}, F.Skip(26))
        Assert.Equal("00.10.E0.00.36.42", Helper.BytesToUID(Helper.UID_To_Bytes("00.10.e0.00.36.42").ToArray))
        Assert.Equal(1099511627776L + 256, RDMTools.UID_To_Long("01.00.00.00.01.00"))
        Assert.Equal("01.00.00.00.01.00", RDMTools.Long_To_UID(1099511627776L + 256))
    End Sub

    ' Modbus mapping on the unit: QX sets and clears one bit of its word, QD writes the low
    ' word and clears the high word after it; IX gives 255/0 for a bit, IW is limited to 255.
    <Fact>
    Public Sub Modbus_WordAndBitMapping()
        Dim Unit As New ModbusUnitServer("127.0.0.4")
        Dim Mb As New TModBus With {.ModbusOutputEnabled = True, .ModbusInputEnabled = True}
        Try
            Mb.Units.Add(New TModbusUnit With {.UnitID = 1, .IP = "127.0.0.4", .OutStart = 0, .OutEnd = 9, .InpStart = 0, .InpEnd = 9})
            Mb.Outputs.Add(New TModbusOutputChannel With {.UID = 1, .OP = TModbusOutputOperators.QX, .Word = 2, .Bit = 3})
            Mb.Outputs.Add(New TModbusOutputChannel With {.UID = 2, .OP = TModbusOutputOperators.QX, .Word = 2, .Bit = 15})
            Mb.Outputs.Add(New TModbusOutputChannel With {.UID = 3, .OP = TModbusOutputOperators.QD, .Word = 5})
            Mb.Inputs.Add(New TModbusInputChannel With {.OP = TModbusInputOperators.IX, .Word = 7, .Bit = 4, .DestDMXChan = 1})
            Mb.Inputs.Add(New TModbusInputChannel With {.OP = TModbusInputOperators.IW, .Word = 8, .DestDMXChan = 2})
            Mb.Reorg()
            Unit.Register(1, 6) = 1234
            Mb.Write(1, 1)
            Mb.Write(2, 255)
            Assert.Equal(&H8008US, Unit.Register(1, 2))
            Mb.Write(1, 0)
            Assert.Equal(&H8000US, Unit.Register(1, 2))
            Mb.Write(3, 42)
            Assert.Equal({42US, 0US}, {Unit.Register(1, 5), Unit.Register(1, 6)})

            Unit.Register(1, 7) = &H10
            Unit.Register(1, 8) = 1000
            Assert.Equal(255, Mb.Read(New DMXAddress(0, 1)))
            Assert.Equal(255, Mb.Read(New DMXAddress(0, 2)))
            Unit.Register(1, 7) = &HFFEF
            Assert.Equal(0, Mb.Read(New DMXAddress(0, 1)))
        Finally
            Mb.Close()
            Unit.Stop()
        End Try
    End Sub

End Class
