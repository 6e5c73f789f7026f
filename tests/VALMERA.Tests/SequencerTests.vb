Imports System.Reflection

<Collection("Program")>
Public Class SequencerTests

    ''' <summary>
    ''' A new project with one patched function (channel 1, home 0) and a scene that sets it full.
    ''' </summary>
    Private Function NewProjectWithScene(ByRef UID As Integer) As TEffect_Scene
        ' Registering the function with CHANNELLIST under a new UID is what lets the scene's value
        ' be read back from the output buffer through that UID. The UID is handed to the caller
        ' through the ByRef parameter.
        Program.Start()
        Assert.True(Common.Project_New(Program.NewName("p17")))
        Dim F As New TFixture With {.DMXLine = 1, .DMXAddress = 1}
        Dim P As New TParameter
        Dim FN As New TFunction With {.Channel = 1, .Home = 0}
        P.Functions.Add(FN)
        F.Parameters.Add(P)
        FN.UID = ENGINE.CHANNELLIST.CreateUID
        ENGINE.CHANNELLIST.SetInfo(FN.UID, F, P, FN)
        UID = FN.UID

        ' The scene is placed in the project's first effect group.
        Dim Scene As New TEffect_Scene With {.Name = "full", .ParentGUID = PROJECT.EffectGroups(0).GUID}
        Dim V As New TSlotValue(UID)
        V.SetProgrammerValue(1.0F)
        Scene.Values.Add(V)
        PROJECT.Effects.Add(Scene)
        Return Scene
    End Function

    Private Function Block(ByVal Scene As TBaseEffect, ByVal StartTime As Double, ByVal FadeOut As Boolean) As TEffect_Sequence.TBlock
        ' FadeTime 0 makes the block switch at once. The block is given both the effect object and
        ' its GUID.
        Return New TEffect_Sequence.TBlock With {.Effect = Scene, .EffectGUID = Scene.GUID, .Caption = Scene.Name, .StartTime = StartTime, .FadeTime = 0, .FadeOut = FadeOut}
    End Function

    Friend Shared Function ToneFile() As String
        ' The test data is found four folders up from the test binary folder. It is copied into
        ' the project folder, overwriting any earlier copy, so calling this twice in one project
        ' does not fail.
        Dim src As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "FennoZa.Tests", "data", "tone2s.mp3"))
        Dim dst As String = Path.Combine(Common.AktProjectPath.FullName, "tone2s.mp3")
        File.Copy(src, dst, True)
        Return dst
    End Function

    Private Function Sequencer() As frmSequencer
        ' The sequencer screen lives in a non-public shared field of VALMERA.Screens, so it is
        ' read through reflection. A wrong type or field name gives Nothing and then a
        ' NullReferenceException.
        Return DirectCast(GetType(frmMain).Assembly.GetType("VALMERA.Screens").GetField("Screen_Sequencer", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), frmSequencer)
    End Function

    ''' <summary>
    ''' Raises a control's event the way a user's input does (OnMouseDown, OnDragDrop, ...).
    ''' </summary>
    Private Sub Raise(ByVal C As Control, ByVal Name As String, ByVal e As EventArgs)
        ' The method is looked up on Control, so any control can be used. Invoke still runs the
        ' control's own override of that method.
        GetType(Control).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(C, {e})
    End Sub

    ''' <summary>
    ''' A single left-button press with no wheel movement.
    ''' </summary>
    Private Function Mouse(ByVal X As Integer, ByVal Y As Integer) As MouseEventArgs
        Return New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0)
    End Function

    <Fact>
    Public Sub P17_PlayedSequenceStartsAndEndsBlocksAtTheirTimesAndKeepsPositionOverPauseAndSpool()
        Dim UID As Integer
        Dim Scene As TEffect_Scene = NewProjectWithScene(UID)
        ' The sequence is 1 s long, with blocks at 0.2, 0.4 and 0.6 s. The asserts below show that
        ' the muted block at 0.4 does not turn the value off: the fall is expected only from 0.6 s
        ' on.
        Dim Seq As New TEffect_Sequence With {.Name = "show", .SequenceLenght = 1.0}
        Seq.Blocks.Add(Block(Scene, 0.2, False))
        Seq.Blocks.Add(Block(Scene, 0.4, True))
        Seq.Blocks(1).Mute = True
        Seq.Blocks.Add(Block(Scene, 0.6, True))
        ENGINE.AktSequence = Seq

        Dim T0 As Double = ENGINE.SYSTIME
        Seq.EffectStart(T0, ENGINE.OUTPUTBUFFER)
        Dim Rise As Double = -1, Fall As Double = -1
        ' The loop samples every 5 ms. The 3 s limit ends it even if the sequence never stops.
        Do While Seq.State = TEffect_Sequence.EffectStates.IsRun And ENGINE.SYSTIME - T0 < 3
            Dim V As Single = ENGINE.OUTPUTBUFFER.ValueByUID(UID)
            Dim T As Double = ENGINE.SYSTIME - T0
            If Rise < 0 And V > 0.99 Then Rise = T
            ' A fall counts only after a rise has been seen, so the value of 0 before the first
            ' block is not taken as the fall.
            If Rise >= 0 And Fall < 0 And V < 0.01 Then Fall = T
            Threading.Thread.Sleep(5)
        Loop
        Assert.InRange(Rise, 0.2, 0.45)
        Assert.InRange(Fall, 0.6, 0.85)
        ' At the end the position stands exactly at the sequence length.
        Assert.Equal(1.0, Seq.SongPosition)

        ' Audio from 0.25 s on: paused, spooled and played on, it follows the position.
        Seq.AudioFilename = ToneFile()
        Seq.AudioStartTime = 0.25
        ' The length is raised to 3 s so the sequence keeps running through the pause and spool
        ' steps below.
        Seq.SequenceLenght = 3
        Seq.InitAudio(Common.AktProjectPath)
        Dim Audio As BassAudioStream = Seq.GetAudioObject
        Seq.SongPosition = 0
        T0 = ENGINE.SYSTIME
        Seq.EffectStart(T0, ENGINE.OUTPUTBUFFER)
        Threading.Thread.Sleep(500)
        Dim T1 As Double = ENGINE.SYSTIME
        Seq.EffectPause(T1, ENGINE.OUTPUTBUFFER)
        ' The paused position equals the time between the EffectStart and EffectPause arguments,
        ' to 6 digits, so the position is reckoned from the times passed in.
        Assert.Equal(T1 - T0, Seq.SongPosition, 6)
        ' The audio starts on the engine's tick, up to one pass (25 ms) late.
        Assert.InRange(Seq.SongPosition - 0.25 - Audio.RealSongPositon, -0.01, 0.06)

        ' Moving the sequence to 1.5 s also moves the audio, to 1.5 - 0.25 = 1.25 s, within 1 ms.
        Seq.SongPosition = 1.5
        Assert.InRange(Audio.RealSongPositon, 1.249, 1.251)
        Dim T2 As Double = ENGINE.SYSTIME
        Seq.EffectStart(T2, ENGINE.OUTPUTBUFFER)
        Threading.Thread.Sleep(300)
        Dim T3 As Double = ENGINE.SYSTIME
        Seq.EffectPause(T3, ENGINE.OUTPUTBUFFER)
        ' Play resumes from 1.5 s, so the paused position is 1.5 plus the time that passed between
        ' T2 and T3.
        Assert.Equal(1.5 + T3 - T2, Seq.SongPosition, 6)
        Assert.InRange(Seq.SongPosition - 0.25 - Audio.RealSongPositon, -0.01, 0.06)
        Seq.EffectStop(T3, ENGINE.OUTPUTBUFFER)
        Assert.Equal(BassAudioStream.SongPlayState.Song_Stop, Audio.SongState)
        ' The current sequence is cleared so later tests do not run it.
        ENGINE.AktSequence = Nothing
    End Sub

    <Fact>
    Public Sub DroppedBlocksOverlapTheLastOnTopAndMoveOnlyInsideTheSequence()
        Dim UID As Integer
        Dim Scene As TEffect_Scene = NewProjectWithScene(UID)
        Dim Seq As New TEffect_Sequence With {.Name = "show", .SequenceLenght = 3}
        Dim frm As frmSequencer = Sequencer()
        Dim pDraw As Control = frm.pDraw
        Dim Drop = Sub(Tag As Object, X As Integer)
                       ' DragEventArgs carries screen coordinates, so the point (X, 5) on pDraw is
                       ' converted first. The dragged data is a list item whose Tag is the object
                       ' being dropped, as a drag from a list provides.
                       Dim p As Point = pDraw.PointToScreen(New Point(X, 5))
                       Raise(pDraw, "OnDragDrop", New DragEventArgs(New DataObject(New ListViewItem With {.Tag = Tag}), 0, p.X, p.Y, DragDropEffects.Copy, DragDropEffects.Copy))
                   End Sub
        Drop(Seq, 0)
        Assert.Same(Seq, ENGINE.AktSequence)
        ' A sequence shorter than the 10 s view does not scroll before its start.
        Assert.Equal(0, frm.HScrollBar1.Minimum)

        ' One second is pDraw.Width / 10 pixels; each block is 1 s (its fade time) long.
        Dim S As Integer = pDraw.Width \ 10
        Drop(Scene, 0)
        ' A lies from 0 to 1 s and B from 0.5 to 1.5 s, so the two overlap. B was dropped last.
        Drop(Scene, S \ 2)
        Dim A As TEffect_Sequence.TBlock = Seq.Blocks(0), B As TEffect_Sequence.TBlock = Seq.Blocks(1)
        Assert.Equal(0.5, B.StartTime, 1)

        ' A press where both lie selects the one on top, dragging moves it alone.
        Raise(pDraw, "OnMouseDown", Mouse(S * 3 \ 4, 10))
        Assert.True(B.Selected And Not A.Selected)
        ' Moving the mouse by S pixels moves B by 1 s, from 0.5 to 1.5 s.
        Raise(pDraw, "OnMouseMove", Mouse(S * 3 \ 4 + S, 10))
        Raise(pDraw, "OnMouseUp", Mouse(S * 3 \ 4 + S, 10))
        Assert.Equal(1.5, B.StartTime, 1)
        Assert.Equal(0.0, A.StartTime)

        ' A move that would take the block past the sequence's end is refused as a whole.
        Raise(pDraw, "OnMouseDown", Mouse(S * 2, 10))
        Raise(pDraw, "OnMouseMove", Mouse(S * 4, 10))
        Raise(pDraw, "OnMouseUp", Mouse(S * 4, 10))
        Assert.Equal(1.5, B.StartTime, 1)

        ' Dropped while scrolled down, a block lies where it was dropped.
        frm.VScrollBar1.Value = 40
        Drop(Scene, 0)
        ' The drop happens at y 5 while scrolled down by 40, so the block lands at 40 + 5 = 45.
        Assert.Equal(45.0F, Seq.Blocks(2).PositionY)
    End Sub

    <Fact>
    Public Sub SpoolRunsOnlyWhileTheButtonIsHeld()
        Dim UID As Integer
        NewProjectWithScene(UID)
        Dim Seq As New TEffect_Sequence With {.Name = "show"}
        ENGINE.AktSequence = Seq
        Dim frm As frmSequencer = Sequencer()
        ' SpoolTimer is a private field, so it is read through reflection.
        Dim SpoolTimer As Timer = DirectCast(GetType(frmSequencer).GetField("SpoolTimer", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm), Timer)

        Raise(frm.btnFWD, "OnMouseDown", Mouse(1, 1))
        ' Pressing the button moves the position at once and starts the timer.
        Assert.True(Seq.SongPosition > 0 And SpoolTimer.Enabled)
        Raise(frm.btnFWD, "OnMouseUp", Mouse(1, 1))
        Assert.False(SpoolTimer.Enabled)
        ENGINE.AktSequence = Nothing
    End Sub

    <Fact>
    Public Sub SequenceIsSavedAndLoadedWithItsBlocksAndAudio()
        Dim UID As Integer
        Dim Scene As TEffect_Scene = NewProjectWithScene(UID)
        Dim Seq As New TEffect_Sequence With {.Name = "show", .ParentGUID = Scene.ParentGUID, .SequenceLenght = 42.5, .AudioStartTime = 1.25, .AudioVolumen = 70}
        Seq.AudioFilename = ToneFile()
        Seq.Blocks.Add(Block(Scene, 3.5, True))
        Seq.Blocks(0).DelayTime = 2
        Seq.Blocks(0).Mute = True
        ' The block's effect GUID is blanked. The last assert still finds the scene after loading,
        ' so the loaded block does not depend on that GUID.
        Seq.Blocks(0).EffectGUID = ""
        PROJECT.Effects.Add(Seq)
        Dim Name As String = Common.AktProjectPath.Name
        Assert.True(Common.Project_Save())

        Assert.True(Common.Project_Open(Name))
        Dim L As TEffect_Sequence = PROJECT.Effects.OfType(Of TEffect_Sequence).Single
        ' The numbers are compared as invariant-culture strings, so "42.5" has a dot whatever the
        ' thread's culture is.
        Assert.Equal({Seq.GUID, "show", "42.5", "1.25", "70", Seq.AudioFilename}, {L.GUID, L.Name, L.SequenceLenght.ToString(Globalization.CultureInfo.InvariantCulture), L.AudioStartTime.ToString(Globalization.CultureInfo.InvariantCulture), L.AudioVolumen.ToString, L.AudioFilename})
        Dim B As TEffect_Sequence.TBlock = L.Blocks.Single
        Assert.Equal({3.5, 0, 2}, {B.StartTime, B.FadeTime, B.DelayTime})
        Assert.True(B.FadeOut And B.Mute)
        Assert.Same(PROJECT.Effects.OfType(Of TEffect_Scene).Single, B.Effect)
    End Sub

End Class
