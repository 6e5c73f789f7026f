' Plays a timeline of tracks whose blocks start and stop scenes, cue lists, colour presets, child
' sequences, audio and message cues against a running clock. PlaySequence fixes the time base and
' start position, then InitBeforeStart classifies every unmuted block against that position and
' fills one list ordered by start time and one ordered by stop time. Each Clock tick derives the
' sequence time, clocks the running child sequences, then takes due entries from the heads of both
' lists through StopBlock and StartBlock and advances running cue lists. PauseSequence and
' StopSequence suspend or reset this, and Clock does nothing unless the state is play.
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing

Partial Public Class TSequence
    Inherits TBaseSequence

    'Private Members
    Private _InternalSequencesSongposition As Double
    ''' <summary>
    ''' Together with _InternalSequencesSongposition, this is reset to 0 on each Clock tick and then
    ''' taken from the last child sequence whose position lies within its own length.
    ''' </summary>
    Private _InternalSequencesOffset As Double
    ''' <summary>
    ''' Clock value at which play began; GetSequenceTime subtracts it from each tick's MFCTime, and
    ''' it stays 0 under external sync.
    ''' </summary>
    Private _MFCStartTime As Double = 0
    ''' <summary>
    ''' Start position handed to PlaySequence (or taken from external time), added to the elapsed
    ''' clock to give the sequence time.
    ''' </summary>
    Private _SongPosition As Double = 0
    ''' <summary>
    ''' Blocks waiting to start, ascending by RealStartTime; Clock only inspects index 0, so this
    ''' order must hold for every block to fire on time.
    ''' </summary>
    Private lstStart As List(Of TBlock)
    ''' <summary>
    ''' Blocks waiting to stop, ascending by RealStopTime; tracking blocks are never added, so the
    ''' timeline never fades them out.
    ''' </summary>
    Private lstStop As List(Of TBlock)
    ''' <summary>
    ''' Child sequences started by StartBlock and removed by StopBlock; Clock forwards every tick to
    ''' each of them.
    ''' </summary>
    Private lstInternRunningSequenes As New List(Of TSequence)
    ''' <summary>
    ''' Pre-time flag from the last PlaySequence, reused when a loop restarts and when child
    ''' sequences are started.
    ''' </summary>
    Private _UsedPrevTime As Boolean = False
    ''' <summary>
    ''' Time computed by the most recent Clock tick; StartBlock uses it to work out how far into a
    ''' block playback enters.
    ''' </summary>
    Private _RealSongPosition As Double = 0
    ''' <summary>
    ''' Cue-list blocks started by StartBlock; ClockCueListen walks them on every pass until
    ''' StopBlock removes them.
    ''' </summary>
    Private lstRunningCuelists As New List(Of TBlock)

    'Debugging
    Private cntStart As Integer
    ''' <summary>
    ''' cntStart numbers the StartBlock log lines and cntStop counts StopBlock calls;
    ''' InitBeforeStart resets both.
    ''' </summary>
    Private cntStop As Integer

    ''' <summary>
    ''' Releases per-track resources: audio objects and child sequences are disposed, DMX streams
    ''' end playback, scene references are dropped, then Tracks itself becomes Nothing, so methods
    ''' that iterate Tracks cannot be used afterwards.
    ''' </summary>
    Public Overrides Sub Dispose()
        SceneList = Nothing
        ThemeMarker = Nothing
        DetailMarker = Nothing

        ' With Tracks already Nothing, a repeated Dispose only clears the scene and marker
        ' references.
        If Not Me.Tracks Is Nothing Then
            Dim track As TTrack
            For Each track In Tracks
                If Not track.objAudio Is Nothing Then
                    track.objAudio.Dispose()
                    track.objAudio = Nothing
                End If
                If Not track.objTrackScene Is Nothing Then
                    track.objTrackScene = Nothing
                End If
                If Not track.objTrackSequence Is Nothing Then
                    track.objTrackSequence.Dispose()
                    track.objTrackSequence = Nothing
                End If
                If Not track.objDMXStream Is Nothing Then
                    track.objDMXStream.EndPlay()
                    track.objDMXStream = Nothing
                End If
            Next
            Tracks = Nothing
        End If
    End Sub

    ''' <summary>
    ''' MemberwiseClone copies every field shallowly; Tracks, DetailMarker and the running cue-list
    ''' list are then replaced so the copy shares none of them, while the schedule lists stay shared
    ''' until the copy's own InitBeforeStart replaces them.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim sq As TSequence = MemberwiseClone()
        sq.lstRunningCuelists = New List(Of TBlock)
        sq.Tracks = New List(Of TTrack)
        ' Each track is copied through TTrack.Clone, so the copy's blocks belong to the cloned
        ' tracks.
        For Each Tr As TTrack In Tracks
            sq.Tracks.Add(Tr.Clone)
        Next

        sq.DetailMarker = New List(Of TSequenceMarker)
        For Each m As TSequenceMarker In DetailMarker
            sq.DetailMarker.Add(m.Clone)
        Next

        Return sq
    End Function

    ''' <summary>
    ''' For each unmuted DMX-stream track, looks for the file
    ''' &lt;TempFolder&gt;\&lt;Name&gt;\&lt;GUID&gt;.bin; for Name Show and GUID abc that is
    ''' &lt;TempFolder&gt;\Show\abc.bin. With TempFolder Nothing nothing opens.
    ''' </summary>
    Private Sub CheckOpenStreams()
        For Each TR As TTrack In Tracks
            If TR.TrackType = TTrackTypes.TT_DMXStream And Not TR.Mute Then
                If Not IsNothing(TempFolder) Then
                    Dim path As String = System.IO.Path.Combine(TempFolder.FullName, Name)
                    Dim finfo As New System.IO.FileInfo(System.IO.Path.Combine(path, TR.GUID) & ".bin")

                    If finfo.Exists = True Then
                        ' Playback starts at offset 0 whatever song position the sequence started
                        ' from.
                        TR.objDMXStream.BeginPlay(finfo, 0)
                    End If
                End If
            End If
        Next
    End Sub
    
    ''' <summary>
    ''' Ends playback on the same set of unmuted DMX-stream tracks that CheckOpenStreams opens.
    ''' </summary>
    Private Sub CheckCloseStreams()
        For Each TR As TTrack In Tracks
            If TR.TrackType = TTrackTypes.TT_DMXStream And Not TR.Mute Then
                If TR.objDMXStream IsNot Nothing Then TR.objDMXStream.EndPlay()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns at once when already playing, so a paused or stopped sequence is restarted from
    ''' scratch at the given position.
    ''' </summary>
    Public Overrides Sub PlaySequence(ByVal MFCTime As Double, ByVal SongPosition As Double, ByVal ChannelInfo As TChannelList, ByVal UsePreviouseTime As Boolean)
        If _PlayState = TSequencePlayingState.PS_Play Then Return

        _UsedPrevTime = UsePreviouseTime
        Dim MFCRealTime As Double = MFCTime

        WriteLog("*******************************************************************************")
        WriteLog("Start Sequence")

        ' Internal sync measures elapsed MFC time from here on and adds SongPosition; external
        ' sync ignores the SongPosition argument and uses ExternalTime minus SMPTE_Offset, e.g.
        ' 3600 - 3590 gives 10, with a zero MFC base.
        If SyncFromExtern = False Then
            _MFCStartTime = MFCRealTime
            _SongPosition = SongPosition
        Else
            _SongPosition = ExternalTime - SMPTE_Offset
            ' This one ExternalTime value forces position 0, matching the same check in
            ' GetSequenceTime.
            If ExternalTime = 171798688.0 Then
                _SongPosition = 0
            End If

            _MFCStartTime = 0
            MFCRealTime = 0
        End If

        ' Clock reads lstStart and lstStop, which only this call builds, so it has to run before
        ' the state becomes play.
        InitBeforeStart(MFCRealTime, ChannelInfo, UsePreviouseTime)

        _PlayState = TSequencePlayingState.PS_Play

        Raise_Sequence_Played()

        ' DMX streams are opened only when not recording; StopSequence closes them under the same
        ' condition.
        If Me.RecordModeEnabled = False Then CheckOpenStreams()
    End Sub

    ''' <summary>
    ''' Pauses audio and child sequences but leaves the schedule lists and lighting as they are;
    ''' Clock ignores ticks while paused, and PlaySequence later rebuilds the schedule from the
    ''' position it is given.
    ''' </summary>
    Public Overrides Sub PauseSequence()
        If _PlayState = TSequencePlayingState.PS_Pause Then Return

        WriteLog("Pause Sequence")

        ' Pauses the audio of every track, muted ones included.
        PauseAudioBlocks()

        For Each track As TTrack In Tracks
            If track.TrackType = TTrackTypes.TT_Sequence Then
                If Not track.objTrackSequence Is Nothing Then
                    track.objTrackSequence.PauseSequence()
                End If
            End If
        Next

        _PlayState = TSequencePlayingState.PS_Pause

        Raise_Sequence_Paused()
    End Sub

    ''' <summary>
    ''' With HoldTracking False it clears all lighting chasers this sequence feeds, stops child
    ''' sequences and audio, and resets every block to BS_None; with True only the state changes and
    ''' streams close, so lit output stays in the fader.
    ''' </summary>
    Public Overrides Sub StopSequence(ByVal MFCTime As Double, ByVal ChannelInfo As TChannelList, ByVal FadeMath As TFadeMath, ByVal HoldTracking As Boolean)
        If _PlayState = TSequencePlayingState.PS_Stop Then Return

        WriteLog("Stop Sequence")
        WriteLog("*******************************************************************************")

        If Not HoldTracking Then
            ' "SEQUENCER" is the shared chaser name StartBlock uses for blocks that do not get
            ' their scene GUID as chaser, so this removes all of them at once.
            FadeMath.DeleteChaser("SEQUENCER")

            For Each track As TTrack In Tracks
                If Not track.objTrackScene Is Nothing Then
                    'Stop Playing Tracking-Szene
                    FadeMath.DeleteChaser(track.objTrackScene.GUID)
                End If
            Next

            For Each track As TTrack In Tracks
                If Not track.objTrackSequence Is Nothing Then
                    ' HoldTracking is passed on, but inside this branch it is always False.
                    track.objTrackSequence.StopSequence(MFCTime, ChannelInfo, FadeMath, HoldTracking)
                End If

                ' StopBlock stops the track's single audio object for any block, so passing
                ' Blocks(0) is enough to silence the whole audio track.
                If track.Blocks.Count > 0 AndAlso track.TrackType = TTrackTypes.TT_Audio Then
                    'Salve Musik anhalten
                    StopBlock(0, track.Blocks(0), FadeMath, ChannelInfo)
                End If

                For Each blk As TBlock In track.Blocks
                    If Not blk.MultiScene Is Nothing Then
                        FadeMath.DeleteChaser(blk.MultiScene.GUID)
                    End If
                    ' BS_None is temporary; InitBeforeStart reassigns every unmuted block's state
                    ' on the next play.
                    blk.BlockState = TBlockState.BS_None
                Next
            Next
        End If

        _PlayState = TSequencePlayingState.PS_Stop
        Raise_Sequence_Stopped()

        ' Mirrors the stream opening in PlaySequence.
        If Me.RecordModeEnabled = False Then CheckCloseStreams()
    End Sub


    'PUBLIC PROPERTIES
    <Browsable(False)> _
    Public Overrides Property SongPosition() As Double
        Get
            ' Returns the time of the last Clock tick, not the start position given to
            ' PlaySequence; a value written here is overwritten on the next tick.
            Return _RealSongPosition
        End Get
        Set(ByVal value As Double)
            _RealSongPosition = value
        End Set
    End Property


    'PRIVATE
    Private Function GetScene(GUID As String) As TScene
        ' Linear search of SceneList; returns the first scene with the GUID, or Nothing when none
        ' matches.
        For Each S As TScene In Me.SceneList
            If S.GUID = GUID Then Return S
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Rebuilds the whole schedule for _SongPosition: every unmuted block of every unmuted track
    ''' gets its real start and stop times, its owning track and its scene, then is sorted into the
    ''' start and stop lists by where the position falls.
    ''' </summary>
    Private Sub InitBeforeStart(ByVal MFCTime As Double, ByVal ChannelInfo As TChannelList, ByVal UsedPrevioutime As Boolean)
        Dim SongPosition As Double = _SongPosition
        Dim RealLightTiming As Double

        ' The TimeCode is built only for the log text.
        Dim tc_Songposition As New TimeCode(SongPosition, 25)
        WriteLog("*******************************************************************************")
        WriteLog("  INIT BEFORE START SHOW   at Songposition : " & tc_Songposition.ToTimeCodeString)
        WriteLog("*******************************************************************************")

        lstStart = Nothing
        lstStop = Nothing
        ' A fresh list means children from an earlier run are no longer clocked; they are not
        ' stopped here.
        lstInternRunningSequenes = Nothing

        lstInternRunningSequenes = New List(Of TSequence)
        Dim lstEventToStart As New List(Of TBlock)
        Dim lstEventToStop As New List(Of TBlock)

        ' Cue lists from an earlier run stop advancing because ClockCueListen only walks this
        ' list.
        lstRunningCuelists.Clear()

        ' Added only to non-audio blocks, e.g. 34.3 / 343 = 0.1, so a light block and an audio
        ' block with equal StartTime fire 0.1 apart.
        RealLightTiming = AudioDistanceInMeter / 343

        Dim MaxPretime As Single

        For Each tr As TTrack In Tracks
            If tr.Mute = False Then
                'Get Max Pretime
                MaxPretime = tr.GetMaxPreviouseTime(ChannelInfo)
                If UsedPrevioutime = False Then MaxPretime = 0

                If tr.TrackType = TTrackTypes.TT_Sequence Then
                    If Not tr.objTrackSequence Is Nothing Then
                        ' The child gets the parent's temp folder so CheckOpenStreams in the child
                        ' resolves its DMX files under the same folder.
                        tr.objTrackSequence.TempFolder = Me.TempFolder
                    End If

                End If

                For Each block As TBlock In tr.Blocks
                    If block.Mute = False Then
                        ' StartBlock and StopBlock dispatch on TempTrack.TrackType, so this
                        ' back-reference must be set before the block is scheduled.
                        block.TempTrack = tr

                        If tr.TrackType <> TTrackTypes.TT_Audio Then
                            ' Example: StartTime 10, pre-time 2, offset 0.1 gives RealStartTime
                            ' 8.1; Lenght 5, DelayOutTime 0.5, FadeOutTime 1 gives RealStopTime
                            ' 13.6, so delay and fade end at the block's end plus the offset.
                            block.RealStartTime = block.StartTime - MaxPretime + RealLightTiming
                            block.RealStopTime = block.StartTime + block.Lenght - block.DelayOutTime - block.FadeOutTime + RealLightTiming
                        Else
                            ' Audio blocks use the same arithmetic without the distance offset.
                            block.RealStartTime = block.StartTime - MaxPretime
                            block.RealStopTime = block.StartTime + block.Lenght - block.DelayOutTime - block.FadeOutTime
                        End If

                        ' Scene and colour blocks default to the track's scene; a non-empty
                        ' MultiSceneGUID overrides it with the SceneList match, and no match
                        ' leaves Nothing, which StartBlock and StopBlock skip.
                        If tr.TrackType = TTrackTypes.TT_Scene Then
                            block.MultiScene = tr.objTrackScene
                        End If

                        If tr.TrackType = TTrackTypes.TT_Scene And Not block.MultiSceneGUID = "" Then
                            block.MultiScene = GetScene(block.MultiSceneGUID)
                        End If

                        If tr.TrackType = TTrackTypes.TT_ColorTrack Then
                            block.MultiScene = tr.objTrackScene
                        End If

                        If tr.TrackType = TTrackTypes.TT_ColorTrack And Not block.MultiSceneGUID = "" Then
                            block.MultiScene = GetScene(block.MultiSceneGUID)
                        End If

                        Dim addBlock As Boolean = True

                        ' In this mode only tracking blocks are scheduled; other blocks enter
                        ' neither list and keep their state unless the position is already past
                        ' their stop.
                        If Me.FastFindPositionMode = True And block.Tracking = False Then addBlock = False

                        ' Using the times from the example above: position 5 waits and enters both
                        ' lists, 10 is running, 20 is BS_Outfade with no list; tracking blocks
                        ' never enter the stop list.
                        If SongPosition <= block.RealStartTime And addBlock = True Then
                            lstEventToStart.Add(block)
                            If block.Tracking = False Then lstEventToStop.Add(block)
                            block.BlockState = TBlockState.BS_WaitOnStart
                        ElseIf SongPosition > block.RealStartTime And SongPosition <= block.RealStopTime And addBlock = True Then
                            If block.Tracking = False Then lstEventToStop.Add(block)

                            block.BlockState = TBlockState.BS_Running
                            ' A block already in progress is re-entered only for audio and child
                            ' sequences, which can seek into the block; scene blocks in progress
                            ' are not executed again.
                            If Not block.TempTrack.objAudio Is Nothing Then lstEventToStart.Add(block)
                            If Not block.TempTrack.objTrackSequence Is Nothing Then lstEventToStart.Add(block) 'Easy way to start sub sequences
                        ElseIf SongPosition > block.RealStopTime Then
                            block.BlockState = TBlockState.BS_Outfade
                        ElseIf SongPosition > block.StartTime + block.Lenght Then
                            block.BlockState = TBlockState.BS_Ready
                        End If
                    End If
                Next

            End If

        Next

        ' LINQ ordering is stable, so blocks with equal times keep their track-then-block order.
        Dim SortedEventsToStart = From TBlock In lstEventToStart Select TBlock Order By TBlock.RealStartTime
        Dim SortedEventsToStop = From TBlock In lstEventToStop Select TBlock Order By TBlock.RealStopTime

        lstStart = New List(Of TBlock)
        lstStop = New List(Of TBlock)

        lstStart.AddRange(SortedEventsToStart)
        lstStop.AddRange(SortedEventsToStop)

        WriteLog("Init Ready. Events to start=" & lstStart.Count & "   Events to stop (start - tracking scenes)=" & lstStop.Count)
        WriteLog("*******************************************************************************")

        ' Counters restart so StartBlock's log numbering begins at 1 for each run.
        cntStart = 0
        cntStop = 0
    End Sub

    ''' <summary>
    ''' Internal sync: starting at MFC 100 with position 20, a tick at 105 gives 25; external sync
    ''' ignores MFCTime and uses ExternalTime minus SMPTE_Offset.
    ''' </summary>
    Private Function GetSequenceTime(ByVal MFCTime As Double) As Double
        'Realtime sind auch inclusive offset wieder da
        Dim SequenzeTime As Double = MFCTime - _MFCStartTime + _SongPosition

        If SyncFromExtern Then
            SequenzeTime = ExternalTime - SMPTE_Offset
        End If

        ' This check runs in both sync modes, so the value forces 0 even for internally timed
        ' sequences.
        If ExternalTime = 171798688.0 Then
            'If the midiclock get lost... Set time to null.
            SequenzeTime = 0
        End If

        Return SequenzeTime
    End Function

    ''' <summary>
    ''' Position of the last child in lstInternRunningSequenes that was inside its own length on the
    ''' last tick, or 0 when none was.
    ''' </summary>
    <Browsable(False)> _
    Public Overrides ReadOnly Property InternalSequencesSongposition() As Double
        Get
            Return _InternalSequencesSongposition
        End Get
    End Property

    ''' <summary>
    ''' SMPTE_Offset of that same child, 0 when no child qualified.
    ''' </summary>
    <Browsable(False)> _
    Public Overrides ReadOnly Property InternalSequencesTimecodeOffset() As Double
        Get
            Return _InternalSequencesOffset
        End Get
    End Property
    

    ''' <summary>
    ''' Ignores ticks unless playing; otherwise advances children, fires due block events and cue
    ''' lists for the time derived from MFCTime.
    ''' </summary>
    Public Overrides Sub Clock(ByVal MFCTime As Double, ByVal FadeMath As FennoZa.TFadeMath, ByVal ChannelInfo As FennoZa.TChannelList)
        If _PlayState <> TSequencePlayingState.PS_Play Then Return

        Dim SequenzeTime As Double = GetSequenceTime(MFCTime)
        Dim RealLightTiming As Double = AudioDistanceInMeter / 343

        ' A negative time, such as external timecode still below SMPTE_Offset, skips the whole
        ' tick, child sequences included.
        If SequenzeTime < 0 Then
            Return
        ElseIf SequenzeTime > SequenceLenght + RealLightTiming Then

            If StartByLivepanel = True And EndlessLoop = True Then
                StopSequence(MFCTime, ChannelInfo, FadeMath, False)
                ' StopSequence has just set the stop state, so PlaySequence does not take its
                ' early return and rebuilds the schedule from position 0.
                PlaySequence(MFCTime, 0, ChannelInfo, _UsedPrevTime)
                Return
            ElseIf IsChildSequence = False Then
                StopSequence(MFCTime, ChannelInfo, FadeMath, False)
                Return
            End If
        End If

        ' Stored before any block starts so StartBlock's entry offsets use this tick's time.
        _RealSongPosition = SequenzeTime

        _InternalSequencesSongposition = 0
        _InternalSequencesOffset = 0

        ' Each child derives its own time from its own start base, so feeding the same MFCTime
        ' keeps it in step; the last child inside its length supplies the reported position.
        For Each seq As TSequence In lstInternRunningSequenes
            seq.Clock(MFCTime, FadeMath, ChannelInfo)

            If seq.SongPosition >= 0 And seq.SongPosition <= seq.SequenceLenght Then
                _InternalSequencesSongposition = seq.SongPosition
                _InternalSequencesOffset = seq.SMPTE_Offset
            End If
        Next

        ' Each pass handles at most the head of each list and repeats until a pass fires nothing,
        ' so all events due by this time fire in this tick in time order, with a due stop handled
        ' before a due start in the same pass.
        Dim executeNextBlock As Boolean

        Do
            executeNextBlock = True

            If lstStop.Count > 0 Then
                If SequenzeTime >= lstStop(0).RealStopTime Then
                    StopBlock(MFCTime, lstStop(0), FadeMath, ChannelInfo)
                    lstStop.RemoveAt(0)
                    executeNextBlock = False
                End If
            End If

            If lstStart.Count > 0 Then
                If SequenzeTime >= lstStart(0).RealStartTime Then
                    StartBlock(MFCTime, lstStart(0), FadeMath, ChannelInfo)
                    lstStart.RemoveAt(0)
                    executeNextBlock = False
                End If
            End If

            ' Runs on every pass, so cue lists advance at least once per tick and again after each
            ' pass that fired a block.
            ClockCueListen(MFCTime, FadeMath, ChannelInfo)
            If executeNextBlock = True Then Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Marks the block running and acts by track type; message cues fire once here and StopBlock
    ''' has nothing to undo for them.
    ''' </summary>
    Private Sub StartBlock(ByVal MFCTime As Double, ByVal BLK As TBlock, ByVal FadeMath As TFadeMath, ByVal ChannelInfo As TChannelList)
        BLK.BlockState = TBlockState.BS_Running

        ' Default chaser shared by every block that does not get its own.
        Dim uniqueChase As String = "SEQUENCER"

        cntStart += 1
        Dim tc As New TimeCode(_RealSongPosition, 25)

        WriteLog(cntStart & "  Start : " & tc.ToTimeCodeString & "  " & BLK.Name)

        ' For a non-tracking block on a track with UsedUniqueChase the scene GUID becomes the
        ' chaser name, giving that block its own chaser; everything else merges into "SEQUENCER".
        If BLK.TempTrack.TrackType = TTrackTypes.TT_Scene Or BLK.TempTrack.TrackType = TTrackTypes.TT_MultiScene Then
            Dim tempScene As TScene = BLK.MultiScene
            If tempScene Is Nothing = False Then
                Dim tempUniqueChase As String = uniqueChase
                If BLK.Tracking = False Then
                    If BLK.TempTrack.UsedUniqueChase Then
                        If BLK.MultiScene Is Nothing = True Then
                            tempUniqueChase = tempScene.GUID
                        Else
                            tempUniqueChase = BLK.MultiScene.GUID
                        End If
                    End If
                End If

                ' prerun is how much earlier than StartTime the block was scheduled: StartTime 10
                ' and RealStartTime 8.1 give 1.9.
                Dim prerun As Double = BLK.StartTime - BLK.RealStartTime
                FadeMath.Scene_Execute(tempUniqueChase, ChannelInfo, MFCTime, tempScene, _
                                            New TBlockTiming(BLK.FadeInTime, BLK.DelayInTime, BLK.UseALC, BLK.ALC_InFade, _
                                                             BLK.ALC_InDelay, BLK.ALC_OutFade, BLK.ALC_OutDelay, BLK.EffectSpeedOffset), _
                                            BLK.FadeOption, False, prerun)
            End If

        ElseIf BLK.TempTrack.TrackType = TTrackTypes.TT_Camera Then
            ' Camera blocks always use the shared chaser and the same prerun arithmetic.
            Dim tempScene As TScene = BLK.MultiScene
            If Not tempScene Is Nothing Then
                Dim prerun As Double = BLK.StartTime - BLK.RealStartTime
                FadeMath.Scene_Execute(uniqueChase, ChannelInfo, MFCTime, tempScene, _
                                       New TBlockTiming(BLK.FadeInTime, BLK.DelayInTime, BLK.UseALC, BLK.ALC_InFade, BLK.ALC_InDelay, BLK.ALC_OutFade, BLK.ALC_OutDelay, BLK.EffectSpeedOffset), _
                                       BLK.FadeOption, False, prerun)
            End If

        ElseIf BLK.TempTrack.TrackType = TTrackTypes.TT_CueList Then
            If Not BLK.CueList Is Nothing Then
                ' Item times in ClockCueListen are measured from this raw MFCTime, not from the
                ' sequence time, so cue lists keep the clock's time base even under external sync.
                BLK.CueList.TempStartTime = MFCTime
                BLK.CueList.TempLoops = BLK.CueList.Loops
                ' Loops 0 becomes TempLoops -1, which ClockCueListen treats as repeat without end.
                If BLK.CueList.Loops = 0 Then BLK.CueList.TempLoops = -1

                ' Clearing both flags lets every item start and end again on this run.
                For Each lst As tpCueListItem In BLK.CueList.Items
                    lst.Ausgeführt = False
                    lst.Beendet = False
                Next

                lstRunningCuelists.Add(BLK)
            End If

        ElseIf BLK.TempTrack.TrackType = TTrackTypes.TT_ColorTrack Then
            Dim tempScene As TScene = BLK.MultiScene
            ' Base colour from CalculatePrevColor; a non-null LightColorX replaces it with its own
            ' red, green, blue and adds white, amber and intensity.
            Dim colorIsInLight As Color = TLightColorDefined.CalculatePrevColor(BLK.LightColorX)

            If Not tempScene Is Nothing Then
                'Configura Colorconfiguration -> WIRTE Color in PRESET
                For Each itm As TSceneItem In tempScene.Items
                    If ChannelInfo.PFunction(itm.UID) Is Nothing = False Then
                        Dim transformed As Boolean = False
                        Dim R, G, B, w, a, d As Integer

                        'Color is defined in Preset
                        R = colorIsInLight.R
                        G = colorIsInLight.G
                        B = colorIsInLight.B
                        w = 0
                        a = 0
                        d = 0

                        If Not BLK.LightColorX Is Nothing Then
                            'Or Macbeth Style
                            R = BLK.LightColorX.red
                            G = BLK.LightColorX.green
                            B = BLK.LightColorX.blue
                            w = BLK.LightColorX.white
                            a = BLK.LightColorX.amber
                            d = BLK.LightColorX.intensity
                        End If

                        If ChannelInfo.PFunction(itm.UID).FunctionType = TFunctionTypes.Red Then
                            ' Scaling by 257 maps 0..255 onto 0..65535: 255 gives 65535, 128 gives
                            ' 32896.
                            itm.Center = Int(257.0 * R)
                            transformed = True
                        End If

                        If ChannelInfo.PFunction(itm.UID).FunctionType = TFunctionTypes.Green Then
                            itm.Center = Int(257.0 * G)
                            transformed = True
                        End If
                        If ChannelInfo.PFunction(itm.UID).FunctionType = TFunctionTypes.Blue Then
                            itm.Center = Int(257.0 * B)
                            transformed = True
                        End If

                        If ChannelInfo.PFunction(itm.UID).FunctionType = TFunctionTypes.Cyan Then
                            ' Subtractive channels are inverted: red 255 gives cyan 0, red 0 gives
                            ' cyan 65535.
                            itm.Center = 65535 - Int(257.0 * R)
                            transformed = True
                        End If
                        
                        If ChannelInfo.PFunction(itm.UID).FunctionType = TFunctionTypes.Magenta Then
                            itm.Center = 65535 - Int(257.0 * G)
                            transformed = True
                        End If
                        
                        If ChannelInfo.PFunction(itm.UID).FunctionType = TFunctionTypes.Yellow Then
                            itm.Center = 65535 - Int(257.0 * B)
                            transformed = True
                        End If
                        

                        ' Amber, white and dimmer are written only when LightColorX is set;
                        ' otherwise those items keep their previous Center.
                        If ChannelInfo.PFunction(itm.UID).FunctionType = TFunctionTypes.Amber And BLK.LightColorX Is Nothing = False Then
                            itm.Center = Int(257.0 * a)
                            transformed = True
                        End If

                        If ChannelInfo.PFunction(itm.UID).FunctionType = TFunctionTypes.White And BLK.LightColorX Is Nothing = False Then
                            itm.Center = Int(257.0 * w)
                            transformed = True
                        End If

                        If ChannelInfo.PFunction(itm.UID).FunctionType = TFunctionTypes.Dimmer And BLK.LightColorX Is Nothing = False Then
                            itm.Center = Int(257.0 * d)
                            transformed = True
                        End If
                    End If
                Next

                'Call fader
                Dim tempUniqueChase As String = uniqueChase
                ' Same chaser choice as for scene tracks.
                If BLK.Tracking = False Then
                    If BLK.TempTrack.UsedUniqueChase Then
                        tempUniqueChase = tempScene.GUID
                    End If
                End If

                ' The prerun is computed as for scene blocks after the colour has been written.
                Dim prerun As Double = BLK.StartTime - BLK.RealStartTime
                FadeMath.Scene_Execute(tempUniqueChase, ChannelInfo, MFCTime, tempScene, _
                                       New TBlockTiming(BLK.FadeInTime, BLK.DelayInTime, BLK.UseALC, BLK.ALC_InFade, BLK.ALC_InDelay, BLK.ALC_OutFade, BLK.ALC_OutDelay, BLK.EffectSpeedOffset), _
                                       BLK.FadeOption, False, prerun)
            End If

        ElseIf BLK.TempTrack.TrackType = TTrackTypes.TT_Sequence Then
            Dim tempSQ As TSequence = BLK.TempTrack.objTrackSequence
            ' A child is not stopped when it runs past its own length. It ends only when the
            ' parent stops its block.
            ' A tick usually lands after RealStartTime. The child therefore starts at the elapsed
            ' offset, so it stays in step with the parent even when it is entered mid-block.
            If Not tempSQ Is Nothing Then
                tempSQ.IsChildSequence = True
                Dim tmpSequenzeTime As Double = _RealSongPosition - BLK.RealStartTime
                tempSQ.PlaySequence(MFCTime, tmpSequenzeTime, ChannelInfo, _UsedPrevTime)
                ' Registered so Clock forwards ticks to it; StopBlock removes it when the parent
                ' block ends.
                lstInternRunningSequenes.Add(tempSQ)
            End If

        ElseIf BLK.TempTrack.TrackType = TTrackTypes.TT_Audio Then
            If Not BLK.TempTrack.objAudio Is Nothing Then
                ' Seeks to the elapsed block time, e.g. position 12 and RealStartTime 8.1 seek to
                ' 3.9, even when DontPlayMusic suppresses playback.
                Dim tmpSequenzeTime As Double = _RealSongPosition - BLK.RealStartTime
                BLK.TempTrack.objAudio.SetSongPosition(tmpSequenzeTime)
                If DontPlayMusic = False Then BLK.TempTrack.objAudio.PlaySong(BLK.TempTrack.AudioVolumen)
            End If

        ElseIf BLK.TempTrack.TrackType = TTrackTypes.TT_Message Then
            Dim MSG As TMsgCue = BLK.TempTrack.objMessageCue
            If MSG Is Nothing = False Then
                ' Each cue type goes to its own handler; a MidiMessage cue takes no action here.
                If MSG.CueType = TMsgCueTypes.SetVirtualMaster Then
                    ChannelInfo.VirtualMaster(MSG.VirtualMasterID) = CByte(MSG.VirtualMasterValue)
                ElseIf MSG.CueType = TMsgCueTypes.SendTcpIPMessage Then
                    FadeMath.MsgCueNetwork_Execute(MSG)
                ElseIf MSG.CueType = TMsgCueTypes.SendRS232Message Then
                    FadeMath.MsgCueRS232_Execute(MSG)
                ElseIf MSG.CueType = TMsgCueTypes.MidiMessage Then

                ElseIf MSG.CueType = TMsgCueTypes.SetInfoText Then
                    FadeMath.MsgCueLogFile_Execute(MSG)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks the block as fading out and releases it by track type; scene fades use out fade and
    ''' delay, BeatsPerMinute where starts pass EffectSpeedOffset, True instead of False, and no
    ''' prerun.
    ''' </summary>
    Private Sub StopBlock(ByVal MFCTime As Double, ByVal BLK As TBlock, ByVal FadeMath As TFadeMath, ByVal ChannelInfo As TChannelList)
        BLK.BlockState = TBlockState.BS_Outfade
        Dim uniqueChase As String

        cntStop += 1
        Dim tc As New TimeCode(_RealSongPosition, 25)

        uniqueChase = "SEQUENCER"

        ' Chaser selection matches StartBlock so the fade-out reaches the chaser the block was
        ' started in.
        If BLK.TempTrack.TrackType = TTrackTypes.TT_Scene Or BLK.TempTrack.TrackType = TTrackTypes.TT_MultiScene Then
            Dim tempScene As TScene = BLK.MultiScene
            If tempScene Is Nothing = False Then
                Dim tempUniqueChase As String = uniqueChase
                If Not tempScene Is Nothing Then
                    If BLK.Tracking = False Then
                        If BLK.TempTrack.UsedUniqueChase Then
                            If BLK.MultiScene Is Nothing = True Then
                                tempUniqueChase = tempScene.GUID
                            Else
                                tempUniqueChase = BLK.MultiScene.GUID
                            End If
                        End If
                    End If

                    FadeMath.Scene_Execute(tempUniqueChase, ChannelInfo, MFCTime, tempScene, _
                                                New TBlockTiming(BLK.FadeOutTime, BLK.DelayOutTime, BLK.UseALC, BLK.ALC_OutFade, BLK.ALC_OutDelay, BLK.ALC_OutFade, BLK.ALC_OutDelay, BLK.BeatsPerMinute), _
                                                BLK.FadeOption, True, 0)

                End If
            End If

        ElseIf BLK.TempTrack.TrackType = TTrackTypes.TT_CueList Then
            If Not BLK.CueList Is Nothing Then
                ' Only cue lists still running are handled; each distinct channel UID of all item
                ' scenes is removed once from the shared "SEQUENCER" chaser, e.g. UID 5 in two
                ' items is removed a single time, without a fade.
                If lstRunningCuelists.IndexOf(BLK) > -1 Then
                    lstRunningCuelists.Remove(BLK)
                    Dim arr As List(Of Integer) = New List(Of Integer)

                    Dim tmpChaser As TChaser = FadeMath.GetUsedChaser(uniqueChase)
                    If tmpChaser Is Nothing = False Then
                        For Each Itm As tpCueListItem In BLK.CueList.Items
                            For Each Channelitem As TSceneItem In Itm.Scene.Items
                                If arr.IndexOf(Channelitem.UID) = -1 Then
                                    arr.Add(Channelitem.UID)
                                    tmpChaser.ChannelRemove(Channelitem.UID)
                                End If
                            Next
                        Next
                    End If
                End If
            End If

        ElseIf BLK.TempTrack.TrackType = TTrackTypes.TT_ColorTrack Then
            Dim tempScene As TScene = BLK.MultiScene
            ' Tracking colour blocks are never faded out, so their colour persists.
            If Not tempScene Is Nothing And BLK.Tracking = False Then
                Dim tempUniqueChase As String = uniqueChase
                If BLK.Tracking = False Then
                    If BLK.TempTrack.UsedUniqueChase Then
                        tempUniqueChase = tempScene.GUID
                    End If
                End If

                FadeMath.Scene_Execute(tempUniqueChase, ChannelInfo, MFCTime, tempScene, _
                                       New TBlockTiming(BLK.FadeOutTime, BLK.DelayOutTime, BLK.UseALC, BLK.ALC_OutFade, BLK.ALC_OutDelay, BLK.ALC_OutFade, BLK.ALC_OutDelay, BLK.BeatsPerMinute), _
                                       BLK.FadeOption, True, 0)
            End If

        ElseIf BLK.TempTrack.TrackType = TTrackTypes.TT_Sequence Then
            Dim tempSQ As TSequence = BLK.TempTrack.objTrackSequence
            If Not tempSQ Is Nothing Then
                ' The block's Tracking is passed as HoldTracking, so the lighting of a tracking
                ' child sequence stays up after it stops.
                tempSQ.StopSequence(MFCTime, ChannelInfo, FadeMath, BLK.Tracking)
                lstInternRunningSequenes.Remove(tempSQ)
            End If

        ElseIf BLK.TempTrack.TrackType = TTrackTypes.TT_Audio Then
            ' Stopping follows the same DontPlayMusic rule as starting.
            If Not BLK.TempTrack.objAudio Is Nothing And DontPlayMusic = False Then
                BLK.TempTrack.objAudio.StopSong()
            End If

        ElseIf BLK.TempTrack.TrackType = TTrackTypes.TT_Message Then
            'No further stop-action on messages
        End If
    End Sub

    ''' <summary>
    ''' Fires each cue-list item's scene once its StartAt after TempStartTime is reached and fades
    ''' out non-tracking items when their scene times have elapsed, then restarts or finishes the
    ''' list by its remaining loops.
    ''' </summary>
    Private Sub ClockCueListen(ByVal MFCTime As Double, ByVal FadeMath As TFadeMath, ByVal ChannelInfo As TChannelList)
        Dim uniqueChase As String = "SEQUENCER"

        Try
            For Each Block As TBlock In lstRunningCuelists
                ' StopTime becomes the latest item end: TempStartTime 100, StartAt 2, fades and
                ' delays 1 + 0.5 + 1 + 0.5 give start 102 and end 105.
                Dim StopTime As Double = Block.CueList.TempStartTime
                For Each itm As tpCueListItem In Block.CueList.Items
                    Dim insertTimeStart As Double = Block.CueList.TempStartTime + itm.StartAt
                    Dim stopTimeStop As Double = Block.CueList.TempStartTime + itm.StartAt + _
                        itm.Scene.InFadeTime + itm.Scene.InDelayTime + _
                        itm.Scene.OutFadeTime + itm.Scene.OutDelayTime

                    If insertTimeStart > StopTime Then StopTime = insertTimeStart
                    If stopTimeStop > StopTime Then StopTime = stopTimeStop

                    ' An item cannot start and end in the same call because of the ElseIf; its end
                    ' is handled on a later call.
                    If MFCTime >= insertTimeStart And itm.Ausgeführt = False Then
                        FadeMath.Scene_Execute(uniqueChase, ChannelInfo, MFCTime, itm.Scene, _
                                               New TBlockTiming(Block.FadeInTime + itm.Scene.InFadeTime, Block.DelayInTime + itm.Scene.InDelayTime, Block.UseALC, Block.ALC_InFade, Block.ALC_InDelay, _
                                                                Block.ALC_OutFade, Block.ALC_OutDelay, Block.BeatsPerMinute), _
                                               Block.FadeOption, False, 0)

                        itm.Ausgeführt = True
                    ElseIf itm.Tracking = False And itm.Beendet = False And MFCTime >= stopTimeStop Then
                        FadeMath.Scene_Execute(uniqueChase, ChannelInfo, MFCTime, itm.Scene, _
                                               New TBlockTiming(Block.FadeOutTime + itm.Scene.OutFadeTime, Block.DelayOutTime + itm.Scene.OutDelayTime, Block.UseALC, Block.ALC_OutFade, Block.ALC_OutDelay, _
                                                                Block.ALC_OutFade, Block.ALC_OutDelay, Block.BeatsPerMinute), _
                                               Block.FadeOption, True, 0)
                        itm.Beendet = True
                    End If
                Next

                ' Example with Loops 3: TempLoops goes 3 to 2 and 1 with restarts, then 0 with
                ' none, so the list plays three times; the clamp keeps it from reaching -1, which
                ' would mean endless.
                If MFCTime >= StopTime Then
                    Dim Rebuild As Boolean = False
                    ' An endless list restarts its timing at this MFCTime each time its last item
                    ' ends.
                    If Block.CueList.TempLoops = -1 Then
                        Block.CueList.TempStartTime = MFCTime
                        Rebuild = True
                    Else
                        ' A finished list stays in lstRunningCuelists with all flags set, doing
                        ' nothing, until StopBlock removes it.
                        Block.CueList.TempLoops -= 1
                        If Block.CueList.TempLoops < 0 Then Block.CueList.TempLoops = 0

                        If Block.CueList.TempLoops > 0 Then
                            Block.CueList.TempStartTime = MFCTime
                            Rebuild = True
                        End If
                    End If

                    If Rebuild = True Then
                        For Each lst As tpCueListItem In Block.CueList.Items
                            lst.Ausgeführt = False
                            lst.Beendet = False
                        Next
                    End If
                End If
            Next
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Pauses the audio object of every track, muted or not.
    ''' </summary>
    Private Sub PauseAudioBlocks()
        For Each tr As TTrack In Tracks
            If Not tr.objAudio Is Nothing Then
                tr.objAudio.PauseSong()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Averages the VU levels of unmuted audio tracks in this sequence and one level of child
    ''' sequences, scaled to percent and clamped to 0..100; 0.5 and 0.9 on the left give (50 + 90) /
    ''' 2 = 70, and no audio gives 0.
    ''' </summary>
    Public Overrides Sub GetAudio_VUPegel(ByRef LeftPercent As Single, ByRef RightPercent As Single)
        Dim lngCountAudio As Integer

        Dim valAudioL As Single = 0
        Dim valAudioR As Single = 0
        lngCountAudio = 0

        For Each t As TTrack In Me.Tracks
            If Not t.objAudio Is Nothing And t.Mute = False Then
                valAudioL = valAudioL + t.objAudio.VU_Meter_Left * 100
                valAudioR = valAudioR + t.objAudio.VU_Meter_Right * 100
                lngCountAudio = lngCountAudio + 1
            End If

            ' Child tracks are counted whenever the child exists, regardless of whether the
            ' parent's sequence track is muted.
            If Not t.objTrackSequence Is Nothing Then
                If Not t.objTrackSequence.Tracks Is Nothing Then
                    For Each cht As TTrack In t.objTrackSequence.Tracks
                        If Not cht.objAudio Is Nothing And cht.Mute = False Then
                            valAudioL = valAudioL + cht.objAudio.VU_Meter_Left * 100
                            valAudioR = valAudioR + cht.objAudio.VU_Meter_Right * 100
                            lngCountAudio = lngCountAudio + 1
                        End If
                    Next
                End If
            End If
        Next

        ' Dividing only when something was counted avoids dividing by zero.
        If lngCountAudio > 0 Then
            LeftPercent = valAudioL / lngCountAudio
            RightPercent = valAudioR / lngCountAudio
        Else
            LeftPercent = 0
            RightPercent = 0
        End If

        ' The clamps keep the result within 0..100 even when a meter reports outside 0..1.
        If LeftPercent > 100 Then LeftPercent = 100
        If RightPercent > 100 Then RightPercent = 100

        If LeftPercent < 0 Then LeftPercent = 0
        If RightPercent < 0 Then RightPercent = 0
    End Sub

    Private Sub WriteLog(ByVal LogText As String)
    End Sub

End Class
