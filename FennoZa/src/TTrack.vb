' Holds one timeline track: display and settings properties for a PropertyGrid, the list of TBlock
' events on it, and references to the scene, sequence, message cue, audio stream, DMX stream and
' group it works with. Each new track gets a fresh GUID and a GUID-based stream file title when it
' is constructed. GetMaxPreviouseTime looks up each item of the track's scene in a TChannelList
' and returns the largest PrevTime it finds. Clone gives the copy its own scene, message cue and
' block list, and points each copied block's TempTrack back at the copy.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
Imports Un4seen.Bass

Public Class TTrack

#Region "DB_Fields"
    ''' <summary>
    ''' Set once per construction, so every new TTrack gets a distinct value. Clone keeps it, so a
    ''' copy has the same GUID as its source until other code changes it.
    ''' </summary>
    Private _GUID As String = System.Guid.NewGuid.ToString
    Private _Tag As Object
    ''' <summary>
    ''' New tracks default to the TT_Scene type.
    ''' </summary>
    Private _TrackType As TTrackTypes = TTrackTypes.TT_Scene
    Private _Solo As Boolean = False
    Private _RecordEnabled As Boolean = False
    Private _Name As String = ""
    Private _TrackBackColor As Color = Color.FromArgb(60, 70, 80)
    Private _TrackForeColor As Color = Color.FromArgb(255, 255, 255)
    Private _ShortcutKey As String = ""
    Private _DefaultTracking As Boolean = False
    Private _DefaultACLEnabled As Boolean = False
    ''' <summary>
    ''' Defaults to 100, and the grid labels it as a percent. The setter does not limit the range.
    ''' </summary>
    Private _AudioVolumen As Single = 100
    Private _UsedUniqueChase As Boolean = False
    ''' <summary>
    ''' Defaults to 0, and the setter accepts any integer without a range check.
    ''' </summary>
    Private _StreamingDMXLine As Integer = 0
    ''' <summary>
    ''' A fresh GUID followed by ".bin" gives each new track its own file title. Like _GUID, Clone
    ''' copies it unchanged, so a copy starts with the same title.
    ''' </summary>
    Private _StreamFileTitel As String = System.Guid.NewGuid.ToString() & ".bin"
    Private _Mute As Boolean = False
    Private _Collapsed As Boolean = False
    Private _Selected As Boolean = False
    Private _Hide As Boolean = False

    ''' <summary>
    ''' Each track creates its own list. Clone replaces the copy's list with a new one, so the two
    ''' tracks never add to or remove from the same list.
    ''' </summary>
    Private _Blocks As New List(Of TBlock)

    ''' <summary>
    ''' Of these six references, Clone deep-copies only _objTrackScene and _objMessageCue. The
    ''' sequence, audio stream, DMX stream and group stay shared between a track and its copy.
    ''' </summary>
    Private _objTrackScene As TScene
    Private _objTrackSequence As TSequence
    Private _objMessageCue As TMsgCue

    Private _objAudio As BassAudioStream
    Private _objDMXStream As TDMXStream
    Private _objGroup As TGroup

    Private _TrackSequenceFile As String = ""
    Private _TrackAudioFile As String = ""

    ''' <summary>
    ''' Starts as Nothing. Clone does not copy it, so a copy shares the same Bitmap object as its
    ''' source.
    ''' </summary>
    Private _TempAudioBitmap As Bitmap = Nothing

    ''' <summary>
    ''' These are plain strings that Clone copies as they are, even though Clone gives the copied
    ''' scene object a new GUID.
    ''' </summary>
    Private _SceneGroupGUID As String = ""
    Private _SceneGUID As String = ""
#End Region

    <System.ComponentModel.Browsable(False)> _
    Public Property GUID() As String
        Get
            Return _GUID
        End Get
        Set(ByVal value As String)
            _GUID = value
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
    Public Property TrackType() As TTrackTypes
        Get
            Return _TrackType
        End Get
        Set(ByVal value As TTrackTypes)
            _TrackType = value
        End Set
    End Property


    <System.ComponentModel.Browsable(False)> _
    Public Property Solo() As Boolean
        Get
            Return _Solo
        End Get
        Set(ByVal value As Boolean)
            _Solo = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property RecordEnabled() As Boolean
        Get
            Return _RecordEnabled
        End Get
        Set(ByVal value As Boolean)
            _RecordEnabled = value
        End Set
    End Property

    <System.ComponentModel.DisplayName("Track Text")> _
    <System.ComponentModel.Category("Display")> _
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    <System.ComponentModel.DisplayName("Color Back")> _
    <System.ComponentModel.Category("Display")> _
    Public Property TrackBackColor() As Color
        Get
            Return _TrackBackColor
        End Get
        Set(ByVal value As Color)
            _TrackBackColor = value
        End Set
    End Property

    <System.ComponentModel.Category("Display")> _
     <System.ComponentModel.DisplayName("Color Text")> _
    Public Property TrackForeColor() As Color
        Get
            Return _TrackForeColor
        End Get
        Set(ByVal value As Color)
            _TrackForeColor = value
        End Set
    End Property

    <System.ComponentModel.DisplayName("Shortcut Key")> _
    <System.ComponentModel.Category("Display")> _
    Public Property ShortcutKey() As String
        Get
            Return _ShortcutKey
        End Get
        Set(ByVal value As String)
            _ShortcutKey = value
        End Set
    End Property

    <System.ComponentModel.Category("Settings")> _
    <System.ComponentModel.DisplayName("Default as Tracking")> _
    Public Property DefaultTracking() As Boolean
        Get
            Return _DefaultTracking
        End Get
        Set(ByVal value As Boolean)
            _DefaultTracking = value
        End Set
    End Property

    <System.ComponentModel.Category("Settings")> _
    <System.ComponentModel.DisplayName("Default ALC enabled")> _
    Public Property DefaultACLEnabled() As Boolean
        Get
            Return _DefaultACLEnabled
        End Get
        Set(ByVal value As Boolean)
            _DefaultACLEnabled = value
        End Set
    End Property

    <System.ComponentModel.Category("Settings")> _
    <System.ComponentModel.DisplayName("Audio Volume %")> _
    Public Property AudioVolumen() As Single
        Get
            Return _AudioVolumen
        End Get
        Set(ByVal value As Single)
            _AudioVolumen = value
        End Set
    End Property

    <System.ComponentModel.Category("Settings")> _
        <System.ComponentModel.DisplayName("Use a unique Chase")> _
    Public Property UsedUniqueChase() As Boolean
        Get
            Return _UsedUniqueChase
        End Get
        Set(ByVal value As Boolean)
            _UsedUniqueChase = value
        End Set
    End Property


    <System.ComponentModel.DisplayName("Stream from DMX Line")> _
    <System.ComponentModel.Category("Record")> _
    Public Property StreamingDMXLine() As Integer
        Get
            Return _StreamingDMXLine
        End Get
        Set(ByVal value As Integer)
            _StreamingDMXLine = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property StreamFileTitel() As String
        Get
            Return _StreamFileTitel
        End Get
        Set(ByVal value As String)
            _StreamFileTitel = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property Mute() As Boolean
        Get
            Return _Mute
        End Get
        Set(ByVal value As Boolean)
            _Mute = value
        End Set
    End Property


    <System.ComponentModel.Browsable(False)> _
    Public Property Collapsed() As Boolean
        Get
            Return _Collapsed
        End Get
        Set(ByVal value As Boolean)
            _Collapsed = value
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
    Public Property Hide() As Boolean
        Get
            Return _Hide
        End Get
        Set(ByVal value As Boolean)
            _Hide = value
        End Set
    End Property


    ''' <summary>
    ''' The setter swaps the whole list reference without touching the TempTrack of the blocks in
    ''' either the old or the new list.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
   Public Property Blocks() As List(Of TBlock)
        Get
            Return _Blocks
        End Get
        Set(ByVal value As List(Of TBlock))
            _Blocks = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property objTrackScene() As TScene
        Get
            Return _objTrackScene
        End Get
        Set(ByVal value As TScene)
            _objTrackScene = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property objTrackSequence() As TSequence
        Get
            Return _objTrackSequence
        End Get
        Set(ByVal value As TSequence)
            _objTrackSequence = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property objMessageCue() As TMsgCue
        Get
            Return _objMessageCue
        End Get
        Set(ByVal value As TMsgCue)
            _objMessageCue = value
        End Set
    End Property


    <System.ComponentModel.Browsable(False)> _
    Public Property objAudio() As BassAudioStream
        Get
            Return _objAudio
        End Get
        Set(ByVal value As BassAudioStream)
            _objAudio = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property objDMXStream() As TDMXStream
        Get
            Return _objDMXStream
        End Get
        Set(ByVal value As TDMXStream)
            _objDMXStream = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property objGroup() As TGroup
        Get
            Return _objGroup
        End Get
        Set(ByVal value As TGroup)
            _objGroup = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property TrackSequenceFile() As String
        Get
            Return _TrackSequenceFile
        End Get
        Set(ByVal value As String)
            _TrackSequenceFile = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property TrackAudioFile() As String
        Get
            Return _TrackAudioFile
        End Get
        Set(ByVal value As String)
            _TrackAudioFile = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property TempAudioBitmap() As Bitmap
        Get
            Return _TempAudioBitmap
        End Get
        Set(ByVal value As Bitmap)
            _TempAudioBitmap = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property SceneGroupGUID() As String
        Get
            Return _SceneGroupGUID
        End Get
        Set(ByVal value As String)
            _SceneGroupGUID = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property SceneGUID() As String
        Get
            Return _SceneGUID
        End Get
        Set(ByVal value As String)
            _SceneGUID = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the largest PrevTime among the functions that ChannelInfo.PFunction returns for the
    ''' UIDs of the track scene's items. Items whose UID yields Nothing are skipped.
    ''' </summary>
    Public Function GetMaxPreviouseTime(ByVal ChannelInfo As TChannelList) As Single
        ' Starts at 0, so the result is 0 when there is no track scene, the scene has no items, no
        ' UID resolves to a function, or no PrevTime is above 0.
        GetMaxPreviouseTime = 0
        If Not Me.objTrackScene Is Nothing Then
            ' ChannelInfo is used only inside this loop, so it may be Nothing when the track has
            ' no scene or the scene has no items. Otherwise, calling PFunction on Nothing throws.
            For Each Scene As TSceneItem In Me.objTrackScene.Items()
                Dim objFunction As TFunction = ChannelInfo.PFunction(Scene.UID)
                If Not objFunction Is Nothing Then
                    ' Keeps a running maximum. For PrevTime values 1.5, 4 and 2, the result goes
                    ' from 0 to 1.5 to 4, then stays at 4.
                    If objFunction.PrevTime > GetMaxPreviouseTime Then
                        GetMaxPreviouseTime = objFunction.PrevTime
                    End If
                End If
            Next
        End If
    End Function


    ''' <summary>
    ''' Starts from a shallow MemberwiseClone, then replaces the scene, the message cue and the
    ''' block list in the copy. The GUID, the stream file title, the file paths and every other
    ''' reference stay equal to the source's. The result is typed Object, as in TBlock.Clone.
    ''' </summary>
    Public Function Clone() As Object
        Dim objCopy As TTrack = Me.MemberwiseClone

        If Not Me.objTrackScene Is Nothing Then
            objCopy.objTrackScene = Me.objTrackScene.Clone
            ' The cloned scene gets a new GUID, so the copy's scene has its own identity. The
            ' copy's SceneGUID string is not updated to match.
            objCopy.objTrackScene.GUID = System.Guid.NewGuid.ToString
        End If

        If Not Me.objMessageCue Is Nothing Then
            objCopy.objMessageCue = Me.objMessageCue.Clone
            ' As with the scene, the copied message cue receives its own GUID.
            objCopy.objMessageCue.GUID = System.Guid.NewGuid.ToString
        End If

        ' MemberwiseClone left the copy holding the same list object as the source. A new list is
        ' needed first; adding the cloned blocks to the shared list would change the source and
        ' also break the For Each over that same list.
        objCopy.Blocks = New List(Of TBlock)
        For Each objBlock As TBlock In Blocks
            Dim NewB As TBlock = objBlock.Clone
            ' TBlock.Clone leaves TempTrack pointing at this source track, so it is redirected to
            ' the copy here.
            NewB.TempTrack = objCopy
            objCopy.Blocks.Add(NewB)
        Next

        Return objCopy
    End Function


    ''' <summary>
    ''' A public field, so a PropertyGrid does not list it. Nothing in this class sets it, and Clone
    ''' copies its current value into the copy.
    ''' </summary>
    Public TempCloneIndex As Integer

End Class
