Imports System.ComponentModel
Imports FennoZa.xmlio

''' <summary>
''' A sequence: blocks of effects on a time line plus one audio file. Saved in project.weps as
''' element TEffect_Sequence with its blocks below "blocks". While it plays, the engine's main
''' thread clocks it: the song position moves, the blocks' effects start at their times and the
''' audio is kept in step.
''' </summary>
Public Class TEffect_Sequence
    Inherits TBaseEffect

#Region "TBlock"
    ''' <summary>
    ''' One block on the time line. At StartTime it starts its effect with FadeTime and DelayTime;
    ''' with FadeOut set it fades the effect back to home instead. The block is drawn
    ''' FadeTime + DelayTime long.
    ''' </summary>
    Public Class TBlock

        <Browsable(False)>
        Public Property GUID As String = System.Guid.NewGuid.ToString

        <Category("Block"), Description("Text shown on the block.")>
        Public Property Caption As String = ""

        <Browsable(False)>
        Public Property Effect As TBaseEffect

        <Browsable(False)>
        Public Property EffectGUID As String = ""

        <Category("Time"), Description("Start time in seconds from the beginning of the sequence.")>
        Public Property StartTime As Double = 0

        <Category("Time"), Description("Fade time in seconds.")>
        Public Property FadeTime As Double = 1.0

        <Category("Time"), Description("Delay time in seconds, spread over the groups in their selection order.")>
        Public Property DelayTime As Double = 0

        <Category("Block"), Description("True: the block fades its effect out to home. False: the block fades its effect in.")>
        Public Property FadeOut As Boolean = False

        <Category("Block"), Description("A muted block is not played.")>
        Public Property Mute As Boolean = False

        <Browsable(False)>
        Public Property PositionY As Single = 0

        <Browsable(False)>
        Public Property Selected As Boolean = False

        <Category("Appearance")>
        Public Property ForeColor As Color = Color.White

        <Category("Appearance")>
        Public Property BackColor As Color = Color.SteelBlue

        ''' <summary>
        ''' Copy with the same effect reference and the same GUID.
        ''' </summary>
        Public Function Clone() As Object
            Return Me.MemberwiseClone
        End Function

        Public Sub ToXML(ByVal N As System.Xml.XmlNode)
            AddAttribute(N, "GUID", GUID)
            AddAttribute(N, "Caption", Caption)
            AddAttribute(N, "EffectGUID", EffectGUID)
            AddAttribute(N, "StartTime", StartTime)
            AddAttribute(N, "FadeTime", FadeTime)
            AddAttribute(N, "DelayTime", DelayTime)
            AddAttribute(N, "FadeOut", FadeOut)
            AddAttribute(N, "Mute", Mute)
            AddAttribute(N, "PositionY", PositionY)
            AddAttribute(N, "ForeColor", ForeColor.ToArgb)
            AddAttribute(N, "BackColor", BackColor.ToArgb)
        End Sub

        Public Sub FromXML(ByVal N As System.Xml.XmlNode)
            GetAttribute(N, "GUID", GUID)
            GetAttribute(N, "Caption", Caption)
            GetAttribute(N, "EffectGUID", EffectGUID)
            GetAttribute(N, "StartTime", StartTime)
            GetAttribute(N, "FadeTime", FadeTime)
            GetAttribute(N, "DelayTime", DelayTime)
            GetAttribute(N, "FadeOut", FadeOut)
            GetAttribute(N, "Mute", Mute)
            GetAttribute(N, "PositionY", PositionY)
            Dim c As Object = Nothing
            If GetAttribute(N, "ForeColor", c) Then ForeColor = Color.FromArgb(CInt(c))
            c = Nothing
            If GetAttribute(N, "BackColor", c) Then BackColor = Color.FromArgb(CInt(c))
        End Sub

        Public Overrides Function ToString() As String
            Return Caption
        End Function
    End Class
#End Region

    Public Enum EffectStates
        IsStop = 0
        IsRun = 1
        IsPause = 2
    End Enum

    Public Event SongpositionChanged(ByVal sender As Object, ByVal NewPos As Double)
    Public Event HomeAllAfterStopSequence(ByVal sender As Object)

    Public Property Blocks As New List(Of TBlock)

    ''' <summary>
    ''' Length of the sequence in seconds.
    ''' </summary>
    Public Property SequenceLenght As Double = 60

    ''' <summary>
    ''' Full path of the sequence's audio file, "" for none.
    ''' </summary>
    Public Property AudioFilename As String = ""
    ''' <summary>
    ''' Time in the sequence (seconds) at which the audio starts.
    ''' </summary>
    Public Property AudioStartTime As Double = 0
    ''' <summary>
    ''' Audio volume 0..100.
    ''' </summary>
    Public Property AudioVolumen As Integer = 100

    Private _Audio As FennoZa.BassAudioStream = Nothing
    Private _State As EffectStates = EffectStates.IsStop
    Private _SongPosition As Double = 0

    ' Clock of a playing sequence
    Private _PlayStartSysTime As Double
    Private _PlayStartPosition As Double
    Private _LastClockPosition As Double = 0
    Private ReadOnly _Lock As New Object

    Public ReadOnly Property State As EffectStates
        Get
            Return _State
        End Get
    End Property

    ''' <summary>
    ''' Position in seconds. Set while not playing, it moves the play position (and the audio).
    ''' </summary>
    Public Property SongPosition As Double
        Get
            Return _SongPosition
        End Get
        Set(ByVal value As Double)
            If value < 0 Then value = 0
            _SongPosition = value
            If _State <> EffectStates.IsRun Then
                SetAudioPosition(value)
            End If
            RaiseSongpositionChanged(value)
        End Set
    End Property

#Region "Audio"
    ''' <summary>
    ''' Loads the audio file (looked up by its name in the project folder first, then at its stored
    ''' path). With no file, or one that does not load, there is no audio object.
    ''' </summary>
    Public Sub InitAudio(ByVal ProjectPath As IO.DirectoryInfo)
        If _Audio IsNot Nothing Then
            Try
                _Audio.StopSong()
                _Audio.Dispose()
            Catch ex As Exception
            End Try
            _Audio = Nothing
        End If

        If AudioFilename Is Nothing OrElse AudioFilename = "" Then Exit Sub

        Dim fi As IO.FileInfo = Nothing
        If ProjectPath IsNot Nothing Then
            Dim inProject As New IO.FileInfo(IO.Path.Combine(ProjectPath.FullName, IO.Path.GetFileName(AudioFilename)))
            If inProject.Exists Then fi = inProject
        End If
        If fi Is Nothing Then
            Dim stored As New IO.FileInfo(AudioFilename)
            If stored.Exists Then fi = stored
        End If
        If fi Is Nothing Then Exit Sub

        Try
            Dim a As New FennoZa.BassAudioStream
            If a.LoadFromFile(fi, False) Then
                _Audio = a
            End If
        Catch ex As Exception
            _Audio = Nothing
        End Try
    End Sub

    Public Function GetAudioObject() As FennoZa.BassAudioStream
        Return _Audio
    End Function

    ''' <summary>
    ''' Length of the audio in seconds, 0 without audio.
    ''' </summary>
    Public ReadOnly Property AudioLenght As Double
        Get
            If _Audio Is Nothing Then Return 0
            Return _Audio.SongLenght
        End Get
    End Property

    ''' <summary>
    ''' Draws the audio's wave for the visible time range.
    ''' </summary>
    Public Sub AudioPaint(ByVal g As Graphics, ByVal TimeLeft As Double, ByVal TimeWidth As Double)
        If _Audio Is Nothing Then Exit Sub
        Try
            _Audio.DrawWaveImageOnTime(g, TimeLeft, TimeWidth, AudioStartTime, Color.FromArgb(150, 200, 255), Color.FromArgb(80, 140, 200))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SetAudioPosition(ByVal Pos As Double)
        If _Audio Is Nothing Then Exit Sub
        Try
            Dim ap As Double = Pos - AudioStartTime
            If ap < 0 Then ap = 0
            _Audio.SetSongPosition(ap)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Plays the audio while the position lies inside it, and stops it outside.
    ''' </summary>
    Private Sub FollowAudio(ByVal Pos As Double)
        If _Audio Is Nothing Then Exit Sub
        Try
            Dim inAudio As Boolean = (Pos >= AudioStartTime And Pos < AudioStartTime + _Audio.SongLenght)
            If inAudio Then
                If _Audio.SongState <> FennoZa.BassAudioStream.SongPlayState.Song_Play Then
                    _Audio.SetSongPosition(Pos - AudioStartTime)
                    _Audio.PlaySong(AudioVolumen)
                End If
            Else
                If _Audio.SongState = FennoZa.BassAudioStream.SongPlayState.Song_Play Then
                    _Audio.PauseSong()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Play"
    ''' <summary>
    ''' Starts (or resumes) playing from SongPosition. Blocks that start exactly at the position are
    ''' played.
    ''' </summary>
    Public Sub EffectStart(ByVal SysTime As Double, ByVal OutputBuffer As TOutputBuffer)
        SyncLock _Lock
            If _State = EffectStates.IsRun Then Exit Sub
            _PlayStartSysTime = SysTime
            _PlayStartPosition = _SongPosition
            _State = EffectStates.IsRun
            ' Blocks at the very start position are fired on the first tick.
            _LastClockPosition = _SongPosition - 0.000001
        End SyncLock

        FollowAudio(_SongPosition)
    End Sub

    ''' <summary>
    ''' Holds the position where it is; the effects already started keep their values.
    ''' </summary>
    Public Sub EffectPause(ByVal SysTime As Double, ByVal OutputBuffer As TOutputBuffer)
        SyncLock _Lock
            If _State <> EffectStates.IsRun Then Exit Sub
            _SongPosition = _PlayStartPosition + (SysTime - _PlayStartSysTime)
            _State = EffectStates.IsPause
        End SyncLock
        If _Audio IsNot Nothing Then
            Try
                _Audio.PauseSong()
            Catch ex As Exception
            End Try
        End If
        RaiseSongpositionChanged(_SongPosition)
    End Sub

    ''' <summary>
    ''' Stops playing and the audio; the position stays where it was.
    ''' </summary>
    Public Sub EffectStop(ByVal SysTime As Double, ByVal OutputBuffer As TOutputBuffer)
        SyncLock _Lock
            If _State = EffectStates.IsRun Then
                _SongPosition = _PlayStartPosition + (SysTime - _PlayStartSysTime)
                If _SongPosition > SequenceLenght Then _SongPosition = SequenceLenght
            End If
            _State = EffectStates.IsStop
        End SyncLock
        If _Audio IsNot Nothing Then
            Try
                _Audio.StopSong()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Called by the engine's main thread on every pass before the fade math: while the sequence
    ''' plays, the position follows the engine's clock, the blocks passed are played, and at the
    ''' end the sequence stops and asks for home.
    ''' </summary>
    Public Sub Clock(ByVal SysTime As Double)
        Dim pos As Double
        Dim fromPos As Double
        Dim ended As Boolean = False

        SyncLock _Lock
            If _State <> EffectStates.IsRun Then Exit Sub
            pos = _PlayStartPosition + (SysTime - _PlayStartSysTime)
            If pos >= SequenceLenght Then
                pos = SequenceLenght
                ended = True
            End If
            fromPos = _LastClockPosition
            _LastClockPosition = pos
            _SongPosition = pos
        End SyncLock

        ExecuteBlocks(fromPos, pos, SysTime)
        FollowAudio(pos)
        RaiseSongpositionChanged(pos)

        If ended Then
            SyncLock _Lock
                _State = EffectStates.IsStop
            End SyncLock
            If _Audio IsNot Nothing Then
                Try
                    _Audio.StopSong()
                Catch ex As Exception
                End Try
            End If
            RaiseHomeAll()
        End If
    End Sub

    ''' <summary>
    ''' Plays every unmuted block whose start time lies after FromPos and at or before ToPos, in
    ''' the order of their start times, through the engine at the engine time OnTime.
    ''' </summary>
    Public Sub ExecuteBlocks(ByVal FromPos As Double, ByVal ToPos As Double, ByVal OnTime As Double)
        If Common.ENGINE Is Nothing Then Exit Sub
        Dim due As New List(Of TBlock)
        For Each B As TBlock In Blocks.ToArray
            If B.Mute Then Continue For
            If B.Effect Is Nothing Then Continue For
            If B.StartTime > FromPos And B.StartTime <= ToPos Then due.Add(B)
        Next
        due.Sort(Function(x1, x2) x1.StartTime.CompareTo(x2.StartTime))

        For Each B As TBlock In due
            Dim fs As New TEffectFadeSettings(B.FadeTime, B.DelayTime)
            fs.FadeToHome = B.FadeOut
            ' A block starting between two ticks starts at its own time, not at the tick.
            Dim T As Double = OnTime - (ToPos - B.StartTime)
            Common.ENGINE.Effect_Execute(T, B.Effect, fs)
        Next
    End Sub

    Private Sub RaiseSongpositionChanged(ByVal pos As Double)
        Dim frm As Form = Common.MainForm
        If frm IsNot Nothing AndAlso frm.IsHandleCreated AndAlso frm.InvokeRequired Then
            Try
                frm.BeginInvoke(New Action(Of Double)(AddressOf RaiseSongpositionChangedNow), pos)
            Catch ex As Exception
            End Try
        Else
            RaiseSongpositionChangedNow(pos)
        End If
    End Sub

    Private Sub RaiseSongpositionChangedNow(ByVal pos As Double)
        RaiseEvent SongpositionChanged(Me, pos)
    End Sub

    Private Sub RaiseHomeAll()
        Dim frm As Form = Common.MainForm
        If frm IsNot Nothing AndAlso frm.IsHandleCreated AndAlso frm.InvokeRequired Then
            Try
                frm.BeginInvoke(New Action(AddressOf RaiseHomeAllNow))
            Catch ex As Exception
            End Try
        Else
            RaiseHomeAllNow()
        End If
    End Sub

    Private Sub RaiseHomeAllNow()
        RaiseEvent HomeAllAfterStopSequence(Me)
    End Sub
#End Region

#Region "Interface"
    ''' <summary>
    ''' Copy with copies of the blocks (same effects) and no audio or play state of its own.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim T As TEffect_Sequence = DirectCast(MemberwiseClone(), TEffect_Sequence)
        T.Blocks = New List(Of TBlock)
        For Each B As TBlock In Blocks
            T.Blocks.Add(DirectCast(B.Clone, TBlock))
        Next
        T._Audio = Nothing
        T._State = EffectStates.IsStop
        Return T
    End Function

    Public Overrides Sub FromXML(ByVal N As System.Xml.XmlNode)
        GetAttribute(N, "Name", Name)
        GetAttribute(N, "GUID", GUID)
        GetAttribute(N, "EffectGroupGUID", ParentGUID)
        GetAttribute(N, "SequenceLenght", SequenceLenght)
        GetAttribute(N, "AudioFilename", AudioFilename)
        GetAttribute(N, "AudioStartTime", AudioStartTime)
        GetAttribute(N, "AudioVolumen", AudioVolumen)

        Dim NB As System.Xml.XmlNode = GetNode(N, "blocks")
        If NB IsNot Nothing Then
            For Each N0 As System.Xml.XmlNode In NB
                If N0.NodeType <> Xml.XmlNodeType.Element Then Continue For
                Dim B As New TBlock
                B.FromXML(N0)
                Blocks.Add(B)
            Next
        End If
    End Sub

    Public Overrides Sub ToXML(ByVal N As System.Xml.XmlNode)
        AddAttribute(N, "Name", Name)
        AddAttribute(N, "GUID", GUID)
        AddAttribute(N, "EffectGroupGUID", ParentGUID)
        AddAttribute(N, "SequenceLenght", SequenceLenght)
        AddAttribute(N, "AudioFilename", AudioFilename)
        AddAttribute(N, "AudioStartTime", AudioStartTime)
        AddAttribute(N, "AudioVolumen", AudioVolumen)

        Dim NB As System.Xml.XmlNode = AddNode(N, "blocks")
        For Each B As TBlock In Blocks
            ' The effect's GUID is what links the block again after loading.
            If B.Effect IsNot Nothing Then B.EffectGUID = B.Effect.GUID
            Dim N0 As System.Xml.XmlNode = AddNode(NB, "entry")
            B.ToXML(N0)
        Next
    End Sub
#End Region

End Class
