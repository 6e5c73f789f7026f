' Holds one timeline event: its start and length, fade and delay times, ALC timings, on/off flags,
' a colour, and links to a scene and a cue list, each kept both as an object reference and as a
' GUID string. StartAt and EventLenght are text views over StartTime and Lenght, converting
' through TimeCode with the value 30 in both directions. Clone builds a copy that shares most
' referenced objects with its source but gets its own colour definition and its own cue list under
' a new GUID.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Drawing.Text
Imports System.Windows.Forms

''' <summary>
''' When an instance is bound to a PropertyGrid, the grid shows only the public properties without
''' Browsable(False), grouped by their Category and labelled by DisplayName. The Browsable(False)
''' properties are set only from code.
''' </summary>
Public Class TBlock

#Region "DB_Fields"
    ''' <summary>
    ''' Starts as Nothing, unlike the GUID strings below, which start as empty strings.
    ''' </summary>
    Private _Name As String
    Private _Tracking As Boolean = False
    Private _Freeze As Boolean = False
    Private _Mute As Boolean = False
    ''' <summary>
    ''' StartTime and Lenght are hidden from the grid. They are edited through the StartAt and
    ''' EventLenght text properties, which convert to and from these numbers.
    ''' </summary>
    Private _StartTime As Double = 0
    ''' <summary>
    ''' Defaults to 1 rather than 0, so a newly created block does not have zero length.
    ''' </summary>
    Private _Lenght As Double = 1
    Private _FadeInTime As Single = 0

    Private _DelayInTime As Single = 0

    Private _FadeOutTime As Single = 0

    Private _DelayOutTime As Single = 0

    ''' <summary>
    ''' Defaults to 120 and is hidden from the grid; nothing in this class reads it.
    ''' </summary>
    Private _BeatsPerMinute As Single = 120
    Private _UseALC As Boolean = False

    ''' <summary>
    ''' All four start at 0. The setters accept any value, and nothing here links them to UseALC or
    ''' checks them against each other.
    ''' </summary>
    Private _ALC_InDelay As Single = 0
    Private _ALC_InFade As Single = 0
    Private _ALC_OutDelay As Single = 0
    Private _ALC_OutFade As Single = 0

    ''' <summary>
    ''' The GUID string and the object reference are separate fields, and setting one never changes
    ''' the other. Clone keeps this pair unchanged, since the scene is not cloned.
    ''' </summary>
    Private _MultiSceneGUID As String = ""
    Private _MultiScene As TScene = Nothing


    Private _EffectSpeedOffset As Single = 0

    Private _LightColor As Color = Color.White
    ''' <summary>
    ''' Each block gets its own instance at construction. Clone gives the copy the result of
    ''' LightColorX.Clone instead of sharing this reference.
    ''' </summary>
    Private _LightColorX As New TLightColorDefined(255, 255, 255, 0, 0, 255)

    ''' <summary>
    ''' Like the scene pair, the string and the reference are independent fields. Clone is the only
    ''' place here that keeps them in step.
    ''' </summary>
    Private _CueListGUID As String = ""
    Private _CueList As TCueList = Nothing

    Private _BlockState As TBlockState = TBlockState.BS_None
    Private _Selected As Boolean = False

    ''' <summary>
    ''' These are stored separately from StartTime and Lenght; no code in this class derives one
    ''' pair from the other.
    ''' </summary>
    Private _RealStartTime As Double = 0
    Private _RealStopTime As Double = 0

    ''' <summary>
    ''' This class never sets TempTrack. TTrack.Clone points it at the copied track, while
    ''' TBlock.Clone on its own leaves the copy pointing at the source's track.
    ''' </summary>
    Private _TempTrack As TTrack
    Private _Tag As Object

    ''' <summary>
    ''' A new instance is created per block, but Clone does not replace it, so a cloned block and
    ''' its source share the same TFadeOptions object.
    ''' </summary>
    Private _FadeOption As New TFadeOptions
#End Region


    <System.ComponentModel.Browsable(False)> _
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property


    <System.ComponentModel.Category("Standards")> _
    <System.ComponentModel.Description("Set True to hold this event by end.")> _
    Public Property Tracking() As Boolean
        Get
            Return _Tracking
        End Get
        Set(ByVal value As Boolean)
            _Tracking = value
        End Set
    End Property

    <System.ComponentModel.Category("Standards")> _
    <System.ComponentModel.Description("Set True to freeze events in timeline.")> _
    Public Property Freeze() As Boolean
        Get
            Return _Freeze
        End Get
        Set(ByVal value As Boolean)
            _Freeze = value
        End Set
    End Property

    <System.ComponentModel.Category("Standards")> _
    <System.ComponentModel.Description("Set True to mute events in timeline.")> _
    Public Property Mute() As Boolean
        Get
            Return _Mute
        End Get
        Set(ByVal value As Boolean)
            _Mute = value
        End Set
    End Property


    <System.ComponentModel.Browsable(False)> _
    Public Property StartTime() As Double
        Get
            Return _StartTime
        End Get
        Set(ByVal value As Double)
            _StartTime = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property Lenght() As Double
        Get
            Return _Lenght
        End Get
        Set(ByVal value As Double)
            _Lenght = value
        End Set
    End Property

    <System.ComponentModel.Description("The In-Fadetime for this event in seconds.")> _
    <System.ComponentModel.DisplayName("Fade-In time")> _
    <System.ComponentModel.Category("Fade timeing")> _
      Public Property FadeInTime() As Single
        Get
            Return _FadeInTime
        End Get
        Set(ByVal value As Single)
            _FadeInTime = value
        End Set
    End Property

    <System.ComponentModel.Category("Fade timeing")> _
    <System.ComponentModel.Description("The In-Delaytime for this event in seconds.")> _
    <System.ComponentModel.DisplayName("Delay-In time")> _
     Public Property DelayInTime() As Single
        Get
            Return _DelayInTime
        End Get
        Set(ByVal value As Single)
            _DelayInTime = value
        End Set
    End Property

    <System.ComponentModel.Category("Fade timeing")> _
    <System.ComponentModel.Description("The Out-Fadetime for this event in seconds.")> _
     <System.ComponentModel.DisplayName("Fade-Out time")> _
     Public Property FadeOutTime() As Single
        Get
            Return _FadeOutTime
        End Get
        Set(ByVal value As Single)
            _FadeOutTime = value
        End Set
    End Property


    <System.ComponentModel.Category("Fade timeing")> _
    <System.ComponentModel.Description("The Out-Delaytime for this event in seconds.")> _
     <System.ComponentModel.DisplayName("Delay-Out time")> _
     Public Property DelayOutTime() As Single
        Get
            Return _DelayOutTime
        End Get
        Set(ByVal value As Single)
            _DelayOutTime = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property BeatsPerMinute() As Single
        Get
            Return _BeatsPerMinute
        End Get
        Set(ByVal value As Single)
            _BeatsPerMinute = value
        End Set
    End Property

    <System.ComponentModel.Description("Set on True for used ALC-System in this event.")> _
    <System.ComponentModel.Category("Automatic Light Control")> _
    <System.ComponentModel.DisplayName("Used ALC")> _
    Public Property UseALC() As Boolean
        Get
            Return _UseALC
        End Get
        Set(ByVal value As Boolean)
            _UseALC = value
        End Set
    End Property


    <System.ComponentModel.Category("Automatic Light Control")> _
    <System.ComponentModel.Description("Time in seconds for delay the light after open valve.")> _
    <System.ComponentModel.DisplayName("ALC In-Delay time")> _
    Public Property ALC_InDelay() As Single
        Get
            Return _ALC_InDelay
        End Get
        Set(ByVal value As Single)
            _ALC_InDelay = value
        End Set
    End Property

    <System.ComponentModel.Description("Time in seconds for lighting In-Fade.")> _
    <System.ComponentModel.DisplayName("ALC In-Fade time")> _
    <System.ComponentModel.Category("Automatic Light Control")> _
    Public Property ALC_InFade() As Single
        Get
            Return _ALC_InFade
        End Get
        Set(ByVal value As Single)
            _ALC_InFade = value
        End Set
    End Property

    <System.ComponentModel.DisplayName("ALC Out-Delay time")> _
    <System.ComponentModel.Description("Time in seconds for hold the Light after close valve.")> _
    <System.ComponentModel.Category("Automatic Light Control")> _
    Public Property ALC_OutDelay() As Single
        Get
            Return _ALC_OutDelay
        End Get
        Set(ByVal value As Single)
            _ALC_OutDelay = value
        End Set
    End Property

     <System.ComponentModel.Category("Automatic Light Control")> _
    <System.ComponentModel.Description("Time in seconds for lighting Out-Fade.")> _
    <System.ComponentModel.DisplayName("ALC Out-Fade time")> _
    Public Property ALC_OutFade() As Single
        Get
            Return _ALC_OutFade
        End Get
        Set(ByVal value As Single)
            _ALC_OutFade = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property MultiSceneGUID() As String
        Get
            Return _MultiSceneGUID
        End Get
        Set(ByVal value As String)
            _MultiSceneGUID = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property MultiScene() As TScene
        Get
            Return _MultiScene
        End Get
        Set(ByVal value As TScene)
            _MultiScene = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property EffectSpeedOffset() As Single
        Get
            Return _EffectSpeedOffset
        End Get
        Set(ByVal value As Single)
            _EffectSpeedOffset = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property LightColor() As Color
        Get
            Return _LightColor
        End Get
        Set(ByVal value As Color)
            _LightColor = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property LightColorX() As TLightColorDefined
        Get
            Return _LightColorX
        End Get
        Set(ByVal value As TLightColorDefined)
            _LightColorX = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property CueListGUID() As String
        Get
            Return _CueListGUID
        End Get
        Set(ByVal value As String)
            _CueListGUID = value
        End Set
    End Property


    <System.ComponentModel.Browsable(False)> _
    Public Property CueList() As TCueList
        Get
            Return _CueList
        End Get
        Set(ByVal value As TCueList)
            _CueList = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property BlockState() As TBlockState
        Get
            Return _BlockState
        End Get
        Set(ByVal value As TBlockState)
            _BlockState = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property Selected() As Boolean
        Get
            Return _Selected
        End Get
        Set(ByVal value As Boolean)
            _Selected = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property RealStartTime() As Double
        Get
            Return _RealStartTime
        End Get
        Set(ByVal value As Double)
            _RealStartTime = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property RealStopTime() As Double
        Get
            Return _RealStopTime
        End Get
        Set(ByVal value As Double)
            _RealStopTime = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property TempTrack() As TTrack
        Get
            Return _TempTrack
        End Get
        Set(ByVal value As TTrack)
            _TempTrack = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property Tag() As Object
        Get
            Return _Tag
        End Get
        Set(ByVal value As Object)
            _Tag = value
        End Set
    End Property


    <System.ComponentModel.Browsable(False)> _
    Public Property FadeOption() As TFadeOptions
        Get
            Return _FadeOption
        End Get
        Set(ByVal value As TFadeOptions)
            _FadeOption = value
        End Set
    End Property

    ''' <summary>
    ''' No timecode text is stored: every read builds a new TimeCode from StartTime, and every write
    ''' parses the text with TimeCode.ToSeconds. Both directions pass 30, so text read here and
    ''' written back uses the same conversion.
    ''' </summary>
    <System.ComponentModel.Category("Timeing")> _
    <System.ComponentModel.DisplayName("Start on timecode")> _
    <System.ComponentModel.Description("Visual starttime for this event in smpte.")> _
    Public Property StartAt() As String
        Get
            Dim tc As New TimeCode(Me.StartTime, 30)
            With tc
                Return .ToTimeCodeString
            End With
        End Get
        Set(ByVal value As String)
            Dim sTime As Double = TimeCode.ToSeconds(value, 30)
            ' Only StartTime changes; Lenght stays the same, so the event's end moves with its
            ' start.
            Me.StartTime = sTime
        End Set
    End Property

    ''' <summary>
    ''' Works like StartAt, but over Lenght. Writing here changes only Lenght, never StartTime.
    ''' </summary>
    <System.ComponentModel.Description("Visual length for this event in smpte.")> _
    <System.ComponentModel.DisplayName("Event length in timecode")> _
    <System.ComponentModel.Category("Timeing")> _
    Public Property EventLenght() As String
        Get
            Dim tc As New TimeCode(Me.Lenght, 30)
            With tc
                Return .ToTimeCodeString
            End With
        End Get
        Set(ByVal value As String)
            Dim sTime As Double = TimeCode.ToSeconds(value, 30)
            Me.Lenght = sTime
        End Set
    End Property

    ''' <summary>
    ''' Starts from MemberwiseClone, so numbers, flags, strings and the public TEMP fields are
    ''' copied by value. Every other reference, such as MultiScene, TempTrack, Tag and FadeOption,
    ''' still points at the source's objects; only LightColorX and CueList are replaced below. The
    ''' result is typed Object; callers compiled with Option Strict Off can assign it straight to a
    ''' TBlock.
    ''' </summary>
    Public Function Clone() As Object
        ' Option Strict Off at the top of the file is what allows the Object returned by
        ' MemberwiseClone to be assigned to a TBlock without a cast.
        Dim objCopy As TBlock = Me.MemberwiseClone()

        ' When LightColorX is Nothing, the copy simply keeps Nothing.
        If Not Me.LightColorX Is Nothing Then
            objCopy.LightColorX = Me.LightColorX.Clone
        End If

        ' The copied cue list gets a fresh GUID, and CueListGUID is then read from it. The GUID
        ' must be set first, or CueListGUID would still hold the source's value. When CueList is
        ' Nothing, the copy keeps the source's CueListGUID string unchanged.
        If Not Me.CueList Is Nothing Then
            objCopy.CueList = Me.CueList.Clone
            objCopy.CueList.GUID = Guid.NewGuid.ToString()
            objCopy.CueListGUID = objCopy.CueList.GUID
        End If

        Return objCopy
    End Function


    ''' <summary>
    ''' These are public fields, not properties, so a PropertyGrid does not list them. Nothing in
    ''' this class sets them, and MemberwiseClone carries their current values into a clone.
    ''' </summary>
    Public TEMP_ORDERTIME As Double
    Public TEMP_ISENDING As Boolean

End Class
