Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.NetworkInformation

Public Class TArtNet
    ''' <summary>
    ''' Address given to OpenSocket. It is used three ways: StartThread drops datagrams from it, the
    ''' OpPollReply case skips replies whose IP field equals it, and SendPollReply writes its four
    ''' bytes into the reply.
    ''' </summary>
    Private _BindingOnLocalIP As IPAddress
    Private _ClientName As String = "RDM-NODE 4x"
    ''' <summary>
    ''' Nodes learned from poll replies, keyed by IP text. CheckPollReply on the receive thread adds
    ''' to it and CheckClearNode on the sending thread prunes it; both lock on the list itself.
    ''' </summary>
    Private SenderListe As New List(Of tpListOfSender)
    ''' <summary>
    ''' One buffer per universe, indexed by universe number; InitNew fills it with 256 zeroed
    ''' 512-byte arrays. Slot index is DMX channel minus one.
    ''' </summary>
    Private DMXMatrix As New List(Of Byte())
    ''' <summary>
    ''' Dirty flag per universe. The single-channel WriteDMX sets it only on a real change and the
    ''' array overload always sets it; SendUniverse clears it when it sends.
    ''' </summary>
    Private DataChangeInUniverse(255) As Boolean
    ''' <summary>
    ''' Stays all zero until OpenSocket finds an Ethernet interface; SendPollReply copies these six
    ''' bytes into the reply.
    ''' </summary>
    Private _MACAddress(5) As Byte
    Private NetClient As UdpClient = Nothing
    Public Event RDM_ControllerRequestTod(ByVal sender As Object, ByVal Universe As Integer, ByVal FromIP As IPAddress)
    ''' <summary>
    ''' The last parameter is ByRef so a handler can hand back a response; ArtRDM_InNode reads it
    ''' after RaiseEvent returns.
    ''' </summary>
    Public Event RDM_Data(ByVal sender As Object, ByVal Universe As Byte, ByVal rdmDataToField() As Byte, ByRef rdmDataFromField() As Byte)
    Public Event RDM_TodReceived(ByVal sender As Object, ByVal Universe As Integer, ByVal FromIP As IPAddress, ByRef lstUID As List(Of String))
    Public Event Node_ChangeIP(ByVal FromIP As IPAddress, ByVal NewIP As IPAddress, ByVal NewMsk As IPAddress, ByVal Univ1 As Byte, ByVal Univ2 As Byte, ByVal Univ3 As Byte, ByVal Univ4 As Byte, ByVal IsInp1 As Boolean, ByVal IsInp2 As Boolean, ByVal IsInp3 As Boolean, ByVal IsInp4 As Boolean)

    Public Property State_ReceiveData As Boolean
    Public Property State_SendData As Boolean
    ''' <summary>
    ''' SendUniverse and InData set these to True and nothing in this class sets them back, so a
    ''' caller that polls them must clear them itself.
    ''' </summary>
    Public Property CHECK_SENDARTNET As Boolean
    Public Property CHECK_RECEIVEARTNET As Boolean
    ''' <summary>
    ''' InData raises this to the highest universe it has received; it never goes down.
    ''' </summary>
    Public Property MaxReceiveUniverse As Integer
    ''' <summary>Where Node_SendPollReply sends the poll reply: broadcast unless the caller sets another address.</summary>
    Public Property PollReplyAddress As IPAddress = IPAddress.Broadcast
    Public ReadOnly Property IsOpen As Boolean
        Get
            Return _IsOpen
        End Get
    End Property
    Private _IsOpen As Boolean = False

    ''' <summary>
    ''' Clears and sets up the DMX buffers, binds a reusable UDP socket on port 6454 of LocalIP,
    ''' records the first Ethernet MAC, then starts the receive thread. Any exception closes and
    ''' drops the client and returns False, leaving IsOpen False.
    ''' </summary>
    Function OpenSocket(ByVal LocalIP As String, ByVal ClientName As String) As Boolean
        Try
            Console.WriteLine("Open socket Local IP=" & LocalIP)
            ' Runs before the thread starts, so InData always finds the 256 buffers in place.
            Call InitNew()

            NetClient = New UdpClient()
            ' Both reuse options must be set before Bind so another socket can share port 6454 on
            ' the same host.
            NetClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ExclusiveAddressUse, False)
            NetClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1)
            NetClient.Client.Bind(New IPEndPoint(IPAddress.Parse(LocalIP), 6454))
            NetClient.EnableBroadcast = True

            _ClientName = ClientName
            _BindingOnLocalIP = IPAddress.Parse(LocalIP)

            'NIC ermitteln
            Dim fNet() As System.Net.NetworkInformation.NetworkInterface = _
System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces

            Dim i As System.Net.NetworkInformation.NetworkInterface
            ' Takes the first interface of type Ethernet, which need not be the interface that
            ' owns LocalIP.
            For Each i In fNet
                If i.NetworkInterfaceType = System.Net.NetworkInformation.NetworkInterfaceType.Ethernet Then
                    _MACAddress = i.GetPhysicalAddress().GetAddressBytes
                    Exit For
                End If
            Next

            Console.WriteLine("Start Thread")
            ' A background thread does not keep the process alive after the main threads end.
            Dim _MyThread As New Thread(AddressOf StartThread)
            _MyThread.IsBackground = True
            _MyThread.Name = "ArtNetThread"
            _MyThread.Start()
            _IsOpen = True

            Return True
        Catch ex As Exception
            If NetClient IsNot Nothing Then NetClient.Close()
            NetClient = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Closing the client makes a pending Receive in StartThread throw, which ends its loop through
    ''' the outer Catch.
    ''' </summary>
    Function CloseSocket() As Boolean
        If NetClient IsNot Nothing Then NetClient.Close()
        NetClient = Nothing
        _IsOpen = False
        Return True
    End Function

    ''' <summary>
    ''' Receive loop: it blocks in Receive, hands each datagram to UDPArtNet_DataReceives, and stops
    ''' when NetClient is Nothing or the socket throws.
    ''' </summary>
    Private Sub StartThread()
        Try
            While True
                If NetClient Is Nothing Then Exit While
                'Recieve data
                Dim receiveBytes As Byte()
                Dim fromRemoteEP As System.Net.IPEndPoint = Nothing
                receiveBytes = NetClient.Receive(fromRemoteEP)
                ' With broadcast on, this socket also receives its own broadcasts; comparing the
                ' sender's address text with the bound address drops them.
                If fromRemoteEP.Address.ToString = _BindingOnLocalIP.ToString Then
                Else
                    ' A malformed packet throws only inside this Try, so the loop goes on to the
                    ' next datagram.
                    Try
                        Call UDPArtNet_DataReceives(receiveBytes, fromRemoteEP.Address)
                    Catch exPacket As Exception
                        Console.WriteLine("ArtNet Packet Error")
                    End Try
                End If
                Thread.Sleep(1)
            End While
        Catch ex As Exception
            Console.WriteLine("ArtNet Thread Error")
        Finally
            Console.WriteLine("ArtNet Thread abbort")
        End Try
    End Sub

    ''' <summary>
    ''' A universe is sent either when its dirty flag is set or when the wall-clock second has
    ''' changed since its last send. For example, if the caller runs this every 25 ms with no
    ''' changes, one packet per second still goes out as a keep-alive, while any change goes out on
    ''' the next call.
    ''' </summary>
    Sub SendUniverse(ByVal EndPointIPs As List(Of System.Net.IPAddress), ByVal Universe As Byte)
        ' A Static local in an instance method keeps one array per instance. It holds the last
        ' send second for each universe.
        Static LastSecond(255) As Integer
        If _IsOpen = False Then Exit Sub
        Dim arTNodeHDR As Byte()
        Dim DataReadyForSend As Boolean = False
        If Now.Second <> LastSecond(Universe) Then
            LastSecond(Universe) = Now.Second
            DataReadyForSend = True
        End If

        If DataChangeInUniverse(Universe) Then
            DataReadyForSend = True
        End If

        If DataReadyForSend = False Then
            Exit Sub
        End If
        ' The flag is cleared before the packet is built. A WriteDMX from another thread after
        ' this point marks the universe again for the next call.
        DataChangeInUniverse(Universe) = False

        arTNodeHDR = Me.CreateArtNetHeader(Universe)
        Dim X As New List(Of Byte)
        X.AddRange(arTNodeHDR)
        ' An 18-byte header plus the whole buffer, normally 18 + 512 = 530 bytes; the array
        ' overload of WriteDMX can change the buffer length.
        X.AddRange(DMXMatrix(Universe))

        If NetClient Is Nothing = False Then
            For Each cIP In EndPointIPs
                Dim ipEndPoint As New System.Net.IPEndPoint(cIP, 6454)
                Dim byteCountSend As Integer = NetClient.Send(X.ToArray, X.Count, ipEndPoint)
            Next
            State_SendData = True

            CHECK_SENDARTNET = True
        End If
        ' Stale nodes are pruned only as a side effect of sending, so the sender list ages out
        ' only while SendUniverse is being called.
        Call CheckClearNode()

    End Sub
    ''' <summary>
    ''' Channels are 1-based: channel 1 writes index 0. Channel 0 or below is ignored, and a channel
    ''' past the buffer length throws IndexOutOfRangeException.
    ''' </summary>
    Sub WriteDMX(ByVal universe As Byte, ByVal channel As Integer, ByVal dmxvalue As Byte)
        If channel <= 0 Then Exit Sub
        If _IsOpen = False Then Exit Sub
        If DMXMatrix(universe)(channel - 1) <> dmxvalue Then
            DataChangeInUniverse(universe) = True
        End If
        DMXMatrix(universe)(channel - 1) = dmxvalue
    End Sub
    ''' <summary>
    ''' Drops element 0, so the caller's index n becomes channel n; a 513-byte array gives a
    ''' 512-byte buffer. The buffer is replaced, not overwritten, and takes the input length. An
    ''' empty array makes RemoveAt throw.
    ''' </summary>
    Sub WriteDMX(ByVal universe As Byte, ByVal dmxvalueArray() As Byte)
        If _IsOpen = False Then Exit Sub
        DataChangeInUniverse(universe) = True
        Dim X As New List(Of Byte)
        X.AddRange(dmxvalueArray)
        X.RemoveAt(0)
        DMXMatrix(universe) = X.ToArray
    End Sub
    ''' <summary>
    ''' Returns 0 when the socket is closed or the channel is 0 or below; otherwise uses the same
    ''' 1-based mapping as WriteDMX.
    ''' </summary>
    Function ReadDMX(ByVal universe As Byte, ByVal channel As Integer) As Byte
        If NetClient Is Nothing Then Return 0
        If channel <= 0 Then Return 0
        Return DMXMatrix(universe)(channel - 1)
    End Function
    ''' <summary>
    ''' Returns the live buffer. Writes through it change what SendUniverse sends without setting
    ''' the dirty flag, unlike GetDMXbyUniverse, which returns a copy.
    ''' </summary>
    Function ReadDMX(ByVal universe As Byte) As Byte()
        Return DMXMatrix(universe)
    End Function


    ReadOnly Property CountSender As Integer
        Get
            Return SenderListe.Count
        End Get
    End Property
    ''' <summary>
    ''' Formats an entry as IP text, a space, and the 24-character name CheckPollReply stored.
    ''' </summary>
    Function GetSenderName(ByVal Index As Integer) As String
        Return SenderListe(Index).IPAddressText & " " & SenderListe(Index).SenderName
    End Function

    ''' <summary>
    ''' Appends 256 arrays of 512 zero bytes, one per universe index 0–255.
    ''' </summary>
    Private Sub InitNew()
        Dim i As Integer
        For i = 0 To 255
            Dim t(511) As Byte
            Me.DMXMatrix.Add(t)
        Next

    End Sub

    ''' <summary>
    ''' Builds a 14-byte poll and sends it to ToIP on port 6454. Every error is swallowed, and
    ''' nothing is sent while closed.
    ''' </summary>
    Sub Poll(ByVal ToIP As System.Net.IPAddress)
        Try
            Dim X(13) As Byte
            X(0) = 65
            X(1) = 114
            X(2) = 116
            X(3) = 45
            X(4) = 78
            X(5) = 101
            X(6) = 116
            X(7) = 0
            ' Opcodes are written low byte first: 0 + 32*256 = 8192, the OpPoll value the
            ' dispatcher compares against.
            X(8) = 0 'OpCode
            X(9) = 32 'OpCode
            X(10) = 0 'ProtVersion H
            X(11) = 14 'ProtVersion L
            X(12) = 252 ' Wenig Ergebnisse übern NET, nur Interface
            X(13) = 0

            If NetClient Is Nothing = False Then
                Dim ipEndPoint As New System.Net.IPEndPoint(ToIP, 6454)
                Dim byteCountSend As Integer = NetClient.Send(X, X.Length, ipEndPoint)
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds the 18-byte DMX header. The opcode bytes 0 and 80 give 80*256 = 20480, which is
    ''' OpDMXOutput. Bytes 16–17 hold the data length high byte first, so 2*256 + 0 = 512 matches
    ''' the default buffer size.
    ''' </summary>
    Private Function CreateArtNetHeader(ByVal Universe As Integer) As Byte()
        If Universe < 0 Then Return Nothing

        Dim X(17) As Byte

        X(0) = 65
        X(1) = 114
        X(2) = 116
        X(3) = 45
        X(4) = 78
        X(5) = 101
        X(6) = 116
        X(7) = 0
        X(8) = 0 'OpCode
        X(9) = 80 'OpCode
        X(10) = 0 'ProtVersion H
        X(11) = 14 'ProtVersion L
        X(12) = 1
        X(13) = 1
        ' Assigning an Integer above 255 to a Byte throws OverflowException; SendUniverse only
        ' passes Byte values.
        X(14) = Universe
        X(15) = 0
        X(16) = 2
        X(17) = 0
        Return X
    End Function
    ''' <summary>
    ''' Needs at least 9 bytes, and its first seven characters must match "ART-NET" ignoring case.
    ''' The opcode is read only when at least 14 bytes arrived. It is little-endian: bytes 8 = 0 and
    ''' 9 = 80 give 20480 and go to InData. Opcodes with an empty Case are ignored.
    ''' </summary>
    Private Sub UDPArtNet_DataReceives(ByVal Data() As Byte, ByVal FromIP As IPAddress)
        If Data.Length < 9 Then Exit Sub
        Dim r As String = ""
        For k As Integer = 0 To 6
            If k <= Data.Length - 1 Then r &= Chr(Data(k))
        Next
        'Art-Net

        If UCase(r) = "ART-NET" AndAlso Data.Length >= 14 Then
            Dim OpCode As Integer = Data(9) * 256 + Data(8)

            Select Case OpCode
                Case ArtNetOpCodes.OpPollReply
                    Dim NodeIP As String = Data(10).ToString & "." & Data(11).ToString & "." & Data(12).ToString & "." & Data(13).ToString
                    ' Uses the IP inside the reply rather than the sender address, so this node's
                    ' own reply is skipped even if it comes back from another address.
                    If NodeIP = _BindingOnLocalIP.ToString Then Exit Sub
                    CheckPollReply(NodeIP, Data)

                    Dim DataLst As New List(Of Byte)
                    DataLst.AddRange(Data)

                Case ArtNetOpCodes.OpPoll
                    RaiseEvent Node_ReceivePoll(FromIP)
                Case ArtNetOpCodes.OpDiagData
                Case ArtNetOpCodes.OpCommand
                Case ArtNetOpCodes.OpDMXOutput
                    InData(Data)
                Case ArtNetOpCodes.OpNzs
                Case ArtNetOpCodes.OpAddress
                Case ArtNetOpCodes.OpDMXInput
                Case ArtNetOpCodes.OpTodRequest
                    Call Me.ReceiveArtTodRequest(Data, FromIP)
                Case ArtNetOpCodes.OpTodData
                    Call Me.TodReceived(Data, FromIP)
                Case ArtNetOpCodes.OpTodControl
                Case ArtNetOpCodes.OpRdm
                    'Empfang von DirectLink - RDM Device.
                    Call ArtRDM_InNode(Data, FromIP)
                Case ArtNetOpCodes.OpVideoSetup
                ' Bytes 8 = 1 and 9 = 0x83 give 33537. This is the opcode ArtRDM_InNode uses for
                ' its reply, so a controller receives device responses here.
                Case 33537 'ART-RDM SEND VOM CONTROLLER
                    Call ArtRDM_InController(Data, FromIP)
                Case ArtNetOpCodes.OpRdmSub
                Case ArtNetOpCodes.OpVideoPallette
                Case ArtNetOpCodes.OpVideoData
                Case ArtNetOpCodes.OpMacMaster
                Case ArtNetOpCodes.OpMacSlave
                Case ArtNetOpCodes.OpFileTnMaster
                Case ArtNetOpCodes.OpFileFnMaster
                Case ArtNetOpCodes.OpFileFnReply
                Case ArtNetOpCodes.OpFirmwareMaster
                Case ArtNetOpCodes.OpFirmwareReply

                Case ArtNetOpCodes.OpIpProg
                    Call Me.ReceiveNodeConfig(Data, FromIP)
                Case ArtNetOpCodes.OpIpProgReply
                Case ArtNetOpCodes.OpMedia
                Case ArtNetOpCodes.OpMediaPatch
                Case ArtNetOpCodes.OpMediaControl
                Case ArtNetOpCodes.OpMediaControlReply
                Case ArtNetOpCodes.OpTimeCode
                Case ArtNetOpCodes.OpTimeSync
                Case ArtNetOpCodes.OpTrigger
                Case ArtNetOpCodes.OpDirectory
                Case ArtNetOpCodes.OpDirectoryReply

            End Select

        End If


    End Sub

    ''' <summary>
    ''' Builds a 236-byte reply: the bound IPv4 address at bytes 10–13, the client name padded to
    ''' bytes 44–107, port types at 186–189, output universes at 190–193 and the MAC at 201–206.
    ''' Errors are swallowed.
    ''' </summary>
    Private Sub SendPollReply(ByVal ToIP As System.Net.IPAddress, ByVal OutUniv1 As Byte, ByVal OutUniv2 As Byte, ByVal OutUniv3 As Byte, ByVal OutUniv4 As Byte, _
                              ByVal IsInp1 As Boolean, ByVal isInp2 As Boolean, ByVal isInp3 As Boolean, ByVal isInp4 As Boolean)

        Try

            Dim byteCountSend As Integer

            Dim BindIP As System.Net.IPAddress
            BindIP = _BindingOnLocalIP
            Dim X(235) As Byte

            X(0) = 65
            X(1) = 114
            X(2) = 116
            X(3) = 45
            X(4) = 78
            X(5) = 101
            X(6) = 116
            X(7) = 0
            X(8) = 0 'OpCode
            X(9) = 33 'OpCode
            X(10) = BindIP.GetAddressBytes(0)
            X(11) = BindIP.GetAddressBytes(1)
            X(12) = BindIP.GetAddressBytes(2)
            X(13) = BindIP.GetAddressBytes(3)
            X(14) = 54
            X(15) = 25
            X(16) = 1
            X(17) = 1
            X(18) = 0
            X(19) = 0
            X(20) = 34 'Firmware:
            X(21) = 64
            X(22) = 0
            X(23) = 230  'Rel.10

            X(24) = 69
            X(25) = 88
            X(26) = 65
            X(27) = 77
            X(28) = 80
            X(29) = 76
            X(30) = 69
            X(31) = 32
            X(32) = 86
            X(33) = 69
            X(34) = 78
            X(35) = 68
            X(36) = 79
            X(37) = 82
            X(38) = 32
            X(39) = 32
            X(40) = 32
            X(41) = 32
            X(42) = 32
            X(43) = 32

            ' Copies _ClientName one character at a time into the 64 bytes 44–107 and pads with
            ' spaces. "RDM-NODE 4x" fills bytes 44–54 and bytes 55–107 become spaces; a longer
            ' name is cut off at 64 characters.
            Dim Pos As Integer = 44
            Dim y As Int16

            Do
                y += 1
                If _ClientName <> "" Then
                    If _ClientName.Length >= y Then
                        X(Pos) = Asc(Mid(_ClientName, y, 1))
                    Else
                        X(Pos) = 32
                    End If
                Else
                    X(Pos) = 32
                End If
                Pos += 1
            Loop Until Pos = 108

            X(172) = 0 'Good Output_H
            X(173) = 4 'Good Output_L
            X(174) = 12 'Good Input
            X(175) = 12 'Good Input
            X(176) = 12 'Good Input
            X(177) = 12 'Good Input

            'Port Types
            X(186) = 0
            ' A port type byte is 1 for an input port and 0 otherwise.
            If IsInp1 = True Then X(186) = 1
            X(187) = 0
            If isInp2 = True Then X(187) = 1
            X(188) = 0
            If isInp3 = True Then X(188) = 1
            X(189) = 0
            If isInp4 = True Then X(189) = 1


            'Output Universe
            X(190) = OutUniv1
            X(191) = OutUniv2
            X(192) = OutUniv3
            X(193) = OutUniv4
            X(201) = _MACAddress(0)
            X(202) = _MACAddress(1)
            X(203) = _MACAddress(2)
            X(204) = _MACAddress(3)
            X(205) = _MACAddress(4)
            X(206) = _MACAddress(5)


            If NetClient Is Nothing = False Then
                Dim ipEndPoint As New System.Net.IPEndPoint(PollReplyAddress, 6454)
                byteCountSend = NetClient.Send(X, X.Length, ipEndPoint)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' This is a value type, so a copy taken from SenderListe must be written back to change the
    ''' stored entry.
    ''' </summary>
    Private Structure tpListOfSender
        Dim IPAddressText As String
        Dim SenderName As String
        Dim LastPollTime As Double
    End Structure
    ''' <summary>
    ''' Registers or refreshes the replying node and then raises Controller_ReceivedPollReply for
    ''' every reply, including those from known nodes. The name comes only from bytes 44–67,
    ''' trailing padding included. A known node gets a new timestamp, but its stored name is not
    ''' updated.
    ''' </summary>
    Private Sub CheckPollReply(ByVal IPText As String, ByVal bb() As Byte)
        'Geht grundsätzlich von der gesunden Bytestruktur aus
        'It Len = 239  Name = 44-107
        If bb.Length < 194 Then Exit Sub

        Dim SenderName As String = ""
        Dim IT As Integer
        For IT = 44 To 67
            SenderName = SenderName & Chr(bb(IT))
        Next
        Dim IsFound As Boolean = False
        Dim x As tpListOfSender
        Dim NewDevice As tpListOfSender
        'Gleicher Knoten
        Dim TimeNow As Double = New System.TimeSpan(Now.Ticks).TotalSeconds

        SyncLock SenderListe
            For idx As Integer = 0 To SenderListe.Count - 1
                x = SenderListe(idx)
                If x.IPAddressText = IPText Then
                    x.LastPollTime = TimeNow
                    ' Writes the modified copy back; without this the refreshed time would be
                    ' lost.
                    SenderListe(idx) = x
                    IsFound = True
                    Exit For
                End If
            Next
            If IsFound = False Then
                NewDevice = Nothing
                NewDevice.IPAddressText = IPText
                NewDevice.SenderName = SenderName
                NewDevice.LastPollTime = TimeNow
                SenderListe.Add(NewDevice)
            End If
        End SyncLock
        ' Raised outside the lock, so handlers do not hold SenderListe.
        RaiseEvent Controller_ReceivedPollReply(IPAddress.Parse(IPText), SenderName, bb(190), bb(191), bb(192), bb(193))
    End Sub


    ''' <summary>
    ''' Copies DMX data starting at byte 18 into the universe given by byte 14. A short packet
    ''' updates only the slots present: a 118-byte packet changes channels 1–100 and leaves the
    ''' rest. It does not set the dirty flag, so received values are not pushed out early by
    ''' SendUniverse.
    ''' </summary>
    Private Sub InData(ByVal bb() As Byte)

        If bb.Length < 15 Then Exit Sub

        Dim Universe As Int32 = bb(14)
        ' Universes above 127 are dropped without storing anything.
        If Universe > 127 Then Exit Sub

        If Universe > MaxReceiveUniverse Then MaxReceiveUniverse = Universe

        Dim CH As Integer
        For CH = 0 To 511
            If CH + 18 < bb.Length Then DMXMatrix(Universe)(CH) = bb(CH + 18)
        Next
        Me.State_ReceiveData = True
        CHECK_RECEIVEARTNET = True
    End Sub

    ''' <summary>
    ''' Runs at most once per distinct wall-clock second and removes nodes whose last reply is more
    ''' than 5 seconds old.
    ''' </summary>
    Private Sub CheckClearNode()
        'Clear Senderliste
        Static LastSecondCheck As Integer

        If Now.Second = LastSecondCheck Then Exit Sub
        LastSecondCheck = Now.Second

        Dim ToDel As New List(Of tpListOfSender)
        Dim x As tpListOfSender

        Dim TimeNow As Double = New System.TimeSpan(Now.Ticks).TotalSeconds

        SyncLock SenderListe
            ' Removal is deferred to a second pass because changing a List inside For Each over it
            ' throws.
            For Each x In SenderListe
                If Math.Abs(TimeNow - x.LastPollTime) > 5 Then
                    ToDel.Add(x)
                End If
            Next

            For Each x In ToDel
                SenderListe.Remove(x)
            Next
        End SyncLock
    End Sub
    ''' <summary>
    ''' Returns a copy, so changing the result does not affect the stored universe.
    ''' </summary>
    Function GetDMXbyUniverse(ByVal Univ As Integer) As Byte()
        Return DMXMatrix(Univ).ToArray
    End Function

    ''' <summary>
    ''' Takes the universe from byte 23, the offset where ArtTodRequest writes it, and leaves the
    ''' reply to the event handler.
    ''' </summary>
    Private Sub ReceiveArtTodRequest(ByVal data() As Byte, ByVal FromIP As IPAddress)
        'Eignen sich gut um zu Wissen wo die Knoten stehen, dann kann man manuellen PollReply schicken
        If data.Length < 24 Then Exit Sub
        Dim Universe As Byte = data(23)
        RaiseEvent RDM_ControllerRequestTod(Me, Universe, FromIP)

    End Sub
    ''' <summary>
    ''' Builds a 26-byte TOD request. The opcode bytes 0 and 0x80 give 32768 (OpTodRequest), and the
    ''' universe is at byte 23. An invalid NodeIP string throws to the caller.
    ''' </summary>
    Sub ArtTodRequest(ByVal Universe As Byte, ByVal NodeIP As String)
        'Controller frägt alle Knoten nach IDs in   ART-RDM OpTodRequest ab   
        Dim bbx As New List(Of Byte)
        bbx.AddRange(New Byte() {65, 114, 116, 45, 78, 101, 116, 0})
        bbx.AddRange(New Byte() {&H0, &H80})
        bbx.AddRange(New Byte() {&H0, &HE})
        bbx.Add(&H0) 'Filler
        bbx.Add(&H0) ' Unterumg.Addr
        bbx.AddRange(New Byte() {&H0, &H0, &H0, &H0, &H0, &H0, &H0}) 'Filler
        bbx.Add(&H0) 'Command ResponseAddress ' >1 Allways Zero
        bbx.Add(&H0) 'AddCount ' >1 Allways Zero


        bbx.Add(Universe)
        bbx.Add(&H0) 'CommandFormat ' >0 RDM V1.0 1.0
        bbx.Add(&H0) 'Filler ' >0
        If NetClient Is Nothing = False Then
            Dim PanelIPAddress As System.Net.IPAddress = IPAddress.Parse(NodeIP)
            Dim ipEndPoint As New System.Net.IPEndPoint(PanelIPAddress, 6454)
            Dim byteCountSend As Integer = NetClient.Send(bbx.ToArray, bbx.Count, ipEndPoint)
        End If

    End Sub

    ''' <summary>
    ''' Reads the universe from byte 23 and a UID count from bytes 24–25, high byte first. UIDs are
    ''' taken six bytes at a time from offset 28, and any offset whose six bytes would run past the
    ''' packet end is skipped. Each UID becomes two-digit uppercase hex joined by dots: 12 34 AB 00
    ''' 00 01 gives "12.34.AB.00.00.01".
    ''' </summary>
    Private Sub TodReceived(ByVal data() As Byte, ByVal FromIP As IPAddress)
        'Node to Controller
        'Connecting Devices
        If data.Length < 26 Then Exit Sub
        Dim Universe As Byte = data(23)
        Dim UDC2 As Byte = data(24)
        Dim UDC1 As Byte = data(25)
        Dim UserDefinedCount As Integer = UDC2 * 256 + UDC1
        Dim lstUID As New List(Of String)

        Dim CheckLin As Integer = UserDefinedCount * 6
        For IDPnrID As Integer = 0 To CheckLin Step 6

            Dim x0 As Integer = 28 + IDPnrID
            'TestStruc   RDM-Motor (0010.E0 00.00.00.36.42 
            'Was Data is:   
            '00.00.00.36.02	0010 E000 0000000000000000000017 1447939800005637
            '00.00.00.36.42	0010 E0 00 00 00 00 36 42

            If x0 + 5 > data.Length - 1 Then

            Else
                Dim IDP(5) As Byte
                IDP(0) = data(x0 + 0)
                IDP(1) = data(x0 + 1)
                IDP(2) = data(x0 + 2)
                IDP(3) = data(x0 + 3)
                IDP(4) = data(x0 + 4)
                IDP(5) = data(x0 + 5)
                Dim uid As String = ""
                For Each by As Byte In IDP
                    Dim a As String = Hex(by)
                    If Len(a) = 1 Then a = "0" & a
                    uid &= a & "."
                Next
                If uid <> "" Then
                    ' Removes the trailing dot left by the loop.
                    uid = Left(uid, Len(uid) - 1)
                    lstUID.Add(uid)
                End If

            End If

        Next
        RaiseEvent RDM_TodReceived(Me, Universe, FromIP, lstUID)
    End Sub


    ''' <summary>
    ''' Reads bytes 21–23 without a length check, so a packet under 24 bytes throws. It raises the
    ''' same event as a TOD request.
    ''' </summary>
    Private Sub ArtTodControl(ByVal data() As Byte, ByVal FromIP As IPAddress)
        'Controller to Node
        'Flush DeviceTable
        'Flush DeviceTable and do Discovery
        'RDM interne Adresse. 7 Byte 
        Dim AddCountHi As Byte = data(21)
        Dim AddCountLo As Byte = data(22)
        Dim Universe As Byte = data(23)
        RaiseEvent RDM_ControllerRequestTod(Me, Universe, FromIP)
    End Sub

    ''' <summary>
    ''' Builds a TOD data packet. The opcode is 0x81*256 = 33024 (OpTodData), byte 22 is 0 when UIDs
    ''' exist and 0xFF otherwise, the universe is at byte 23 and the count is at bytes 24–25 high
    ''' byte first. UIDs start at byte 28, the offsets TodReceived reads.
    ''' </summary>
    Sub ArtTodData(ByVal Universe As Byte, ByVal RDMUIDList As List(Of String), ByVal SendToIP As System.Net.IPAddress)
        'Node to Controller
        '    USer Edfined Count salle sein

        Dim RDMResponseType As Byte = 0
        Dim bb As New List(Of Byte)
        bb.AddRange(New Byte() {65, 114, 116, 45, 78, 101, 116, 0})
        bb.AddRange(New Byte() {0, &H81})
        bb.AddRange(New Byte() {0, &HE})
        bb.Add(0) 'Filler 0
        bb.Add(1) 'Filler 0
        bb.AddRange(New Byte() {0, 0, 0, 0, 0, 0, 0})
        bb.Add(RDMResponseType)
        If RDMUIDList.Count > 0 Then
            bb.Add(0)
        Else
            bb.Add(&HFF)
        End If
        bb.Add(Universe)
        ' Splits the count into high and low bytes: 300 UIDs give 1 and 300 − 256 = 44.
        Dim UserDefinedCount As Int32 = Int(RDMUIDList.Count / 256)
        Dim UserDefinedCountLo As Int32 = RDMUIDList.Count - (UserDefinedCount * 256)

        bb.Add(UserDefinedCount)
        bb.Add(UserDefinedCountLo)

        Dim PathCount As Integer = Int((RDMUIDList.Count - 1) / 200) + 1

        bb.Add(0) 'Path
        bb.Add(UserDefinedCountLo) 'Path

        ' Each dot-separated part is parsed as hex and adds one byte, so the six-part strings
        ' TodReceived produces turn back into six bytes. A part above FF makes bb.Add overflow.
        For i As Integer = 0 To RDMUIDList.Count - 1
            Dim UID As String = RDMUIDList(i)
            Dim sP() As String = Split(UID, ".")
            For Each x1 As String In sP
                Dim HX As Integer = Convert.ToInt32(x1, 16)
                bb.Add(HX)
            Next
        Next

        If NetClient Is Nothing = False Then
            Dim ipEndPoint As New System.Net.IPEndPoint(SendToIP, 6454)
            Dim byteCountSend As Integer = NetClient.Send(bb.ToArray, bb.Count, ipEndPoint)
        End If

    End Sub


    ''' <summary>
    ''' Sends an RDM packet. The opcode is 0x83*256 = 33536 (OpRdm), the universe is at byte 23 and
    ''' SendData follows from byte 24. A Universe above 255 makes b.Add throw, and an empty SendData
    ''' sends the 24-byte header alone.
    ''' </summary>
    Public Sub ArtCommand(ByVal Universe As Integer, ByVal SendData() As Byte, ByVal ToIP As IPAddress)

        Dim b As New List(Of Byte)
        b.AddRange(New Byte() {65, 114, 116, 45, 78, 101, 116, 0})
        b.AddRange(New Byte() {&H0, &H83}) 'OpCode  03 i
        b.AddRange(New Byte() {&H0, &HE}) 'Version 14
        b.Add(0) 'Filler 1. Bit
        b.Add(1) 'Esta Code Hi
        b.AddRange(New Byte() {0, 0, 0, 0, 0, 0, 0})
        b.Add(0)
        b.Add(0)
        b.Add(Universe)
        Dim W As New List(Of Byte)
        W.AddRange(SendData)

        If W.Count >= 1 Then b.AddRange(W.GetRange(0, W.Count))

        If NetClient Is Nothing = False Then
            Dim ipEndPoint As New System.Net.IPEndPoint(ToIP, 6454)
            Dim byteCountSend As Integer = NetClient.Send(b.ToArray, b.Count, ipEndPoint)
        End If
    End Sub


    ''' <summary>
    ''' Handles opcode 33537 packets. The payload is every byte from 24 to the end (a 30-byte packet
    ''' gives 6 bytes), and it is passed to handlers in the ByRef parameter while the first data
    ''' argument is Nothing.
    ''' </summary>
    Private Sub ArtRDM_InController(ByVal Data() As Byte, ByVal FromIP As IPAddress)
        'Controller ->   Node
        'RDM Directlink. RDM-PC in, Empfangsbestätigung retour.

        If Data.Length < 24 Then Exit Sub
        Dim RDMResponseType As Byte = Data(21)
        Dim SubDevice1 As Byte = Data(22)
        Dim Universe As Byte = Data(23)
        Dim LenOf As Integer = Data.Length - 23

        Dim ByteToSend(LenOf - 2) As Byte
        Array.Copy(Data, 24, ByteToSend, 0, LenOf - 1)
        RaiseEvent RDM_Data(Me, Universe, Nothing, ByteToSend)
    End Sub

    ''' <summary>
    ''' Handles OpRdm packets. It takes the same payload, adds the RDM start code 0xCC when it is
    ''' missing, raises RDM_Data, and sends any handler response of 20 bytes or more back to FromIP
    ''' as opcode 33537. A 24-byte packet leaves an empty payload, so ByteToSend(0) throws and
    ''' StartThread drops the packet.
    ''' </summary>
    Private Sub ArtRDM_InNode(ByVal Data() As Byte, ByVal FromIP As IPAddress)
        'Node ->    Controller
        'RDM Directlink. RDM-PC in, Empfangsbestätigung retour.

        If Data.Length < 24 Then Exit Sub
        Dim RDMResponseType As Byte = Data(21)
        Dim SubDevice1 As Byte = Data(22)


        Dim Universe As Byte = Data(23)
        Dim LenOf As Integer = Data.Length - 23

        Dim ByteToSend(LenOf - 2) As Byte
        Array.Copy(Data, 24, ByteToSend, 0, LenOf - 1)

        Dim x As New List(Of Byte)
        If ByteToSend(0) <> &HCC Then
            x.Add(&HCC)
            x.AddRange(ByteToSend)
        Else
            x.AddRange(ByteToSend)
        End If

        Dim ResponseDataFromDevice() As Byte = Nothing
        RaiseEvent RDM_Data(Me, Universe, x.ToArray, ResponseDataFromDevice)
        ' With no handler response the array becomes one byte long, so it passes the empty check
        ' but is stopped by the 20-byte check, and nothing is sent.
        If ResponseDataFromDevice Is Nothing Then ReDim ResponseDataFromDevice(0)
        If ResponseDataFromDevice.Length <= 0 Then Exit Sub
        Dim T As String = "SC SB LN|d1 d2 d3 d4 d5 d6|s1 s2 s3 s4 s5 s6|TN ID MC|SUBDV|CM|PARID|PL|"

        Dim m As String = ""
        For Each by As Byte In x

            Dim a As String = Hex(by)
            If a.Length = 1 Then a = "0" & a
            m &= a & " "
        Next
        Dim n As String = ""
        For Each by As Byte In ResponseDataFromDevice

            Dim a As String = Hex(by)
            If a.Length = 1 Then a = "0" & a
            n &= a & " "
        Next

        If ResponseDataFromDevice.Length < 20 Then Exit Sub
        Dim PartnerID As Integer = ResponseDataFromDevice(18) * 256 + ResponseDataFromDevice(19)


        Dim bbx As New List(Of Byte)
        bbx.AddRange(New Byte() {65, 114, 116, 45, 78, 101, 116, 0})
        ' Bytes 1 and 0x83 give 33537, which the dispatcher routes to ArtRDM_InController on the
        ' receiving side.
        bbx.AddRange(New Byte() {&H1, &H83}) 'OpCode  03 i
        bbx.AddRange(New Byte() {&H0, &HE}) 'Version 14
        bbx.Add(0) 'Filler 1. Bit
        bbx.Add(1)
        bbx.AddRange(New Byte() {0, 0, 0, 0, 0, 0, 0})
        bbx.Add(0)
        bbx.Add(0)

        bbx.Add(Universe)

        Dim W As New List(Of Byte)
        W.AddRange(ResponseDataFromDevice)

        If W.Count >= 1 Then bbx.AddRange(W.GetRange(0, W.Count))
        If NetClient Is Nothing = False Then
            Dim ipEndPoint As New System.Net.IPEndPoint(FromIP, 6454)
            Dim byteCountSend As Integer = NetClient.Send(bbx.ToArray, bbx.Count, ipEndPoint)
        End If

    End Sub

#Region "Controller Poll"
    ''' <summary>
    ''' Controller-side name for Poll: same packet and same silent error handling.
    ''' </summary>
    Sub Controller_SendPoll(ByVal ToIP As IPAddress)
        Poll(ToIP)
    End Sub
    ''' <summary>
    ''' Like every event raised from received packets, it runs on ArtNetThread, not the caller's
    ''' thread.
    ''' </summary>
    Event Node_ReceivePoll(ByVal FromIP As IPAddress)

    ' RDM Module Response, Wenn Node-Poll
    Sub Node_SendPollReply(ByVal ToIP As IPAddress, ByVal OutUniv1 As Byte, ByVal OutUniv2 As Byte, ByVal OutUniv3 As Byte, ByVal OutUniv4 As Byte, ByVal IsInp1 As Boolean, ByVal IsInp2 As Boolean, ByVal IsInp3 As Boolean, ByVal IsInp4 As Boolean)
        SendPollReply(ToIP, OutUniv1, OutUniv2, OutUniv3, OutUniv4, IsInp1, IsInp2, IsInp3, IsInp4)
    End Sub
    'Controller PollReply Signaling
    Event Controller_ReceivedPollReply(ByVal FromNode As IPAddress, ByVal NodeName As String, ByVal OutUniv1 As Byte, ByVal OutUniv2 As Byte, ByVal OutUniv3 As Byte, ByVal OutUniv4 As Byte)


#End Region

#Region "Node Configuration"
    ''' <summary>
    ''' Builds a 35-byte IP programming packet. The opcode is 0xF8*256 = 63488 (OpIpProg), the
    ''' command is at byte 14, the IP is at 16–19, the mask at 20–23, universes at 27–30 and input
    ''' flags at 31–34. These are exactly the length and offsets ReceiveNodeConfig accepts; IPv6
    ''' arguments would lengthen it so a receiver rejects it.
    ''' </summary>
    Sub Server_SendNodeConfig(ByVal ToIP As IPAddress, ByVal NewIP As IPAddress, ByVal NewSubNetMask As IPAddress, ByVal UnivPort1 As Byte, ByVal UnivPort2 As Byte, ByVal UnivPort3 As Byte, ByVal UnivPort4 As Byte, ByVal IsInp1 As Boolean, ByVal IsInp2 As Boolean, ByVal IsInp3 As Boolean, ByVal IsInp4 As Boolean)

        'Program IP
        Dim bb As New List(Of Byte)
        bb.AddRange(New Byte() {65, 114, 116, 45, 78, 101, 116, 0})
        bb.AddRange(New Byte() {&H0, &HF8})
        bb.AddRange(New Byte() {&H0, &HE})
        bb.Add(&H0) 'Filler1
        bb.Add(&H0) 'Filler2
        bb.Add(&H80) 'Command Default / Manual DHCP 40 / Prog Ip-Mask 80
        bb.Add(&H0) 'Filler4
        bb.AddRange(NewIP.GetAddressBytes) 'D
        bb.AddRange(NewSubNetMask.GetAddressBytes) 'D
        bb.Add(&H19) 'Port1 Device to ART-NET Universe Primary(Default)
        bb.Add(&H36) 'Port2 Device to ART-NET Universe Primary(Default)
        bb.Add(&H0) ' PC Port
        bb.Add(UnivPort1)
        bb.Add(UnivPort2)
        bb.Add(UnivPort3)
        bb.Add(UnivPort4)
        If IsInp1 = False Then
            bb.Add(&H0)
        Else
            bb.Add(&H1)
        End If
        If IsInp2 = False Then
            bb.Add(&H0)
        Else
            bb.Add(&H1)
        End If
        If IsInp3 = False Then
            bb.Add(&H0)
        Else
            bb.Add(&H1)
        End If
        If IsInp4 = False Then
            bb.Add(&H0)
        Else
            bb.Add(&H1)
        End If

        If NetClient Is Nothing = False Then
            Dim ipEndPoint As New System.Net.IPEndPoint(ToIP, 6454)
            Dim byteCountSend As Integer = NetClient.Send(bb.ToArray, bb.Count, ipEndPoint)
        End If
    End Sub

    ''' <summary>
    ''' Accepts only packets of exactly 35 bytes and treats any nonzero flag byte as an input port.
    ''' It only raises Node_ChangeIP; the socket stays bound to its current address.
    ''' </summary>
    Private Sub ReceiveNodeConfig(ByVal Data() As Byte, ByVal FromIP As IPAddress)
        Try
            If Data.Length <> 35 Then Exit Sub
            Dim IP() As Byte = {Data(16), Data(17), Data(18), Data(19)}
            Dim [SUB]() As Byte = {Data(20), Data(21), Data(22), Data(23)}
            Dim DestUniverse1 As Byte = Data(27)
            Dim DestUniverse2 As Byte = Data(28)
            Dim DestUniverse3 As Byte = Data(29)
            Dim DestUniverse4 As Byte = Data(30)
            Dim IsInp1 As Boolean = False
            Dim IsInp2 As Boolean = False
            Dim IsInp3 As Boolean = False
            Dim IsInp4 As Boolean = False
            If Data(31) > 0 Then IsInp1 = True
            If Data(32) > 0 Then IsInp2 = True
            If Data(33) > 0 Then IsInp3 = True
            If Data(34) > 0 Then IsInp4 = True
            RaiseEvent Node_ChangeIP(FromIP, New IPAddress(IP), New IPAddress([SUB]), DestUniverse1, DestUniverse2, DestUniverse3, DestUniverse4, IsInp1, IsInp2, IsInp3, IsInp4)
        Catch ex As Exception

        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Each value is the opcode read as byte 9*256 + byte 8, which matches how the dispatcher
    ''' builds OpCode. For example, OpDMXOutput 20480 is bytes 0 and 80.
    ''' </summary>
    Public Enum ArtNetOpCodes

        OpPoll = 8192
        OpPollReply = 8448
        OpDiagData = 8960
        OpCommand = 9216
        OpDMXOutput = 20480
        OpNzs = 20736
        OpAddress = 24576
        OpDMXInput = 28672
        OpTodRequest = 32768
        OpTodData = 33024
        OpTodControl = 33280
        OpRdm = 33536
        OpRdmSub = 33792
        OpVideoSetup = 40976
        OpVideoPallette = 40992
        OpVideoData = 41024
        OpMacMaster = 61440
        OpMacSlave = 61696
        OpFirmwareMaster = 61952
        OpFirmwareReply = 62208
        OpFileTnMaster = 62464
        OpFileFnMaster = 62720
        OpFileFnReply = 62976
        OpIpProg = 63488
        OpIpProgReply = 63744
        OpMedia = 36864
        OpMediaPatch = 37120
        OpMediaControl = 37376
        OpMediaControlReply = 37632
        OpTimeCode = 38656
        OpTimeSync = 38912
        OpTrigger = 39168
        OpDirectory = 39424
        OpDirectoryReply = 39680
    End Enum


End Class
