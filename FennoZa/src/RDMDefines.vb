' Collects the data shapes and numeric codes used to talk to RDM devices over DMX, along with one
' lookup method. The nested classes hold decoded replies, such as device info, sensor readings,
' slots and status messages, and the enums give names to the raw byte and word values carried in
' those frames. DEVICE_INFO_DESCRIPTION.FromBytes decodes one reply buffer by fixed offsets into
' its properties. GetDefaultParameterDescription maps a parameter ID to a
' PARAMETER_INFO_DESCRIPTION whose text is the matching PARAMETER_ID enum name. Option Strict Off
' lets the file rely on implicit narrowing and conversions, which would not compile under Option
' Strict On.
Option Strict Off
''' <summary>
''' Acts only as a namespace-like container: it has no instance state, and every member is a nested
''' type, an enum or a Shared function.
''' </summary>
Public Class RDMDefines
#Region "Types"

    ''' <summary>
    ''' Additional infos about the defined parameter
    ''' </summary>
    Public Class PARAMETER_INFO_DESCRIPTION
        ''' <summary>
        ''' The constructors take Integer IDs and narrow them into this UShort field, so an ID below
        ''' 0 or above 65535 throws OverflowException at construction rather than wrapping.
        ''' </summary>
        Public PID As UShort
        Public PDLSize As Byte 'Parameter Data Size
        ''' <summary>
        ''' Left at 0 (DS_NOT_DEFINED) unless the four-argument constructor is used.
        ''' </summary>
        Public DataType As DATA_TYPE_DEFINES
        ''' <summary>
        ''' Left at 0 when not set, and 0 is not a named COMMAND_CLASS_DEFINES member;
        ''' GetDefaultParameterDescription passes 0 explicitly for the discovery IDs.
        ''' </summary>
        Public Command As COMMAND_CLASS_DEFINES
        Public Type As Byte
        Public Unit As SENSOR_UNIT_DEFINES
        Public Prefix As SENSOR_UNIT_PREFIX_DEFINES
        ''' <summary>
        ''' Long is wide enough to hold both the signed and unsigned 32-bit ranges in
        ''' DATA_TYPE_DEFINES. None of the constructors set these three fields, so they stay 0 until
        ''' assigned directly.
        ''' </summary>
        Public MinValidValue As Long
        Public MaxValidValue As Long
        Public DefaultValue As Long
        ''' <summary>
        ''' Also used as the display text through ToString, so list controls show this string.
        ''' </summary>
        Public Description As String

        ''' <summary>
        ''' Leaves every field at its default: PID 0, enums 0 and Description Nothing.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Only PID is set, so Description stays Nothing. GetDefaultParameterDescription returns
        ''' this form for IDs it does not recognise.
        ''' </summary>
        Public Sub New(ByVal ParameterID As Integer)
            Me.PID = ParameterID
        End Sub

        ''' <summary>
        ''' Sets the ID and the display text, and leaves Command and DataType at 0.
        ''' </summary>
        Public Sub New(ByVal ParameterID As Integer, ByVal ParameterDesc As String)
            Me.PID = ParameterID
            Me.Description = ParameterDesc
        End Sub

        ''' <summary>
        ''' The form used by GetDefaultParameterDescription. CommandType can be 0, which matches no
        ''' named member, because Option Strict Off accepts the Integer literal.
        ''' </summary>
        Public Sub New(ByVal ParameterID As Integer, ByVal ParameterDesc As String, ByVal CommandType As COMMAND_CLASS_DEFINES, ByVal mDataType As DATA_TYPE_DEFINES)
            Me.PID = ParameterID
            Me.Description = ParameterDesc
            Me.Command = CommandType
            Me.DataType = mDataType
        End Sub

        ''' <summary>
        ''' Returns an empty string instead of Nothing when no description was set, so callers that
        ''' concatenate or display the result do not have to check for null.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim tmp As String = ""
            If Not (Me.Description Is Nothing) Then
                tmp = Me.Description
            End If
            Return tmp
        End Function
    End Class

    ''' <summary>
    ''' Holds a device's identity and configuration. FromBytes fills the numeric fields from a reply
    ''' buffer, while the label, manufacturer and boot properties stay Nothing until other code
    ''' assigns them.
    ''' </summary>
    Public Class DEVICE_INFO_DESCRIPTION
        ''' <summary>
        ''' Kept as text in "major.minor" form rather than as a number.
        ''' </summary>
        Public Property RDMProtocolVersion As String
        Public Property DeviceModelID As String
        ''' <summary>
        ''' Any 16-bit value is stored, including ones with no named member; ToString on such a
        ''' value returns the number instead of a name.
        ''' </summary>
        Public Property ProductCategory As PRODUCT_CATEGROY_DEFINES
        Public Property SoftwareVersionID As String
        Public Property DMXFootprint As Integer
        ''' <summary>
        ''' Holds "current / count" text built by FromBytes, not a single number.
        ''' </summary>
        Public Property DMXPersonality As String
        Public Property DMXStartAddress As Integer
        Public Property SubDeviceCount As Integer
        ''' <summary>
        ''' Holds the sensor count taken from a single byte, so the range is 0 to 255.
        ''' </summary>
        Public Property Sensor As Integer

        ''' <summary>
        ''' None of the properties from here to PersonalityDescription is touched by FromBytes.
        ''' </summary>
        Public Property Manufacturer As String
        Public Property DeviceModelDescription As String
        Public Property DeviceLabel As String
        Public Property SoftwareVersionLabel As String

        Public Property BootSoftwareVersionID As String
        Public Property BootSoftwareVersionLabel As String
        Public Property PersonalityDescription As String

        ''' <summary>
        ''' Reads fixed indices 24 through 42, so the buffer must hold at least 43 bytes or an
        ''' ArgumentOutOfRangeException is thrown. Multi-byte fields are read high byte first. No
        ''' length, command or PID check is done here, so the caller must pass a buffer that is a
        ''' device-info reply.
        ''' </summary>
        Shared Function FromBytes(ByVal buffer As List(Of Byte)) As DEVICE_INFO_DESCRIPTION
            Dim tmp As New DEVICE_INFO_DESCRIPTION

            ' Byte and String are joined with &, so each byte becomes its decimal text; bytes 1
            ' and 0 give "1.0".
            tmp.RDMProtocolVersion = buffer(24) & "." & buffer(25)
            ' Byte times 256 widens to Integer, so nothing overflows: bytes &H12 and &H34 give
            ' 4660. Option Strict Off then turns the Integer into the String "4660".
            tmp.DeviceModelID = (buffer(26) * 256 + buffer(27))
            ' High byte first, so bytes 1 and 1 give &H101 (PRODUCT_CATEGORY_FIXTURE_FIXED).
            tmp.ProductCategory = CType((buffer(28) * 256 + buffer(29)), PRODUCT_CATEGROY_DEFINES)
            tmp.SoftwareVersionID = buffer(30) & "." & buffer(31) & "." & buffer(32) & "." & buffer(33)
            ' Number of DMX slots the device uses, read high byte first: bytes 0 and 24 give 24.
            tmp.DMXFootprint = (buffer(34) * 256 + buffer(35))
            ' Current personality and number of personalities joined as text; bytes 2 and 5 give
            ' "2 / 5".
            tmp.DMXPersonality = buffer(36) & " / " & buffer(37)
            ' Bytes 1 and 1 give 257. The value is stored as read, with no range check.
            tmp.DMXStartAddress = (buffer(38) * 256 + buffer(39))
            ' High byte first, same as the other word fields.
            tmp.SubDeviceCount = (buffer(40) * 256 + buffer(41))
            ' The last byte read, which is why the buffer must reach index 42.
            tmp.Sensor = buffer(42)

            Return tmp
        End Function
    End Class
    ''' <summary>
    ''' Provide information about a Personality Mode
    ''' </summary>
    Public Class PERSONALITY_REQUEST
        ''' <summary>
        ''' Number of DMX slots the personality takes.
        ''' </summary>
        Public Property DMX512SlotsRequired As Integer

        Public Property PersonalityText As String

        ''' <summary>
        ''' Returns the text as it is, so a request whose PersonalityText was never set displays as
        ''' Nothing.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return PersonalityText
        End Function
    End Class

    ''' <summary>
    ''' Slot entry pairing a slot number with its role and its label code.
    ''' </summary>
    Public Class SLOT_INFO
        Public SlotID As Integer
        Public SlotType As SLOT_INFO_DEFINES
        ''' <summary>
        ''' Any integer converts into this enum without an error, so codes outside
        ''' SLOT_ID_DEFINITIONS are kept as plain numbers.
        ''' </summary>
        Public SlotLabelID As SLOT_ID_DEFINITIONS
    End Class

    ''' <summary>
    ''' Slot number paired with its text label.
    ''' </summary>
    Public Class SLOT_DESCRIPTION
        Public SlotID As Integer
        Public SlotDescription As String

    End Class

    ''' <summary>
    ''' Slot number paired with its default level, one byte from 0 to 255.
    ''' </summary>
    Public Class SLOT_VALUE
        Public SlotID As Integer
        Public Value As Byte
    End Class

    ''' <summary>
    ''' One sensor's definition: its kind, unit and scaling prefix, its two value ranges, and its
    ''' label.
    ''' </summary>
    Public Class SENSOR_DEFINITION_REQUEST
        Public Property SensorID As Byte
        Public Property Type As SENSOR_TYPE_DEFINES
        Public Property Unit As SENSOR_UNIT_DEFINES
        Public Property Prefix As SENSOR_UNIT_PREFIX_DEFINES
        ''' <summary>
        ''' Integer holds both signed and unsigned 16-bit range values without overflow.
        ''' </summary>
        Public Property RangeMinimumValue As Integer
        Public Property RangeMaximumValue As Integer
        Public Property NormalMinimumValue As Integer
        Public Property NormalMaximumValue As Integer
        ''' <summary>
        ''' Kept as a raw byte, so callers must test its bits themselves.
        ''' </summary>
        Public Property RecordValueSupport As Byte
        Public Property Description As String

        ''' <summary>
        ''' The &amp; operator turns the byte into decimal text and treats a Nothing Description as
        ''' empty; SensorID 3 with "Temp" gives "3 Temp", and with no description gives "3 ".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.SensorID & " " & Me.Description
        End Function

    End Class

    ''' <summary>
    ''' One sensor reading: the present value, the lowest and highest values seen, and the recorded
    ''' value.
    ''' </summary>
    Public Class SENSOR_VALUE
        Public Property SensorID() As Byte
        Public Property PresentValue() As Integer
        Public Property LowestDetectedValue() As Integer
        Public Property HighestDetectedValue As Integer
        Public Property RecordedValue As Integer
        ''' <summary>
        ''' A flag the reader sets; no code in this class derives it from the other values.
        ''' </summary>
        Public Property ErrorInSensor As Boolean
    End Class

    ''' <summary>
    ''' Clock value split into fields. Year is an Integer because it does not fit in a byte, and the
    ''' other parts are bytes.
    ''' </summary>
    Public Class DATE_TIME
        Public Year As Integer
        Public Month As Byte
        Public Day As Byte
        Public Hour As Byte
        Public Minute As Byte
        Public Second As Byte

        ''' <summary>
        ''' Format with "00" pads each part below 10 with a leading zero (7 becomes "07") while
        ''' leaving Year unpadded. Three spaces separate the date part from the time part.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Year & "/" & Format(Month, "00") & "/" & Format(Day, "00") & "   " & Format(Hour, "00") & ":" & Format(Minute, "00") & ":" & Format(Second, "00")
        End Function
    End Class

    ''' <summary>
    ''' Pairs a self-test number with its text. See SELF_TEST_DEFINES for the 0 and &amp;HFF values.
    ''' </summary>
    Public Class SELF_TEST_DESCRIPTION
        Public SelfTestTypeID As Byte
        Public Description As String
    End Class

    ''' <summary>
    ''' Scene number plus the three timing values sent when storing a preset.
    ''' </summary>
    Public Class CAPTURE_PRESET_DEFINES
        Public SceneID As Integer
        Public UpFadeTime As Integer
        Public DownFadeTime As Integer
        Public WaitTime As Integer
    End Class

    ''' <summary>
    ''' Mode is an Integer so it can hold PRESET_PLAYBACK_ALL (&amp;HFFFF), which does not fit in a
    ''' 16-bit signed type.
    ''' </summary>
    Public Class PLAYBACK_DEFINES
        Public Mode As Integer
        Public Level As Byte
    End Class

    ''' <summary>
    ''' One status entry: the sub-device it came from, its severity, its message code and two data
    ''' values.
    ''' </summary>
    Public Class STATUS_MESSAGE
        Public SubDeviceID As Integer
        Public StatusType As STATUS_TYPE_DEFINES
        Public StatusMessageID As Integer
        Public DataValue1 As Integer
        Public DataValue2 As Integer
    End Class

    ''' <summary>
    ''' Three error counters. LenghtMessage is the name as declared, and callers must use that
    ''' spelling.
    ''' </summary>
    Public Class COMMS_STATUS_DESCRIPTION
        Public ShortMessage As Integer
        Public LenghtMessage As Integer
        Public ChecksumFail As Integer
    End Class

    ''' <summary>
    ''' Active personality number plus how many personalities exist, each a byte.
    ''' </summary>
    Public Class DMX_PERSONALITY
        Public CurrentPersonality As Byte
        Public NumbersOfPersonality As Byte
    End Class
#End Region

#Region "Enums"
    ''' <summary>
    ''' Result codes. Negative values are failures grouped in tens (-1x transmit side, -2x receive
    ''' side, -30 collision), while 0 and up mean success.
    ''' </summary>
    Public Enum RdmrResults
        INPUT = -1
        TX = -10
        UNIVERSE = -11
        RX = -20
        RX_TIMEOUT = -21
        RX_FRAMEERROR = -22
        RX_NOBREAK = -23
        RX_LENGTH = -24
        RX_STARTCODE = -25
        RX_SUBSTARTCODE = -26
        RX_CHECKSUM = -27
        COLLISION = -30
        ''' <summary>
        ''' Any value of 0 or more means success, so callers can test with &gt;= 0 and then tell the
        ''' broadcast cases apart.
        ''' </summary>
        TX_OK = 0
        TX_BROADCAST = 1
        RX_BROADCAST = 2
    End Enum

    ''' <summary>
    ''' Data type codes. Values 1 to 8 are plain scalar or text types.
    ''' </summary>
    Public Enum DATA_TYPE_DEFINES
        DS_NOT_DEFINED = &H0
        DS_BIT_FIELD = &H1
        DS_ASCII = &H2
        DS_UNSIGNED_BYTE = &H3
        DS_SIGNED_BYTE = &H4
        DS_UNSIGNED_WORD = &H5
        DS_SIGNED_WORD = &H6
        DS_UNSIGNED_DWORD = &H7
        DS_SIGNED_DWORD = &H8
        ''' <summary>
        ''' The high bit (&amp;H80) is set on this value, so it does not collide with the codes 0 to
        ''' 8 above.
        ''' </summary>
        DS_MANUFACTURER_SPECIFIC_DATATYPES = &H80
    End Enum


    ''' <summary>
    ''' Bit flags. CC_GET_SET (3) equals CC_GET Or CC_SET, so (value And CC_SET) &lt;&gt; 0 checks
    ''' whether a value allows SET.
    ''' </summary>
    Public Enum COMMAND_CLASS_DEFINES
        CC_GET = &H1
        CC_SET = &H2
        CC_GET_SET = &H3
    End Enum

    ''' <summary>
    ''' Decimal prefix codes. Values 1 to &amp;HA are the shrinking prefixes and &amp;H11 to
    ''' &amp;H1A the growing ones; the existing note on PREFIX_YOCTO explains the gap.
    ''' </summary>
    Public Enum SENSOR_UNIT_PREFIX_DEFINES
        PREFIX_NONE = &H0
        PREFIX_DECI = &H1
        PREFIX_CENTI = &H2
        PREFIX_MILLI = &H3
        PREFIX_MICRO = &H4
        PREFIX_NANO = &H5
        PREFIX_PICO = &H6
        PREFIX_FEMPTO = &H7
        PREFIX_ATTO = &H8
        PREFIX_ZEPTO = &H9
        ''' <summary>
        ''' These values are stored as written. The step from &amp;HA to &amp;H11 means this list
        ''' does not count up in steps of one, so a prefix cannot be found by adding an offset to
        ''' PREFIX_NONE.
        ''' </summary>
        PREFIX_YOCTO = &HA
        PREFIX_DECA = &H11
        PREFIX_HECTO = &H12
        PREFIX_KILO = &H13
        PREFIX_MEGA = &H14
        PREFIX_GIGA = &H15
        PREFIX_TERRA = &H16
        PREFIX_PETA = &H17
        PREFIX_EXA = &H18
        PREFIX_ZETTA = &H19
        PREFIX_YOTTA = &H1A
    End Enum

    ''' <summary>
    ''' Unit codes, numbered one by one from 0 to &amp;H1C with no gaps.
    ''' </summary>
    Public Enum SENSOR_UNIT_DEFINES
        UNITS_NONE = &H0
        UNITS_CENTIGRADE = &H1
        UNITS_VOLTS_DC = &H2
        UNITS_VOLTS_AC_PEAK = &H3
        UNITS_VOLTS_AC_RMS = &H4
        UNITS_AMPERE_DC = &H5
        UNITS_AMPERE_AC_PEAK = &H6
        UNITS_AMPERE_AC_RMS = &H7
        UNITS_HERTZ = &H8
        UNITS_OHM = &H9
        UNITS_WATT = &HA
        UNITS_KILOGRAM = &HB
        UNITS_METERS = &HC
        UNITS_METERS_SQUARED = &HD
        UNITS_METERS_CUBED = &HE
        UNITS_KILOGRAMMES_PER_METER_CUBED = &HF
        UNITS_METERS_PER_SECOND = &H10
        UNITS_METERS_PER_SECOND_SQUARED = &H11
        UNITS_NEWTON = &H12
        UNITS_JOULE = &H13
        UNITS_PASCAL = &H14
        UNITS_SECOND = &H15
        UNITS_DEGREE = &H16
        UNITS_STERADIAN = &H17
        UNITS_CANDELA = &H18
        UNITS_LUMEN = &H19
        UNITS_LUX = &H1A
        UNITS_IRE = &H1B
        UNITS_BYTE = &H1C
    End Enum

    ''' <summary>
    ''' Sensor kind codes, numbered one by one from 0 to 32.
    ''' </summary>
    Public Enum SENSOR_TYPE_DEFINES
        SENS_TEMPERATURE = 0
        SENS_VOLTAGE = 1
        SENS_CURRENT = 2
        SENS_FREQUENCY = 3
        SENS_RESISTANCE = 4
        SENS_POWER = 5
        SENS_MASS = 6
        SENS_LENGHT = 7
        SENS_AREA = 8
        SENS_VOLUME = 9
        SENS_DESITY = 10
        SENS_VELOCITY = 11
        SENS_ACCELERATION = 12
        SENS_FORCE = 13
        SENS_ENERGY = 14
        SENS_PRESSURE = 15
        SENS_TIME = 16
        SENS_ANGLE = 17
        SENS_POSITIONX = 18
        SENS_POSITIONY = 19
        SENS_POSITIONZ = 20
        SENS_ANGULAR_VELOCITY = 21
        SENS_LUMINOUS_INTENSITY = 22 '//Candelas
        SENS_LUMINOUS_FLUX = 23 '//Lumen
        SENS_ILLUMINANCE = 24   '//Lux
        SENS_CHROMINANCE_RED = 25
        SENS_CHROMINANCE_GREEN = 26
        SENS_CHROMINANCE_BLUE = 27
        SENS_CONTACTS = 28
        SENS_MEMORY = 29
        SENS_ITEMS = 30
        SENS_HUMIDITY = 31
        SENS_COUNTER_16BIT = 32
        ''' <summary>
        ''' Jumps to &amp;H7F, so the values 33 to 126 have no name here and ToString on them
        ''' returns the number.
        ''' </summary>
        SENS_OTHER = &H7F
    End Enum

    ''' <summary>
    ''' Response type codes carried in a reply, from a full ACK (0) to an overflow ACK (3).
    ''' </summary>
    Public Enum RDM_RESPONSE_TYPE
        RESPONSE_TYPE_ACK = &H0
        RESPONSE_TYPE_ACK_TIMER = &H1
        RESPONSE_TYPE_NACK_REASON = &H2
        RESPONSE_TYPE_ACK_OVERFLOW = &H3
    End Enum

    ''' <summary>
    ''' 16-bit parameter IDs. Every value fits in PARAMETER_INFO_DESCRIPTION.PID (UShort), and each
    ''' one is looked up by GetDefaultParameterDescription, which uses the member name as the
    ''' description text.
    ''' </summary>
    Public Enum PARAMETER_ID
        DISC_UNIQUE_BRANCH = &H1
        DISC_MUTE = &H2
        DISC_UNMUTE = &H3

        PROXIED_DEVICES = &H10
        PROXIED_DEVICE_COUNT = &H11
        COMMS_STATUS = &H15

        QUEUED_MESSAGE = &H20
        STATUS_MESSAGE = &H30
        STATUS_ID_DESCRIPTION = &H31
        CLEAR_STATUS_ID = &H32
        SUB_DEVICE_STATUS_REPORT_THRESHOLD = &H33

        SUPPORTED_PARAMETERS = &H50
        PARAMETER_DESCRIPTION = &H51

        DEVICE_INFO = &H60
        PRODUCT_DETAIL_ID_LIST = &H70
        DEVICE_MODEL_DESCRIPTION = &H80
        MANUFACTURER_LABEL = &H81
        DEVICE_LABEL = &H82
        FACTORY_DEFAULTS = &H90
        LANGUAGE_CAPABILITIES = &HA0
        LANGUAGE = &HB0
        SOFTWARE_VERSION_LABEL = &HC0
        BOOT_SOFTWARE_VERSION_ID = &HC1
        BOOT_SOFTWARE_VERSION_LABEL = &HC2

        DMX_PERSONALITY = &HE0
        DMX_PERSONALITY_DESCRIPTION = &HE1
        DMX_START_ADDRESS = &HF0
        SLOT_INFO = &H120
        SLOT_DESCRIPTION = &H121
        DEFAULT_SLOT_VALUE = &H122

        SENSOR_DEFINITION = &H200
        SENSOR_VALUE = &H201
        RECORD_SENSOR = &H202

        DEVICE_HOURS = &H400
        LAMP_HOURS = &H401
        LAMP_STRIKES = &H402
        LAMP_STATE = &H403
        LAMP_ON_MODE = &H404
        DEVICE_POWER_CYCLES = &H405

        DISPLAY_INVERT = &H500
        DISPLAY_LEVEL = &H501

        PAN_INVERT = &H600
        TILT_INVERT = &H601
        PAN_TILT_SWAP = &H602
        REAL_TIME_CLOCK = &H603

        IDENTIFY_DEVICE = &H1000
        RESET_DEVICE = &H1001

        POWER_STATE = &H1010
        PERFORM_SELFTEST = &H1020
        SELF_TEST_DESCRIPTION = &H1021

        CAPTURE_PRESET = &H1030
        PRESET_PLAYBACK = &H1031

        ''' <summary>
        ''' The lowest value with the top bit of the 16-bit ID set. GetDefaultParameterDescription
        ''' has no branch for it, so it gets only its PID.
        ''' </summary>
        MANUFACTURER_SPECIFIC = &H8000
    End Enum

    ''' <summary>
    ''' The normal state is &amp;HFF, not 3, so values cannot be treated as a rising scale.
    ''' </summary>
    Public Enum POWER_STATE_DEFINES
        POWER_STATE_FULL_OFF = &H0
        POWER_STATE_SHUTDOWN = &H1
        POWER_STATE_STANDBY = &H2
        POWER_STATE_NORMAL = &HFF
    End Enum

    ''' <summary>
    ''' Lamp strike behaviour codes 0 to 3.
    ''' </summary>
    Public Enum LAMP_MODE_DEFINES
        LAMP_ON_MODE_OFF = &H0
        LAMP_ON_MODE_DMX = &H1
        LAMP_ON_MODE_ON = &H2
        LAMP_ON_MODE_AFTER_CAL = &H3
    End Enum


    ''' <summary>
    ''' LAMP_ERROR is &amp;H7F, past the codes 0 to 4.
    ''' </summary>
    Public Enum LAMP_STATE_DEFINES
        LAMP_OFF = &H0
        LAMP_ON = &H1
        LAMP_STRIKE = &H2
        LAMP_STANDBY = &H3
        LAMP_NOT_PRESENT = &H4
        LAMP_ERROR = &H7F
    End Enum

    ''' <summary>
    ''' Shares its name with PARAMETER_ID.DISPLAY_INVERT; the two are different, and the one meant
    ''' is chosen by qualifying it.
    ''' </summary>
    Public Enum DISPLAY_INVERT
        DISABLE = &H0
        ENABLED = &H1
        AUTO = &H2
    End Enum

    ''' <summary>
    ''' Severity codes. STATUS_GET_LAST_MESSAGE (1) sits with them but is a request value, not a
    ''' severity.
    ''' </summary>
    Public Enum STATUS_TYPE_DEFINES
        STATUS_NONE = &H0
        STATUS_GET_LAST_MESSAGE = &H1
        STATUS_ADVISORY = &H2
        STATUS_WARNING = &H3
        STATUS_ERROR = &H4
    End Enum

    ''' <summary>
    ''' Only the off (0) and run-all (&amp;HFF) values are named; any other byte is a single test
    ''' number.
    ''' </summary>
    Public Enum SELF_TEST_DEFINES
        SELF_TEST_OFF = &H0
        SELF_TEST_ALL = &HFF
    End Enum

    ''' <summary>
    ''' Each response code is its command code plus 1 (&amp;H20 becomes &amp;H21), so a reply can be
    ''' matched to its request by subtracting 1.
    ''' </summary>
    Public Enum RDM_COMMAND
        DISCOVERY_COMMAND = &H10
        DISCOVERY_COMMAND_RESPONSE = &H11
        GET_COMMAND = &H20
        GET_COMMAND_RESPONSE = &H21
        SET_COMMAND = &H30
        SET_COMMAND_RESPONSE = &H31
    End Enum

    ''' <summary>
    ''' &amp;HFFFF fills the whole 16-bit field and is why PLAYBACK_DEFINES.Mode is an Integer.
    ''' </summary>
    Public Enum PRESET_PLAYBACK_DEFINES
        PRESET_PLAYBACK_OFF = &H0
        PRESET_PLAYBACK_ALL = &HFFFF
        PRESET_PLAYBACK_SCENE = &H1
    End Enum

    ''' <summary>
    ''' Slot role codes. Primary is 0, the secondary roles are 1 to 7, and &amp;HFF is undefined.
    ''' </summary>
    Public Enum SLOT_INFO_DEFINES
        ST_PRIMARY = &H0
        ST_SEC_FINE = &H1
        ST_SEC_TIMING = &H2
        ST_SEC_SPEED = &H3
        ST_SEC_CONTROL = &H4
        ST_SEC_INDEX = &H5
        ST_SEC_ROTATION = &H6
        ST_SEC_INDEX_ROTATE = &H7
        ST_SEC_UNDEFINED = &HFF
    End Enum

    ''' <summary>
    ''' The high byte groups the codes (1 for intensity, 2 for colour, 3 for wheels, 4 for beam, 5
    ''' for control) and the low byte counts within the group.
    ''' </summary>
    Public Enum SLOT_ID_DEFINITIONS
        SD_INTENSITY = &H1
        SD_INTENSITY_MASTER = &H2
        SD_PAN = &H101
        SD_TILT = &H102
        SD_COLOR_WHEEL = &H201
        SD_COLOR_SUB_CYAN = &H202
        SD_COLOR_SUB_YELLOW = &H203
        SD_COLOR_SUB_MAGENTA = &H204
        SD_COLOR_ADD_RED = &H205
        SD_COLOR_ADD_GREEN = &H206
        SD_COLOR_ADD_BLUE = &H207
        SD_COLOR_CORRECTION = &H208
        SD_COLOR_SCROLL = &H209
        SD_COLOR_SEMAPHORE = &H210
        SD_STATIC_GOBO_WHEEL = &H301
        SD_ROTO_GOBO_WHEEL = &H302
        SD_PRISM_WHEEL = &H303
        SD_EFFECTS_WHEEL = &H304
        SD_BEAM_SIZE_IRIS = &H401
        SD_EDGE = &H402
        SD_FROST = &H403
        SD_STROBE = &H404
        SD_ZOOM = &H405
        SD_FRAMING_SHUTTER = &H406
        SD_SHUTTER_ROTATE = &H407
        SD_DOUSER = &H408
        SD_BARN_DOOR = &H409
        SD_LAMP_CONTROL = &H501
        SD_FIXTURE_CONTROL = &H502
        SD_FIXTURE_SPEED = &H503
        SD_MACRO = &H504
    End Enum

    ''' <summary>
    ''' Reset kind byte: 1 for a warm reset, &amp;HFF for a cold one.
    ''' </summary>
    Public Enum RESET_TYPES
        WARM_RESET = &H1
        COLD_RESET = &HFF
    End Enum

    ''' <summary>
    ''' The high byte is the category group (&amp;H100 fixtures, &amp;H500 dimmers and so on); low
    ''' byte 0 is the plain group and &amp;HFF its "other" entry.
    ''' </summary>
    Public Enum PRODUCT_CATEGROY_DEFINES
        PRODUCT_CATEGORY_NOT_DECLARED = &H0
        PRODUCT_CATEGORY_FIXTURE = &H100
        PRODUCT_CATEGORY_FIXTURE_FIXED = &H101
        PRODUCT_CATEGORY_FIXTURE_MOVING_YOKE = &H102
        PRODUCT_CATEGORY_FIXTURE_MOVING_MIRROR = &H103
        PRODUCT_CATEGORY_FIXTURE_OTHER = &H1FF
        PRODUCT_CATEGORY_FIXTURE_ACCESSORY = &H200
        PRODUCT_CATEGORY_FIXTURE_ACCESSORY_COLOR = &H201
        PRODUCT_CATEGORY_FIXTURE_ACCESSORY_YOKE = &H202
        PRODUCT_CATEGORY_FIXTURE_ACCESSORY_MIRROR = &H203
        PRODUCT_CATEGORY_FIXTURE_ACCESSORY_EFFECT = &H204
        PRODUCT_CATEGORY_FIXTURE_ACCESSORY_BEAM = &H205
        PRODUCT_CATEGORY_FIXTURE_ACCESSORY_OTHER = &H2FF
        PRODUCT_CATEGORY_PROJECTOR = &H300
        PRODUCT_CATEGORY_PROJECTOR_FIXED = &H301
        PRODUCT_CATEGORY_PROJECTOR_MOVING_YOKE = &H302
        PRODUCT_CATEGORY_PROJECTOR_MOVING_MIRROR = &H303
        PRODUCT_CATEGORY_PROJECTOR_OTHER = &H3FF
        PRODUCT_CATEGORY_ATMOSPHERIC = &H400
        PRODUCT_CATEGORY_ATMOSPHERIC_EFFECT = &H401
        PRODUCT_CATEGORY_ATMOSPHERIC_PYRO = &H402
        PRODUCT_CATEGORY_ATMOSPHERIC_OTHER = &H4FF
        PRODUCT_CATEGORY_DIMMER = &H500
        PRODUCT_CATEGORY_DIMMER_AC_INCANDESCENT = &H501
        PRODUCT_CATEGORY_DIMMER_AC_FLURORESCENT = &H502
        PRODUCT_CATEGORY_DIMMER_AC_COLDCATHODE = &H503
        PRODUCT_CATEGORY_DIMMER_AC_NONDIM = &H504
        PRODUCT_CATEGORY_DIMMER_AC_ELV = &H505
        PRODUCT_CATEGORY_DIMMER_AC_OTHER = &H506
        PRODUCT_CATEGORY_DIMMER_DC_LEVEL = &H507
        PRODUCT_CATEGORY_DIMMER_DC_PWM = &H508
        PRODUCT_CATEGORY_DIMMER_CS_LED = &H509
        PRODUCT_CATEGORY_DIMMER_OTHER = &H5FF
        PRODUCT_CATEGORY_POWER = &H600
        PRODUCT_CATEGORY_POWER_CONTROL = &H601
        PRODUCT_CATEGORY_POWER_SOURCE = &H602
        PRODUCT_CATEGORY_POWER_OTHER = &H6FF
        PRODUCT_CATEGORY_SCENIC = &H700
        PRODUCT_CATEGORY_SCENIC_DRIVE = &H701
        PRODUCT_CATEGORY_SCENIC_OTHER = &H7FF
        PRODUCT_CATEGORY_DATA = &H800
        PRODUCT_CATEGORY_DATA_DISCRIPTION = &H801
        PRODUCT_CATEGORY_DATA_CONVERSION = &H802
        PRODUCT_CATEGORY_DATA_OTHER = &H8FF
        PRODUCT_CATEGORY_AV = &H900
        PRODUCT_CATEGORY_AV_AUDIO = &H901
        PRODUCT_CATEGORY_AV_VIDEO = &H902
        PRODUCT_CATEGORY_AV_OTHER = &H9FF
        PRODUCT_CATEGORY_MONITOR = &HA00
        PRODUCT_CATEGORY_MONITOR_ACLINEPOWER = &HA01
        PRODUCT_CATEGORY_MONITOR_DCPOWER = &HA02
        PRODUCT_CATEGORY_MONITOR_ENVIRONMENTAL = &HA03
        PRODUCT_CATEGORY_MONITOR_OTHER = &HAFF
        PRODUCT_CATEGORY_CONTROL = &H7000
        PRODUCT_CATEGORY_CONTROL_CONTROLLER = &H7001
        PRODUCT_CATEGORY_CONTROL_BACKUPDEVICE = &H7002
        PRODUCT_CATEGORY_CONTROL_OTHER = &H70FF
        PRODUCT_CATEGORY_TEST = &H7100
        PRODUCT_CATEGORY_TEST_EQUIPMENT = &H7101
        PRODUCT_CATEGORY_TEST_EQUIPMENT_OTHER = &H71FF
        PRODUCT_CATEGORY_OTHER = &H7FFF
    End Enum

    ''' <summary>
    ''' Grouped by high byte like the category codes, with &amp;H7FFF as the catch-all.
    ''' </summary>
    Public Enum PRODUCT_DETAIL_DEFINES
        PRODUCT_DETAIL_NOTDECLARED = &H0
        PRODUCT_DETAIL_ARC = &H1
        PRODUCT_DETAIL_METAL_HALIDE = &H2
        PRODUCT_DETAIL_INCANDESCENT = &H3
        PRODUCT_DETAIL_LED = &H4
        PRODUCT_DETAIL_FLUROESCENT = &H5
        PRODUCT_DETAIL_COLDCATHODE = &H6
        PRODUCT_DETAIL_ELECTROLUMINESCENT = &H7
        PRODUCT_DETAIL_LASER = &H8
        PRODUCT_DETAIL_FLASHTUBE = &H9
        PRODUCT_DETAIL_COLORSCROLLER = &H100
        PRODUCT_DETAIL_COLORWHEEL = &H101
        PRODUCT_DETAIL_COLORCHANGE = &H102
        PRODUCT_DETAIL_IRIS_DOUSER = &H103
        PRODUCT_DETAIL_DIMMING_SHUTTER = &H104
        PRODUCT_DETAIL_PROFILE_SHUTTER = &H105
        PRODUCT_DETAIL_BARNDOOR_SHUTTER = &H106
        PRODUCT_DETAIL_EFFECTS_DISC = &H107
        PRODUCT_DETAIL_GOBO_ROTATOR = &H108
        PRODUCT_DETAIL_VIDEO = &H200
        PRODUCT_DETAIL_SLIDE = &H201
        PRODUCT_DETAIL_FILM = &H202
        PRODUCT_DETAIL_OILWHEEL = &H203
        PRODUCT_DETAIL_LCDGATE = &H204
        PRODUCT_DETAIL_FOGGER_GLYCOL = &H300
        PRODUCT_DETAIL_FOGGER_MINERALOIL = &H301
        PRODUCT_DETAIL_FOGGER_WATER = &H302
        PRODUCT_DETAIL_CO2 = &H303
        PRODUCT_DETAIL_LN2 = &H304
        PRODUCT_DETAIL_BUBBLE = &H305
        PRODUCT_DETAIL_FLAME_PROPANE = &H306
        PRODUCT_DETAIL_FLAME_OTHER = &H307
        PRODUCT_DETAIL_OLEFACTORY_STIMULATOR = &H308
        PRODUCT_DETAIL_SNOW = &H309
        PRODUCT_DETAIL_WATER_JET = &H30A
        PRODUCT_DETAIL_WIND = &H30B
        PRODUCT_DETAIL_CONFETTI = &H30C
        PRODUCT_DETAIL_HAZARD = &H30D
        PRODUCT_DETAIL_PHASE_CONTROL = &H400
        PRODUCT_DETAIL_REVERSE_PHASE_CONTROL = &H401
        PRODUCT_DETAIL_SINE = &H402
        PRODUCT_DETAIL_PWM = &H403
        PRODUCT_DETAIL_DC = &H404
        PRODUCT_DETAIL_HFBALLAST = &H405
        PRODUCT_DETAIL_HFHV_NEONBALLAST = &H406
        PRODUCT_DETAIL_HFHV_EL = &H407
        PRODUCT_DETAIL_MHR_BALLAST = &H408
        PRODUCT_DETAIL_BITANGLE_MODULATION = &H409
        PRODUCT_DETAIL_FREQUENCY_MODULATION = &H40A
        PRODUCT_DETAIL_HIGHFREQUENCY_12Y = &H40B
        PRODUCT_DETAIL_RELAY_MECHANICAL = &H40C
        PRODUCT_DETAIL_RELAY_ELECTRIC = &H40D
        PRODUCT_DETAIL_RELAY_ELECTRONIC = &H40E
        PRODUCT_DETAIL_CONTACTOR = &H40F
        PRODUCT_DETAIL_MIRRORBALL_ROTATOR = &H500
        PRODUCT_DETAIL_OTHER_ROTATOR = &H501
        PRODUCT_DETAIL_KABUKI_DROP = &H502
        PRODUCT_DETAIL_CURTAIN = &H503
        PRODUCT_DETAIL_LINESET = &H504
        PRODUCT_DETAIL_MOTOR_CONTROL = &H505
        PRODUCT_DETAIL_DAMPER_CONTROL = &H506
        PRODUCT_DETAIL_SPLITTER = &H600
        PRODUCT_DETAIL_ETHERNET_NODE = &H601
        PRODUCT_DETAIL_MERGE = &H602
        PRODUCT_DETAIL_DATAPATCH = &H603
        PRODUCT_DETAIL_WIRELESS_LINK = &H604
        PRODUCT_DETAIL_PROTOCOL_CONVERTOR = &H701
        PRODUCT_DETAIL_ANALOG_DEMULTIPLEX = &H702
        PRODUCT_DETAIL_ANALOG_MULTIPLEX = &H703
        PRODUCT_DETAIL_SWITCH_PANEL = &H704
        PRODUCT_DETAIL_ROUTER = &H800
        PRODUCT_DETAIL_FADER = &H801
        PRODUCT_DETAIL_MIXER = &H802
        PRODUCT_DETAIL_CHANGEOVER_MANUAL = &H900
        PRODUCT_DETAIL_CHANGEOVER_AUTO = &H901
        PRODUCT_DETAIL_TEST = &H902
        PRODUCT_DETAIL_GFI_RCD = &HA00
        PRODUCT_DETAIL_BATTERY = &HA01
        PRODUCT_DETAIL_CONTROLLERLE_BREAKER = &HA02
        PRODUCT_DETAIL_OTHER = &H7FFF
    End Enum
#End Region

#Region "Methods"
    ''' <summary>
    ''' Returns a new description for each call, so callers can change it freely. The ElseIf chain
    ''' compares pID with each PARAMETER_ID member. A match fills PID, Description (the member name
    ''' from Enum.GetName), Command and DataType. PDLSize, Type, Unit, Prefix and the value limits
    ''' stay 0. pID is narrowed to UShort by the constructor, so values outside 0 to 65535 throw
    ''' OverflowException.
    ''' </summary>
    Public Shared Function GetDefaultParameterDescription(ByVal pID As Integer) As PARAMETER_INFO_DESCRIPTION
        ' The three discovery IDs pass 0 as the command class, which matches no named
        ' COMMAND_CLASS_DEFINES member. Code that tests Command bits will therefore find neither
        ' GET nor SET.
        If pID = PARAMETER_ID.DISC_UNIQUE_BRANCH Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), 0, DATA_TYPE_DEFINES.DS_NOT_DEFINED)
        ElseIf pID = PARAMETER_ID.DISC_MUTE Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), 0, DATA_TYPE_DEFINES.DS_NOT_DEFINED)
        ElseIf pID = PARAMETER_ID.DISC_UNMUTE Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), 0, DATA_TYPE_DEFINES.DS_NOT_DEFINED)

        ElseIf pID = PARAMETER_ID.PROXIED_DEVICES Then
            ' Example: pID &H10 gives Description "PROXIED_DEVICES", Command CC_GET (1) and
            ' DataType DS_UNSIGNED_DWORD (7).
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_UNSIGNED_DWORD)
        ElseIf pID = PARAMETER_ID.PROXIED_DEVICE_COUNT Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_UNSIGNED_DWORD)

        ElseIf pID = PARAMETER_ID.COMMS_STATUS Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_DWORD)

        ElseIf pID = PARAMETER_ID.QUEUED_MESSAGE Then
            ' Entries given DS_NOT_DEFINED carry structured or variable-length data that the
            ' caller decodes itself, as FromBytes does for DEVICE_INFO.
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)

        ElseIf pID = PARAMETER_ID.STATUS_MESSAGE Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)
        ElseIf pID = PARAMETER_ID.STATUS_ID_DESCRIPTION Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)
        ElseIf pID = PARAMETER_ID.CLEAR_STATUS_ID Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_SET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)
        ElseIf pID = PARAMETER_ID.SUB_DEVICE_STATUS_REPORT_THRESHOLD Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)

        ElseIf pID = PARAMETER_ID.SUPPORTED_PARAMETERS Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)
        ElseIf pID = PARAMETER_ID.PARAMETER_DESCRIPTION Then

            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)

        ElseIf pID = PARAMETER_ID.DEVICE_INFO Then
            ' DEVICE_INFO replies are decoded by DEVICE_INFO_DESCRIPTION.FromBytes, not by this
            ' data type.
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)
        ElseIf pID = PARAMETER_ID.PRODUCT_DETAIL_ID_LIST Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_UNSIGNED_WORD)
        ElseIf pID = PARAMETER_ID.DEVICE_MODEL_DESCRIPTION Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_ASCII)
        ElseIf pID = PARAMETER_ID.MANUFACTURER_LABEL Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_ASCII)
        ElseIf pID = PARAMETER_ID.DEVICE_LABEL Then
            ' DEVICE_LABEL, LANGUAGE and other GET_SET text entries allow writing as well as
            ' reading, unlike the read-only labels before them.
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_ASCII)
        ElseIf pID = PARAMETER_ID.FACTORY_DEFAULTS Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)
        ElseIf pID = PARAMETER_ID.LANGUAGE_CAPABILITIES Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_ASCII)
        ElseIf pID = PARAMETER_ID.LANGUAGE Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_ASCII)
        ElseIf pID = PARAMETER_ID.SOFTWARE_VERSION_LABEL Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_ASCII)
        ElseIf pID = PARAMETER_ID.BOOT_SOFTWARE_VERSION_ID Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_UNSIGNED_WORD)
        ElseIf pID = PARAMETER_ID.BOOT_SOFTWARE_VERSION_LABEL Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_ASCII)

        ElseIf pID = PARAMETER_ID.DMX_PERSONALITY Then
            ' The personality entry is a single unsigned byte that can be read and written,
            ' matching DMX_PERSONALITY.CurrentPersonality.
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE)
        ElseIf pID = PARAMETER_ID.DMX_PERSONALITY_DESCRIPTION Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_ASCII)
        ElseIf pID = PARAMETER_ID.DMX_START_ADDRESS Then
            ' The start address is one read/write word; FromBytes reads the same value from bytes
            ' 38 and 39.
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_WORD)
        ElseIf pID = PARAMETER_ID.SLOT_INFO Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)
        ElseIf pID = PARAMETER_ID.SLOT_DESCRIPTION Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_ASCII)
        ElseIf pID = PARAMETER_ID.DEFAULT_SLOT_VALUE Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)

        ElseIf pID = PARAMETER_ID.SENSOR_DEFINITION Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)
        ElseIf pID = PARAMETER_ID.SENSOR_VALUE Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)
        ElseIf pID = PARAMETER_ID.RECORD_SENSOR Then
            ' RECORD_SENSOR is SET only; reading it back goes through SENSOR_VALUE.
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_SET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)

        ElseIf pID = PARAMETER_ID.DEVICE_HOURS Then
            ' Counters such as the hour, strike and power-cycle counts are read/write unsigned
            ' 32-bit values, within the Long limits of the description.
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_DWORD)
        ElseIf pID = PARAMETER_ID.LAMP_HOURS Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_DWORD)
        ElseIf pID = PARAMETER_ID.LAMP_STRIKES Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_DWORD)
        ElseIf pID = PARAMETER_ID.LAMP_STATE Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE)
        ElseIf pID = PARAMETER_ID.LAMP_ON_MODE Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE)
        ElseIf pID = PARAMETER_ID.DEVICE_POWER_CYCLES Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_DWORD)

        ElseIf pID = PARAMETER_ID.DISPLAY_INVERT Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE)
        ElseIf pID = PARAMETER_ID.DISPLAY_LEVEL Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE)

        ElseIf pID = PARAMETER_ID.PAN_INVERT Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE)
        ElseIf pID = PARAMETER_ID.TILT_INVERT Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE)
        ElseIf pID = PARAMETER_ID.PAN_TILT_SWAP Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE)
        ElseIf pID = PARAMETER_ID.REAL_TIME_CLOCK Then
            ' The clock value has no single data type; DATE_TIME holds its parts.
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)

        ElseIf pID = PARAMETER_ID.IDENTIFY_DEVICE Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE)
        ElseIf pID = PARAMETER_ID.RESET_DEVICE Then
            ' RESET_DEVICE is SET only, and its byte takes a RESET_TYPES value.
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE)

        ElseIf pID = PARAMETER_ID.POWER_STATE Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)
        ElseIf pID = PARAMETER_ID.PERFORM_SELFTEST Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE)
        ElseIf pID = PARAMETER_ID.SELF_TEST_DESCRIPTION Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET, DATA_TYPE_DEFINES.DS_ASCII)

        ElseIf pID = PARAMETER_ID.CAPTURE_PRESET Then
            ' CAPTURE_PRESET is SET only; its data has the shape of CAPTURE_PRESET_DEFINES.
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_SET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)
        ElseIf pID = PARAMETER_ID.PRESET_PLAYBACK Then
            Return New PARAMETER_INFO_DESCRIPTION(pID, [Enum].GetName(GetType(PARAMETER_ID), pID), COMMAND_CLASS_DEFINES.CC_GET_SET, DATA_TYPE_DEFINES.DS_NOT_DEFINED)


        Else
            ' Any other ID, including MANUFACTURER_SPECIFIC and manufacturer IDs, gets only its
            ' PID. Description stays Nothing, so ToString returns an empty string.
            Return New PARAMETER_INFO_DESCRIPTION(pID)
        End If
    End Function

#End Region

End Class
