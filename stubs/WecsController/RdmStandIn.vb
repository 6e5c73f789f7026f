' Stand-in for the WECS II controller (a device that is not rebuilt here): its RDM side.
' A few simulated RDM devices sit on the controller's DMX lines. Their UIDs, addresses,
' personalities, labels, identify state, sensors and parameters are kept here, so a SET is seen
' on a later GET. RDM frames are read and written in the layout FennoZa's Helper.Command builds
' and RDMDevice/RDMTools read (start code CC, PDL at offset 23, data from 24, 16-bit checksum).
Namespace WecsController

    Public Class SimPersonality
        Public Property Slots As Integer
        Public Property Description As String
        Public Sub New(ByVal slots As Integer, ByVal description As String)
            Me.Slots = slots
            Me.Description = description
        End Sub
    End Class

    Public Enum SimSensorSource
        ''' <summary>A temperature that follows the device's first DMX slot (warmer when driven) plus a slow drift.</summary>
        Temperature
        ''' <summary>The DMX value of the device's first slot in percent (0..100).</summary>
        OutputLevel
        ''' <summary>A pressure in kPa that follows the first slot (0..600).</summary>
        Pressure
    End Enum

    Public Class SimSensor
        Public Property Type As Byte
        Public Property Unit As Byte
        Public Property Prefix As Byte
        Public Property RangeMin As Short
        Public Property RangeMax As Short
        Public Property NormalMin As Short
        Public Property NormalMax As Short
        ''' <summary>Bit 0: recorded value supported, bit 1: lowest/highest supported.</summary>
        Public Property RecordSupport As Byte = 3
        Public Property Description As String
        Public Property Source As SimSensorSource
        Public Property Lowest As Short
        Public Property Highest As Short
        Public Property Recorded As Short
        Friend HasReading As Boolean
    End Class

    Public Class SimParameter
        Public Property PID As Integer
        Public Property PDLSize As Byte
        Public Property DataType As Byte ' RDMDefines.DATA_TYPE_DEFINES
        Public Property CommandClass As Byte ' 1 GET, 2 SET, 3 GET_SET
        Public Property Unit As Byte
        Public Property Prefix As Byte
        Public Property MinValue As Integer
        Public Property MaxValue As Integer
        Public Property DefaultValue As Integer
        Public Property Description As String
        ''' <summary>Current value of a number parameter.</summary>
        Public Property Value As Integer
        ''' <summary>Current value of an ASCII parameter (DataType 2).</summary>
        Public Property Text As String = ""
    End Class

    ''' <summary>One simulated RDM responder (sub-device 0 only).</summary>
    Public Class SimRdmDevice
        Public Property Line As Integer
        Public Property UID As Byte()
        Public Property ModelId As Integer
        Public Property ProductCategory As Integer
        Public Property SoftwareVersionId As UInteger = &H1020304UI
        Public Property SoftwareVersionLabel As String = "1.2.3"
        Public Property BootSoftwareVersionId As Integer = &H101
        Public Property BootSoftwareVersionLabel As String = "boot 1.1"
        Public Property ModelDescription As String
        Public Property ManufacturerLabel As String = "Stand-in Fountains"
        Public Property DeviceLabel As String = ""
        Public Property StartAddress As Integer = 1
        Public Property Personalities As New List(Of SimPersonality)
        ''' <summary>Current personality, 1-based.</summary>
        Public Property Personality As Integer = 1
        Public Property IdentifyOn As Boolean
        Public Property Muted As Boolean
        Public Property Sensors As New List(Of SimSensor)
        Public Property Parameters As New List(Of SimParameter)
        Public Property DeviceHours As UInteger = 1234
        Public Property ResetCount As Integer

        Public ReadOnly Property UIDText As String
            Get
                Return String.Join(".", UID.Select(Function(b) b.ToString("X2")))
            End Get
        End Property

        Public ReadOnly Property Footprint As Integer
            Get
                If Personality < 1 OrElse Personality > Personalities.Count Then Return 0
                Return Personalities(Personality - 1).Slots
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return UIDText & " line " & Line & " @" & StartAddress & " """ & ModelDescription & """"
        End Function
    End Class

    ''' <summary>
    ''' The RDM side of the controller stand-in. Handle answers one packet of the RDM packet types.
    ''' </summary>
    Public Class RdmStandIn
        Private ReadOnly _lock As New Object
        Private ReadOnly _devices As New List(Of SimRdmDevice)
        Private ReadOnly _clock As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()

        ' PIDs (FennoZa RDMDefines.PARAMETER_ID).
        Public Const PID_DISC_UNIQUE_BRANCH As Integer = &H1
        Public Const PID_DISC_MUTE As Integer = &H2
        Public Const PID_DISC_UNMUTE As Integer = &H3
        Public Const PID_SUPPORTED_PARAMETERS As Integer = &H50
        Public Const PID_PARAMETER_DESCRIPTION As Integer = &H51
        Public Const PID_DEVICE_INFO As Integer = &H60
        Public Const PID_DEVICE_MODEL_DESCRIPTION As Integer = &H80
        Public Const PID_MANUFACTURER_LABEL As Integer = &H81
        Public Const PID_DEVICE_LABEL As Integer = &H82
        Public Const PID_SOFTWARE_VERSION_LABEL As Integer = &HC0
        Public Const PID_BOOT_SOFTWARE_VERSION_ID As Integer = &HC1
        Public Const PID_BOOT_SOFTWARE_VERSION_LABEL As Integer = &HC2
        Public Const PID_DMX_PERSONALITY As Integer = &HE0
        Public Const PID_DMX_PERSONALITY_DESCRIPTION As Integer = &HE1
        Public Const PID_DMX_START_ADDRESS As Integer = &HF0
        Public Const PID_SLOT_INFO As Integer = &H120
        Public Const PID_SLOT_DESCRIPTION As Integer = &H121
        Public Const PID_DEFAULT_SLOT_VALUE As Integer = &H122
        Public Const PID_SENSOR_DEFINITION As Integer = &H200
        Public Const PID_SENSOR_VALUE As Integer = &H201
        Public Const PID_RECORD_SENSOR As Integer = &H202
        Public Const PID_DEVICE_HOURS As Integer = &H400
        Public Const PID_IDENTIFY_DEVICE As Integer = &H1000
        Public Const PID_RESET_DEVICE As Integer = &H1001

        ' Command classes (RDMDefines.RDM_COMMAND) and response types.
        Public Const CC_DISCOVERY As Byte = &H10
        Public Const CC_GET As Byte = &H20
        Public Const CC_SET As Byte = &H30
        Public Const RESPONSE_ACK As Byte = 0
        Public Const RESPONSE_NACK As Byte = 2
        ' NACK reasons (E1.20).
        Public Const NR_UNKNOWN_PID As Integer = 0
        Public Const NR_FORMAT_ERROR As Integer = 1
        Public Const NR_UNSUPPORTED_COMMAND_CLASS As Integer = 5
        Public Const NR_DATA_OUT_OF_RANGE As Integer = 6
        Public Const NR_SUB_DEVICE_OUT_OF_RANGE As Integer = 9

        Private Shared ReadOnly StandardPids As Integer() = {
            PID_DEVICE_MODEL_DESCRIPTION, PID_MANUFACTURER_LABEL, PID_DEVICE_LABEL,
            PID_BOOT_SOFTWARE_VERSION_ID, PID_BOOT_SOFTWARE_VERSION_LABEL,
            PID_DMX_PERSONALITY, PID_DMX_PERSONALITY_DESCRIPTION,
            PID_SLOT_INFO, PID_SLOT_DESCRIPTION, PID_DEFAULT_SLOT_VALUE,
            PID_SENSOR_DEFINITION, PID_SENSOR_VALUE, PID_RECORD_SENSOR,
            PID_DEVICE_HOURS, PID_RESET_DEVICE}

        Public Sub New()
            AddDefaultDevices()
        End Sub

        ''' <summary>A copy of the device list; the devices in it are the live objects.</summary>
        Public ReadOnly Property Devices As List(Of SimRdmDevice)
            Get
                SyncLock _lock
                    Return New List(Of SimRdmDevice)(_devices)
                End SyncLock
            End Get
        End Property

        Public Sub AddDevice(ByVal d As SimRdmDevice)
            SyncLock _lock
                _devices.Add(d)
            End SyncLock
        End Sub

        Public Sub ClearDevices()
            SyncLock _lock
                _devices.Clear()
            End SyncLock
        End Sub

        Public Function FindDevice(ByVal uidText As String) As SimRdmDevice
            SyncLock _lock
                Return _devices.FirstOrDefault(Function(d) String.Equals(d.UIDText, uidText, StringComparison.OrdinalIgnoreCase))
            End SyncLock
        End Function

        ''' <summary>
        ''' Four devices: two pumps and a light on line 0 (0-based, shown as line 1), a valve block on
        ''' line 1. UIDs use manufacturer ID 7FF0, which E1.20 keeps for prototypes.
        ''' </summary>
        Public Sub AddDefaultDevices()
            AddDevice(MakePump(0, 1, 1, "Pump P1"))
            AddDevice(MakePump(0, 2, 5, "Pump P2"))
            AddDevice(MakeLight(0, 3, 20))
            AddDevice(MakeValves(1, 4, 1))
        End Sub

        Private Shared Function Uid(ByVal serial As Integer) As Byte()
            Return New Byte() {&H7F, &HF0, 0, 0, CByte((serial >> 8) And 255), CByte(serial And 255)}
        End Function

        Private Shared Function MakePump(ByVal line As Integer, ByVal serial As Integer, ByVal address As Integer, ByVal label As String) As SimRdmDevice
            Dim d As New SimRdmDevice With {.Line = line, .UID = Uid(serial), .ModelId = &H101, .ProductCategory = &H7FFF,
                .ModelDescription = "Fountain pump VFD", .DeviceLabel = label, .StartAddress = address}
            d.Personalities.Add(New SimPersonality(1, "Speed"))
            d.Personalities.Add(New SimPersonality(2, "Speed 16 bit"))
            d.Personalities.Add(New SimPersonality(3, "Speed 16 bit + mode"))
            d.Sensors.Add(New SimSensor With {.Type = 0, .Unit = 1, .Prefix = 0, .RangeMin = -20, .RangeMax = 120, .NormalMin = 5, .NormalMax = 70,
                          .Description = "Motor temperature", .Source = SimSensorSource.Temperature})
            d.Sensors.Add(New SimSensor With {.Type = 15, .Unit = &H14, .Prefix = &H13, .RangeMin = 0, .RangeMax = 1000, .NormalMin = 0, .NormalMax = 600,
                          .Description = "Outlet pressure", .Source = SimSensorSource.Pressure})
            d.Parameters.Add(New SimParameter With {.PID = &H8001, .PDLSize = 2, .DataType = 5, .CommandClass = 3, .Unit = 0, .Prefix = 0,
                             .MinValue = 0, .MaxValue = 100, .DefaultValue = 80, .Value = 80, .Description = "Max speed %"})
            d.Parameters.Add(New SimParameter With {.PID = &H8002, .PDLSize = 1, .DataType = 3, .CommandClass = 3, .Unit = 0, .Prefix = 0,
                             .MinValue = 0, .MaxValue = 60, .DefaultValue = 3, .Value = 3, .Description = "Ramp time s"})
            Return d
        End Function

        Private Shared Function MakeLight(ByVal line As Integer, ByVal serial As Integer, ByVal address As Integer) As SimRdmDevice
            Dim d As New SimRdmDevice With {.Line = line, .UID = Uid(serial), .ModelId = &H201, .ProductCategory = &H101,
                .ModelDescription = "Underwater LED RGBW", .DeviceLabel = "Light L1", .StartAddress = address}
            d.Personalities.Add(New SimPersonality(4, "RGBW"))
            d.Personalities.Add(New SimPersonality(5, "RGBW + dimmer"))
            d.Sensors.Add(New SimSensor With {.Type = 0, .Unit = 1, .Prefix = 0, .RangeMin = -20, .RangeMax = 100, .NormalMin = 0, .NormalMax = 60,
                          .Description = "LED temperature", .Source = SimSensorSource.Temperature})
            d.Sensors.Add(New SimSensor With {.Type = 33, .Unit = 0, .Prefix = 0, .RangeMin = 0, .RangeMax = 100, .NormalMin = 0, .NormalMax = 100,
                          .Description = "Output level %", .Source = SimSensorSource.OutputLevel})
            d.Parameters.Add(New SimParameter With {.PID = &H8010, .PDLSize = 16, .DataType = 2, .CommandClass = 3,
                             .Description = "Colour preset name", .Text = "white"})
            Return d
        End Function

        Private Shared Function MakeValves(ByVal line As Integer, ByVal serial As Integer, ByVal address As Integer) As SimRdmDevice
            Dim d As New SimRdmDevice With {.Line = line, .UID = Uid(serial), .ModelId = &H301, .ProductCategory = &H7FFF,
                .ModelDescription = "Valve block 8", .DeviceLabel = "Valves V1", .StartAddress = address}
            d.Personalities.Add(New SimPersonality(8, "8 valves"))
            d.Sensors.Add(New SimSensor With {.Type = 33, .Unit = 0, .Prefix = 0, .RangeMin = 0, .RangeMax = 100, .NormalMin = 0, .NormalMax = 100,
                          .Description = "Valve 1 open %", .Source = SimSensorSource.OutputLevel})
            Return d
        End Function

#Region "Packets"
        ''' <summary>
        ''' Answers one RDM-side packet. dmx reads the controller's DMX value of a long address (for
        ''' the sensors). Returns the reply payload, or Nothing for no reply. note gets the printed text.
        ''' </summary>
        Public Function Handle(ByVal type As Short, ByVal payload As Byte(), ByVal dmx As Func(Of Integer, Byte), ByRef note As String) As Byte()
            SyncLock _lock
                Select Case type
                    Case WecsControllerStandIn.DiscState
                        Return HandleDiscState(payload, note)
                    Case WecsControllerStandIn.Discovery
                        Return HandleDiscovery(payload, note)
                    Case WecsControllerStandIn.RDM
                        Return HandleRdm(payload, dmx, note)
                    Case WecsControllerStandIn.DiscShortMessage, WecsControllerStandIn.GetSensorDefinition,
                         WecsControllerStandIn.GetSensorValue, WecsControllerStandIn.Identify
                        Return HandleByUid(type, payload, dmx, note)
                End Select
            End SyncLock
            note = "not an RDM packet"
            Return Nothing
        End Function

        ''' <summary>DiscState: payload [line] (default 0). Reply: [line][devices on line][muted devices on line].</summary>
        Private Function HandleDiscState(ByVal payload As Byte(), ByRef note As String) As Byte()
            Dim line As Integer = If(payload.Length > 0, payload(0), 0)
            Dim onLine = _devices.Where(Function(d) d.Line = line).ToList()
            Dim muted As Integer = onLine.Where(Function(d) d.Muted).Count()
            note = "line " & line & ": " & onLine.Count & " device(s), " & muted & " muted"
            Return New Byte() {CByte(line), CByte(onLine.Count), CByte(muted)}
        End Function

        ''' <summary>
        ''' Discovery: payload [line][RDM frame DISC_UNIQUE_BRANCH], the frame as Helper.Command builds
        ''' it with the lower and upper UID as its 12 data bytes (Extra.vb:235-240). The controller does
        ''' the branch search itself. Reply: [line][result 0 none / 1 found][n][n UIDs of 6 bytes]:
        ''' every unmuted device on the line within the range. The UIDs start at offset 3, where
        ''' RDMTools.Discovery reads them (Extra.vb:271-274, with StatusResult = n * 6).
        ''' </summary>
        Private Function HandleDiscovery(ByVal payload As Byte(), ByRef note As String) As Byte()
            If payload.Length < 1 Then
                note = "no line byte"
                Return New Byte() {0, 0, 0}
            End If
            Dim line As Integer = payload(0)
            Dim f As RdmFrame = RdmFrame.Parse(payload, 1)
            If f Is Nothing Then
                note = "line " & line & ": no valid RDM frame"
                Return New Byte() {CByte(line), 0, 0}
            End If
            If f.CommandClass <> CC_DISCOVERY OrElse f.Pid <> PID_DISC_UNIQUE_BRANCH OrElse f.Data.Length < 12 Then
                note = "line " & line & ": " & f.Describe() & " is not DISC_UNIQUE_BRANCH (send it as RDM)"
                Return New Byte() {CByte(line), 0, 0}
            End If
            Dim lower As Long = UidToLong(f.Data, 0)
            Dim upper As Long = UidToLong(f.Data, 6)
            Dim found = _devices.Where(Function(d) d.Line = line AndAlso Not d.Muted AndAlso UidToLong(d.UID, 0) >= lower AndAlso UidToLong(d.UID, 0) <= upper).Take(40).ToList()
            Dim r As New List(Of Byte) From {CByte(line), If(found.Count > 0, CByte(1), CByte(0)), CByte(found.Count)}
            For Each d In found
                r.AddRange(d.UID)
            Next
            note = "line " & line & " branch " & LongToUidText(lower) & ".." & LongToUidText(upper) & ": " &
                If(found.Count = 0, "none", String.Join(", ", found.Select(Function(d) d.UIDText)))
            Return r.ToArray()
        End Function

        ''' <summary>
        ''' RDM: payload [line][RDM request frame] (the frame as Helper.Command builds it, the line as
        ''' RDMDevice's RDM_COMMAND event carries it, 0-based). Reply: the RDM response frame alone
        ''' (start code CC at payload offset 0, PDL at 23, data from 24, as RDMDevice reads
        ''' ReceiveBytes), or an empty payload when no device answers (broadcast, unknown UID).
        ''' </summary>
        Private Function HandleRdm(ByVal payload As Byte(), ByVal dmx As Func(Of Integer, Byte), ByRef note As String) As Byte()
            If payload.Length < 1 Then
                note = "no line byte"
                Return New Byte() {}
            End If
            Dim line As Integer = payload(0)
            Dim f As RdmFrame = RdmFrame.Parse(payload, 1)
            If f Is Nothing Then
                note = "line " & line & ": no valid RDM frame (start code, length or checksum), no answer"
                Return New Byte() {}
            End If
            Dim head As String = "line " & line & " " & f.Describe() & ": "
            If f.IsBroadcast Then
                Dim targets = _devices.Where(Function(d) d.Line = line AndAlso f.Addresses(d.UID)).ToList()
                For Each d In targets
                    Execute(d, f, dmx, Nothing)
                Next
                note = head & "broadcast to " & targets.Count & " device(s), no answer"
                Return New Byte() {}
            End If
            Dim dev = _devices.FirstOrDefault(Function(d) d.Line = line AndAlso f.Addresses(d.UID))
            If dev Is Nothing Then
                note = head & "no device with that UID on line " & line & ", no answer"
                Return New Byte() {}
            End If
            If f.CommandClass = CC_DISCOVERY AndAlso f.Pid = PID_DISC_UNIQUE_BRANCH Then
                note = head & "DISC_UNIQUE_BRANCH belongs in a Discovery packet, no answer"
                Return New Byte() {}
            End If
            Dim text As String = ""
            Dim resp As Byte() = Execute(dev, f, dmx, text)
            note = head & text
            Return resp
        End Function

        ''' <summary>
        ''' DiscShortMessage, GetSensorDefinition, GetSensorValue, Identify: payload [UID 6][sub-device
        ''' 2, low byte first as RDMDevice.GetSubIDBytes gives it][one more byte for the last three:
        ''' sensor number / identify 0-1] (frmShowLibrary.RdmDeviceMenu.vb:26-34, frmMain.vb:334-337). The device
        ''' is looked for on every line. Replies start with the same UID and sub-device bytes:
        '''  DiscShortMessageReply: + [found 0/1][start address UInt16 LE][footprint UInt16 LE][personality][personality count][identify 0/1]
        '''  GetSensorDefinitionReply: + [found 0/1] + the RDM SENSOR_DEFINITION data (number, type, unit, prefix, range min/max, normal min/max as Int16 big-endian, record support, description)
        '''  GetSensorValueReply: + the RDM SENSOR_VALUE data (number, present, lowest, highest, recorded as Int16 big-endian), as TNetwork reads it; nothing more when not found
        '''  IdentifyReply: + [identify 0/1][number of devices switched]; UID FF.FF.FF.FF.FF.FF means all devices.
        ''' </summary>
        Private Function HandleByUid(ByVal type As Short, ByVal payload As Byte(), ByVal dmx As Func(Of Integer, Byte), ByRef note As String) As Byte()
            If payload.Length < 8 Then
                note = "needs UID (6) and sub-device (2), got " & payload.Length & " byte(s)"
                Return Nothing
            End If
            Dim uidBytes(5) As Byte
            Array.Copy(payload, uidBytes, 6)
            Dim uidText As String = String.Join(".", uidBytes.Select(Function(b) b.ToString("X2")))
            Dim subDev As Integer = payload(6) + payload(7) * 256
            Dim extra As Integer = If(payload.Length > 8, payload(8), 0)
            Dim r As New List(Of Byte)
            r.AddRange(payload.Take(8))
            Dim isAll As Boolean = uidBytes.All(Function(b) b = &HFF)
            Dim dev = _devices.FirstOrDefault(Function(d) d.UID.SequenceEqual(uidBytes))
            Dim found As Boolean = dev IsNot Nothing AndAlso subDev = 0

            Select Case type
                Case WecsControllerStandIn.Identify
                    Dim targets As List(Of SimRdmDevice) = If(isAll, _devices.ToList(), If(found, New List(Of SimRdmDevice) From {dev}, New List(Of SimRdmDevice)))
                    For Each d In targets
                        d.IdentifyOn = extra <> 0
                    Next
                    r.Add(If(extra <> 0, CByte(1), CByte(0)))
                    r.Add(CByte(targets.Count))
                    note = uidText & " sub " & subDev & " identify " & If(extra <> 0, "on", "off") & ": " & targets.Count & " device(s)"
                Case WecsControllerStandIn.DiscShortMessage
                    r.Add(If(found, CByte(1), CByte(0)))
                    If found Then
                        r.AddRange(BitConverter.GetBytes(CUShort(dev.StartAddress)))
                        r.AddRange(BitConverter.GetBytes(CUShort(dev.Footprint)))
                        r.Add(CByte(dev.Personality))
                        r.Add(CByte(dev.Personalities.Count))
                        r.Add(If(dev.IdentifyOn, CByte(1), CByte(0)))
                        note = uidText & ": present on line " & dev.Line & ", address " & dev.StartAddress & ", footprint " & dev.Footprint
                    Else
                        note = uidText & " sub " & subDev & ": not found"
                    End If
                Case WecsControllerStandIn.GetSensorDefinition
                    Dim ok As Boolean = found AndAlso extra < dev.Sensors.Count
                    r.Add(If(ok, CByte(1), CByte(0)))
                    If ok Then r.AddRange(SensorDefinitionData(dev, extra))
                    note = uidText & " sensor " & extra & ": " & If(ok, """" & dev.Sensors(extra).Description & """", "not found")
                Case WecsControllerStandIn.GetSensorValue
                    Dim ok As Boolean = found AndAlso extra < dev.Sensors.Count
                    If ok Then r.AddRange(SensorValueData(dev, extra, dmx))
                    note = uidText & " sensor " & extra & ": " & If(ok, SensorValueText(r.Skip(8).ToArray()), "not found")
            End Select
            Return r.ToArray()
        End Function
#End Region

#Region "RDM responder"
        ''' <summary>Carries out one request on one device; returns the response frame.</summary>
        Private Function Execute(ByVal d As SimRdmDevice, ByVal f As RdmFrame, ByVal dmx As Func(Of Integer, Byte), ByRef text As String) As Byte()
            Dim pd As Byte() = f.Data
            If f.SubDevice <> 0 AndAlso f.CommandClass <> CC_DISCOVERY Then
                text = "sub-device " & f.SubDevice & " out of range -> NACK"
                Return Nack(d, f, NR_SUB_DEVICE_OUT_OF_RANGE)
            End If

            If f.CommandClass = CC_DISCOVERY Then
                Select Case f.Pid
                    Case PID_DISC_MUTE
                        d.Muted = True
                        text = "muted"
                        Return Ack(d, f, New Byte() {0, 0})
                    Case PID_DISC_UNMUTE
                        d.Muted = False
                        text = "unmuted"
                        Return Ack(d, f, New Byte() {0, 0})
                End Select
                text = "unknown discovery PID -> NACK"
                Return Nack(d, f, NR_UNKNOWN_PID)
            End If

            Dim isGet As Boolean = f.CommandClass = CC_GET
            If Not isGet AndAlso f.CommandClass <> CC_SET Then
                text = "command class &H" & Hex(f.CommandClass) & " -> NACK"
                Return Nack(d, f, NR_UNSUPPORTED_COMMAND_CLASS)
            End If

            Select Case f.Pid
                Case PID_SUPPORTED_PARAMETERS
                    If Not isGet Then Return SetNotAllowed(d, f, text)
                    Dim r As New List(Of Byte)
                    For Each p In StandardPids.Concat(d.Parameters.Select(Function(x) x.PID))
                        r.Add(CByte(p >> 8)) : r.Add(CByte(p And 255))
                    Next
                    text = "GET SUPPORTED_PARAMETERS -> " & (r.Count \ 2) & " PIDs"
                    Return Ack(d, f, r.ToArray())

                Case PID_PARAMETER_DESCRIPTION
                    If Not isGet Then Return SetNotAllowed(d, f, text)
                    If pd.Length < 2 Then Return FormatError(d, f, text)
                    Dim pid As Integer = pd(0) * 256 + pd(1)
                    Dim p = d.Parameters.FirstOrDefault(Function(x) x.PID = pid)
                    If p Is Nothing Then
                        text = "GET PARAMETER_DESCRIPTION &H" & Hex(pid) & " -> NACK data out of range"
                        Return Nack(d, f, NR_DATA_OUT_OF_RANGE)
                    End If
                    Dim r As New List(Of Byte) From {CByte(pid >> 8), CByte(pid And 255), p.PDLSize, p.DataType, p.CommandClass, 0, p.Unit, p.Prefix}
                    r.AddRange(BE32(p.MinValue)) : r.AddRange(BE32(p.MaxValue)) : r.AddRange(BE32(p.DefaultValue))
                    r.AddRange(Ascii(p.Description, 32))
                    text = "GET PARAMETER_DESCRIPTION &H" & Hex(pid) & " -> """ & p.Description & """"
                    Return Ack(d, f, r.ToArray())

                Case PID_DEVICE_INFO
                    If Not isGet Then Return SetNotAllowed(d, f, text)
                    ' 19 bytes, read by RDMDevice.ReadDeviceInfo at offsets 24-42 (RDMDevice.vb ReadDeviceInfo).
                    Dim r As New List(Of Byte) From {1, 0}
                    r.AddRange(BE16(d.ModelId)) : r.AddRange(BE16(d.ProductCategory))
                    r.AddRange(BE32(CInt(d.SoftwareVersionId)))
                    r.AddRange(BE16(d.Footprint))
                    r.Add(CByte(d.Personality)) : r.Add(CByte(d.Personalities.Count))
                    r.AddRange(BE16(d.StartAddress))
                    r.AddRange(BE16(0))
                    r.Add(CByte(d.Sensors.Count))
                    text = "GET DEVICE_INFO -> address " & d.StartAddress & ", personality " & d.Personality & "/" & d.Personalities.Count & ", " & d.Sensors.Count & " sensor(s)"
                    Return Ack(d, f, r.ToArray())

                Case PID_DEVICE_MODEL_DESCRIPTION
                    Return TextParam(d, f, isGet, "DEVICE_MODEL_DESCRIPTION", d.ModelDescription, Nothing, text)
                Case PID_MANUFACTURER_LABEL
                    Return TextParam(d, f, isGet, "MANUFACTURER_LABEL", d.ManufacturerLabel, Nothing, text)
                Case PID_DEVICE_LABEL
                    Return TextParam(d, f, isGet, "DEVICE_LABEL", d.DeviceLabel, Sub(lbl) d.DeviceLabel = lbl, text)
                Case PID_SOFTWARE_VERSION_LABEL
                    Return TextParam(d, f, isGet, "SOFTWARE_VERSION_LABEL", d.SoftwareVersionLabel, Nothing, text)
                Case PID_BOOT_SOFTWARE_VERSION_LABEL
                    Return TextParam(d, f, isGet, "BOOT_SOFTWARE_VERSION_LABEL", d.BootSoftwareVersionLabel, Nothing, text)
                Case PID_BOOT_SOFTWARE_VERSION_ID
                    If Not isGet Then Return SetNotAllowed(d, f, text)
                    ' Two bytes, as RDMDevice.ReadDeviceInfo reads it (Len = 2).
                    text = "GET BOOT_SOFTWARE_VERSION_ID -> " & d.BootSoftwareVersionId
                    ' E1.20 gives BOOT_SOFTWARE_VERSION_ID a four-byte value, so a client that
                    ' reads it by the standard expects two more bytes than this reply carries.
                    Return Ack(d, f, BE16(d.BootSoftwareVersionId))

                Case PID_DMX_PERSONALITY
                    If isGet Then
                        text = "GET DMX_PERSONALITY -> " & d.Personality & "/" & d.Personalities.Count
                        Return Ack(d, f, New Byte() {CByte(d.Personality), CByte(d.Personalities.Count)})
                    End If
                    If pd.Length < 1 Then Return FormatError(d, f, text)
                    If pd(0) < 1 OrElse pd(0) > d.Personalities.Count Then
                        text = "SET DMX_PERSONALITY " & pd(0) & " -> NACK data out of range"
                        Return Nack(d, f, NR_DATA_OUT_OF_RANGE)
                    End If
                    d.Personality = pd(0)
                    text = "SET DMX_PERSONALITY " & pd(0) & " (" & d.Personalities(pd(0) - 1).Description & ", " & d.Footprint & " slots)"
                    Return Ack(d, f, New Byte() {})

                Case PID_DMX_PERSONALITY_DESCRIPTION
                    If Not isGet Then Return SetNotAllowed(d, f, text)
                    If pd.Length < 1 Then Return FormatError(d, f, text)
                    If pd(0) < 1 OrElse pd(0) > d.Personalities.Count Then
                        text = "GET DMX_PERSONALITY_DESCRIPTION " & pd(0) & " -> NACK data out of range"
                        Return Nack(d, f, NR_DATA_OUT_OF_RANGE)
                    End If
                    Dim p = d.Personalities(pd(0) - 1)
                    Dim r As New List(Of Byte) From {pd(0)}
                    r.AddRange(BE16(p.Slots)) : r.AddRange(Ascii(p.Description, 32))
                    text = "GET DMX_PERSONALITY_DESCRIPTION " & pd(0) & " -> """ & p.Description & """ " & p.Slots & " slots"
                    Return Ack(d, f, r.ToArray())

                Case PID_DMX_START_ADDRESS
                    If isGet Then
                        text = "GET DMX_START_ADDRESS -> " & d.StartAddress
                        Return Ack(d, f, BE16(d.StartAddress))
                    End If
                    If pd.Length < 2 Then Return FormatError(d, f, text)
                    Dim a As Integer = pd(0) * 256 + pd(1)
                    If a < 1 OrElse a > 512 Then
                        text = "SET DMX_START_ADDRESS " & a & " -> NACK data out of range"
                        Return Nack(d, f, NR_DATA_OUT_OF_RANGE)
                    End If
                    d.StartAddress = a
                    text = "SET DMX_START_ADDRESS " & a
                    Return Ack(d, f, New Byte() {})

                Case PID_SLOT_INFO
                    If Not isGet Then Return SetNotAllowed(d, f, text)
                    Dim r As New List(Of Byte)
                    For i As Integer = 0 To d.Footprint - 1
                        r.AddRange(BE16(i)) : r.Add(0) : r.AddRange(BE16(If(i = 0, 1, &H200 + i)))
                    Next
                    text = "GET SLOT_INFO -> " & d.Footprint & " slot(s)"
                    Return Ack(d, f, r.ToArray())
                Case PID_SLOT_DESCRIPTION
                    If Not isGet Then Return SetNotAllowed(d, f, text)
                    If pd.Length < 2 Then Return FormatError(d, f, text)
                    Dim s As Integer = pd(0) * 256 + pd(1)
                    If s >= d.Footprint Then
                        text = "GET SLOT_DESCRIPTION " & s & " -> NACK data out of range"
                        Return Nack(d, f, NR_DATA_OUT_OF_RANGE)
                    End If
                    Dim r As New List(Of Byte)
                    r.AddRange(BE16(s)) : r.AddRange(Ascii(SlotName(d, s), 32))
                    text = "GET SLOT_DESCRIPTION " & s & " -> """ & SlotName(d, s) & """"
                    Return Ack(d, f, r.ToArray())
                Case PID_DEFAULT_SLOT_VALUE
                    If Not isGet Then Return SetNotAllowed(d, f, text)
                    Dim r As New List(Of Byte)
                    For i As Integer = 0 To d.Footprint - 1
                        r.AddRange(BE16(i)) : r.Add(0)
                    Next
                    text = "GET DEFAULT_SLOT_VALUE -> " & d.Footprint & " slot(s)"
                    Return Ack(d, f, r.ToArray())

                Case PID_SENSOR_DEFINITION
                    If Not isGet Then Return SetNotAllowed(d, f, text)
                    If pd.Length < 1 Then Return FormatError(d, f, text)
                    If pd(0) >= d.Sensors.Count Then
                        text = "GET SENSOR_DEFINITION " & pd(0) & " -> NACK data out of range"
                        Return Nack(d, f, NR_DATA_OUT_OF_RANGE)
                    End If
                    text = "GET SENSOR_DEFINITION " & pd(0) & " -> """ & d.Sensors(pd(0)).Description & """"
                    Return Ack(d, f, SensorDefinitionData(d, pd(0)))
                Case PID_SENSOR_VALUE, PID_RECORD_SENSOR
                    If pd.Length < 1 Then Return FormatError(d, f, text)
                    Dim n As Integer = pd(0)
                    If f.Pid = PID_RECORD_SENSOR AndAlso isGet Then
                        text = "GET RECORD_SENSOR -> NACK (SET only)"
                        Return Nack(d, f, NR_UNSUPPORTED_COMMAND_CLASS)
                    End If
                    ' Sensor FF passes this check for GET as well as for SET, whereas E1.20 allows
                    ' FF only in a SET and answers a GET of it with a data-out-of-range NACK.
                    If n <> &HFF AndAlso n >= d.Sensors.Count Then
                        text = If(isGet, "GET", "SET") & " " & If(f.Pid = PID_SENSOR_VALUE, "SENSOR_VALUE", "RECORD_SENSOR") & " " & n & " -> NACK data out of range"
                        Return Nack(d, f, NR_DATA_OUT_OF_RANGE)
                    End If
                    If isGet Then
                        Dim data = SensorValueData(d, n, dmx)
                        text = "GET SENSOR_VALUE " & n & " """ & d.Sensors(n).Description & """ -> " & SensorValueText(data)
                        Return Ack(d, f, data)
                    End If
                    ' SET SENSOR_VALUE resets lowest/highest to the present value; RECORD_SENSOR records it.
                    Dim list = If(n = &HFF, d.Sensors, New List(Of SimSensor) From {d.Sensors(n)})
                    For Each s In list
                        Dim sv As Short = ReadSensor(d, s, dmx)
                        If f.Pid = PID_RECORD_SENSOR Then
                            s.Recorded = sv
                        Else
                            s.Lowest = sv : s.Highest = sv : s.Recorded = sv
                        End If
                    Next
                    text = "SET " & If(f.Pid = PID_SENSOR_VALUE, "SENSOR_VALUE (reset)", "RECORD_SENSOR") & " " & n
                    If f.Pid = PID_SENSOR_VALUE AndAlso n <> &HFF Then Return Ack(d, f, SensorValueData(d, n, dmx))
                    Return Ack(d, f, New Byte() {})

                Case PID_DEVICE_HOURS
                    If isGet Then
                        text = "GET DEVICE_HOURS -> " & d.DeviceHours
                        Return Ack(d, f, BE32(CInt(d.DeviceHours)))
                    End If
                    If pd.Length < 4 Then Return FormatError(d, f, text)
                    d.DeviceHours = CUInt(pd(0)) << 24 Or CUInt(pd(1)) << 16 Or CUInt(pd(2)) << 8 Or pd(3)
                    text = "SET DEVICE_HOURS " & d.DeviceHours
                    Return Ack(d, f, New Byte() {})

                Case PID_IDENTIFY_DEVICE
                    If isGet Then
                        text = "GET IDENTIFY_DEVICE -> " & If(d.IdentifyOn, 1, 0)
                        Return Ack(d, f, New Byte() {If(d.IdentifyOn, CByte(1), CByte(0))})
                    End If
                    If pd.Length < 1 OrElse pd(0) > 1 Then Return FormatError(d, f, text)
                    d.IdentifyOn = pd(0) = 1
                    text = "SET IDENTIFY_DEVICE " & pd(0)
                    Return Ack(d, f, New Byte() {})

                Case PID_RESET_DEVICE
                    If isGet Then
                        text = "GET RESET_DEVICE -> NACK (SET only)"
                        Return Nack(d, f, NR_UNSUPPORTED_COMMAND_CLASS)
                    End If
                    ' The reset byte (01 warm, FF cold in E1.20) is not read, so any data, or
                    ' none, is acknowledged. The only effects are identify off and a higher
                    ' ResetCount; addresses, personality, sensors and parameters keep their
                    ' values.
                    d.IdentifyOn = False
                    d.ResetCount += 1
                    text = "SET RESET_DEVICE (" & d.ResetCount & ")"
                    Return Ack(d, f, New Byte() {})
            End Select

            ' Manufacturer parameters.
            Dim mp = d.Parameters.FirstOrDefault(Function(x) x.PID = f.Pid)
            If mp Is Nothing Then
                text = If(isGet, "GET", "SET") & " PID &H" & Hex(f.Pid) & " -> NACK unknown PID"
                Return Nack(d, f, NR_UNKNOWN_PID)
            End If
            If isGet Then
                If (mp.CommandClass And 1) = 0 Then Return GetNotAllowed(d, f, text)
                text = "GET &H" & Hex(mp.PID) & " """ & mp.Description & """ -> " & If(mp.DataType = 2, """" & mp.Text & """", CStr(mp.Value))
                Return Ack(d, f, ParamBytes(mp))
            End If
            If (mp.CommandClass And 2) = 0 Then Return SetNotAllowed(d, f, text)
            If mp.DataType = 2 Then
                mp.Text = System.Text.Encoding.ASCII.GetString(pd).TrimEnd(ChrW(0))
                text = "SET &H" & Hex(mp.PID) & " """ & mp.Description & """ = """ & mp.Text & """"
                Return Ack(d, f, New Byte() {})
            End If
            Dim v As Long = 0
            ' Numbers arrive big-endian as RDMDevice.WriteParameterValue sends bytes and words; a
            ' dword arrives as 8 bytes of BitConverter (little-endian) and is read as such.
            Select Case pd.Length
                Case 1 : v = pd(0)
                Case 2 : v = pd(0) * 256 + pd(1)
                Case 4 : v = CLng(pd(0)) << 24 Or CLng(pd(1)) << 16 Or CLng(pd(2)) << 8 Or pd(3)
                Case 8 : v = BitConverter.ToInt64(pd, 0)
                Case Else : Return FormatError(d, f, text)
            End Select
            If v < mp.MinValue OrElse v > mp.MaxValue Then
                text = "SET &H" & Hex(mp.PID) & " " & v & " -> NACK data out of range (" & mp.MinValue & ".." & mp.MaxValue & ")"
                Return Nack(d, f, NR_DATA_OUT_OF_RANGE)
            End If
            mp.Value = CInt(v)
            text = "SET &H" & Hex(mp.PID) & " """ & mp.Description & """ = " & v
            Return Ack(d, f, New Byte() {})
        End Function

        Private Function TextParam(ByVal d As SimRdmDevice, ByVal f As RdmFrame, ByVal isGet As Boolean, ByVal name As String, ByVal value As String, ByVal setter As Action(Of String), ByRef text As String) As Byte()
            If isGet Then
                text = "GET " & name & " -> """ & value & """"
                Return Ack(d, f, Ascii(value, 32))
            End If
            If setter Is Nothing Then Return SetNotAllowed(d, f, text)
            Dim v As String = System.Text.Encoding.ASCII.GetString(f.Data).TrimEnd(ChrW(0))
            If v.Length > 32 Then v = v.Substring(0, 32)
            setter(v)
            text = "SET " & name & " """ & v & """"
            Return Ack(d, f, New Byte() {})
        End Function

        Private Function ParamBytes(ByVal p As SimParameter) As Byte()
            Select Case p.DataType
                Case 2 : Return Ascii(p.Text, 32)
                Case 3, 4 : Return New Byte() {CByte(p.Value And 255)}
                Case 5, 6 : Return BE16(p.Value)
                Case Else : Return BE32(p.Value)
            End Select
        End Function

        Private Shared Function SlotName(ByVal d As SimRdmDevice, ByVal slot As Integer) As String
            Return d.Personalities(d.Personality - 1).Description & " slot " & (slot + 1)
        End Function

        Private Function SensorDefinitionData(ByVal d As SimRdmDevice, ByVal n As Integer) As Byte()
            Dim s = d.Sensors(n)
            Dim r As New List(Of Byte) From {CByte(n), s.Type, s.Unit, s.Prefix}
            r.AddRange(BE16(s.RangeMin)) : r.AddRange(BE16(s.RangeMax))
            r.AddRange(BE16(s.NormalMin)) : r.AddRange(BE16(s.NormalMax))
            r.Add(s.RecordSupport)
            r.AddRange(Ascii(s.Description, 32))
            Return r.ToArray()
        End Function

        ''' <summary>9 bytes: number, present, lowest, highest, recorded (Int16 big-endian), as RDMDevice.ReadSensorValues reads them.</summary>
        Private Function SensorValueData(ByVal d As SimRdmDevice, ByVal n As Integer, ByVal dmx As Func(Of Integer, Byte)) As Byte()
            Dim s = d.Sensors(n)
            Dim v As Short = ReadSensor(d, s, dmx)
            Dim r As New List(Of Byte) From {CByte(n)}
            r.AddRange(BE16(v)) : r.AddRange(BE16(s.Lowest)) : r.AddRange(BE16(s.Highest)) : r.AddRange(BE16(s.Recorded))
            Return r.ToArray()
        End Function

        Private Shared Function SensorValueText(ByVal data As Byte()) As String
            Dim v = Function(o As Integer) CShort(If(data(o) >= 128, (data(o) * 256 + data(o + 1)) - 65536, data(o) * 256 + data(o + 1)))
            Return v(1) & " (lowest " & v(3) & ", highest " & v(5) & ", recorded " & v(7) & ")"
        End Function

        ''' <summary>Present value of a sensor from the device's state; updates lowest/highest.</summary>
        Private Function ReadSensor(ByVal d As SimRdmDevice, ByVal s As SimSensor, ByVal dmx As Func(Of Integer, Byte)) As Short
            Dim level As Integer = 0
            If dmx IsNot Nothing AndAlso d.StartAddress >= 1 AndAlso d.StartAddress <= 512 Then level = dmx(d.Line * 512 + d.StartAddress)
            Dim v As Integer
            Select Case s.Source
                Case SimSensorSource.Temperature
                    v = 22 + (level * 30) \ 255 + CInt(Math.Round(2 * Math.Sin(_clock.Elapsed.TotalSeconds / 20)))
                Case SimSensorSource.Pressure
                    v = (level * 600) \ 255
                Case Else
                    v = (level * 100 + 127) \ 255
            End Select
            v = Math.Max(s.RangeMin, Math.Min(s.RangeMax, v))
            If Not s.HasReading Then
                s.Lowest = CShort(v) : s.Highest = CShort(v) : s.HasReading = True
            End If
            If v < s.Lowest Then s.Lowest = CShort(v)
            If v > s.Highest Then s.Highest = CShort(v)
            Return CShort(v)
        End Function

        Private Function Ack(ByVal d As SimRdmDevice, ByVal f As RdmFrame, ByVal data As Byte()) As Byte()
            Return f.BuildResponse(d.UID, RESPONSE_ACK, data)
        End Function

        Private Function Nack(ByVal d As SimRdmDevice, ByVal f As RdmFrame, ByVal reason As Integer) As Byte()
            Return f.BuildResponse(d.UID, RESPONSE_NACK, BE16(reason))
        End Function

        Private Function FormatError(ByVal d As SimRdmDevice, ByVal f As RdmFrame, ByRef text As String) As Byte()
            text = f.Describe() & " data of " & f.Data.Length & " byte(s) -> NACK format error"
            Return Nack(d, f, NR_FORMAT_ERROR)
        End Function

        Private Function SetNotAllowed(ByVal d As SimRdmDevice, ByVal f As RdmFrame, ByRef text As String) As Byte()
            text = "SET of a GET-only parameter -> NACK"
            Return Nack(d, f, NR_UNSUPPORTED_COMMAND_CLASS)
        End Function

        Private Function GetNotAllowed(ByVal d As SimRdmDevice, ByVal f As RdmFrame, ByRef text As String) As Byte()
            text = "GET of a SET-only parameter -> NACK"
            Return Nack(d, f, NR_UNSUPPORTED_COMMAND_CLASS)
        End Function
#End Region

#Region "Bytes"
        Friend Shared Function BE16(ByVal v As Integer) As Byte()
            Return New Byte() {CByte((v >> 8) And 255), CByte(v And 255)}
        End Function

        Friend Shared Function BE32(ByVal v As Integer) As Byte()
            Return New Byte() {CByte((v >> 24) And 255), CByte((v >> 16) And 255), CByte((v >> 8) And 255), CByte(v And 255)}
        End Function

        Friend Shared Function Ascii(ByVal s As String, ByVal max As Integer) As Byte()
            If s Is Nothing Then s = ""
            If s.Length > max Then s = s.Substring(0, max)
            Return System.Text.Encoding.ASCII.GetBytes(s)
        End Function

        Friend Shared Function UidToLong(ByVal b As Byte(), ByVal offset As Integer) As Long
            Dim v As Long = 0
            For i As Integer = 0 To 5
                v = (v << 8) Or b(offset + i)
            Next
            Return v
        End Function

        Friend Shared Function LongToUidText(ByVal v As Long) As String
            Dim parts(5) As String
            For i As Integer = 5 To 0 Step -1
                parts(i) = CByte(v And 255).ToString("X2")
                v >>= 8
            Next
            Return String.Join(".", parts)
        End Function
#End Region
    End Class

    ''' <summary>
    ''' An RDM frame as FennoZa's Helper.Command writes it (Helper.vb:3-65): 0 start code CC, 1 sub
    ''' start code 01, 2 message length (without checksum), 3-8 destination UID, 9-14 source UID,
    ''' 15 transaction number, 16 port ID (response type in a response), 17 message count, 18-19
    ''' sub-device (big-endian), 20 command class, 21-22 PID (big-endian), 23 PDL, data from 24, then
    ''' the 16-bit sum of all bytes before it, high byte first.
    ''' </summary>
    Public Class RdmFrame
        Public Dest As Byte()
        Public Source As Byte()
        Public Transaction As Byte
        Public SubDevice As Integer
        Public CommandClass As Byte
        Public Pid As Integer
        Public Data As Byte()

        Public Shared Function Parse(ByVal b As Byte(), ByVal offset As Integer) As RdmFrame
            If b.Length - offset < 26 Then Return Nothing
            If b(offset) <> &HCC OrElse b(offset + 1) <> 1 Then Return Nothing
            Dim len As Integer = b(offset + 2)
            If len < 24 OrElse b.Length - offset < len + 2 Then Return Nothing
            Dim sum As Integer = 0
            For i As Integer = 0 To len - 1
                sum += b(offset + i)
            Next
            If (sum And &HFFFF) <> b(offset + len) * 256 + b(offset + len + 1) Then Return Nothing
            Dim pdl As Integer = b(offset + 23)
            If 24 + pdl <> len Then Return Nothing
            Dim f As New RdmFrame
            f.Dest = b.Skip(offset + 3).Take(6).ToArray()
            f.Source = b.Skip(offset + 9).Take(6).ToArray()
            f.Transaction = b(offset + 15)
            f.SubDevice = b(offset + 18) * 256 + b(offset + 19)
            f.CommandClass = b(offset + 20)
            f.Pid = b(offset + 21) * 256 + b(offset + 22)
            f.Data = b.Skip(offset + 24).Take(pdl).ToArray()
            Return f
        End Function

        ''' <summary>All-FF UID, or a manufacturer broadcast (mmmm.FF.FF.FF.FF).</summary>
        Public ReadOnly Property IsBroadcast As Boolean
            Get
                Return Dest(2) = &HFF AndAlso Dest(3) = &HFF AndAlso Dest(4) = &HFF AndAlso Dest(5) = &HFF
            End Get
        End Property

        Public Function Addresses(ByVal uid As Byte()) As Boolean
            If IsBroadcast Then Return (Dest(0) = &HFF AndAlso Dest(1) = &HFF) OrElse (Dest(0) = uid(0) AndAlso Dest(1) = uid(1))
            Return Dest.SequenceEqual(uid)
        End Function

        Public Function BuildResponse(ByVal deviceUid As Byte(), ByVal responseType As Byte, ByVal data As Byte()) As Byte()
            Dim r As New List(Of Byte) From {&HCC, 1, 0}
            r.AddRange(Source)
            r.AddRange(deviceUid)
            r.Add(Transaction)
            r.Add(responseType)
            r.Add(0)
            r.Add(CByte(SubDevice >> 8)) : r.Add(CByte(SubDevice And 255))
            r.Add(CByte(CommandClass + 1))
            r.Add(CByte(Pid >> 8)) : r.Add(CByte(Pid And 255))
            r.Add(CByte(data.Length))
            r.AddRange(data)
            r(2) = CByte(r.Count)
            Dim sum As Integer = 0
            For Each x In r
                sum += x
            Next
            r.Add(CByte((sum >> 8) And 255)) : r.Add(CByte(sum And 255))
            Return r.ToArray()
        End Function

        Public Function Describe() As String
            Dim cc As String
            Select Case CommandClass
                Case &H10 : cc = "DISC"
                Case &H20 : cc = "GET"
                Case &H30 : cc = "SET"
                Case Else : cc = "CC&H" & Hex(CommandClass)
            End Select
            Return cc & " PID &H" & Hex(Pid) & " to " & String.Join(".", Dest.Select(Function(x) x.ToString("X2"))) & " (tn " & Transaction & ", " & Data.Length & " data)"
        End Function
    End Class

End Namespace
