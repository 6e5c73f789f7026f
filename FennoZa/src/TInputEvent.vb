''' <summary>
''' Describes one input trigger as plain settings: where the signal is read (a DMX line and channel,
''' optionally through a profile GUID), how it is judged (threshold, inversion, minimum signal time,
''' flank choice), optional timing behaviour, and which action fires with its parameters. Every
''' property just reads or writes its backing field, so nothing here validates a value or evaluates
''' a signal. All action parameter groups are stored side by side whatever EventType holds, and
''' changing the type leaves the other groups as they were. The public Temp fields, StateHasChange
''' and InWait hold state outside the properties. Clone returns a shallow copy and ToString returns
''' Text.
''' </summary>
Public Class TInputEvent
    ''' <summary>
    ''' The members have no explicit values, so they number from 0 in declaration order: StartScene
    ''' is 0 and MergeToVirtualMaster is 6. Inserting or reordering members changes the number
    ''' behind each existing member wherever the value is kept as a number.
    ''' </summary>
    Public Enum TInputEventTypes
        StartScene
        StartSequence
        SendEMail
        SendNetMessage
        AddTextToProtocol
        MergeToOutput
        MergeToVirtualMaster
    End Enum

    ''' <summary>
    ''' This is the default name, and ToString returns it, so a new event shows as Unnamed until
    ''' Text is set.
    ''' </summary>
    Private _Text As String = "Unnamed"
    Private _Enabled As Boolean = True
    Private _InputDMXLine As Integer = 0
    Private _InputChannel As Integer = 1
    ''' <summary>
    ''' This field has no initializer, so unlike SceneGUID and SequenceName it starts as Nothing
    ''' rather than an empty string, and code reading it must allow for both.
    ''' </summary>
    Private _InputOverProfileGUID As String
    ''' <summary>
    ''' As a Byte it can hold only 0 to 255, and the default of 127 sits just below the midpoint of
    ''' 127.5.
    ''' </summary>
    Private _Treshold As Byte = 127 ' Buffer von 0 - 255
    Private _InvertInput As Boolean = False
    Private _MinInputSignalTime As Double = 0.1
    ''' <summary>
    ''' MinInputSignalTime and the timing values are Doubles with no unit given here, and
    ''' ReagOnUpperFlank starts True, so a new event selects the upper flank.
    ''' </summary>
    Private _ReagOnUpperFlank As Boolean = True
    ''' <summary>
    ''' Timing is off by default, and TimingEventTime and TimeOutTime keep their value of 1 even
    ''' while the flags that use them are False.
    ''' </summary>
    Private _IsTimingEvent As Boolean = False
    Private _TimingEventTime As Double = 1
    Private _UseTimeoutForNextEvent As Boolean = False
    Private _TimeOutTime As Double = 1
    ''' <summary>
    ''' StartScene is the default action, and its parameter SceneGUID starts as an empty string.
    ''' </summary>
    Private _EventType As TInputEventTypes = TInputEventTypes.StartScene
    Private _SceneGUID As String = ""
    Private _SequenceName As String = ""

    ' E-Mail
    Private _eMail_Address As String = "Receiver@domain.com"
    ''' <summary>
    ''' The e-mail fields start with fixed non-empty default texts, so an event that is never edited
    ''' still carries them, and the port defaults to 25 with SSL off.
    ''' </summary>
    Private _eMail_Betreff As String = "The Subject"
    Private _eMail_Text As String = "The Message"
    Private _eMail_ServerName As String = "IPAdresse oder DNS"
    Private _eMail_AbsenderName As String = "Rentelin_Server"
    Private _eMail_EnabledSSL As Boolean = False
    Private _eMail_Port As Integer = 25
    Private _eMail_Username As String = "MyUserName"
    Private _eMail_Passwort As String = "MyPasswort"

    ' NetMessage
    Private _NetMessage_IPAddress As String = ""
    ''' <summary>
    ''' The network target starts with an empty address text, port 6000 and an empty message text.
    ''' </summary>
    Private _NetMessage_Port As Integer = 6000
    Private _NetMessage_Text As String = ""

    ' Protocoll
    Private _Protocoll_Text As String = ""

    ' Merge
    Private _Merge_dLine As Integer = 0
    Private _Merge_Channel As Integer = 1
    Private _VirtualMasterIndex As Integer = 1

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal Value As String)
            _Text = Value
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal value As Boolean)
            _Enabled = value
        End Set
    End Property

#Region "Eingangs Device"
    Public Property InputDMXLine() As Integer
        Get
            Return _InputDMXLine
        End Get
        Set(ByVal Value As Integer)
            _InputDMXLine = Value
        End Set
    End Property

    Public Property InputChannel() As Integer
        Get
            Return _InputChannel
        End Get
        Set(ByVal Value As Integer)
            _InputChannel = Value
        End Set
    End Property

    Public Property InputOverProfileGUID() As String
        Get
            Return _InputOverProfileGUID
        End Get
        Set(ByVal value As String)
            _InputOverProfileGUID = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the byte unchanged, so it accepts any value from 0 to 255.
    ''' </summary>
    Public Property Treshold() As Byte
        Get
            Return _Treshold
        End Get
        Set(ByVal Value As Byte)
            _Treshold = Value
        End Set
    End Property

    Public Property InvertInput() As Boolean
        Get
            Return _InvertInput
        End Get
        Set(ByVal Value As Boolean)
            _InvertInput = Value
        End Set
    End Property

    Public Property MinInputSignalTime() As Double
        Get
            Return _MinInputSignalTime
        End Get
        Set(ByVal Value As Double)
            _MinInputSignalTime = Value
        End Set
    End Property

    Public Property ReagOnUpperFlank() As Boolean
        Get
            Return _ReagOnUpperFlank
        End Get
        Set(ByVal Value As Boolean)
            _ReagOnUpperFlank = Value
        End Set
    End Property
#End Region

#Region "TimingEvents"
    Public Property IsTimingEvent() As Boolean  ' is timing Event
        Get
            Return _IsTimingEvent
        End Get
        Set(ByVal Value As Boolean)
            _IsTimingEvent = Value
        End Set
    End Property

    Public Property TimingEventTime() As Double
        Get
            Return _TimingEventTime
        End Get
        Set(ByVal Value As Double)
            _TimingEventTime = Value
        End Set
    End Property

    Public Property UseTimeoutForNextEvent() As Boolean
        Get
            Return _UseTimeoutForNextEvent
        End Get
        Set(ByVal Value As Boolean)
            _UseTimeoutForNextEvent = Value
        End Set
    End Property

    Public Property TimeOutTime() As Double
        Get
            Return _TimeOutTime
        End Get
        Set(ByVal Value As Double)
            _TimeOutTime = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' This property only selects the action; setting it neither resets nor checks the parameter
    ''' group for the chosen type.
    ''' </summary>
    Public Property EventType() As TInputEventTypes
        Get
            Return _EventType
        End Get
        Set(ByVal Value As TInputEventTypes)
            _EventType = Value
        End Set
    End Property

    Public Property SceneGUID() As String
        Get
            Return _SceneGUID
        End Get
        Set(ByVal Value As String)
            _SceneGUID = Value
        End Set
    End Property

    Public Property SequenceName() As String
        Get
            Return _SequenceName
        End Get
        Set(ByVal value As String)
            _SequenceName = value
        End Set
    End Property

    Public Property eMail_Address() As String
        Get
            Return _eMail_Address
        End Get
        Set(ByVal value As String)
            _eMail_Address = value
        End Set
    End Property

    Public Property eMail_Betreff() As String
        Get
            Return _eMail_Betreff
        End Get
        Set(ByVal value As String)
            _eMail_Betreff = value
        End Set
    End Property

    Public Property eMail_Text() As String
        Get
            Return _eMail_Text
        End Get
        Set(ByVal value As String)
            _eMail_Text = value
        End Set
    End Property

    Public Property eMail_ServerName() As String
        Get
            Return _eMail_ServerName
        End Get
        Set(ByVal value As String)
            _eMail_ServerName = value
        End Set
    End Property

    Public Property eMail_AbsenderName() As String
        Get
            Return _eMail_AbsenderName
        End Get
        Set(ByVal value As String)
            _eMail_AbsenderName = value
        End Set
    End Property

    Public Property eMail_EnabledSSL() As Boolean
        Get
            Return _eMail_EnabledSSL
        End Get
        Set(ByVal value As Boolean)
            _eMail_EnabledSSL = value
        End Set
    End Property

    Public Property eMail_Port() As Integer
        Get
            Return _eMail_Port
        End Get
        Set(ByVal value As Integer)
            _eMail_Port = value
        End Set
    End Property

    Public Property eMail_Username() As String
        Get
            Return _eMail_Username
        End Get
        Set(ByVal value As String)
            _eMail_Username = value
        End Set
    End Property

    Public Property eMail_Passwort() As String
        Get
            Return _eMail_Passwort
        End Get
        Set(ByVal value As String)
            _eMail_Passwort = value
        End Set
    End Property

    Public Property NetMessage_IPAddress() As String
        Get
            Return _NetMessage_IPAddress
        End Get
        Set(ByVal value As String)
            _NetMessage_IPAddress = value
        End Set
    End Property

    Public Property NetMessage_Port() As Integer
        Get
            Return _NetMessage_Port
        End Get
        Set(ByVal value As Integer)
            _NetMessage_Port = value
        End Set
    End Property

    Public Property NetMessage_Text() As String
        Get
            Return _NetMessage_Text
        End Get
        Set(ByVal value As String)
            _NetMessage_Text = value
        End Set
    End Property

    Public Property Protocoll_Text() As String
        Get
            Return _Protocoll_Text
        End Get
        Set(ByVal value As String)
            _Protocoll_Text = value
        End Set
    End Property

    Public Property Merge_dLine() As Integer
        Get
            Return _Merge_dLine
        End Get
        Set(ByVal value As Integer)
            _Merge_dLine = value
        End Set
    End Property

    Public Property Merge_Channel() As Integer
        Get
            Return _Merge_Channel
        End Get
        Set(ByVal value As Integer)
            _Merge_Channel = value
        End Set
    End Property

    Public Property VirtualMasterIndex() As Integer
        Get
            Return _VirtualMasterIndex
        End Get
        Set(ByVal value As Integer)
            _VirtualMasterIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Text, so anything that displays the object through ToString shows its name; if Text
    ''' was set to Nothing, this returns Nothing too.
    ''' </summary>
    Overrides Function ToString() As String
        Return Me.Text
    End Function

    ''' <summary>
    ''' MemberwiseClone copies every field one level deep, including the public Temp fields, so
    ''' TempProfile refers to the same TProfile instance in both copies. The result is typed Object,
    ''' so callers must cast it back to TInputEvent.
    ''' </summary>
    Public Function Clone() As Object
        Return MyBase.MemberwiseClone
    End Function

    ''' <summary>
    ''' These runtime fields are public fields rather than properties, and the Booleans among them
    ''' start False. Within this class only Clone touches them, by copying them.
    ''' </summary>
    Public TempAktState As Boolean
    Public TempStartTime As Double
    Public TempStopTime As Double
    Public TempProfile As TProfile
    Public StateHasChange As Boolean = False
    Public TempDynamicMem As Boolean = False
    Public InWait As Boolean = False
End Class
