Imports FennoZa

''' <summary>
''' A WECS controller found by polling.
''' </summary>
Public Class TWECS
    Public Property Type As TNetwork.WECSTYPES = TNetwork.WECSTYPES.Unknown
    Public Property IPAddress As String = ""
    Public Property GeräteName As String = ""
    ''' <summary>
    ''' Engine time (s) of the last poll reply.
    ''' </summary>
    Public Property LastSeen As Double

    Public Overrides Function ToString() As String
        Return GeräteName & " @ " & IPAddress
    End Function
End Class

''' <summary>
''' The program's link to the WECS controllers over UDP port 5959: finds controllers by polling,
''' sends the DMX output, reads the controller's state from its command replies, and carries RDM
''' requests. The local address and the polled addresses come from My.Settings (WECS_LocalIP,
''' WECS_ControllerIP, loopback by default; WECS_ControllerIP may list several addresses separated
''' by ";" or ","). No address is written in the code.
''' </summary>
Public Class TNetwork

    ''' <summary>
    ''' Controller types as the poll reply gives them in its first payload byte.
    ''' </summary>
    Public Enum WECSTYPES As Byte
        Unknown = 0
        WECS512 = 1
        WECS1024 = 2
        WECS512_Rentelin = 3
        WECS1024_Rentelin = 4
    End Enum

    ''' <summary>
    ''' The controller's own RDM UID, the source UID of the program's RDM requests.
    ''' </summary>
    Public Const CONTROLLER_UID As String = "50.50.50.50.50.00"

    ''' <summary>
    ''' A node that has not answered a poll for this many seconds is dropped from the list.
    ''' </summary>
    Private Const NODE_TIMEOUT As Double = 5.0

    Private _Engine As TEngine
    Private _Nodes As New List(Of TWECS)
    Private _CurrentWecsIndex As Integer = 0
    Private ReadOnly _NodeLock As New Object

    Private ReadOnly _ReplyLock As New Object
    Private _Replies As New Dictionary(Of TDradatoNetworkConnection.PaketTypeDefines, List(Of Byte))
    Private _ReplyEvent As New Threading.AutoResetEvent(False)

    Public Property Connection As TDradatoNetworkConnection = Nothing
    Public Property WecsRDM As TWecsRDM

    Public Property WECS_TIMEPLANER_ENABLED As Boolean = False
    ''' <summary>
    ''' Play time of the running show on the controller, in milliseconds.
    ''' </summary>
    Public Property WECS_CURRENT_PLAYTIME As Double = 0
    Public Property WECS_CURRENR_SHOWNAME As String = ""

    Public Sub New(ByVal Engine As TEngine)
        _Engine = Engine
        WecsRDM = New TWecsRDM(Me)
    End Sub

    ''' <summary>
    ''' Opens the UDP connection on the local address. Without a connection the program runs
    ''' offline (Connection stays Nothing).
    ''' </summary>
    Public Sub Begin()
        Dim ip As System.Net.IPAddress = Nothing
        If Not System.Net.IPAddress.TryParse(MyLocalIP, ip) Then Exit Sub

        Dim con As New TDradatoNetworkConnection
        If con.OpenNetwork(ip) Then
            AddHandler con.ReplyData, AddressOf Connection_ReplyData
            Connection = con
        End If
    End Sub

    Public Sub Close()
        If Connection IsNot Nothing Then
            RemoveHandler Connection.ReplyData, AddressOf Connection_ReplyData
            Connection.CloseNetwork()
            Connection = Nothing
        End If
    End Sub

#Region "Addresses"
    Public ReadOnly Property MyLocalIP As String
        Get
            Return SettingOrDefault("WECS_LocalIP", My.Settings.WECS_LocalIP)
        End Get
    End Property

    ''' <summary>
    ''' The setting's value, or its default value (from the settings) when the stored value is
    ''' blank: Mono saves settings not read before as empty values.
    ''' </summary>
    Private Shared Function SettingOrDefault(ByVal Name As String, ByVal Value As String) As String
        If Value IsNot Nothing AndAlso Trim(Value) <> "" Then Return Trim(Value)
        Try
            Dim p As System.Configuration.SettingsProperty = My.Settings.Properties(Name)
            If p IsNot Nothing AndAlso p.DefaultValue IsNot Nothing Then Return Trim(CStr(p.DefaultValue))
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' The addresses polled for controllers.
    ''' </summary>
    Public ReadOnly Property PollAddresses As List(Of String)
        Get
            Dim ret As New List(Of String)
            For Each s As String In Split(SettingOrDefault("WECS_ControllerIP", My.Settings.WECS_ControllerIP).Replace(",", ";"), ";")
                If Trim(s) <> "" Then ret.Add(Trim(s))
            Next
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Address of the current controller, "" while none is found (then nothing is sent).
    ''' </summary>
    Public ReadOnly Property AvaiableWECS_IP As String
        Get
            SyncLock _NodeLock
                If _Nodes.Count = 0 Then Return ""
                If _CurrentWecsIndex < 0 Or _CurrentWecsIndex >= _Nodes.Count Then Return _Nodes(0).IPAddress
                Return _Nodes(_CurrentWecsIndex).IPAddress
            End SyncLock
        End Get
    End Property
#End Region

#Region "Nodes"
    ''' <summary>
    ''' A copy of the list of controllers found.
    ''' </summary>
    Public ReadOnly Property AllFoundWECS_Nodes As List(Of TWECS)
        Get
            SyncLock _NodeLock
                Return New List(Of TWECS)(_Nodes)
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property CurrentWecsIndex As Integer
        Get
            Return _CurrentWecsIndex
        End Get
    End Property

    Public Sub SetWecsIndex(ByVal Index As Integer)
        If Index < 0 Then Index = 0
        _CurrentWecsIndex = Index
    End Sub

    ''' <summary>
    ''' Sends a poll to every configured address and reads the replies; nodes that no longer
    ''' answer are dropped. Runs on the engine's poll thread every second.
    ''' </summary>
    Public Sub PollDevices()
        If Connection Is Nothing Then Exit Sub
        Try
            For Each ip As String In PollAddresses
                Connection.SendMessage(MyLocalIP, ip, TDradatoNetworkConnection.PaketTypeDefines.Poll, New List(Of Byte))
            Next

            Dim T As Double = _Engine.SYSTIME
            SyncLock _NodeLock
                _Nodes.RemoveAll(Function(n) T - n.LastSeen > NODE_TIMEOUT)
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Poll reply payload: byte 0 the controller type, then its name (ASCII, ends at 0 or at the
    ''' end of the payload).
    ''' </summary>
    Private Sub OnPollReply(ByVal FromIP As String, ByVal Data As List(Of Byte))
        Dim typ As WECSTYPES = WECSTYPES.Unknown
        Dim name As String = ""
        If Data.Count > 0 Then
            typ = CType(Data(0), WECSTYPES)
            name = BytesToString(Data, 1)
        End If

        SyncLock _NodeLock
            Dim node As TWECS = Nothing
            For Each n As TWECS In _Nodes
                If n.IPAddress = FromIP Then node = n : Exit For
            Next
            If node Is Nothing Then
                node = New TWECS
                node.IPAddress = FromIP
                _Nodes.Add(node)
            End If
            node.Type = typ
            node.GeräteName = name
            node.LastSeen = _Engine.SYSTIME
        End SyncLock
    End Sub
#End Region

#Region "Output"
    ''' <summary>
    ''' Sends channel records (Int16 channel, value byte each) to the current controller.
    ''' </summary>
    Public Sub EXT_SendWECSData(ByVal Buffer As List(Of Byte))
        If Connection Is Nothing Then Exit Sub
        If Buffer Is Nothing OrElse Buffer.Count = 0 Then Exit Sub
        Dim ip As String = AvaiableWECS_IP
        If ip = "" Then Exit Sub
        Try
            Connection.SendMessage(MyLocalIP, ip, TDradatoNetworkConnection.PaketTypeDefines.SendDMX, Buffer)
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Replies"
    ''' <summary>
    ''' Every packet received: poll replies update the node list, command replies the controller
    ''' state, sensor value replies the RDM device; the payload of every reply is kept for
    ''' WaitReply.
    ''' </summary>
    Private Sub Connection_ReplyData(ByVal FromIP As String, ByVal Type As TDradatoNetworkConnection.PaketTypeDefines, ByVal Data As List(Of Byte))
        Try
            Select Case Type
                Case TDradatoNetworkConnection.PaketTypeDefines.PollReply
                    OnPollReply(FromIP, Data)
                Case TDradatoNetworkConnection.PaketTypeDefines.CommandReply
                    OnCommandReply(Data)
                Case TDradatoNetworkConnection.PaketTypeDefines.GetSensorValueReply
                    OnSensorValueReply(Data)
                Case TDradatoNetworkConnection.PaketTypeDefines.DiscShortMessageReply
                    OnDiscShortMessageReply(Data)
            End Select
        Catch ex As Exception
        End Try

        SyncLock _ReplyLock
            _Replies(Type) = New List(Of Byte)(Data)
        End SyncLock
        _ReplyEvent.Set()
    End Sub

    ''' <summary>
    ''' Command reply payload: byte 0 the command code, byte 1 zero, then the answer:
    ''' GETTIMEPLANERSTATE one byte (0 off, else on), GETCURRENTPLAYTIME Int32 milliseconds,
    ''' GETCURRENTSHOW the show name (ASCII, 0-terminated).
    ''' </summary>
    Private Sub OnCommandReply(ByVal Data As List(Of Byte))
        If Data.Count < 2 Then Exit Sub
        Dim cmd As TDradatoNetworkConnection.CommandTypeDefines = CType(CShort(Data(0)), TDradatoNetworkConnection.CommandTypeDefines)
        Select Case cmd
            Case TDradatoNetworkConnection.CommandTypeDefines.GETTIMEPLANERSTATE
                If Data.Count >= 3 Then WECS_TIMEPLANER_ENABLED = (Data(2) <> 0)
            Case TDradatoNetworkConnection.CommandTypeDefines.TIMEPLANER
                If Data.Count >= 3 Then WECS_TIMEPLANER_ENABLED = (Data(2) <> 0)
            Case TDradatoNetworkConnection.CommandTypeDefines.GETCURRENTPLAYTIME
                If Data.Count >= 6 Then WECS_CURRENT_PLAYTIME = BitConverter.ToInt32(Data.ToArray, 2)
            Case TDradatoNetworkConnection.CommandTypeDefines.GETCURRENTSHOW
                WECS_CURRENR_SHOWNAME = BytesToString(Data, 2)
        End Select
    End Sub

    ''' <summary>
    ''' Sensor value reply payload: UID (6), sub-device (2), sensor number, then present, lowest,
    ''' highest and recorded value (Int16 big-endian each). The value is stored in the project's
    ''' RDM device with that UID and sub-device.
    ''' </summary>
    Private Sub OnSensorValueReply(ByVal Data As List(Of Byte))
        If Data.Count < 17 Then Exit Sub
        If Common.PROJECT Is Nothing Then Exit Sub
        Dim uid As String = Helper.BytesToUID(Data.ToArray).ToLower
        Dim subID As Integer = Data(6) + Data(7) * 256

        For Each dev As RDMDevice In Common.PROJECT.RDMDevices.ToArray
            If dev.UniqueID.ToLower = uid And dev.SubDeviceID = subID Then
                Dim SV As New RDMDefines.SENSOR_VALUE
                SV.SensorID = Data(8)
                SV.PresentValue = Data(9) * 256 + Data(10)
                SV.LowestDetectedValue = Data(11) * 256 + Data(12)
                SV.HighestDetectedValue = Data(13) * 256 + Data(14)
                SV.RecordedValue = Data(15) * 256 + Data(16)
                SyncLock dev.SensorValues
                    For i As Integer = dev.SensorValues.Count - 1 To 0 Step -1
                        If dev.SensorValues(i).SensorID = SV.SensorID Then dev.SensorValues.RemoveAt(i)
                    Next
                    dev.SensorValues.Add(SV)
                    dev.SensorValues.Sort(Function(a1, a2) a1.SensorID.CompareTo(a2.SensorID))
                End SyncLock
                dev.State_Online = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Short message reply payload: UID (6), sub-device (2), found 0/1, start address and
    ''' footprint (UInt16 little-endian each), personality, personality count, identify 0/1. The
    ''' project's RDM device with that UID and sub-device takes them and its online state.
    ''' </summary>
    Private Sub OnDiscShortMessageReply(ByVal Data As List(Of Byte))
        If Data.Count < 9 Or Common.PROJECT Is Nothing Then Exit Sub
        Dim uid As String = Helper.BytesToUID(Data.ToArray).ToLower
        Dim subID As Integer = Data(6) + Data(7) * 256
        For Each dev As RDMDevice In Common.PROJECT.RDMDevices.ToArray
            If dev.UniqueID.ToLower = uid And dev.SubDeviceID = subID Then
                dev.State_Online = (Data(8) <> 0)
                If Data.Count >= 16 And dev.State_Online Then
                    dev.DeviceInformations.DMXStartAddress = Data(9) + Data(10) * 256
                    dev.DeviceInformations.DMXFootprint = Data(11) + Data(12) * 256
                    dev.DeviceInformations.DMXPersonality = Data(13) & " / " & Data(14)
                    dev.IsIdentify = (Data(15) <> 0)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Forgets an earlier reply of this type, so WaitReply only sees a new one.
    ''' </summary>
    Friend Sub ClearReply(ByVal Type As TDradatoNetworkConnection.PaketTypeDefines)
        SyncLock _ReplyLock
            _Replies.Remove(Type)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Waits up to TimeoutMs for a reply of this type and returns its payload, or Nothing.
    ''' </summary>
    Friend Function WaitReply(ByVal Type As TDradatoNetworkConnection.PaketTypeDefines, ByVal TimeoutMs As Integer) As List(Of Byte)
        Dim sw As Stopwatch = Stopwatch.StartNew
        Do
            SyncLock _ReplyLock
                If _Replies.ContainsKey(Type) Then
                    Dim r As List(Of Byte) = _Replies(Type)
                    _Replies.Remove(Type)
                    Return r
                End If
            End SyncLock
            Dim rest As Integer = CInt(TimeoutMs - sw.ElapsedMilliseconds)
            If rest <= 0 Then Return Nothing
            _ReplyEvent.WaitOne(Math.Min(rest, 50))
        Loop
    End Function

    ''' <summary>
    ''' Sends a packet and waits for its reply (type with low byte FF); returns the reply's
    ''' payload or Nothing.
    ''' </summary>
    Public Function SendAndWait(ByVal Type As TDradatoNetworkConnection.PaketTypeDefines, ByVal Data As List(Of Byte), Optional ByVal TimeoutMs As Integer = 1000) As List(Of Byte)
        If Connection Is Nothing Then Return Nothing
        Dim ip As String = AvaiableWECS_IP
        If ip = "" Then Return Nothing
        Dim replyType As TDradatoNetworkConnection.PaketTypeDefines = CType(CShort((CInt(Type) And &HFF00) Or &HFF), TDradatoNetworkConnection.PaketTypeDefines)
        ClearReply(replyType)
        If Not Connection.SendMessage(MyLocalIP, ip, Type, Data) Then Return Nothing
        Return WaitReply(replyType, TimeoutMs)
    End Function
#End Region

#Region "RDM"
    ''' <summary>
    ''' Carries one RDM request (as RDMDevice builds it) to the controller on the given DMX line
    ''' and returns the RDM response (empty when none came). RDM packet payload: DMX line, then the
    ''' RDM bytes; the reply payload is the RDM response.
    ''' </summary>
    Public Function SendAndReceive_RdmPaket(ByVal DMXLine As Integer, ByVal SendBytes As List(Of Byte)) As List(Of Byte)
        Dim payload As New List(Of Byte)
        payload.Add(CByte(DMXLine And &HFF))
        If SendBytes IsNot Nothing Then payload.AddRange(SendBytes)
        Dim r As List(Of Byte) = SendAndWait(TDradatoNetworkConnection.PaketTypeDefines.RDM, payload)
        If r Is Nothing Then Return New List(Of Byte)
        Return r
    End Function

    ''' <summary>
    ''' Handler for RDMDevice.RDM_COMMAND: routes the device's request through the controller.
    ''' </summary>
    Public Sub RouteRDMCommand(ByVal DMXLine As Integer, ByVal SendBytes As List(Of Byte), ByRef ReceiveBytes As List(Of Byte), ByRef StatusResult As Integer)
        ReceiveBytes = SendAndReceive_RdmPaket(DMXLine, SendBytes)
        If ReceiveBytes Is Nothing OrElse ReceiveBytes.Count = 0 Then StatusResult = -1 Else StatusResult = ReceiveBytes.Count
    End Sub

    ''' <summary>
    ''' Handler for RDMTools.RDM_DISCOVERY: one DISC_UNIQUE_BRANCH through the controller's
    ''' Discovery packet (payload: DMX line, RDM frame). The controller searches the branch itself
    ''' and replies line, result, count n, then n UIDs; StatusResult is n * 6 (the UIDs' bytes from
    ''' offset 3, as RDMTools reads them), 0 for none, -10 (end the search) when no reply came.
    ''' </summary>
    Public Sub RouteRDMDiscovery(ByVal DMXLine As Integer, ByVal SendBytes As List(Of Byte), ByRef ReceiveBytes As List(Of Byte), ByRef StatusResult As Integer)
        Dim payload As New List(Of Byte)
        payload.Add(CByte(DMXLine And &HFF))
        payload.AddRange(SendBytes)
        Dim r As List(Of Byte) = SendAndWait(TDradatoNetworkConnection.PaketTypeDefines.Discovery, payload)
        If r Is Nothing Then
            ReceiveBytes = New List(Of Byte)
            StatusResult = -10
        Else
            ReceiveBytes = r
            StatusResult = If(r.Count >= 3, r(2) * 6, 0)
        End If
    End Sub
#End Region

#Region "Helpers"
    Friend Shared Function BytesToString(ByVal Data As List(Of Byte), ByVal StartIndex As Integer) As String
        Dim sb As New System.Text.StringBuilder
        For i As Integer = StartIndex To Data.Count - 1
            If Data(i) = 0 Then Exit For
            sb.Append(Chr(Data(i)))
        Next
        Return sb.ToString
    End Function
#End Region

End Class

''' <summary>
''' The RDM commands the program gives through the controller.
''' </summary>
Public Class TWecsRDM
    Private _Net As TNetwork

    Public Sub New(ByVal Net As TNetwork)
        _Net = Net
    End Sub

    ''' <summary>
    ''' Identify on or off for one device (UID "xx.xx.xx.xx.xx.xx", "ff.ff.ff.ff.ff.ff" for all)
    ''' through the controller's Identify packet: UID (6), sub-device (2, low byte first), state.
    ''' </summary>
    Public Function SetIdentify(ByVal UID As String, ByVal SubDevice As Integer, ByVal IdentifyOn As Integer) As Boolean
        If _Net.Connection Is Nothing Then Return False
        Dim payload As New List(Of Byte)
        payload.AddRange(Helper.UID_To_Bytes(UID))
        payload.Add(CByte(SubDevice And &HFF))
        payload.Add(CByte((SubDevice >> 8) And &HFF))
        payload.Add(If(IdentifyOn <> 0, CByte(1), CByte(0)))
        Return _Net.SendAndWait(TDradatoNetworkConnection.PaketTypeDefines.Identify, payload) IsNot Nothing
    End Function

    ''' <summary>
    ''' Writes the start address to one device with an RDM SET DMX_START_ADDRESS.
    ''' </summary>
    Public Function WriteDMXAddress(ByVal Device As RDMDevice, ByVal Address As DMXAddress) As Boolean
        If Device Is Nothing Or Address Is Nothing Then Return False
        If Not Address.IsValid Then Return False
        AddHandler Device.RDM_COMMAND, AddressOf _Net.RouteRDMCommand
        Try
            Return Device.ChangeDMXAddress(Address.DMXLine, TNetwork.CONTROLLER_UID, Address.DMXChannel)
        Finally
            RemoveHandler Device.RDM_COMMAND, AddressOf _Net.RouteRDMCommand
        End Try
    End Function

    ''' <summary>
    ''' Writes every fixture's patch address to its linked RDM devices. Returns True when all
    ''' writes were accepted.
    ''' </summary>
    Public Function WriteDMXAddress(ByVal Fixtures As List(Of TFixture)) As Boolean
        Dim ok As Boolean = True
        For Each F As TFixture In Fixtures
            For Each Dev As RDMDevice In F.RDM_Devices
                If WriteDMXAddress(Dev, New DMXAddress(F.DMXLine, F.DMXAddress)) Then
                    Dev.DeviceInformations.DMXStartAddress = F.DMXAddress
                Else
                    ok = False
                End If
            Next
        Next
        Return ok
    End Function
End Class
