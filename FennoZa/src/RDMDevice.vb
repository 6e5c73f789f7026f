' Models one RDM responder, identified by a dotted UID string and a sub-device number, and caches
' what it reports: its supported parameters and their descriptions, device info and labels, DMX
' slots, sensor definitions and sensor values. Each request is built by Helper.Command and sent
' through the RDM_COMMAND event, whose handler must do the exchange on the given DMX line and
' return the reply bytes and a status. Replies are parsed at fixed offsets, with byte 23 as the
' parameter data length and the payload starting at byte 24. Read the parameter list first,
' because ReadDeviceInfo only queries PIDs present in _ParList. Read the device info before sensor
' values, because ReadSensorValues takes its sensor count from it. ToXML and FromXML store and
' restore most of the cached state.
Option Explicit On
Public Class RDMDevice
    Public State_Reading_ParameterInformations As Boolean = False
    Public State_Reading_DeviceInformation As Boolean = False
    Public State_Online As Boolean = False
    Public State_Reading_SensorInformation As Boolean = False
    Public State_Reading_SensorValues As Boolean = False
    Public State_Creating_SubDevices As Boolean = False
    Public State_Reading_Slotinformations As Boolean = False
    Public State_ChangeIdentify As Boolean = False

    ''' <summary>
    ''' The only transport path. The handler receives a fresh empty ReceiveBytes list and must fill
    ''' it, or replace it through ByRef, and must set StatusResult. The methods below treat a
    ''' negative status as failure, and ReadDeviceInfo also rejects zero.
    ''' </summary>
    Public Event RDM_COMMAND(ByVal DMXLine As Integer, ByVal SendBytes As List(Of Byte), ByRef ReceiveBytes As List(Of Byte), ByRef StatusResult As Integer)

    ''' <summary>
    ''' Source UID for requests sent through Start_ methods and the private readers. The Start_
    ''' methods overwrite it with their ControllerUniqueID argument.
    ''' </summary>
    Private _CUID As String = "47.51.00.00.00.01"
    ''' <summary>
    ''' Dotted UID of this device. It is the destination in every request and is turned into bytes
    ''' by Helper.UID_To_Bytes.
    ''' </summary>
    Private _UID As String = "00.00.00.00.00.00"
    Private _SubDev As Integer = 0
    ''' <summary>
    ''' Public as well as exposed through ParameterInformations. ParameterDescExist scans it to
    ''' decide which queries ReadDeviceInfo sends.
    ''' </summary>
    Public _ParList As New List(Of RDMDefines.PARAMETER_INFO_DESCRIPTION)
    ''' <summary>
    ''' List position is used as the slot number when descriptions and default values are stored, so
    ''' the order must follow the slot numbering.
    ''' </summary>
    Private _SlotList As New List(Of RDMSlotInformation)
    Private _SensorDef As New List(Of RDMDefines.SENSOR_DEFINITION_REQUEST)
    Private _SensorVal As New List(Of RDMDefines.SENSOR_VALUE)
    ''' <summary>
    ''' Filled by ReadDeviceInfo or FromXML. Its Sensor count drives both sensor loops, and its
    ''' DMXPersonality text drives the personality requests.
    ''' </summary>
    Private _DevInfo As New RDMDefines.DEVICE_INFO_DESCRIPTION
    ''' <summary>
    ''' Passed to the event handler as the line to use. Every command method overwrites it with its
    ''' own DMXLine argument.
    ''' </summary>
    Private _DMXLine As Integer = 0
    Private _ServerGUID As String = ""
    Private _ConnectedFixtureGUID As String = ""
    Private _IsIdentify As Boolean = False
    Private _Tag As Object
    Private _IsPatched As Boolean = False

    ''' <summary>
    ''' Makes a shallow copy and then rebuilds only the slot list with per-item clones. The
    ''' parameter, sensor-definition and sensor-value lists stay shared between the copy and the
    ''' original, and the copy raises RDM_COMMAND to the same handlers.
    ''' </summary>
    Public Function Clone() As Object
        Dim A As RDMDevice = MemberwiseClone()
        A._SlotList = New List(Of RDMSlotInformation)
        For Each Sl As RDMSlotInformation In _SlotList
            A._SlotList.Add(Sl.Clone)
        Next
        Return A
    End Function
    ''' <summary>
    ''' Hides the property from designer property grids; it is still persisted by ToXML and FromXML.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property ConnectedFixtureGUID As String
        Get
            Return _ConnectedFixtureGUID
        End Get
        Set(ByVal value As String)
            _ConnectedFixtureGUID = value
        End Set
    End Property
    ''' <summary>
    ''' Only stored here. SetIdentify does not change it.
    ''' </summary>
    Public Property IsIdentify As Boolean
        Get
            Return _IsIdentify
        End Get
        Set(ByVal value As Boolean)
            _IsIdentify = value
        End Set
    End Property
    Public Property Tag As Object
        Get
            Return _Tag
        End Get
        Set(ByVal value As Object)
            _Tag = value
        End Set
    End Property
    Public Property IsPatched As Boolean
        Get
            Return _IsPatched
        End Get
        Set(ByVal value As Boolean)
            _IsPatched = value
        End Set
    End Property
    Property ServerGUID As String
        Get
            Return _ServerGUID
        End Get
        Set(ByVal value As String)
            _ServerGUID = value
        End Set
    End Property

    ''' <summary>
    ''' The four seeded PIDs guarantee that ParameterDescExist finds them before any list has been
    ''' read from the device. The same four are reseeded whenever the list is rebuilt.
    ''' </summary>
    Public Sub New(ByVal DeviceUniqueID As String, ByVal SubDeviceID As Integer)
        _UID = DeviceUniqueID
        _SubDev = SubDeviceID
        _ParList.Clear()
        ' Each entry takes its name from the PARAMETER_ID enum value with the same number, and
        ' gets a fixed command class and data type.
        _ParList.Add(New RDMDefines.PARAMETER_INFO_DESCRIPTION(96, System.Enum.GetName(GetType(RDMDefines.PARAMETER_ID), 96), RDMDefines.COMMAND_CLASS_DEFINES.CC_GET, RDMDefines.DATA_TYPE_DEFINES.DS_NOT_DEFINED))
        _ParList.Add(New RDMDefines.PARAMETER_INFO_DESCRIPTION(192, System.Enum.GetName(GetType(RDMDefines.PARAMETER_ID), 192), RDMDefines.COMMAND_CLASS_DEFINES.CC_GET, RDMDefines.DATA_TYPE_DEFINES.DS_ASCII))
        _ParList.Add(New RDMDefines.PARAMETER_INFO_DESCRIPTION(240, System.Enum.GetName(GetType(RDMDefines.PARAMETER_ID), 240), RDMDefines.COMMAND_CLASS_DEFINES.CC_GET_SET, RDMDefines.DATA_TYPE_DEFINES.DS_UNSIGNED_WORD))
        _ParList.Add(New RDMDefines.PARAMETER_INFO_DESCRIPTION(4096, System.Enum.GetName(GetType(RDMDefines.PARAMETER_ID), 4096), RDMDefines.COMMAND_CLASS_DEFINES.CC_GET_SET, RDMDefines.DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE))
    End Sub

    Public ReadOnly Property UniqueID() As String
        Get
            Return _UID
        End Get
    End Property

    Public ReadOnly Property SubDeviceID() As Integer
        Get
            Return _SubDev
        End Get
    End Property

    Public Function GetUIDBytes() As Byte()
        ' An empty UID yields Nothing rather than a byte array.
        If _UID = "" Then Return Nothing
        Return Helper.UID_To_Bytes(_UID).ToArray
    End Function
    Public Function GetSubIDBytes() As Byte()
        ' Low holds the quotient and High the remainder, and the remainder goes out first. For
        ' example, 513 gives Low 2 and High 1, so the result is {1, 2}. Values outside 0–65535
        ' overflow the Byte conversion.
        Dim Low As Byte = Int(SubDeviceID / 256)
        Dim High As Byte = SubDeviceID - (Low * 256)
        Dim M As New List(Of Byte)
        M.Add(High)
        M.Add(Low)
        Return M.ToArray
    End Function
    Public Property DeviceInformations() As RDMDefines.DEVICE_INFO_DESCRIPTION
        Get
            Return _DevInfo
        End Get
        Set(ByVal value As RDMDefines.DEVICE_INFO_DESCRIPTION)
            _DevInfo = value
        End Set
    End Property
    Public Property ParameterInformations() As List(Of RDMDefines.PARAMETER_INFO_DESCRIPTION)
        Get
            Return _ParList
        End Get
        Set(ByVal value As List(Of RDMDefines.PARAMETER_INFO_DESCRIPTION))
            _ParList = value
        End Set
    End Property
    Public Property SlotInformations() As List(Of RDMSlotInformation)
        Get
            Return _SlotList
        End Get
        Set(ByVal value As List(Of RDMSlotInformation))
            _SlotList = value
        End Set
    End Property
    Public ReadOnly Property SensorInformations() As List(Of RDMDefines.SENSOR_DEFINITION_REQUEST)
        Get
            Return _SensorDef
        End Get
    End Property
    Public ReadOnly Property SensorValues() As List(Of RDMDefines.SENSOR_VALUE)
        Get
            Return _SensorVal
        End Get
    End Property
    ''' <summary>
    ''' Reads and writes the same field that every command method sets, so after any call it holds
    ''' the last line used.
    ''' </summary>
    Public Property FoundOnDMXLine() As Integer
        Get
            Return _DMXLine
        End Get
        Set(ByVal value As Integer)
            _DMXLine = value
        End Set
    End Property
    ''' <summary>
    ''' Stores the line and controller UID that all later private reads use, then rebuilds _ParList
    ''' from the device.
    ''' </summary>
    Public Function Start_ReadParameter(ByVal DMXLine As Integer, ByVal ControllerUniqueID As String) As Boolean
        _DMXLine = DMXLine
        _CUID = ControllerUniqueID
        Return ReadParameterList()
    End Function
    Public Function Start_ReadDeviceInfo(ByVal DMXLine As Integer, ByVal ControllerUniqueID As String) As Boolean
        _DMXLine = DMXLine
        _CUID = ControllerUniqueID
        Return ReadDeviceInfo()
    End Function
    ''' <summary>
    ''' Needs the sensor count from an earlier device-info read or from FromXML. With a count of
    ''' zero no request is sent.
    ''' </summary>
    Public Function Start_ReadSensorValues(ByVal DMXLine As Integer, ByVal ControllerUniqueID As String) As Boolean
        _DMXLine = DMXLine
        _CUID = ControllerUniqueID
        Return ReadSensorValues()
    End Function
    ''' <summary>
    ''' Sends a GET for the PID and decodes the payload according to the data type. Any failure,
    ''' short reply or unknown layout gives an empty string.
    ''' </summary>
    Public Function ReadParameterValue(ByVal DMXLine As Integer, ByVal ControllerUniqueID As String, ByVal ParameterInfo As RDMDefines.PARAMETER_INFO_DESCRIPTION) As String
        Dim Status As Integer = 0
        _DMXLine = DMXLine
        ' The ControllerUniqueID argument is the source UID here; this call does not read _CUID.
        Dim R As List(Of Byte) = SendAndReceive(Helper.Command(ControllerUniqueID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, ParameterInfo.PID, Nothing), Status)
        ' The handler may replace the reply list with Nothing, so it is tested before any index is
        ' read.
        If R IsNot Nothing And Status >= 0 Then
            If R.Count >= 24 Then
                Dim Len As Integer = PayloadLength(R) ' Param data len
                ' For PIDs below 32768 the caller's description is replaced by the built-in
                ' default, so those PIDs are always decoded with the default data type.
                If ParameterInfo.PID < 32768 Then ParameterInfo = RDMDefines.GetDefaultParameterDescription(ParameterInfo.PID)
                ' Signed and unsigned variants share each branch, so numbers are built as unsigned
                ' big-endian values. The numeric result is converted to the String return type.
                If ParameterInfo.DataType = RDMDefines.DATA_TYPE_DEFINES.DS_SIGNED_BYTE Or ParameterInfo.DataType = RDMDefines.DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE Then
                    If R.Count >= 25 Then Return R(24)
                ElseIf ParameterInfo.DataType = RDMDefines.DATA_TYPE_DEFINES.DS_SIGNED_WORD Or ParameterInfo.DataType = RDMDefines.DATA_TYPE_DEFINES.DS_UNSIGNED_WORD Then
                    ' Example: payload bytes 1 and 44 give 1*256+44 = 300, returned as "300".
                    If R.Count >= 26 Then Return R(24) * 256.0 + R(25) * 1.0
                ElseIf ParameterInfo.DataType = RDMDefines.DATA_TYPE_DEFINES.DS_SIGNED_DWORD Or ParameterInfo.DataType = RDMDefines.DATA_TYPE_DEFINES.DS_UNSIGNED_DWORD Then
                    If R.Count >= 28 Then Return R(24) * 16777216.0 + R(25) * 65536.0 + R(26) * 256.0 + R(27) * 1.0
                Else
                    ' Covers ASCII and every other data type. Each of the payload bytes becomes
                    ' one character through Chr, zero bytes included.
                    Dim A As String = ""
                    For I As Integer = 0 To Len - 1
                        Dim SChar As String = Chr(R(24 + I))
                        A &= SChar
                    Next
                    Return A
                End If
            End If
            ' Reached when the reply holds fewer bytes than the numeric type needs.
            Return ""
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Encodes Value according to the parameter's data type and sends it as a SET. Out-of-range
    ''' byte or word values return False without sending anything.
    ''' </summary>
    Public Function WriteParameterValue(ByVal DMXLine As Integer, ByVal ControllerUniqueID As String, ByVal ParameterInfo As RDMDefines.PARAMETER_INFO_DESCRIPTION, ByVal Value As String) As Boolean
        _DMXLine = DMXLine
        Dim Status As Integer = 0
        Dim D As New List(Of Byte)
        If ParameterInfo.DataType = RDMDefines.DATA_TYPE_DEFINES.DS_SIGNED_BYTE Or ParameterInfo.DataType = RDMDefines.DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE Then
            ' Val parses the leading number of the text, so "12abc" gives 12 and non-numeric text
            ' gives 0.
            Dim iVal As Long = Val(Value)
            If iVal < 0 Or iVal > 255 Then Return False
            D.Add(iVal)
        ElseIf ParameterInfo.DataType = RDMDefines.DATA_TYPE_DEFINES.DS_SIGNED_WORD Or ParameterInfo.DataType = RDMDefines.DATA_TYPE_DEFINES.DS_UNSIGNED_WORD Then
            Dim iVal As Long = Val(Value)
            If iVal < 0 Or iVal > 65535 Then Return False
            ' The high byte goes first. Example: 300 gives iLow 1 and iHigh 44, sent as {1, 44}.
            Dim iLow As Integer = Int(iVal / 256)
            Dim iHigh As Integer = iVal - (iLow * 256)
            D.AddRange({iLow, iHigh})
        ElseIf ParameterInfo.DataType = RDMDefines.DATA_TYPE_DEFINES.DS_SIGNED_DWORD Or ParameterInfo.DataType = RDMDefines.DATA_TYPE_DEFINES.DS_UNSIGNED_DWORD Then
            ' No range check here, so only the low 32 bits of the parsed value are sent.
            Dim iVal As Long = Val(Value)
            ' Double words go out as four bytes, high byte first.
            D.AddRange({CByte((iVal >> 24) And 255), CByte((iVal >> 16) And 255), CByte((iVal >> 8) And 255), CByte(iVal And 255)})
        Else
            ' Each character is sent as its Asc code, one byte per character.
            For I As Integer = 1 To Value.Length
                Dim Buchst As String = Mid(Value, I, 1)
                Dim Byt As Byte = Asc(Buchst)
                D.Add(Byt)
            Next
        End If
        Dim R As List(Of Byte) = SendAndReceive(Helper.Command(ControllerUniqueID, _UID, _SubDev, RDMDefines.RDM_COMMAND.SET_COMMAND, ParameterInfo.PID, D.ToArray), Status)
        ' The reply bytes are not examined, so the result depends only on the status the handler
        ' reports.
        If Status >= 0 Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Rebuilds _ParList from an already received SUPPORTED_PARAMETERS reply instead of sending a
    ''' request. It works like the first half of ReadParameterList.
    ''' </summary>
    Public Sub ParameterListFromBuffer(ByVal buffer As List(Of Byte))
        ' Any runtime error, such as an index beyond a short buffer, resumes at the following
        ' statement, so parsing continues instead of throwing to the caller.
        On Error GoTo Fehler
        ' The list is reset to the same four seeded PIDs as in the constructor before the reply's
        ' PIDs are merged in.
        _ParList.Clear()
        _ParList.Add(New RDMDefines.PARAMETER_INFO_DESCRIPTION(96, System.Enum.GetName(GetType(RDMDefines.PARAMETER_ID), 96), RDMDefines.COMMAND_CLASS_DEFINES.CC_GET, RDMDefines.DATA_TYPE_DEFINES.DS_NOT_DEFINED))
        _ParList.Add(New RDMDefines.PARAMETER_INFO_DESCRIPTION(192, System.Enum.GetName(GetType(RDMDefines.PARAMETER_ID), 192), RDMDefines.COMMAND_CLASS_DEFINES.CC_GET, RDMDefines.DATA_TYPE_DEFINES.DS_ASCII))
        _ParList.Add(New RDMDefines.PARAMETER_INFO_DESCRIPTION(240, System.Enum.GetName(GetType(RDMDefines.PARAMETER_ID), 240), RDMDefines.COMMAND_CLASS_DEFINES.CC_GET_SET, RDMDefines.DATA_TYPE_DEFINES.DS_UNSIGNED_WORD))
        _ParList.Add(New RDMDefines.PARAMETER_INFO_DESCRIPTION(4096, System.Enum.GetName(GetType(RDMDefines.PARAMETER_ID), 4096), RDMDefines.COMMAND_CLASS_DEFINES.CC_GET_SET, RDMDefines.DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE))

        ' Status is fixed at 1, so the test reduces to the buffer not being Nothing.
        Dim Status As Integer = 1
        Dim RecBuffer As List(Of Byte) = buffer
        If RecBuffer IsNot Nothing And Status >= 0 Then
            With RecBuffer
                If .Count >= 26 Then
                    Dim ParCount As Byte = .Item(23)
                    ' PIDs are two bytes each, high byte first, starting at byte 24. A data length
                    ' of 6 gives I = 24, 26 and 28, which is three PIDs.
                    For I As Integer = 24 To 24 + ParCount - 1 Step 2
                        Dim x As Integer = .Item(I + 0) * 256 + .Item(I + 1)

                        ' A second scan checks the PID of the description actually returned, so an
                        ' entry whose PID is already listed is not added twice.
                        If ParameterDescExist(x) = False Then
                            Dim ParInfo As RDMDefines.PARAMETER_INFO_DESCRIPTION = RDMDefines.GetDefaultParameterDescription(x)
                            Dim found As Boolean = False
                            For Each Par As RDMDefines.PARAMETER_INFO_DESCRIPTION In _ParList
                                If Par.PID = ParInfo.PID Then found = True : Exit For
                            Next
                            If found = False Then _ParList.Add(ParInfo)
                        End If

                    Next
                End If
            End With
        End If
        Exit Sub
Fehler:
        Resume Next
    End Sub
    ''' <summary>
    ''' Applies a received PARAMETER_DESCRIPTION reply to the _ParList entry whose PID matches bytes
    ''' 24–25. Replies shorter than 44 bytes, or with a PID not in the list, are ignored.
    ''' </summary>
    Public Sub ParameterDescriptionFromBuffer(ByVal buffer As List(Of Byte))
        With buffer
            If .Count < 44 Then Exit Sub
            Dim PID As Integer = .Item(24) * 256 + .Item(25)
            For ID As Integer = 0 To _ParList.Count - 1
                Dim PAR As RDMDefines.PARAMETER_INFO_DESCRIPTION = _ParList(ID)
                If PAR.PID = PID Then
                    PAR.PDLSize = .Item(26)
                    PAR.DataType = .Item(27)
                    PAR.Command = .Item(28)
                    PAR.Type = .Item(29)
                    PAR.Unit = .Item(30)
                    PAR.Prefix = .Item(31)
                    ' The three four-byte fields go through ConvertDataType so that signed types
                    ' come out negative where needed.
                    PAR.MinValidValue = ConvertDataType(PAR.DataType, .Item(32), .Item(33), .Item(34), .Item(35))
                    PAR.MaxValidValue = ConvertDataType(PAR.DataType, .Item(36), .Item(37), .Item(38), .Item(39))
                    PAR.DefaultValue = ConvertDataType(PAR.DataType, .Item(40), .Item(41), .Item(42), .Item(43))
                    PAR.Description = ""
                    ' The description runs from byte 44 for the data length minus 20 characters,
                    ' plus one more because the loop bound is inclusive. Bytes within two of the
                    ' buffer end are skipped. Example: data length 24 and 70 bytes read indices
                    ' 44–48.
                    Dim xLen As Integer = .Item(23) - 20
                    For I As Integer = 0 To xLen
                        If 44 + I < .Count - 2 Then PAR.Description &= Chr(.Item(44 + I))
                    Next
                    Exit For
                End If
            Next
        End With

    End Sub
    ''' <summary>
    ''' Parses a DMX_PERSONALITY_DESCRIPTION reply. If the payload is under 3 bytes, a default
    ''' PERSONALITY_REQUEST is returned.
    ''' </summary>
    Public Function PersonalityDescriptionFromBuffer(ByVal buffer As List(Of Byte)) As RDMDefines.PERSONALITY_REQUEST
        Dim R As New RDMDefines.PERSONALITY_REQUEST
        If PayloadLength(buffer) < 3 Then Return R
        ' Bytes 25–26 hold the slot count, high byte first. Byte 24 is not used here.
        R.DMX512SlotsRequired = buffer(25) * 256 + (buffer(26))
        Dim Txt As String = ""
        Dim iL As Integer = PayloadLength(buffer)
        ' Text is the payload minus its first 3 bytes, zero bytes included. A data length of 10
        ' reads indices 27–33. PayloadLength keeps the last index inside the buffer.
        For I As Integer = 0 To iL - 4
            Dim Buch As String = Chr(buffer(27 + I))
            Txt &= Buch
        Next
        R.PersonalityText = Txt
        Return R
    End Function

    ''' <summary>
    ''' b4 is the most significant byte. Word types use only b2 and b1, which are the last two of
    ''' the four bytes passed in.
    ''' </summary>
    Private Function ConvertDataType(ByVal Type As RDMDefines.DATA_TYPE_DEFINES, ByVal b4 As Byte, ByVal b3 As Byte, ByVal b2 As Byte, ByVal b1 As Byte) As Long

        If Type = RDMDefines.DATA_TYPE_DEFINES.DS_SIGNED_WORD Then
            Dim iRet As Long = b2 * 256 + b1
            ' Two's complement for 16 bits: (65535 - v) * -1 - 1 equals v - 65536, so 65535 gives
            ' -1 and 32768 gives -32768.
            If iRet >= 32768 Then iRet = (65535 - (iRet)) * (-1) - 1
            Return iRet
        ElseIf Type = RDMDefines.DATA_TYPE_DEFINES.DS_SIGNED_DWORD Then
            Dim maxDWord As Int64 = 4294967295
            Dim iRet As Int64 = b4 * 16777216.0 + b3 * 65536.0 + b2 * 256.0 + b1 * 1.0
            ' Values above half the 32-bit maximum become v - 4294967296, so 4294967295 gives -1.
            If iRet > maxDWord / 2 Then iRet = (maxDWord - (iRet)) * (-1) - 1
            Return iRet
        Else

            ' Every other type, byte types included, is read as an unsigned 32-bit value from all
            ' four bytes.
            Return b4 * 16777216.0 + b3 * 65536.0 + b2 * 256.0 + b1 * 1.0

        End If
    End Function

    ''' <summary>
    ''' Sends SUPPORTED_PARAMETERS, merges the reported PIDs into the reseeded list, then sends a
    ''' PARAMETER_DESCRIPTION request for each listed PID of 32768 or above. The request count grows
    ''' with the number of such PIDs.
    ''' </summary>
    Private Function ReadParameterList() As Boolean
        ' Runtime errors resume at the next statement. Because the handler label sits after Return
        ' True, the function returns True on every path that returns.
        On Error GoTo Fehler
        Dim Status As Integer = 0

        _ParList.Clear()
        _ParList.Add(New RDMDefines.PARAMETER_INFO_DESCRIPTION(96, System.Enum.GetName(GetType(RDMDefines.PARAMETER_ID), 96), RDMDefines.COMMAND_CLASS_DEFINES.CC_GET, RDMDefines.DATA_TYPE_DEFINES.DS_NOT_DEFINED))
        _ParList.Add(New RDMDefines.PARAMETER_INFO_DESCRIPTION(192, System.Enum.GetName(GetType(RDMDefines.PARAMETER_ID), 192), RDMDefines.COMMAND_CLASS_DEFINES.CC_GET, RDMDefines.DATA_TYPE_DEFINES.DS_ASCII))
        _ParList.Add(New RDMDefines.PARAMETER_INFO_DESCRIPTION(240, System.Enum.GetName(GetType(RDMDefines.PARAMETER_ID), 240), RDMDefines.COMMAND_CLASS_DEFINES.CC_GET_SET, RDMDefines.DATA_TYPE_DEFINES.DS_UNSIGNED_WORD))
        _ParList.Add(New RDMDefines.PARAMETER_INFO_DESCRIPTION(4096, System.Enum.GetName(GetType(RDMDefines.PARAMETER_ID), 4096), RDMDefines.COMMAND_CLASS_DEFINES.CC_GET_SET, RDMDefines.DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE))

        ' Uses _CUID and _DMXLine, which the Start_ method sets just before this call.
        Dim RecBuffer As List(Of Byte) = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.SUPPORTED_PARAMETERS, Nothing), Status)

        If RecBuffer IsNot Nothing And Status >= 0 Then
            With RecBuffer
                If .Count >= 26 Then

                    Dim ParCount As Byte = .Item(23)
                    ' Same layout as in ParameterListFromBuffer: pairs of bytes, high byte first,
                    ' for as many bytes as byte 23 states.
                    For I As Integer = 24 To 24 + ParCount - 1 Step 2
                        Dim x As Integer = .Item(I + 0) * 256 + .Item(I + 1)

                        ' Unlike ParameterListFromBuffer there is no second scan on the returned
                        ' description's PID.
                        If ParameterDescExist(x) = False Then
                            Dim ParInfo As RDMDefines.PARAMETER_INFO_DESCRIPTION = RDMDefines.GetDefaultParameterDescription(x)
                            _ParList.Add(ParInfo)
                        End If

                    Next
                End If
            End With
        End If

        'Detailierte Informationen abrufen
        For ID As Integer = 0 To _ParList.Count - 1
            Dim x As RDMDefines.PARAMETER_INFO_DESCRIPTION = _ParList(ID)
            ' PIDs below 32768 keep the default description from GetDefaultParameterDescription,
            ' and only higher ones are queried.
            If x.PID >= 32768 Then
                ' The request data is the PID as two bytes, high byte first.
                Dim xd() As Byte = New List(Of Byte)(New Byte() {(x.PID \ 256), x.PID Mod 256}).ToArray
                RecBuffer = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.PARAMETER_DESCRIPTION, xd.ToList.ToArray), Status)
                If RecBuffer IsNot Nothing And Status >= 0 AndAlso RecBuffer.Count >= 24 Then
                    With RecBuffer
                        Dim len As Integer = .Item(23)
                        If len >= 2 Then
                            Dim xParID As Integer = .Item(24) * 256 + .Item(25)
                            ' The reply is applied only if it echoes the requested PID, so a stray
                            ' or late reply cannot overwrite another entry.
                            If xParID = x.PID Then
                                x.PDLSize = .Item(26)
                                x.DataType = .Item(27)
                                x.Command = .Item(28)
                                x.Type = .Item(29)
                                x.Unit = .Item(30)
                                x.Prefix = .Item(31)
                                ' Unlike ParameterDescriptionFromBuffer, the minimum, maximum and
                                ' default are built as unsigned 32-bit numbers without
                                ' ConvertDataType.
                                x.MinValidValue = .Item(32) * 16777216.0 + .Item(33) * 65536.0 + .Item(34) * 256.0 + .Item(35) * 1.0
                                x.MaxValidValue = .Item(36) * 16777216.0 + .Item(37) * 65536.0 + .Item(38) * 256.0 + .Item(39) * 1.0
                                x.DefaultValue = .Item(40) * 16777216.0 + .Item(41) * 65536.0 + .Item(42) * 256.0 + .Item(43) * 1.0

                                x.Description = ""
                                ' At most 32 characters, limited by the data length minus the 20
                                ' fixed bytes and by the bytes actually present.
                                For I As Integer = 0 To 31
                                    If I < len - 20 AndAlso 44 + I < .Count Then x.Description &= Chr(.Item(44 + I))
                                Next
                                ' The filled copy is written back by index; the loop bound was
                                ' fixed before the loop started.
                                _ParList(ID) = x
                            End If
                        End If
                    End With
                End If

            End If
        Next
        Return True
Fehler:
        Resume Next
    End Function
    ''' <summary>
    ''' Queries each piece of device information in turn, but only when its PID is in _ParList.
    ''' Results go into _DevInfo, _SlotList and _SensorDef.
    ''' </summary>
    Private Function ReadDeviceInfo() As Boolean
        ' The error label is the last line, so any runtime error ends the method early with the
        ' default False. Only a full pass returns True.
        On Error GoTo Fehler
        Dim Status As Integer = 0
        Dim D As New List(Of Byte)
        Dim R As List(Of Byte)
        'Device INFO
        If ParameterDescExist(RDMDefines.PARAMETER_ID.DEVICE_INFO) Then
            R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.DEVICE_INFO, Nothing), Status)
            ' Here a status of 0 also counts as failure. Forty-three bytes cover the fixed fields
            ' up to the sensor count in byte 42.
            If R IsNot Nothing And Status > 0 AndAlso R.Count >= 43 Then
                ' Two-byte fields are high byte first. Versions are joined as dotted numbers, and
                ' personality is stored as "current / count", which later methods parse.
                _DevInfo.RDMProtocolVersion = R(24) & "." & R(25)
                _DevInfo.DeviceModelID = R(26) * 256 + R(27)
                _DevInfo.ProductCategory = R(28) * 256 + R(29)
                _DevInfo.SoftwareVersionID = R(30) & "." & R(31) & "." & R(32) & "." & R(33)
                _DevInfo.DMXFootprint = R(34) * 256 + R(35)
                _DevInfo.DMXPersonality = R(36) & " / " & R(37)
                _DevInfo.DMXStartAddress = R(38) * 256 + R(39)
                _DevInfo.SubDeviceCount = R(40) * 256 + R(41)
                _DevInfo.Sensor = R(42)
            End If
        End If
        'GERÄTEMODELL BESCHREIBUNG
        If ParameterDescExist(RDMDefines.PARAMETER_ID.DEVICE_MODEL_DESCRIPTION) Then
            R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.DEVICE_MODEL_DESCRIPTION, Nothing), Status)
            If R IsNot Nothing And Status > 0 AndAlso R.Count >= 24 Then
                ' Label replies are read for their clamped payload length, and zero bytes are
                ' dropped so that padding does not reach the string.
                Dim Len As Integer = PayloadLength(R) ' Param data len
                Dim A As String = ""
                For I As Integer = 0 To Len - 1
                    If R(24 + I) <> 0 Then
                        Dim SChar As String = Chr(R(24 + I))
                        A &= SChar
                    End If
                Next
                _DevInfo.DeviceModelDescription = A
            End If
        End If
        'HERTSTELLER NAME
        If ParameterDescExist(RDMDefines.PARAMETER_ID.MANUFACTURER_LABEL) Then
            R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.MANUFACTURER_LABEL, Nothing), Status)
            If R IsNot Nothing And Status > 0 AndAlso R.Count >= 24 Then
                Dim Len As Integer = PayloadLength(R) ' Param data len
                Dim A As String = ""
                For I As Integer = 0 To Len - 1
                    If R(24 + I) <> 0 Then
                        Dim SChar As String = Chr(R(24 + I))
                        A &= SChar
                    End If
                Next
                _DevInfo.Manufacturer = A
            End If
        End If
        'GERÄTE LABEL
        If ParameterDescExist(RDMDefines.PARAMETER_ID.DEVICE_LABEL) Then
            R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.DEVICE_LABEL, Nothing), Status)
            If R IsNot Nothing And Status > 0 AndAlso R.Count >= 24 Then
                Dim Len As Integer = PayloadLength(R) ' Param data len
                Dim A As String = ""
                For I As Integer = 0 To Len - 1
                    If R(24 + I) <> 0 Then
                        Dim SChar As String = Chr(R(24 + I))
                        A &= SChar
                    End If
                Next
                _DevInfo.DeviceLabel = A
            End If
        End If
        'SOFTWARE VERSION LABEL
        If ParameterDescExist(RDMDefines.PARAMETER_ID.SOFTWARE_VERSION_LABEL) Then
            R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.SOFTWARE_VERSION_LABEL, Nothing), Status)
            If R IsNot Nothing And Status > 0 AndAlso R.Count >= 24 Then
                Dim Len As Integer = PayloadLength(R) ' Param data len
                Dim A As String = ""
                For I As Integer = 0 To Len - 1
                    If R(24 + I) <> 0 Then
                        Dim SChar As String = Chr(R(24 + I))
                        A &= SChar
                    End If
                Next
                _DevInfo.SoftwareVersionLabel = A
            End If
        End If

        'BOOT SOFTWARE VERSION LABEL
        If ParameterDescExist(RDMDefines.PARAMETER_ID.BOOT_SOFTWARE_VERSION_LABEL) Then
            R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.BOOT_SOFTWARE_VERSION_LABEL, Nothing), Status)
            If R IsNot Nothing And Status > 0 AndAlso R.Count >= 24 Then
                Dim Len As Integer = PayloadLength(R) ' Param data len
                Dim A As String = ""
                For I As Integer = 0 To Len - 1
                    If R(24 + I) <> 0 Then
                        Dim SChar As String = Chr(R(24 + I))
                        A &= SChar
                    End If
                Next
                _DevInfo.BootSoftwareVersionLabel = A
            End If
        End If
        'BOOT SOFTWARE VERSION ID
        If ParameterDescExist(RDMDefines.PARAMETER_ID.BOOT_SOFTWARE_VERSION_ID) Then
            R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.BOOT_SOFTWARE_VERSION_ID, Nothing), Status)
            If R IsNot Nothing And Status > 0 AndAlso R.Count >= 24 Then
                Dim Len As Integer = PayloadLength(R) ' Param data len
                ' The ID is taken only when the payload is exactly two bytes; otherwise the
                ' earlier value stays.
                If Len = 2 Then
                    Dim A As Integer = R(24) * 256 + R(25)
                    _DevInfo.BootSoftwareVersionID = A
                End If
            End If
        End If
        If ParameterDescExist(RDMDefines.PARAMETER_ID.DMX_PERSONALITY_DESCRIPTION) Then
            D = New List(Of Byte)
            ' Val reads the number before the slash, so "3 / 5" requests personality 3. This
            ' relies on DEVICE_INFO having been read earlier in this method or restored by
            ' FromXML.
            D.Add(Val(_DevInfo.DMXPersonality))
            R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.DMX_PERSONALITY_DESCRIPTION, D.ToArray), Status)
            If R IsNot Nothing And Status > 0 AndAlso PayloadLength(R) >= 3 Then
                Dim Len As Integer = PayloadLength(R) ' Param data len | Random 1 - DMX 512Slots
                Dim A As String = ""
                ' The text starts after the personality number and the two slot-count bytes. A
                ' data length of 10 reads bytes 27–33.
                For I As Integer = 0 To Len - 1 - 3
                    If R(27 + I) <> 0 Then
                        Dim SChar As String = Chr(R(27 + I))
                        A &= SChar
                    End If
                Next
                Dim Rand As Byte = R(24)
                Dim Slots As Integer = R(25) * 256 + R(26)
                ' Example: text "Mode A" with 12 slots is stored as "Mode A 12 Slots".
                _DevInfo.PersonalityDescription = A & " " & Slots & " Slots"
            End If
        End If
        'SLOT INFO
        If ParameterDescExist(RDMDefines.PARAMETER_ID.SLOT_INFO) Then

            R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.SLOT_INFO, Nothing), Status)
            If R IsNot Nothing And Status > 0 AndAlso R.Count >= 24 Then
                Dim Len As Integer = PayloadLength(R) ' Param data len
                ' The old slot list is cleared only when a reply is accepted, so a failed read
                ' keeps the previous slots.
                _SlotList.Clear()
                ' Each slot entry is 5 bytes: a two-byte ID, a type byte and a two-byte label ID.
                ' A data length of 15 gives three slots, and trailing bytes that do not fill an
                ' entry are ignored.
                For I As Integer = 0 To Len - 5 Step 5
                    Dim SL As New RDMSlotInformation
                    SL.SlotID = R(24 + I) * 256 + R(25 + I)
                    SL.SlotType = R(26 + I)
                    SL.SlotLabelID = R(27 + I) * 256 + R(28 + I)
                    _SlotList.Add(SL)
                Next
            End If
            If _SlotList IsNot Nothing Then
                'SLOT DESCRIPTION
                For I As Integer = 0 To _SlotList.Count - 1
                    If ParameterDescExist(RDMDefines.PARAMETER_ID.SLOT_DESCRIPTION) Then

                        D = New List(Of Byte)
                        Dim Low As Integer = Int(I / 256)
                        Dim High As Integer = I - (Low * 256)
                        D.Add(Low)
                        D.Add(High)

                        R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.SLOT_DESCRIPTION, D.ToArray), Status)
                        If R IsNot Nothing And Status > 0 AndAlso PayloadLength(R) >= 2 Then
                            Dim Len As Integer = PayloadLength(R) ' Param data len
                            Dim SlotID As Integer = R(24) * 256 + R(25)
                            Dim A As String = ""
                            For I2 As Integer = 0 To Len - 1 - 2
                                If R(26 + I2) <> 0 Then
                                    Dim SChar As String = Chr(R(26 + I2))
                                    A &= SChar
                                End If
                            Next
                            ' The text is stored at the list position given by the echoed slot ID,
                            ' provided that position exists.
                            If SlotID < _SlotList.Count Then _SlotList(SlotID).SlotDescription = A
                        End If
                    End If
                Next
                'Default Slotvalue
                If ParameterDescExist(RDMDefines.PARAMETER_ID.DEFAULT_SLOT_VALUE) Then
                    R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.DEFAULT_SLOT_VALUE, Nothing), Status)
                    If R IsNot Nothing And Status > 0 AndAlso R.Count >= 24 Then
                        Dim Len As Integer = PayloadLength(R) ' Param data len
                        ' Entries are 3 bytes each: a two-byte slot ID and one value byte, stored
                        ' by list position.
                        For I As Integer = 0 To Len - 3 Step 3
                            Dim SlotID As Integer = R(24 + I) * 256 + R(25 + I)
                            If SlotID < _SlotList.Count Then _SlotList(SlotID).SlotValue = R(26 + I)
                        Next

                    End If
                End If
            End If
        End If

        ' Sensor definitions are requested for each sensor number below the device-info count,
        ' without checking _ParList.
        _SensorDef.Clear()
        For I As Integer = 0 To DeviceInformations.Sensor - 1
            D = New List(Of Byte)
            D.Add(I)
            R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.SENSOR_DEFINITION, D.ToArray), Status)

            If R IsNot Nothing And Status > 0 AndAlso PayloadLength(R) >= 13 Then
                Dim len As Integer = PayloadLength(R) ' Param data len
                Dim SD As New RDMDefines.SENSOR_DEFINITION_REQUEST
                ' The ID comes from the loop counter, not from the reply.
                SD.SensorID = I
                SD.Type = R(25)
                SD.Unit = R(26)
                SD.Prefix = R(27)
                ' Range and normal limits are combined as unsigned big-endian 16-bit values.
                SD.RangeMinimumValue = R(28) * 256 + R(29)
                SD.RangeMaximumValue = R(30) * 256 + R(31)
                SD.NormalMinimumValue = R(32) * 256 + R(33)
                SD.NormalMaximumValue = R(34) * 256 + R(35)
                SD.RecordValueSupport = R(36)

                Dim A As String = ""
                ' The description takes the payload minus its 13 fixed bytes. A data length of 20
                ' reads bytes 37–43.
                For I2 As Integer = 0 To len - 14
                    If R(37 + I2) <> 0 Then
                        Dim SChar As String = Chr(R(37 + I2))
                        A &= SChar
                    End If
                Next
                SD.Description = A
                _SensorDef.Add(SD)
            End If
        Next

        Return True
Fehler:
    End Function
    ''' <summary>
    ''' Replaces _SensorVal with one entry per sensor that answers. An exception returns False, and
    ''' otherwise the result is True even if no sensor answered.
    ''' </summary>
    Private Function ReadSensorValues() As Boolean

        Try
            Dim Status As Integer = 0
            _SensorVal.Clear()
            For I As Integer = 0 To _DevInfo.Sensor - 1
                Dim D As New List(Of Byte)
                D.Add(I)
                Dim R As List(Of Byte) = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.SENSOR_VALUE, D.ToArray), Status)

                ' Needs bytes up to index 32: a sensor ID and four two-byte values, all unsigned
                ' and high byte first.
                If R IsNot Nothing And Status >= 0 AndAlso R.Count >= 23 + 10 Then
                    Dim len As Integer = R(23) ' Param data len
                    Dim SV As New RDMDefines.SENSOR_VALUE
                    ' Unlike the definitions, the sensor ID here is taken from the reply.
                    SV.SensorID = R(24)
                    SV.PresentValue = R(25) * 256 + R(26)
                    SV.LowestDetectedValue = R(27) * 256 + R(28)
                    SV.HighestDetectedValue = R(29) * 256 + R(30)
                    SV.RecordedValue = R(31) * 256 + R(32)
                    _SensorVal.Add(SV)
                End If
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Linear scan by PID. The first match wins, so duplicates do not matter.
    ''' </summary>
    Private Function ParameterDescExist(ByVal ParameterID As RDMDefines.PARAMETER_ID) As Boolean
        For Each Par As RDMDefines.PARAMETER_INFO_DESCRIPTION In _ParList
            If Par.PID = ParameterID Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Clamps the stated data length to the bytes actually present after index 23. Example: 30
    ''' bytes with byte 23 = 10 gives 6. Nothing or fewer than 24 bytes gives 0.
    ''' </summary>
    Private Function PayloadLength(ByVal R As List(Of Byte)) As Integer
        If R Is Nothing OrElse R.Count < 24 Then Return 0
        Return Math.Min(CInt(R(23)), R.Count - 24)
    End Function
    ''' <summary>
    ''' Returns a new list unless the handler replaces it. With no handler attached the list stays
    ''' empty and StatusResult keeps whatever value the caller passed in.
    ''' </summary>
    Private Function SendAndReceive(ByVal SendBytes As List(Of Byte), ByRef StatusResult As Integer) As List(Of Byte)
        Dim ReceiveBytes As List(Of Byte) = New List(Of Byte)
        RaiseEvent RDM_COMMAND(_DMXLine, SendBytes, ReceiveBytes, StatusResult)
        Return ReceiveBytes
    End Function
    Public Overrides Function ToString() As String
        Return "" & UniqueID & " (sub:" & SubDeviceID & ")  (Line:" & (_DMXLine + 1) & ")   " & DeviceInformations.DeviceModelDescription & " " & DeviceInformations.Manufacturer
    End Function
    ''' <summary>
    ''' Sends a discovery DISC_MUTE to this device. The source UID comes from _CUID, which the
    ''' Start_ methods set.
    ''' </summary>
    Public Function Mute(ByVal DMXLine As Integer, ByVal ControllerUID As String) As Boolean

        Dim Status As Integer = 0
        _DMXLine = DMXLine
        Dim R As List(Of Byte)
        Dim C As Integer = 0
        Dim Successful As Boolean = False
SecondTry:
        R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.DISCOVERY_COMMAND, RDMDefines.PARAMETER_ID.DISC_MUTE, Nothing), Status)

        If R IsNot Nothing And Status >= 0 AndAlso R.Count >= 23 Then
            ' Success needs byte 20 to equal &H11 and byte 16 to be zero.
            If R(20) = &H11 And R(16) = &H0 Then
                Successful = True
            Else
                C += 1
                ' C counts failed attempts, and a retry is sent while C is 2 or less, so there are
                ' at most three sends. After the third failure C is 3 and the method returns
                ' False.
                If C <= 2 Then GoTo SecondTry
            End If
        Else
            C += 1
            If C <= 2 Then GoTo SecondTry
        End If
        Return Successful
    End Function
    ''' <summary>
    ''' Sets DMX_START_ADDRESS and retries like Mute, with at most three sends.
    ''' </summary>
    Public Function ChangeDMXAddress(ByVal DMXLine As Integer, ByVal ControllerUID As String, ByVal NewChannel As Integer) As Boolean
        Dim Status As Integer = 0
        _DMXLine = DMXLine
        Dim D As New List(Of Byte)
        ' The address goes out high byte first: 513 gives {2, 1}. Values outside 0–65535 overflow
        ' the Byte conversion.
        Dim iLow As Integer = Int(NewChannel / 256)
        Dim iHigh As Integer = NewChannel - iLow * 256
        D.Add(iLow)
        D.Add(iHigh)
        Dim R As List(Of Byte)
        Dim C As Integer = 0
        Dim Successful As Boolean = False
AnotherTry:
        R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.SET_COMMAND, RDMDefines.PARAMETER_ID.DMX_START_ADDRESS, D.ToArray), Status)

        If R IsNot Nothing And Status >= 0 AndAlso R.Count >= 21 Then
            ' R.Count of 21 or more makes index 20 valid. Success needs byte 20 to equal 49 and
            ' byte 16 to be zero.
            If R(20) = 49 And R(16) = &H0 Then
                Successful = True
            Else
                C += 1
                If C <= 2 Then GoTo AnotherTry
            End If
        Else
            C += 1
            If C <= 2 Then GoTo AnotherTry
        End If

        Return Successful
    End Function
    ''' <summary>
    ''' Sends a single GET IDENTIFY_DEVICE with no retry. The device counts as present only when the
    ''' reply states a data length of exactly 1.
    ''' </summary>
    Public Function TestDeviceExist(ByVal DMXLine As Integer, ByVal ControllerUID As String) As Boolean
        _DMXLine = DMXLine
        Dim Status As Integer = 0
        Dim R As List(Of Byte) = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.IDENTIFY_DEVICE, Nothing), Status)
        Dim Found As Boolean = False
        If R IsNot Nothing And Status >= 0 AndAlso R.Count >= 24 Then
            Dim Count As Integer = R(23)
            If Count <> 1 Then Found = False Else Found = True

        End If
        Return Found
    End Function
    ''' <summary>
    ''' Sends identify on (1) or off (0) as one data byte, with the same three-attempt retry and
    ''' success test as ChangeDMXAddress.
    ''' </summary>
    Public Function SetIdentify(ByVal DMXLine As Integer, ByVal ControllerUID As String, ByVal IdentEnabled As Boolean) As Boolean
        Dim Status As Integer = 0
        _DMXLine = DMXLine
        Dim D As New List(Of Byte)
        If Not IdentEnabled Then D.Add(0) Else D.Add(1)
        Dim R As List(Of Byte)
        Dim C As Integer = 0
        Dim Successful As Boolean = False
ContinueT:
        R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.SET_COMMAND, RDMDefines.PARAMETER_ID.IDENTIFY_DEVICE, D.ToArray), Status)


        If R IsNot Nothing And Status >= 0 AndAlso R.Count >= 21 Then
            If R(20) = 49 And R(16) = &H0 Then
                Successful = True
            Else
                C += 1
                If C <= 2 Then GoTo ContinueT
            End If
        Else
            C += 1
            If C <= 2 Then GoTo ContinueT
        End If
        Return Successful
    End Function
    ''' <summary>
    ''' Sends a one-byte RESET_DEVICE SET, with the same retry and success test as ChangeDMXAddress.
    ''' </summary>
    Public Function ResetDevice(ByVal DMXLine As Integer, ByVal ControllerUID As String) As Boolean
        Dim Status As Integer = 0
        _DMXLine = DMXLine
        Dim D As New List(Of Byte)
        D.Add(1)
        Dim R As List(Of Byte)
        Dim C As Integer = 0
        Dim Successful As Boolean = False
TryAgain:
        R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.SET_COMMAND, RDMDefines.PARAMETER_ID.RESET_DEVICE, D.ToArray), Status)
        If R IsNot Nothing And Status >= 0 AndAlso R.Count >= 21 Then
            If R(20) = 49 And R(16) = &H0 Then
                Successful = True
            Else
                C += 1
                If C <= 2 Then GoTo TryAgain
            End If
        Else
            C += 1
            If C <= 2 Then GoTo TryAgain
        End If

        Return Successful
    End Function
    ''' <summary>
    ''' Asks for each personality's description, numbered from 1 up to the count in DMXPersonality.
    ''' Nothing is returned when that text does not split into exactly two parts around "/".
    ''' </summary>
    Public Function GetAllPersonalityDescriptions(ByVal DMXLine As Integer, ByVal ControllerUID As String) As List(Of RDMDefines.PERSONALITY_REQUEST)
        _DMXLine = DMXLine
        Dim PP() As String = Split(_DevInfo.DMXPersonality, "/")
        If PP.Length <> 2 Then Return Nothing

        Dim Status As Integer = 0
        Dim Personalities As New List(Of RDMDefines.PERSONALITY_REQUEST)
        ' Val skips the leading space, so "2 / 3" requests personalities 1, 2 and 3.
        For I As Integer = 0 To Val(PP(1)) - 1
            Dim D As New List(Of Byte)
            D.Add(I + 1)
            Dim R As List(Of Byte)
            R = SendAndReceive(Helper.Command(_CUID, _UID, _SubDev, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.DMX_PERSONALITY_DESCRIPTION, D.ToArray), Status)
            If R IsNot Nothing And Status >= 0 AndAlso PayloadLength(R) >= 3 Then
                Dim Len As Integer = PayloadLength(R) ' Param data len
                ' A reply is kept only if it echoes the requested number. Missing replies are
                ' simply left out, so list positions need not match personality numbers.
                If R(24) = I + 1 Then
                    Dim PR As New RDMDefines.PERSONALITY_REQUEST
                    PR.DMX512SlotsRequired = R(25) * 256 + (R(26))
                    Dim A As String = ""
                    ' Personality text starts at byte 27. Zero bytes are kept here, unlike in
                    ' ReadDeviceInfo.
                    For I2 As Integer = 0 To Len - 4
                        Dim SChar As String = Chr(R(27 + I2))
                        A &= SChar
                    Next
                    PR.PersonalityText = A
                    Personalities.Add(PR)
                End If
            End If
        Next
        Return Personalities
    End Function
    ''' <summary>
    ''' Writes identity as attributes on N, device info as one child node, and parameters, sensor
    ''' definitions and slots as lists of "entry" nodes. Tag, IsIdentify, sensor values and the
    ''' State_ flags are not written.
    ''' </summary>
    Public Sub ToXML(ByVal N As Xml.XmlNode)
        Dim Nd As Xml.XmlNode
        xmlio.AddAttribute(N, "ConnectedFixtureGUID", ConnectedFixtureGUID)
        xmlio.AddAttribute(N, "FoundOnDMXLine", Me.FoundOnDMXLine)
        xmlio.AddAttribute(N, "IsPatched", Me.IsPatched)
        xmlio.AddAttribute(N, "ServerGUID", Me.ServerGUID)
        xmlio.AddAttribute(N, "SubDeviceID", Me.SubDeviceID)
        xmlio.AddAttribute(N, "UniqueID", Me.UniqueID)

        Nd = xmlio.AddNode(N, "DeviceInformation")
        xmlio.AddAttribute(Nd, "BootSoftwareVersionID", _DevInfo.BootSoftwareVersionID)
        xmlio.AddAttribute(Nd, "BootSoftwareVersionLabel", _DevInfo.BootSoftwareVersionLabel)
        xmlio.AddAttribute(Nd, "DeviceLabel", _DevInfo.DeviceLabel)
        xmlio.AddAttribute(Nd, "DeviceModelDescription", _DevInfo.DeviceModelDescription)
        xmlio.AddAttribute(Nd, "DeviceModelID", _DevInfo.DeviceModelID)
        xmlio.AddAttribute(Nd, "DMXFootprint", _DevInfo.DMXFootprint)
        xmlio.AddAttribute(Nd, "DMXPersonality", _DevInfo.DMXPersonality)
        xmlio.AddAttribute(Nd, "DMXStartAddress", _DevInfo.DMXStartAddress)
        xmlio.AddAttribute(Nd, "Manufacturer", _DevInfo.Manufacturer)
        xmlio.AddAttribute(Nd, "PersonalityDescription", _DevInfo.PersonalityDescription)
        xmlio.AddAttribute(Nd, "ProductCategory", _DevInfo.ProductCategory)
        xmlio.AddAttribute(Nd, "RDMProtocolVersion", _DevInfo.RDMProtocolVersion)
        xmlio.AddAttribute(Nd, "Sensor", _DevInfo.Sensor)
        xmlio.AddAttribute(Nd, "SoftwareVersionID", _DevInfo.SoftwareVersionID)
        xmlio.AddAttribute(Nd, "SoftwareVersionLabel", _DevInfo.SoftwareVersionLabel)
        xmlio.AddAttribute(Nd, "SubDeviceCount", _DevInfo.SubDeviceCount)

        Dim Listnode As Xml.XmlNode = xmlio.AddNode(N, "ParameterInformations")
        For Each ParInfo As RDMDefines.PARAMETER_INFO_DESCRIPTION In ParameterInformations
            Dim ENode As Xml.XmlNode = xmlio.AddNode(Listnode, "entry")
            xmlio.AddAttribute(ENode, "Command", ParInfo.Command)
            xmlio.AddAttribute(ENode, "DataType", ParInfo.DataType)
            xmlio.AddAttribute(ENode, "DefaultValue", ParInfo.DefaultValue)
            xmlio.AddAttribute(ENode, "Description", ParInfo.Description)
            xmlio.AddAttribute(ENode, "MaxValidValue", ParInfo.MaxValidValue)
            xmlio.AddAttribute(ENode, "MinValidValue", ParInfo.MinValidValue)
            xmlio.AddAttribute(ENode, "PDLSize", ParInfo.PDLSize)
            xmlio.AddAttribute(ENode, "PID", ParInfo.PID)
            xmlio.AddAttribute(ENode, "Prefix", ParInfo.Prefix)
            xmlio.AddAttribute(ENode, "Type", ParInfo.Type)
            xmlio.AddAttribute(ENode, "Unit", ParInfo.Unit)
        Next
        Dim ListnodeS As Xml.XmlNode = xmlio.AddNode(N, "SensorInformations")
        For Each SenInfo As RDMDefines.SENSOR_DEFINITION_REQUEST In SensorInformations
            Dim ENode As Xml.XmlNode = xmlio.AddNode(ListnodeS, "entry")
            xmlio.AddAttribute(ENode, "Description", SenInfo.Description)
            xmlio.AddAttribute(ENode, "NormalMaximumValue", SenInfo.NormalMaximumValue)
            xmlio.AddAttribute(ENode, "NormalMinimumValue", SenInfo.NormalMinimumValue)
            xmlio.AddAttribute(ENode, "Prefix", SenInfo.Prefix)
            xmlio.AddAttribute(ENode, "RangeMaximumValue", SenInfo.RangeMaximumValue)
            xmlio.AddAttribute(ENode, "RangeMinimumValue", SenInfo.RangeMinimumValue)
            xmlio.AddAttribute(ENode, "RecordValueSupport", SenInfo.RecordValueSupport)
            xmlio.AddAttribute(ENode, "SensorID", SenInfo.SensorID)
            xmlio.AddAttribute(ENode, "Type", SenInfo.Type)
            xmlio.AddAttribute(ENode, "Unit", SenInfo.Unit)
        Next
        Dim ListnodeD As Xml.XmlNode = xmlio.AddNode(N, "SlotInformations")
        For Each SInfo As RDMSlotInformation In SlotInformations
            Dim ENode As Xml.XmlNode = xmlio.AddNode(ListnodeD, "entry")
            xmlio.AddAttribute(ENode, "SlotDescription", SInfo.SlotDescription)
            xmlio.AddAttribute(ENode, "SlotID", SInfo.SlotID)
            xmlio.AddAttribute(ENode, "SlotLabelID", SInfo.SlotLabelID)
            xmlio.AddAttribute(ENode, "SlotType", SInfo.SlotType)
            xmlio.AddAttribute(ENode, "SlotValue", SInfo.SlotValue)
        Next

    End Sub
    ''' <summary>
    ''' Reads back the layout ToXML writes. UniqueID and SubDeviceID are read-only, so their backing
    ''' fields are passed directly.
    ''' </summary>
    Public Sub FromXML(ByVal N As Xml.XmlNode)
        ' A property passed to a ByRef parameter is copied in and written back afterwards, so the
        ' setters run.
        xmlio.GetAttribute(N, "ConnectedFixtureGUID", Me.ConnectedFixtureGUID)
        xmlio.GetAttribute(N, "FoundOnDMXLine", Me.FoundOnDMXLine)
        xmlio.GetAttribute(N, "IsPatched", Me.IsPatched)
        xmlio.GetAttribute(N, "ServerGUID", Me.ServerGUID)
        xmlio.GetAttribute(N, "SubDeviceID", _SubDev)
        xmlio.GetAttribute(N, "UniqueID", _UID)

        Dim Nd As Xml.XmlNode = xmlio.GetNode(N, "DeviceInformation")
        If Nd IsNot Nothing Then
            xmlio.GetAttribute(Nd, "BootSoftwareVersionID", Me.DeviceInformations.BootSoftwareVersionID)
            xmlio.GetAttribute(Nd, "BootSoftwareVersionLabel", Me.DeviceInformations.BootSoftwareVersionLabel)
            xmlio.GetAttribute(Nd, "DeviceLabel", Me.DeviceInformations.DeviceLabel)
            xmlio.GetAttribute(Nd, "DeviceModelDescription", Me.DeviceInformations.DeviceModelDescription)
            xmlio.GetAttribute(Nd, "DeviceModelID", Me.DeviceInformations.DeviceModelID)
            xmlio.GetAttribute(Nd, "DMXFootprint", Me.DeviceInformations.DMXFootprint)
            xmlio.GetAttribute(Nd, "DMXPersonality", Me.DeviceInformations.DMXPersonality)
            xmlio.GetAttribute(Nd, "DMXStartAddress", Me.DeviceInformations.DMXStartAddress)
            xmlio.GetAttribute(Nd, "Manufacturer", Me.DeviceInformations.Manufacturer)
            xmlio.GetAttribute(Nd, "PersonalityDescription", Me.DeviceInformations.PersonalityDescription)
            xmlio.GetAttribute(Nd, "ProductCategory", Me.DeviceInformations.ProductCategory)
            xmlio.GetAttribute(Nd, "RDMProtocolVersion", Me.DeviceInformations.RDMProtocolVersion)
            xmlio.GetAttribute(Nd, "Sensor", Me.DeviceInformations.Sensor)
            xmlio.GetAttribute(Nd, "SoftwareVersionID", Me.DeviceInformations.SoftwareVersionID)
            xmlio.GetAttribute(Nd, "SoftwareVersionLabel", Me.DeviceInformations.SoftwareVersionLabel)
            xmlio.GetAttribute(Nd, "SubDeviceCount", Me.DeviceInformations.SubDeviceCount)
        End If
        Dim Listnode As Xml.XmlNode = xmlio.GetNode(N, "ParameterInformations")
        If Listnode IsNot Nothing Then
            ' Every child node is read as an entry, whatever its name.
            For Each Enode As Xml.XmlNode In Listnode
                Dim Item As New RDMDefines.PARAMETER_INFO_DESCRIPTION
                xmlio.GetAttribute(Enode, "Command", Item.Command)
                xmlio.GetAttribute(Enode, "DataType", Item.DataType)
                xmlio.GetAttribute(Enode, "DefaultValue", Item.DefaultValue)
                xmlio.GetAttribute(Enode, "Description", Item.Description)
                xmlio.GetAttribute(Enode, "MaxValidValue", Item.MaxValidValue)
                xmlio.GetAttribute(Enode, "MinValidValue", Item.MinValidValue)
                xmlio.GetAttribute(Enode, "PDLSize", Item.PDLSize)
                xmlio.GetAttribute(Enode, "PID", Item.PID)
                xmlio.GetAttribute(Enode, "Prefix", Item.Prefix)
                xmlio.GetAttribute(Enode, "Type", Item.Type)
                xmlio.GetAttribute(Enode, "Unit", Item.Unit)
                ' Entries are appended without clearing the list. On a newly constructed device
                ' the four seeded parameters therefore stay in front of the loaded ones.
                Me.ParameterInformations.Add(Item)
            Next
        End If
        Dim ListnodeS As Xml.XmlNode = xmlio.GetNode(N, "SensorInformations")
        If ListnodeS IsNot Nothing Then
            For Each Enode As Xml.XmlNode In ListnodeS
                Dim Item As New RDMDefines.SENSOR_DEFINITION_REQUEST
                xmlio.GetAttribute(Enode, "Description", Item.Description)
                xmlio.GetAttribute(Enode, "NormalMaximumValue", Item.NormalMaximumValue)
                xmlio.GetAttribute(Enode, "NormalMinimumValue", Item.NormalMinimumValue)
                xmlio.GetAttribute(Enode, "Prefix", Item.Prefix)
                xmlio.GetAttribute(Enode, "RangeMaximumValue", Item.RangeMaximumValue)
                xmlio.GetAttribute(Enode, "RangeMinimumValue", Item.RangeMinimumValue)
                xmlio.GetAttribute(Enode, "RecordValueSupport", Item.RecordValueSupport)
                xmlio.GetAttribute(Enode, "SensorID", Item.SensorID)
                xmlio.GetAttribute(Enode, "Type", Item.Type)
                xmlio.GetAttribute(Enode, "Unit", Item.Unit)
                Me.SensorInformations.Add(Item)
            Next
        End If
        Dim ListnodeD As Xml.XmlNode = xmlio.GetNode(N, "SlotInformations")
        If ListnodeD IsNot Nothing Then
            For Each Enode As Xml.XmlNode In ListnodeD
                Dim Item As New RDMSlotInformation

                xmlio.GetAttribute(Enode, "SlotDescription", Item.SlotDescription)
                xmlio.GetAttribute(Enode, "SlotID", Item.SlotID)
                xmlio.GetAttribute(Enode, "SlotLabelID", Item.SlotLabelID)
                xmlio.GetAttribute(Enode, "SlotType", Item.SlotType)
                xmlio.GetAttribute(Enode, "SlotValue", Item.SlotValue)

                Me.SlotInformations.Add(Item)
            Next
        End If

    End Sub
    Public SensorWasReading As Boolean = False
End Class
