Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports System.IO


Public MustInherit Class TBaseSequence
    ''' <summary>
    ''' Derived classes in this assembly change the state through this field. Other code reads it
    ''' only through State.
    ''' </summary>
    Friend _PlayState As TSequencePlayingState = TSequencePlayingState.PS_Stop
    ''' <summary>
    ''' This will be raised, if the sequence will play.
    ''' </summary>
    Public Event Sequence_Played()

    ''' <summary>
    ''' This will be raised if the sequencer will stop.
    ''' </summary>
    Public Event Sequence_Stopped()

    ''' <summary>
    ''' This will be raised, if the sequence will pause.
    ''' </summary>
    Public Event Sequence_Paused()

    ''' <summary>
    ''' In VB only the declaring class can use RaiseEvent, so derived sequences must call these
    ''' methods to raise the events.
    ''' </summary>
    Public Sub Raise_Sequence_Played()
        RaiseEvent Sequence_Played()
    End Sub

    Public Sub Raise_Sequence_Stopped()
        RaiseEvent Sequence_Stopped()
    End Sub

    Public Sub Raise_Sequence_Paused()
        RaiseEvent Sequence_Paused()
    End Sub

    <Browsable(False)> _
    Public Property GUID() As String = System.Guid.NewGuid.ToString
    <Category("Standard")> _
    Public Property Description() As String = ""
    <Category("Standard")> _
    Public Property Version() As Integer = 1
    <Category("Standard")> _
    Public Property Revision() As Integer = 1
    <Category("Autor")> _
    Public Property Choreograph() As String
    <Category("Autor")> _
    <DisplayName("Creation date")> _
    <[ReadOnly](True)> _
    Public Property CreateDate() As Date = Now
    <Category("Autor")> _
    <DisplayName("Last Update")> _
    <[ReadOnly](True)> _
    Public Property LastUpdate() As Date = Now
    <Category("StreamExport")> _
    <DisplayName("On sequence end, switch all channels off. (only in node stream)")> _
    Public Property Stream_AllChannelsOff_On_Sequence_End() As Boolean = True
    <Browsable(False)> _
    Public Property PatchGUID() As String = ""
    <Browsable(False)> _
    Public Property Name() As String = "UnanmedSequence"
    <Browsable(False)> _
    Public Property SequenceLenght() As Double = 30  'Sequence length in seconds
    <Browsable(False)> _
    Public Property Tracks() As List(Of TTrack) = New List(Of TTrack)
    <Browsable(False)> _
    Public Property DontPlayMusic() As Boolean = False
    <Browsable(False)> _
    Public Property SMPTE_Offset() As Double = 0.0
    <Browsable(False)> _
    Public Property SMPTE_Duration() As Integer = 25
    <Browsable(False)> _
    Public Property IsChildSequence() As Boolean = False

    <Browsable(False)> _
    Public Property DetailMarker() As New List(Of TSequenceMarker)
    <Browsable(False)> _
    Public Property ThemeMarker() As New List(Of TSequenceMarker)
    <Browsable(False)> _
    Public Property SceneList() As New List(Of TScene)
    <Browsable(False)> _
    Public Property CueLists() As New List(Of TCueList)
    <Browsable(False)> _
    Public Property RecordModeEnabled() As Boolean = False
    <Browsable(False)> _
    Public Property AllowPlay() As Boolean = False
    <Browsable(False)> _
    Public Property FastFindPositionMode() As Boolean = False
    Public StartByLivepanel As Boolean = False
    Public EndlessLoop As Boolean = False
    Public AudioDistanceInMeter As Integer = 0


    <Category("Standard")> _
    <DisplayName("Send timecode from child sequence")> _
    Public Property Send_Timecode_from_Childsequences() As Boolean = False

    <Browsable(False)> _
    Public Property TempFolder() As System.IO.DirectoryInfo = Nothing

    <Browsable(False)> _
    Public Property SyncFromExtern() As Boolean = False
    ''' <summary>
    ''' Nothing assigned to a Double gives 0.0.
    ''' </summary>
    <Browsable(False)> _
    Public Property ExternalTime() As Double = Nothing
    <Browsable(False)> _
    Public Property Time_BeatBar1() As Double
    <Browsable(False)> _
    Public Property Time_BeatBar2() As Double
    <Browsable(False)> _
    Public Property Num_BeatBars() As Integer = 1

    <Category("Standard")> _
    <DisplayName("Timecode offset")> _
    Public Property Timecode_Offset() As String
        Get
            ' The timecode text is rebuilt from the stored seconds on every read. Changing
            ' SMPTE_Duration changes what is shown, but not the seconds stored.
            Dim TC As New TimeCode(Me.SMPTE_Offset, Me.SMPTE_Duration)
            Return TC.ToTimeCodeString()
        End Get
        Set(ByVal value As String)
            ' If the text cannot be parsed, SMPTE_Offset keeps its old value and the user gets a
            ' message box. Nothing is thrown to the caller.
            Try
                Me.SMPTE_Offset = TimeCode.ToSeconds(value, Me.SMPTE_Duration)
            Catch ex As Exception
                MsgBox("Not valid Timecodeformat (HH:MM:SS:FF)", MsgBoxStyle.Information)
            End Try
        End Set
    End Property

    <DisplayName("Sequence length")> _
    <Category("Standard")> _
    Public Property Sequence_Lenght() As String
        Get
            Dim TC As New TimeCode(Me.SequenceLenght, Me.SMPTE_Duration)
            Return TC.ToTimeCodeString()
        End Get
        Set(ByVal value As String)
            ' A failed parse leaves SequenceLenght unchanged, as in Timecode_Offset.
            Try
                Me.SequenceLenght = TimeCode.ToSeconds(value, Me.SMPTE_Duration)
                ' Lengths under one second are raised to 1.0 here, so the grid cannot set a zero
                ' or negative length. Direct writes to SequenceLenght skip this check.
                If (Me.SequenceLenght < 1.0) Then Me.SequenceLenght = 1.0
            Catch ex As Exception
                MsgBox("Not valid Timecodeformat (HH:MM:SS:FF)", MsgBoxStyle.Information)
            End Try
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property State() As TSequencePlayingState
        Get
            Return Me._PlayState
        End Get
    End Property

    ''' <summary>
    ''' The current songposition.
    ''' </summary>
    ''' <value>Songposition in seconds.</value>
    Public MustOverride Property SongPosition() As Double

    Public MustOverride ReadOnly Property InternalSequencesSongposition() As Double
    Public MustOverride ReadOnly Property InternalSequencesTimecodeOffset() As Double

    ''' <summary>
    ''' The current audio peakvalue in percent. 0.0 (Nothing) to 1.0 (maximale).
    ''' </summary>
    ''' <remarks>Get or set current values</remarks>
    Public MustOverride Sub GetAudio_VUPegel(ByRef LeftPercent As Single, ByRef RightPercent As Single)

    Public MustOverride Sub Dispose()
    ''' <summary>
    ''' Call to play the sequence.
    ''' </summary>
    ''' <param name="MFCTime">The current time in Microfullcounter of the modul.</param>
    ''' <param name="SongPosition">Value in seconds, if the timing should chnged while playing.</param>
    ''' <param name="ChannelInfo">A TChannelList object, it describes the channelsettings.</param>
    ''' <param name="UsePreviouseTime">Determines how the target time of the fadecurve is calculated.
    ''' If true, the previous time becomes the new starting time.</param>
    ''' <remarks>Can create positiv and negtive fadings while playing the steffects.</remarks>
    Public MustOverride Sub PlaySequence(ByVal MFCTime As Double, ByVal SongPosition As Double, ByVal ChannelInfo As TChannelList, ByVal UsePreviouseTime As Boolean)

    Public MustOverride Sub PauseSequence()

    Public MustOverride Sub StopSequence(ByVal MFCTime As Double, ByVal ChannelInfo As TChannelList, ByVal FadeMath As TFadeMath, ByVal HoldTracking As Boolean)

    ''' <summary>
    ''' Call to check if the sequence can be played.
    ''' </summary>
    Public MustOverride Sub Clock(ByVal MFCTime As Double, ByVal FadeMath As TFadeMath, ByVal ChannelInfo As TChannelList)


    ''' <summary>
    ''' Return a deep copy of the sequence.
    ''' </summary>
    Public MustOverride Function Clone() As Object

    ''' <summary>
    ''' Only derived classes can construct this, and the property initializers above run at that
    ''' point.
    ''' </summary>
    Protected Sub New()
    End Sub

End Class
