' Stand-in for the WECS II controller (a device that is not rebuilt here).
' It binds UDP port 5959 on a loopback address and answers the packets that the program's
' TDradatoNetworkConnection writes, from its own state: DMX values, current show, play time,
' timeplaner state, faders, volume, digital inputs/outputs and a few simulated RDM devices
' (RdmStandIn.vb). The packet layouts are listed in README.md beside this file.
Imports System.Threading

Namespace WecsController

    ''' <summary>
    ''' The controller stand-in. New, set the properties, then Start(ip); Stop ends it. All state is
    ''' readable while it runs, so a test can start it in-process and check what arrived.
    ''' </summary>
    Public Class WecsControllerStandIn
        Implements IDisposable

        Public Const Port As Integer = 5959
        Public Const HeaderLength As Integer = 20

        ' Packet types, as TDradatoNetworkConnection.PaketTypeDefines (TDradatoNetworkConnection.vb:39-68).
        Public Const Poll As Short = &H1000S
        Public Const PollReply As Short = &H10FFS
        Public Const SendDMX As Short = &H1100S
        Public Const ReceiveDMX As Short = &H1200S
        Public Const DMXReply As Short = &H12FFS
        Public Const DIState As Short = &H1300S
        Public Const DIStateReply As Short = &H13FFS
        Public Const DOState As Short = &H1400S
        Public Const DOStateReply As Short = &H14FFS
        Public Const DiscState As Short = &H1700S
        Public Const DiscStateReply As Short = &H17FFS
        Public Const Discovery As Short = &H1800S
        Public Const DiscoveryReply As Short = &H18FFS
        Public Const RDM As Short = &H1900S
        Public Const RDMReply As Short = &H19FFS
        Public Const VISU As Short = &H2000S
        Public Const DUMP As Short = &H2100S
        Public Const Command As Short = &H2200S
        Public Const CommandReply As Short = &H22FFS
        Public Const Setup As Short = &H2300S
        Public Const DiscShortMessage As Short = &H2400S
        Public Const DiscShortMessageReply As Short = &H24FFS
        Public Const GetSensorDefinition As Short = &H2500S
        Public Const GetSensorDefinitionReply As Short = &H25FFS
        Public Const GetSensorValue As Short = &H2600S
        Public Const GetSensorValueReply As Short = &H26FFS
        Public Const Identify As Short = &H2700S
        Public Const IdentifyReply As Short = &H27FFS

        ' Command codes, as TDradatoNetworkConnection.CommandTypeDefines (TDradatoNetworkConnection.vb:70-84).
        Public Const CMD_LISTCOUNT As Byte = &H10
        Public Const CMD_LISTENTRY As Byte = &H11
        Public Const CMD_RUN As Byte = &H12
        Public Const CMD_ABORT As Byte = &H13
        Public Const CMD_TIMEPLANER As Byte = &H14
        Public Const CMD_SETFADER As Byte = &H15
        Public Const CMD_GETCURRENTSHOW As Byte = &H16
        Public Const CMD_GETCURRENTPLAYTIME As Byte = &H17
        Public Const CMD_GETVOLUME As Byte = &H18
        Public Const CMD_SETVOLUME As Byte = &H19
        Public Const CMD_GETTIMEPLANERSTATE As Byte = &H1A

        ' Controller type numbers sent in PollReply, as TNetwork.WECSTYPES numbers them.
        Public Const TYPE_WECS512 As Short = 1
        Public Const TYPE_WECS1024 As Short = 2
        Public Const TYPE_WECS512_Rentelin As Short = 3
        Public Const TYPE_WECS1024_Rentelin As Short = 4

        Private ReadOnly _lock As New Object
        Private _socket As Socket
        Private _thread As Thread
        Private _running As Boolean
        Private _ip As IPAddress

        ' State
        Private ReadOnly _dmx(65536) As Byte
        Private _dmxPackets As Integer
        Private _currentShow As String = ""
        Private ReadOnly _playClock As New Diagnostics.Stopwatch
        Private _timePlanerEnabled As Boolean = False
        Private _timePlanerReloads As Integer
        Private _volume As Byte = 200
        Private ReadOnly _faders(255) As Byte
        Private ReadOnly _di(7) As Boolean
        Private ReadOnly _do(7) As Boolean
        Private ReadOnly _packetCounts As New Dictionary(Of Short, Integer)
        Private ReadOnly _log As New List(Of String)

        ''' <summary>The simulated RDM devices behind the controller.</summary>
        Public ReadOnly Property RdmSide As New RdmStandIn()

        ''' <summary>Name sent in PollReply.</summary>
        Public Property DeviceName As String = "WECS-II-STANDIN"
        ''' <summary>Type number sent in PollReply (TYPE_...).</summary>
        Public Property DeviceType As Short = TYPE_WECS1024
        ''' <summary>Number of DMX channels the controller drives (512 or 1024): what ReceiveDMX returns by default.</summary>
        Public Property ChannelCount As Short = 1024
        ''' <summary>
        ''' The controller's show folder (its "sdcard"). When set, RUN accepts only a show whose file
        ''' is in it, and LISTCOUNT/LISTENTRY list its *.wds files. When empty, RUN accepts any name.
        ''' </summary>
        Public Property ShowFolder As String = ""
        ''' <summary>Write each packet line to the console (the command-line program sets it).</summary>
        Public Property PrintToConsole As Boolean = False
        ''' <summary>Raised once per handled packet with the printed line.</summary>
        Public Event PacketHandled(ByVal line As String)

        Public ReadOnly Property IPAddress As IPAddress
            Get
                Return _ip
            End Get
        End Property

        Public ReadOnly Property IsRunning As Boolean
            Get
                Return _running
            End Get
        End Property

        ''' <summary>
        ''' Binds UDP 5959 on ip (loopback only, 127.0.0.0/8) and starts the receive thread.
        ''' </summary>
        Public Sub Start(Optional ByVal ip As String = "127.0.0.2")
            Dim addr As IPAddress = System.Net.IPAddress.Parse(ip)
            If Not System.Net.IPAddress.IsLoopback(addr) OrElse addr.AddressFamily <> AddressFamily.InterNetwork Then
                Throw New ArgumentException("The stand-in binds only IPv4 loopback addresses (127.0.0.0/8): " & ip)
            End If
            If _running Then Throw New InvalidOperationException("Already started")
            Dim s As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            s.ExclusiveAddressUse = False
            s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            s.ReceiveBufferSize = 65535
            s.SendBufferSize = 65535
            s.Bind(New IPEndPoint(addr, Port))
            s.ReceiveTimeout = 200
            _socket = s
            _ip = addr
            _running = True
            _thread = New Thread(AddressOf ReceiveLoop)
            _thread.IsBackground = True
            _thread.Name = "WECS stand-in " & ip
            _thread.Start()
            Report("listening on " & ip & ":" & Port & " as " & TypeName(DeviceType) & " [" & DeviceName & "]")
        End Sub

        Public Sub [Stop]()
            If Not _running Then Return
            _running = False
            Try
                _socket.Close()
            Catch
            End Try
            If _thread IsNot Nothing AndAlso Thread.CurrentThread IsNot _thread Then _thread.Join(2000)
            _thread = Nothing
            _socket = Nothing
            Report("stopped")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
        End Sub

#Region "State readable from outside"
        ''' <summary>Value of a long DMX address (line * 512 + channel, so 1..1024 for two lines).</summary>
        Public Function GetDmxValue(ByVal longAddress As Integer) As Byte
            SyncLock _lock
                If longAddress < 0 OrElse longAddress > 65536 Then Return 0
                Return _dmx(longAddress)
            End SyncLock
        End Function

        Public Function GetDmxValues(ByVal firstAddress As Integer, ByVal count As Integer) As Byte()
            Dim r(count - 1) As Byte
            SyncLock _lock
                For i As Integer = 0 To count - 1
                    Dim a As Integer = firstAddress + i
                    If a >= 0 AndAlso a <= 65536 Then r(i) = _dmx(a)
                Next
            End SyncLock
            Return r
        End Function

        ''' <summary>Number of SendDMX packets received.</summary>
        Public ReadOnly Property DmxPacketCount As Integer
            Get
                SyncLock _lock
                    Return _dmxPackets
                End SyncLock
            End Get
        End Property

        ''' <summary>Name of the running show ("" when none), as RUN gave it.</summary>
        Public ReadOnly Property CurrentShow As String
            Get
                SyncLock _lock
                    Return _currentShow
                End SyncLock
            End Get
        End Property

        ''' <summary>Milliseconds since RUN of the current show (0 when none).</summary>
        Public ReadOnly Property PlayTimeMs As Integer
            Get
                SyncLock _lock
                    If _currentShow = "" Then Return 0
                    Return CInt(Math.Min(Integer.MaxValue, _playClock.ElapsedMilliseconds))
                End SyncLock
            End Get
        End Property

        Public Property TimePlanerEnabled As Boolean
            Get
                SyncLock _lock
                    Return _timePlanerEnabled
                End SyncLock
            End Get
            Set(ByVal value As Boolean)
                SyncLock _lock
                    _timePlanerEnabled = value
                End SyncLock
            End Set
        End Property

        ''' <summary>How often TIMEPLANER 2 (reload the plans, sent after an export) arrived.</summary>
        Public ReadOnly Property TimePlanerReloadCount As Integer
            Get
                SyncLock _lock
                    Return _timePlanerReloads
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property Volume As Byte
            Get
                SyncLock _lock
                    Return _volume
                End SyncLock
            End Get
        End Property

        Public Function GetFader(ByVal index As Integer) As Byte
            SyncLock _lock
                Return _faders(index And 255)
            End SyncLock
        End Function

        ''' <summary>Sets digital input 0..7 (what DIState reports), as a switch on the device would.</summary>
        Public Sub SetDigitalInput(ByVal index As Integer, ByVal state As Boolean)
            SyncLock _lock
                _di(index) = state
            End SyncLock
        End Sub

        Public Function GetDigitalInput(ByVal index As Integer) As Boolean
            SyncLock _lock
                Return _di(index)
            End SyncLock
        End Function

        Public Function GetDigitalOutput(ByVal index As Integer) As Boolean
            SyncLock _lock
                Return _do(index)
            End SyncLock
        End Function

        ''' <summary>How many packets of a type (request type, e.g. Poll) were handled.</summary>
        Public Function PacketCount(ByVal packetType As Short) As Integer
            SyncLock _lock
                Dim n As Integer = 0
                _packetCounts.TryGetValue(packetType, n)
                Return n
            End SyncLock
        End Function

        ''' <summary>The last (up to 2000) printed lines.</summary>
        Public Function GetLog() As List(Of String)
            SyncLock _lock
                Return New List(Of String)(_log)
            End SyncLock
        End Function

        ''' <summary>Show names LISTCOUNT/LISTENTRY report: the *.wds files of ShowFolder, sorted.</summary>
        Public Function ListShows() As List(Of String)
            Dim r As New List(Of String)
            If ShowFolder <> "" AndAlso IO.Directory.Exists(ShowFolder) Then
                For Each f In IO.Directory.GetFiles(ShowFolder, "*.wds")
                    r.Add(IO.Path.GetFileName(f))
                Next
                r.Sort(StringComparer.OrdinalIgnoreCase)
            End If
            Return r
        End Function
#End Region

#Region "Receive and reply"
        Private Sub ReceiveLoop()
            Dim buf(65535) As Byte
            While _running
                Dim remote As EndPoint = New IPEndPoint(System.Net.IPAddress.Any, 0)
                Dim n As Integer
                Try
                    n = _socket.ReceiveFrom(buf, remote)
                Catch ex As SocketException
                    If ex.SocketErrorCode = SocketError.TimedOut OrElse ex.SocketErrorCode = SocketError.WouldBlock Then Continue While
                    If Not _running Then Exit While
                    Continue While ' e.g. connection reset after a reply to a closed port
                Catch ex As ObjectDisposedException
                    Exit While
                End Try
                If n <= 0 Then Continue While
                Dim packet(n - 1) As Byte
                Array.Copy(buf, packet, n)
                Try
                    HandlePacket(packet, CType(remote, IPEndPoint))
                Catch ex As Exception
                    Report("error handling packet: " & ex.Message)
                End Try
            End While
        End Sub

        ''' <summary>
        ''' Header as CreateHeader/SendMessage write it and GetHeaderInformation reads it
        ''' (TDradatoNetworkConnection.vb:176-187, 408-467): 0-3 "SNOA", 4-7 sender IP, 8-11 receiver
        ''' IP, 12 transaction number, 13-14 type Int16 LE, 15-18 payload length Int32 LE, 19 zero,
        ''' payload from 20.
        ''' </summary>
        Private Sub HandlePacket(ByVal p As Byte(), ByVal remote As IPEndPoint)
            If Not System.Net.IPAddress.IsLoopback(remote.Address) Then
                Report("dropped packet from non-loopback " & remote.ToString)
                Return
            End If
            If p.Length < HeaderLength OrElse p(0) <> 83 OrElse p(1) <> 78 OrElse p(2) <> 79 OrElse p(3) <> 65 Then
                Report("ignored " & p.Length & " bytes from " & remote.ToString & ": no SNOA header")
                Return
            End If
            Dim senderIP As String = p(4) & "." & p(5) & "." & p(6) & "." & p(7)
            Dim receiverIP As String = p(8) & "." & p(9) & "." & p(10) & "." & p(11)
            Dim tn As Byte = p(12)
            Dim type As Short = BitConverter.ToInt16(p, 13)
            Dim declared As Integer = BitConverter.ToInt32(p, 15)
            ' The payload is every byte after the header, as ReceiveData reads it (TDradatoNetworkConnection.vb:389-397).
            Dim payload(p.Length - HeaderLength - 1) As Byte
            Array.Copy(p, HeaderLength, payload, 0, payload.Length)

            SyncLock _lock
                Dim c As Integer = 0
                _packetCounts.TryGetValue(type, c)
                _packetCounts(type) = c + 1
            End SyncLock

            Dim prefix As String = TypeLabel(type) & " tn=" & tn & " from " & senderIP & " (" & remote.ToString & ")" &
                If(receiverIP <> _ip.ToString, " to " & receiverIP, "") &
                If(declared <> payload.Length, " len=" & declared & "/" & payload.Length, " len=" & payload.Length) & ": "

            Dim reply As Byte() = Nothing
            Dim note As String
            Select Case type
                Case Poll
                    reply = BuildPollReply()
                    note = "PollReply " & TypeName(DeviceType) & " [" & DeviceName & "]"
                Case SendDMX
                    note = HandleSendDMX(payload)
                Case ReceiveDMX
                    reply = HandleReceiveDMX(payload, note)
                Case DIState
                    reply = DigitalStates(_di)
                    note = "DI " & BitsText(_di)
                Case DOState
                    reply = HandleDOState(payload, note)
                Case Command
                    reply = HandleCommand(payload, note)
                Case DiscState, Discovery, RDM, DiscShortMessage, GetSensorDefinition, GetSensorValue, Identify
                    Dim dmxCopy As Func(Of Integer, Byte) = AddressOf GetDmxValue
                    reply = RdmSide.Handle(type, payload, dmxCopy, note)
                Case VISU, DUMP, Setup
                    note = "accepted, no reply (the program expects none)"
                Case Else
                    note = "unknown packet type &H" & Hex(type) & ", no reply"
            End Select

            ' A reply is the request type with the low byte set to FF (TDradatoNetworkConnection.vb:35-41).
            If reply IsNot Nothing Then
                Dim replyType As Short = CShort(type Or &HFFS)
                SendReply(remote, senderIP, tn, replyType, reply)
                note &= " -> " & TypeLabel(replyType) & " len=" & reply.Length
            End If
            Report(prefix & note)
        End Sub

        Private Sub SendReply(ByVal remote As IPEndPoint, ByVal toIP As String, ByVal tn As Byte, ByVal replyType As Short, ByVal payload As Byte())
            Dim d As New List(Of Byte)
            d.AddRange(New Byte() {83, 78, 79, 65})
            d.AddRange(_ip.GetAddressBytes())
            Dim toAddr As IPAddress = Nothing
            If System.Net.IPAddress.TryParse(toIP, toAddr) AndAlso toAddr.AddressFamily = AddressFamily.InterNetwork Then
                d.AddRange(toAddr.GetAddressBytes())
            Else
                d.AddRange(remote.Address.GetAddressBytes())
            End If
            d.Add(tn)
            d.AddRange(BitConverter.GetBytes(replyType))
            d.AddRange(BitConverter.GetBytes(payload.Length))
            d.Add(0)
            d.AddRange(payload)
            ' Replies go back to where the request came from, which is a loopback address (checked above).
            _socket.SendTo(d.ToArray(), remote)
        End Sub

        ''' <summary>
        ''' PollReply payload as TNetwork reads it: byte 0 the type (TNetwork.WECSTYPES), then the
        ''' device name in ASCII ending with a zero byte.
        ''' </summary>
        Private Function BuildPollReply() As Byte()
            Dim d As New List(Of Byte)
            d.Add(CByte(DeviceType And 255))
            d.AddRange(System.Text.Encoding.ASCII.GetBytes(DeviceName))
            d.Add(0)
            Return d.ToArray()
        End Function

        ''' <summary>
        ''' SendDMX payload: records of channel UInt16 LE (the long DMX address, line * 512 + channel)
        ''' and one value byte, as TFadeMath writes WECSBuffer (TFadeMath.vb:56-79, 101-110, 179-204).
        ''' No reply: SendMessage waits for none (TDradatoNetworkConnection.vb:160).
        ''' </summary>
        Private Function HandleSendDMX(ByVal payload As Byte()) As String
            Dim records As Integer = payload.Length \ 3
            Dim shown As New List(Of String)
            SyncLock _lock
                _dmxPackets += 1
                For i As Integer = 0 To records - 1
                    Dim ch As Integer = BitConverter.ToUInt16(payload, i * 3)
                    Dim v As Byte = payload(i * 3 + 2)
                    _dmx(ch) = v
                    If shown.Count < 8 Then shown.Add(ch & "=" & v)
                Next
            End SyncLock
            Dim t As String = records & " channel(s) " & String.Join(" ", shown) & If(records > shown.Count, " ...", "")
            If payload.Length Mod 3 <> 0 Then t &= " (" & (payload.Length Mod 3) & " trailing byte(s) ignored)"
            Return t
        End Function

        ''' <summary>
        ''' ReceiveDMX payload (optional): first long address UInt16 LE, count UInt16 LE; without it
        ''' 1 and ChannelCount. DMXReply payload: first UInt16 LE, count UInt16 LE, count value bytes.
        ''' </summary>
        Private Function HandleReceiveDMX(ByVal payload As Byte(), ByRef note As String) As Byte()
            Dim first As Integer = 1
            Dim count As Integer = ChannelCount
            If payload.Length >= 4 Then
                first = BitConverter.ToUInt16(payload, 0)
                count = BitConverter.ToUInt16(payload, 2)
            ElseIf payload.Length >= 2 Then
                first = BitConverter.ToUInt16(payload, 0)
            End If
            If count > 2048 Then count = 2048
            Dim d As New List(Of Byte)
            d.AddRange(BitConverter.GetBytes(CUShort(first)))
            d.AddRange(BitConverter.GetBytes(CUShort(count)))
            d.AddRange(GetDmxValues(first, count))
            note = "values " & first & ".." & (first + count - 1)
            Return d.ToArray()
        End Function

        ''' <summary>
        ''' DOState payload: up to 8 bytes, output i = byte i (non-zero = on); empty only asks.
        ''' Reply (DOStateReply, like DIStateReply): count byte 8, then 8 bytes 0/1.
        ''' </summary>
        Private Function HandleDOState(ByVal payload As Byte(), ByRef note As String) As Byte()
            SyncLock _lock
                For i As Integer = 0 To Math.Min(payload.Length, 8) - 1
                    _do(i) = payload(i) <> 0
                Next
            End SyncLock
            note = If(payload.Length > 0, "set ", "") & "DO " & BitsText(_do)
            Return DigitalStates(_do)
        End Function

        Private Function DigitalStates(ByVal states As Boolean()) As Byte()
            Dim d As New List(Of Byte)
            SyncLock _lock
                d.Add(CByte(states.Length))
                For Each s In states
                    d.Add(If(s, CByte(1), CByte(0)))
                Next
            End SyncLock
            Return d.ToArray()
        End Function

        Private Function BitsText(ByVal states As Boolean()) As String
            Dim t As String = ""
            SyncLock _lock
                For Each s In states
                    t &= If(s, "1", "0")
                Next
            End SyncLock
            Return t
        End Function

        ''' <summary>
        ''' Command payload as SendCommand builds it (TDradatoNetworkConnection.vb:245-257): byte 0 the
        ''' command code, byte 1 zero, parameters from byte 2. CommandReply payload: byte 0 the code,
        ''' byte 1 zero, then the result (per command, see README.md). Only the first two bytes name
        ''' the command: frmMain.CheckTimePlanerEnabled reuses one list for three commands, so the
        ''' later ones carry the earlier codes as trailing bytes, which are ignored.
        ''' </summary>
        Private Function HandleCommand(ByVal payload As Byte(), ByRef note As String) As Byte()
            If payload.Length < 1 Then
                note = "empty command"
                Return Nothing
            End If
            Dim code As Byte = payload(0)
            Dim prm As New List(Of Byte)
            For i As Integer = 2 To payload.Length - 1
                prm.Add(payload(i))
            Next
            Dim r As New List(Of Byte) From {code, 0}
            SyncLock _lock
                Select Case code
                    Case CMD_RUN
                        ' Parameter: 0, the show name in ASCII, 0 (frmMain.ExecuteCommand, frmMain.vb:527-545).
                        Dim name As String = ReadZeroText(prm, SkipZeros(prm, 0))
                        Dim ok As Boolean = name <> ""
                        If ok AndAlso ShowFolder <> "" Then ok = IO.File.Exists(IO.Path.Combine(ShowFolder, name))
                        If ok Then
                            _currentShow = name
                            _playClock.Restart()
                            note = "RUN """ & name & """: started"
                        Else
                            note = "RUN """ & name & """: refused (" & If(name = "", "no name", "not in " & ShowFolder) & ")"
                        End If
                        r.Add(If(ok, CByte(1), CByte(0)))
                    Case CMD_ABORT
                        note = "ABORT" & If(_currentShow <> "", " """ & _currentShow & """", " (nothing running)")
                        _currentShow = ""
                        _playClock.Reset()
                        r.Add(1)
                    Case CMD_TIMEPLANER
                        ' 0 off, 1 on, 2 reload the plans (frmExport.vb:107-215, frmMain.vb:1107-1117).
                        Dim v As Integer = If(prm.Count > 0, prm(0), -1)
                        Select Case v
                            Case 0 : _timePlanerEnabled = False : note = "TIMEPLANER 0: off"
                            Case 1 : _timePlanerEnabled = True : note = "TIMEPLANER 1: on"
                            Case 2 : _timePlanerReloads += 1 : note = "TIMEPLANER 2: plans reloaded (" & _timePlanerReloads & ")"
                            Case Else : note = "TIMEPLANER " & v & ": unknown, state kept"
                        End Select
                        r.Add(If(_timePlanerEnabled, CByte(1), CByte(0)))
                    Case CMD_SETFADER
                        ' Parameter: fader number, value.
                        If prm.Count >= 2 Then
                            _faders(prm(0)) = prm(1)
                            note = "SETFADER " & prm(0) & " = " & prm(1)
                            r.Add(prm(0)) : r.Add(prm(1))
                        Else
                            note = "SETFADER without fader number and value"
                            r.Add(0) : r.Add(0)
                        End If
                    Case CMD_GETCURRENTSHOW
                        r.AddRange(System.Text.Encoding.ASCII.GetBytes(_currentShow))
                        r.Add(0)
                        note = "GETCURRENTSHOW -> """ & _currentShow & """"
                    Case CMD_GETCURRENTPLAYTIME
                        Dim ms As Integer = If(_currentShow = "", 0, CInt(Math.Min(Integer.MaxValue, _playClock.ElapsedMilliseconds)))
                        r.AddRange(BitConverter.GetBytes(ms))
                        note = "GETCURRENTPLAYTIME -> " & ms & " ms"
                    Case CMD_GETTIMEPLANERSTATE
                        r.Add(If(_timePlanerEnabled, CByte(1), CByte(0)))
                        note = "GETTIMEPLANERSTATE -> " & If(_timePlanerEnabled, "1 (on)", "0 (off)")
                    Case CMD_GETVOLUME
                        r.Add(_volume)
                        note = "GETVOLUME -> " & _volume
                    Case CMD_SETVOLUME
                        If prm.Count > 0 Then _volume = prm(0)
                        r.Add(_volume)
                        note = "SETVOLUME " & _volume
                    Case CMD_LISTCOUNT
                        Dim n As Integer = ListShows().Count
                        r.AddRange(BitConverter.GetBytes(CShort(n)))
                        note = "LISTCOUNT -> " & n
                    Case CMD_LISTENTRY
                        ' Parameter: entry index Int16 LE (one byte is also taken).
                        Dim idx As Integer = If(prm.Count >= 2, BitConverter.ToInt16(prm.ToArray(), 0), If(prm.Count = 1, prm(0), 0))
                        Dim shows = ListShows()
                        Dim name As String = If(idx >= 0 AndAlso idx < shows.Count, shows(idx), "")
                        r.AddRange(BitConverter.GetBytes(CShort(idx)))
                        r.AddRange(System.Text.Encoding.ASCII.GetBytes(name))
                        r.Add(0)
                        note = "LISTENTRY " & idx & " -> """ & name & """"
                    Case Else
                        r.Add(&HFF)
                        note = "unknown command &H" & Hex(code) & " -> FF"
                End Select
            End SyncLock
            Return r.ToArray()
        End Function

        Private Shared Function SkipZeros(ByVal d As List(Of Byte), ByVal start As Integer) As Integer
            Dim i As Integer = start
            While i < d.Count AndAlso d(i) = 0
                i += 1
            End While
            Return i
        End Function

        Private Shared Function ReadZeroText(ByVal d As List(Of Byte), ByVal start As Integer) As String
            Dim sb As New System.Text.StringBuilder
            For i As Integer = start To d.Count - 1
                If d(i) = 0 Then Exit For
                sb.Append(ChrW(d(i)))
            Next
            Return sb.ToString()
        End Function
#End Region

#Region "Printing"
        Public Shared Function TypeName(ByVal t As Short) As String
            Select Case t
                Case TYPE_WECS512 : Return "WECS II 512"
                Case TYPE_WECS1024 : Return "WECS II 1024"
                Case TYPE_WECS512_Rentelin : Return "WECS II 512 (Rentelin)"
                Case TYPE_WECS1024_Rentelin : Return "WECS II 1024 (Rentelin)"
                Case Else : Return "type " & t
            End Select
        End Function

        Public Shared Function TypeLabel(ByVal t As Short) As String
            Select Case t
                Case Poll : Return "Poll"
                Case PollReply : Return "PollReply"
                Case SendDMX : Return "SendDMX"
                Case ReceiveDMX : Return "ReceiveDMX"
                Case DMXReply : Return "DMXReply"
                Case DIState : Return "DIState"
                Case DIStateReply : Return "DIStateReply"
                Case DOState : Return "DOState"
                Case DOStateReply : Return "DOStateReply"
                Case DiscState : Return "DiscState"
                Case DiscStateReply : Return "DiscStateReply"
                Case Discovery : Return "Discovery"
                Case DiscoveryReply : Return "DiscoveryReply"
                Case RDM : Return "RDM"
                Case RDMReply : Return "RDMReply"
                Case VISU : Return "VISU"
                Case DUMP : Return "DUMP"
                Case Command : Return "Command"
                Case CommandReply : Return "CommandReply"
                Case Setup : Return "Setup"
                Case DiscShortMessage : Return "DiscShortMessage"
                Case DiscShortMessageReply : Return "DiscShortMessageReply"
                Case GetSensorDefinition : Return "GetSensorDefinition"
                Case GetSensorDefinitionReply : Return "GetSensorDefinitionReply"
                Case GetSensorValue : Return "GetSensorValue"
                Case GetSensorValueReply : Return "GetSensorValueReply"
                Case Identify : Return "Identify"
                Case IdentifyReply : Return "IdentifyReply"
                Case Else : Return "&H" & Hex(t)
            End Select
        End Function

        Private Sub Report(ByVal text As String)
            Dim line As String = Date.Now.ToString("HH:mm:ss.fff") & " WECS " & text
            SyncLock _lock
                _log.Add(line)
                If _log.Count > 2000 Then _log.RemoveRange(0, _log.Count - 2000)
            End SyncLock
            If PrintToConsole Then Console.WriteLine(line)
            RaiseEvent PacketHandled(line)
        End Sub
#End Region

    End Class

End Namespace
