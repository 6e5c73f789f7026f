''' <summary>
''' Edits a timeline of effect blocks on the engine's current sequence. A time ruler (pTime), an
''' audio strip (pAudio) and a block area (pDraw) all map seconds to pixels through TimeLeft and
''' TimeWidth, and all paint from Common.ENGINE.AktSequence. Scenes dropped on pDraw become blocks,
''' a dropped sequence becomes the edited sequence through SetCurrentSequence, and audio dropped on
''' pAudio sets the sequence's audio and length. MouseDown, MouseMove and MouseUp share memX, memY,
''' MemMouseTime, LastFoundBlock, CanMove and SelectionRect to select, rubber-band, move and pan.
''' The transport buttons start, pause, stop and spool the sequence, and PlayState locks the editing
''' surfaces while it runs.
''' </summary>
Public Class frmSequencer

    ''' <summary>
    ''' Time in seconds shown at the left edge of pDraw; HScrollBar1 holds the same value in units
    ''' of 1/25 second (see HScrollBar1_Scroll).
    ''' </summary>
    Private TimeLeft As Double = 0
    ''' <summary>
    ''' Seconds spanned by the full width of pDraw; tbScale_Scroll sets it to a tenth of the
    ''' trackbar value, so a value of 100 gives the default 10 seconds.
    ''' </summary>
    Private TimeWidth As Double = 10
    ''' <summary>
    ''' Block height in content pixels; block PositionY values are in the same space and are offset
    ''' by VScrollBar1.Value when drawn.
    ''' </summary>
    Private BlockHeight As Single = 40

    ''' <summary>
    ''' Repeats SpoolTimerTick while a spool button is held down; its Tag selects the direction.
    ''' </summary>
    Private SpoolTimer As Timer

#Region "Form Load / Close"

#Region "Form Load / Close"
    ''' <summary>
    ''' Starts with the editing controls disabled, because several of their handlers use
    ''' Common.ENGINE.AktSequence without checking it; SetCurrentSequence enables them.
    ''' </summary>
    Public Sub New()


        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        EditEnabled = False
        ' pAudio accepts audio drops and pDraw accepts scene and sequence drops; pDraw is not part
        ' of EditEnabled, so a sequence can be dropped before any is loaded.
        pAudio.AllowDrop = True
        pDraw.AllowDrop = True

        '-- Spool Timer --
        SpoolTimer = New Timer
        ' At 30 ms per tick and 5 px per tick (SpoolTimerTick), spooling moves the song position
        ' across about 167 px of view per second, whatever the zoom.
        SpoolTimer.Interval = 30
        SpoolTimer.Enabled = False
        AddHandler SpoolTimer.Tick, AddressOf SpoolTimerTick

        ' Engine events reach this form from anywhere: RefreshAllViews repaints all three panels,
        ' and UserKeyDown handles Delete while the mouse is over pDraw.
        AddHandler Common.ENGINE.RefreshAllViews, AddressOf Event_RefreshView
        AddHandler Common.ENGINE.UserKeyDown, AddressOf UserKeyDown

    End Sub


    ''' <summary>
    ''' Enables or disables the controls that act on the current sequence. pDraw is not in this
    ''' list, so dropping a sequence still works while nothing is loaded.
    ''' </summary>
    Private WriteOnly Property EditEnabled() As Boolean
        'protected controls
        Set(ByVal value As Boolean)
            pTime.Enabled = value
            pAudio.Enabled = value
            btnFirst.Enabled = value
            btnFWD.Enabled = value
            btnStop.Enabled = value
            btnPlay.Enabled = value
            btnPrev.Enabled = value
            btnLast.Enabled = value
            btnSeqSettings.Enabled = value
            lblCursoPos.Enabled = value
            lblSongPos.Enabled = value
            HScrollBar1.Enabled = value
            VScrollBar1.Enabled = value
            tbScale.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Raised by the current sequence when its song position moves (subscribed in
    ''' SetCurrentSequence); repaints the cursor lines and shows the new position as a time code.
    ''' </summary>
    Private Sub Sequence_SongpositionChanged(ByVal sender As Object, ByVal NewPos As Double)
        RefreshAll()
        Dim TC As New FennoZa.TimeCode(NewPos, 25)
        lblSongPos.Text = TC.ToTimeCodeString()
    End Sub

    ''' <summary>
    ''' Raised by the sequence after it stops; homes through Tools.HomeAll and unlocks the controls
    ''' that PlayState locked.
    ''' </summary>
    Private Sub Sequence_HomeAllAfterSequenceEnd(ByVal sender As Object)
        Tools.HomeAll()
        PlayState = False
    End Sub

    ''' <summary>
    ''' Makes vData the edited sequence. Handlers are detached from the previous sequence first, so
    ''' its events no longer repaint this form and selecting the same sequence again does not
    ''' subscribe twice.
    ''' </summary>
    Private Sub SetCurrentSequence(ByVal vData As TEffect_Sequence)
        If Not Common.ENGINE.AktSequence Is Nothing Then
            RemoveHandler Common.ENGINE.AktSequence.SongpositionChanged, AddressOf Sequence_SongpositionChanged
            RemoveHandler Common.ENGINE.AktSequence.HomeAllAfterStopSequence, AddressOf Sequence_HomeAllAfterSequenceEnd
        End If
        Common.ENGINE.AktSequence = vData
        AddHandler Common.ENGINE.AktSequence.SongpositionChanged, AddressOf Sequence_SongpositionChanged
        AddHandler Common.ENGINE.AktSequence.HomeAllAfterStopSequence, AddressOf Sequence_HomeAllAfterSequenceEnd

        ' Scroll range is in 1/25 s and reaches one second past the end: a 60 s sequence with
        ' TimeWidth 10 gives (60 - 10 + 1) * 25 = 1275. A sequence shorter than the view gives 0.
        HScrollBar1.Maximum = Math.Max(0, CInt((Common.ENGINE.AktSequence.SequenceLenght - TimeWidth + 1) * 25))
        EditEnabled = True

        ' Audio is loaded relative to the project path before ShowValues reads AudioLenght for the
        ' labels.
        Common.ENGINE.AktSequence.InitAudio(Common.ENGINE.CurrentProjectPath)

        ShowValues()
        ' Snaps every block to the 22 px row grid that is also applied after each drag.
        QuantizeYPos()
        pDraw.Refresh()
    End Sub

    ''' <summary>
    ''' Engine-wide key handler. HasFocus reflects mouse hover over pDraw, not keyboard focus, so
    ''' Delete only acts here while the pointer is over the block area.
    ''' </summary>
    Private Sub UserKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If Not HasFocus Then Exit Sub
        If e.KeyCode = Windows.Forms.Keys.Delete Then
            DeleteToolStripMenuItem_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub Event_RefreshView(ByVal sender As Object)
        RefreshAll()
    End Sub

    ''' <summary>
    ''' Repaints ruler, audio strip and block area together; all three depend on TimeLeft and
    ''' TimeWidth, so any change to those needs all three redrawn.
    ''' </summary>
    Private Sub RefreshAll()
        pTime.Refresh()
        pAudio.Refresh()
        pDraw.Refresh()
    End Sub

#End Region

    
#End Region

#Region "pTime Options"
    ''' <summary>
    ''' Draws the time ruler: minor ticks every tenth of a step, labelled ticks every step, the song
    ''' position, and the edges of visible selected blocks.
    ''' </summary>
    Private Sub pTime_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pTime.Paint

        Dim B As New System.Drawing.Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(0, pTime.Height), Color.FromArgb(0, 66, 96), Color.FromArgb(0, 74, 108))
        e.Graphics.FillRectangle(B, pTime.ClientRectangle)
        B.Dispose()
        If Common.ENGINE.AktSequence Is Nothing Then Exit Sub

        Dim mStepWidth As Double = Me.GetStepWidth
        ' Starts one step before the step at or left of TimeLeft and runs two steps past the right
        ' edge, so labels partly off screen are still drawn. TimeLeft 23.4, step 1 and width 10
        ' give the range 22 to 34.
        Dim mMinStep As Single = Int(Me.TimeLeft / mStepWidth) * mStepWidth - mStepWidth
        Dim mMaxStep As Single = mMinStep + Me.TimeWidth + mStepWidth * 2

        'Scale||
        For I As Double = mMinStep To mMaxStep Step mStepWidth / 10
            ' Minor ticks come every step/10 seconds and are shorter than the labelled ticks (they
            ' start at y 20 instead of 10).
            Dim X As Single = Me.TimeToPixel(I - Me.TimeLeft)
            e.Graphics.DrawLine(Pens.White, X, 20, X, pTime.Height)
        Next

        'Numbers
        For I As Double = mMinStep To mMaxStep Step mStepWidth
            Dim X As Single = Me.TimeToPixel(I - Me.TimeLeft)
            e.Graphics.DrawLine(Pens.White, X, 10, X, pTime.Height)
            Dim T As New FennoZa.TimeCode(I, 25)
            Dim txt As String = T.ToTimeCodeString
            Dim sz As SizeF = e.Graphics.MeasureString(txt, FontLabel.Font)
            ' The label is centred on its tick by half of its measured width.
            e.Graphics.DrawString(txt, FontLabel.Font, Brushes.White, X - (sz.Width / 2), 0)
        Next

        'Songposition
        Dim SongPosX As Single = Me.TimeToPixel(Common.ENGINE.AktSequence.SongPosition - Me.TimeLeft)
        e.Graphics.DrawLine(Pens.Yellow, SongPosX, 0, SongPosX, pDraw.Height)


        'Schnittkanten finden
        For Each Blk As TEffect_Sequence.TBlock In Common.ENGINE.AktSequence.Blocks

            'Sichtbarkeitsprüfung
            Dim IsVisible As Boolean = True

            ' A block spans FadeTime + DelayTime with a 0.1 s floor, so a zero-length block still
            ' has width and can be hit; pDraw_Paint, PaintBlock, FindBlock and MoveSelectedBlocks
            ' use the same rule.
            Dim btl As Double 'visible length, min. visible 0.1
            btl = Blk.FadeTime + Blk.DelayTime
            If btl < 0.1 Then btl = 0.1

            ' Only selected blocks mark the ruler, and the visibility test matches pDraw_Paint, so
            ' edges appear only for blocks that are drawn there.
            If Blk.Selected Then

                If Blk.StartTime + btl < Me.TimeLeft Then IsVisible = False
                If Blk.StartTime > Me.TimeLeft + Me.TimeWidth Then IsVisible = False
                If Blk.PositionY + Me.BlockHeight - Me.VScrollBar1.Value < 0 Then IsVisible = False
                If Blk.PositionY - Me.VScrollBar1.Value > pDraw.Height Then IsVisible = False

                If IsVisible Then

                    'X und Breite
                    Dim X As Single = TimeToPixel(Blk.StartTime - Me.TimeLeft)
                    Dim W As Single = Me.TimeToPixel(btl)

                    ' Yellow lines at the block's start and end line up with the guides PaintBlock
                    ' draws across pDraw.
                    e.Graphics.DrawLine(Pens.Yellow, X, 0, X, pTime.Height)
                    e.Graphics.DrawLine(Pens.Yellow, X + W, 0, X + W, pTime.Height)

                End If
            End If

        Next

    End Sub

#End Region
#Region "pAudio Options"
    ''' <summary>
    ''' Fills the audio strip background and hands waveform drawing to the sequence, passing the
    ''' visible time window.
    ''' </summary>
    Private Sub pAudio_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pAudio.Paint
        ' Painting stops while pDraw has no height, because the background gradient here is sized
        ' from pDraw's height.
        If pDraw.Height <= 0 Then Exit Sub
        Dim B As New System.Drawing.Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(0, Me.pDraw.Height), Color.FromArgb(0, 96, 140), Color.FromArgb(0, 66, 96))
        e.Graphics.FillRectangle(B, pAudio.ClientRectangle)
        B.Dispose()
        If Common.ENGINE.AktSequence Is Nothing Then Exit Sub

        Dim lenght As Double = Common.ENGINE.AktSequence.AudioLenght
        Dim at As Double = Common.ENGINE.AktSequence.AudioStartTime


        ' AudioPaint receives the same TimeLeft and TimeWidth as the other panels, which keeps the
        ' waveform aligned with the blocks and the ruler.
        Common.ENGINE.AktSequence.AudioPaint(e.Graphics, Me.TimeLeft, Me.TimeWidth)

    End Sub

#End Region

#Region "Screen Mouse Enter Level"
    ''' <summary>
    ''' True while the mouse is over pDraw; gates the mouse wheel and the engine's Delete key.
    ''' </summary>
    Private HasFocus As Boolean = False

    Private Sub pDraw_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pDraw.MouseEnter
        HasFocus = True
    End Sub

    Private Sub pDraw_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pDraw.MouseLeave
        HasFocus = False
    End Sub

    ''' <summary>
    ''' The wheel zooms the time axis by moving tbScale a fortieth of its maximum per notch; with
    ''' Maximum 1000 each notch changes TimeWidth by 2.5 s. Down widens the window (zoom out), up
    ''' narrows it, clamped to the trackbar range.
    ''' </summary>
    Private Sub pDraw_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseWheel
        If Not Me.HasFocus Then Return
        If Common.ENGINE.AktSequence Is Nothing Then Return
        Dim V As Integer = Me.tbScale.Value
        Dim Kick As Integer = CInt(Int(Me.tbScale.Maximum / 40))

        If e.Delta < 0 Then
            'down
            V += Kick
            If V > Me.tbScale.Maximum Then V = Me.tbScale.Maximum
            Me.tbScale.Value = V

        Else
            'vor
            V -= Kick
            If V < Me.tbScale.Minimum Then V = Me.tbScale.Minimum
            Me.tbScale.Value = V
        End If

        ' Setting tbScale.Value in code does not raise its Scroll event, so the handler is called
        ' directly to recompute TimeWidth and the scroll range.
        Me.tbScale_Scroll(Nothing, Nothing)
        Me.tbScale.Refresh()
        Me.RefreshAll()
    End Sub


#End Region

#Region "Screen Kacheln"
    ''' <summary>
    ''' Paints visible blocks in list order, so later blocks cover earlier ones, then the song
    ''' position, then the rubber-band rectangle on top.
    ''' </summary>
    Private Sub pDraw_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pDraw.Paint

        Dim B As New System.Drawing.Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(0, Me.pDraw.Height), Color.FromArgb(0, 96, 140), Color.FromArgb(0, 66, 96))
        e.Graphics.FillRectangle(B, pDraw.ClientRectangle)
        B.Dispose()

        If Common.ENGINE.AktSequence Is Nothing Then
            Paint_NoSequence(e.Graphics)
            Exit Sub
        End If

        For Each Blk As TEffect_Sequence.TBlock In Common.ENGINE.AktSequence.Blocks
            ' A block is skipped when its time span lies wholly left or right of the window, or
            ' its row lies wholly above or below the scrolled viewport.
            Dim IsVisible As Boolean = True
            Dim btl As Double = Blk.FadeTime + Blk.DelayTime
            If btl < 0.1 Then btl = 0.1

            If Blk.StartTime + btl < Me.TimeLeft Then IsVisible = False
            If Blk.StartTime > Me.TimeLeft + Me.TimeWidth Then IsVisible = False
            If Blk.PositionY + Me.BlockHeight - Me.VScrollBar1.Value < 0 Then IsVisible = False
            If Blk.PositionY - Me.VScrollBar1.Value > pDraw.Height Then IsVisible = False

            If IsVisible Then Me.PaintBlock(e.Graphics, Blk)
        Next

        'Songposition
        Dim SongPosX As Single = Me.TimeToPixel(Common.ENGINE.AktSequence.SongPosition - Me.TimeLeft)
        e.Graphics.DrawLine(Pens.Yellow, SongPosX, 0, SongPosX, pDraw.Height)

        'spoolen, fall songposition außerhalb screen liegt.
        If Common.ENGINE.AktSequence.State = TEffect_Sequence.EffectStates.IsRun Then
            ' While running, the view pages when the song position leaves it. Passing the right
            ' edge puts the position at the left edge (TimeLeft 0, width 10, position 10.04 give
            ' TimeLeft 10.04 and scroll value 251); falling left of TimeLeft puts it at the right
            ' edge, floored at 0.
            If Common.ENGINE.AktSequence.SongPosition > (Me.TimeLeft + Me.TimeWidth) Then Me.TimeLeft = Common.ENGINE.AktSequence.SongPosition
            If Common.ENGINE.AktSequence.SongPosition < Me.TimeLeft Then Me.TimeLeft = Common.ENGINE.AktSequence.SongPosition - Me.TimeWidth
            If Me.TimeLeft < 0 Then Me.TimeLeft = 0

            Dim N As Integer = CInt(Me.TimeLeft * 25)
            ' The scroll value is only set when it lies in the bar's range, since assigning a
            ' value outside Minimum..Maximum throws.
            If N >= 0 And N <= Me.HScrollBar1.Maximum Then Me.HScrollBar1.Value = N


        End If


        'Selektionsrechteck
        If Not Me.SelectionRect.IsEmpty Then Me.PaintSelectionRect(e.Graphics)
    End Sub

    ''' <summary>
    ''' Shown while no sequence is loaded, centred in pDraw by its measured size.
    ''' </summary>
    Private Sub Paint_NoSequence(ByVal g As Graphics)
        Dim txt As String = "No sequence in editor! Drop sequence icon on this area."
        Dim sz As SizeF = g.MeasureString(txt, Me.Font)
        g.DrawString(txt, Me.Font, Brushes.White, Me.pDraw.Width / 2 - sz.Width / 2, Me.pDraw.Height / 2 - sz.Height / 2)
    End Sub


    ''' <summary>
    ''' SelectionRect is stored in seconds across and content pixels down. Both corners are
    ''' converted to screen pixels, so W and H first hold the right and bottom edges, and the
    ''' rectangle is built from their differences.
    ''' </summary>
    Private Sub PaintSelectionRect(ByVal g As Graphics)
        Dim X As Single = Me.TimeToPixel(Me.SelectionRect.Left - Me.TimeLeft)
        Dim W As Single = Me.TimeToPixel(Me.SelectionRect.Right - Me.TimeLeft)
        Dim Y As Single = Me.SelectionRect.Top - Me.VScrollBar1.Value
        Dim H As Single = Me.SelectionRect.Bottom - Me.VScrollBar1.Value
        Dim r As New RectangleF(X, Y, W - X, H - Y)
        Dim B As New SolidBrush(Color.FromArgb(80, Color.Yellow))
        g.FillRectangle(B, r)
        B.Dispose()

    End Sub

    ''' <summary>
    ''' Selects every block lying wholly inside R and adds it to the current selection; R uses the
    ''' same seconds and content-pixel space as the blocks. A block only partly covered stays
    ''' unselected.
    ''' </summary>
    Private Sub SelectFromRect(ByVal R As RectangleF)

        Dim OffY As Single = Me.VScrollBar1.Value
        For Each Blk As TEffect_Sequence.TBlock In Common.ENGINE.AktSequence.Blocks
            Dim X As Single = CSng(Blk.StartTime)
            Dim Y As Single = Blk.PositionY
            Dim R2 As Single = CSng(Blk.StartTime + Blk.FadeTime + Blk.DelayTime)
            Dim B2 As Single = Blk.PositionY + Me.BlockHeight
            Dim BlkRect As New RectangleF(X, Y, R2 - X, B2 - Y)
            If BlkRect.Left >= R.Left And BlkRect.Top >= R.Top And BlkRect.Right <= R.Right And BlkRect.Bottom <= R.Bottom Then Blk.Selected = True
        Next

    End Sub

#End Region
#Region "Kacheln Malen"

    ''' <summary>
    ''' Draws one block at its screen position: a gradient body from BackColor to a translucent
    ''' BackColor, a gray or yellow border, the fade marker, a clipped caption, the mute shade and
    ''' the selection guides.
    ''' </summary>
    Private Sub PaintBlock(ByVal g As Graphics, ByVal B As TEffect_Sequence.TBlock)
        Dim SB As New SolidBrush(B.ForeColor)
        Dim P As New Pen(Color.Gray)
        If B.Selected Then P.Color = Color.Yellow

        Dim X As Single = Me.TimeToPixel(B.StartTime - Me.TimeLeft)
        Dim Y As Single = B.PositionY - Me.VScrollBar1.Value
        Dim btl As Double = B.FadeTime + B.DelayTime 'BlockTimeLenght
        If btl < 0.1 Then btl = 0.1
        Dim W As Single = Me.TimeToPixel(btl)
        Dim H As Single = Me.BlockHeight
        Dim GB As New Drawing2D.LinearGradientBrush(New PointF(X, Y), New PointF(X, Y + H), B.BackColor, Color.FromArgb(100, B.BackColor))

        'Delay line
        If B.DelayTime > 0 Then

            ' The delay line runs diagonally from the bottom edge at StartTime + DelayTime to the
            ' block's top right corner.
            Dim DelX As Single = Me.TimeToPixel(B.DelayTime) + X
            g.DrawLine(P, DelX, Y + H, X + W, Y)


        End If

        g.FillRectangle(GB, X, Y, W, H)
        g.DrawRectangle(P, X, Y, W, H)


        'Fade symbol
        If Not B.FadeOut Then
            ' A green square with a rising line marks a block without FadeOut; a red square with a
            ' falling line marks FadeOut.
            g.FillRectangle(Brushes.Green, X, Y, 10, 10)
            g.DrawLine(Pens.White, X, Y + 10, X + 10, Y)
        Else
            g.FillRectangle(Brushes.Red, X, Y, 10, 10)
            g.DrawLine(Pens.White, X, Y, X + 10, Y + 10)
        End If

        'Text
        g.SetClip(New RectangleF(X, Y, W, H))
        ' The clip keeps the caption inside the block's rectangle; ResetClip must follow so later
        ' drawing on g is not cut off.
        Dim txt As String = B.Caption
        Dim sz As SizeF = g.MeasureString(txt, FontLabel.Font)
        g.DrawString(txt, FontLabel.Font, SB, X + 2, Y + H / 2 - sz.Height / 2)
        g.ResetClip()

        'Mute
        If B.Mute Then
            ' A dark translucent layer over the whole block marks it as muted.
            Using MB As New SolidBrush(Color.FromArgb(150, 10, 10, 10))
                g.FillRectangle(MB, X, Y, W, H)
            End Using
        End If

        'Block selected |
        If B.Selected Then
            ' Selection guides run the full height of pDraw, matching the edge lines on the ruler.
            g.DrawLine(Pens.Yellow, X, 0, X, pDraw.Height)
            g.DrawLine(Pens.Yellow, X + W, 0, X + W, pDraw.Height)
        End If
        ' Brushes and pen are created for each block and disposed here.
        SB.Dispose()
        P.Dispose()
        GB.Dispose()


    End Sub
#End Region

#Region "Time Width"
    ''' <summary>
    ''' Sets ruler label spacing by zoom: below 30 s labels come every second, from 30 to below 600
    ''' s every 10 s, and above that every 60 s. TimeWidth 45 gives labels every 10 s and minor
    ''' ticks every 1 s.
    ''' </summary>
    Private Function GetStepWidth() As Double
        If Me.TimeWidth >= 0 And Me.TimeWidth < 30 Then Return 1
        If Me.TimeWidth >= 30 And Me.TimeWidth < 600 Then Return 10
        If Me.TimeWidth >= 600 Then Return 60
        Return 60
    End Function

    ''' <summary>
    ''' Converts a duration in seconds to pixels at the current zoom; callers subtract TimeLeft
    ''' first to get a position. With pDraw 800 px wide and TimeWidth 10, 2.5 s maps to 200 px.
    ''' </summary>
    Private Function TimeToPixel(ByVal T As Double) As Single
        Return pDraw.Width / Me.TimeWidth * T
    End Function

    ''' <summary>
    ''' Inverse of TimeToPixel, turning a pixel distance into seconds; callers add TimeLeft for an
    ''' absolute time. At 800 px and width 10, 120 px gives 1.5 s.
    ''' </summary>
    Private Function PixelToTime(ByVal px As Single) As Double
        Return Me.TimeWidth / pDraw.Width * px
    End Function

#End Region
#Region "Scroll Bar"
    ''' <summary>
    ''' Zoom handler: TimeWidth becomes a tenth of the trackbar value, so 250 gives 25 s. The
    ''' horizontal range is then rebuilt with the same formula as SetCurrentSequence.
    ''' </summary>
    Private Sub tbScale_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbScale.Scroll
        Dim I As Single = Me.tbScale.Value / 100
        Me.TimeWidth = 10 * I

        Dim maxi As Integer = (Common.ENGINE.AktSequence.SequenceLenght - Me.TimeWidth + 1) * 25
        If maxi < 0 Then maxi = 0
        Me.HScrollBar1.Maximum = maxi
        Me.HScrollBar1.Minimum = 0
        RefreshAll()
    End Sub
#End Region
#Region "Scroll Bar2"

    ''' <summary>
    ''' Scroll bar units are 1/25 s: a value of 250 puts TimeLeft at 10 s.
    ''' </summary>
    Private Sub HScrollBar1_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HScrollBar1.Scroll
        Me.TimeLeft = Me.HScrollBar1.Value / 25
        Me.RefreshAll()
    End Sub

    ''' <summary>
    ''' Only the block area is repainted; it reads VScrollBar1.Value while painting.
    ''' </summary>
    Private Sub VScrollBar1_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar1.Scroll
        pDraw.Refresh()
    End Sub
#End Region
#Region "Objects Into Screen"

#Region "pDraw DragDrop"
    ''' <summary>
    ''' Shows the copy cursor for list items tagged with a scene or a sequence and refuses other
    ''' items. Data that is not a ListViewItem leaves the effect unchanged.
    ''' </summary>
    Private Sub pDraw_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pDraw.DragEnter
        If e.Data.GetDataPresent(GetType(ListViewItem)) Then

            'Test Type
            Dim DraggedObject As ListViewItem = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)
            If DraggedObject Is Nothing Then Exit Sub
            If TypeOf DraggedObject.Tag Is TEffect_Scene Or TypeOf DraggedObject.Tag Is TEffect_Sequence Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    Private Sub pDraw_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pDraw.DragLeave

    End Sub

    ''' <summary>
    ''' Same test as DragEnter, repeated while the drag moves.
    ''' </summary>
    Private Sub pDraw_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pDraw.DragOver
        If e.Data.GetDataPresent(GetType(ListViewItem)) Then

            'Test Type
            Dim DraggedObject As ListViewItem = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)
            If DraggedObject Is Nothing Then Exit Sub
            If TypeOf DraggedObject.Tag Is TEffect_Scene Or TypeOf DraggedObject.Tag Is TEffect_Sequence Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    ''' <summary>
    ''' A dropped scene becomes a block at the drop point. e.X and e.Y are screen coordinates, so
    ''' they are converted to pDraw's client space, then to seconds from TimeLeft and to content Y
    ''' with the vertical scroll. A dropped sequence replaces the edited one.
    ''' </summary>
    Private Sub pDraw_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pDraw.DragDrop
        If e.Data.GetDataPresent(GetType(ListViewItem)) Then

            'Test Type
            If Not (e.AllowedEffect = DragDropEffects.None) Then
                'Get Data and add Obj to Sequence
                Dim DraggedObject As ListViewItem = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)
                If Not DraggedObject Is Nothing Then
                    If TypeOf DraggedObject.Tag Is TEffect_Scene Then
                        Dim Eff As TBaseEffect = DirectCast(DraggedObject.Tag, TBaseEffect)

                        'Yeah. Add To Sequence.
                        Dim MousePos As New Point(e.X, e.Y)
                        MousePos = pDraw.PointToClient(MousePos)
                        Dim tim As Double = Me.PixelToTime(MousePos.X) + Me.TimeLeft
                        AddEffectToSequence(tim, MousePos.Y + Me.VScrollBar1.Value, Eff)
                    ElseIf TypeOf DraggedObject.Tag Is TEffect_Sequence Then

                        Call SetCurrentSequence(DirectCast(DraggedObject.Tag, TEffect_Sequence))
                        Call RefreshAll()

                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens one modal property page for all selected blocks together, with the grid editing them
    ''' as a multi-selection; everything is repainted after it closes.
    ''' </summary>
    Private Sub pDraw_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseDoubleClick

        If Common.ENGINE.AktSequence Is Nothing Then Exit Sub
        Dim L As New List(Of TEffect_Sequence.TBlock)
        For Each Blk As TEffect_Sequence.TBlock In Common.ENGINE.AktSequence.Blocks
            If Blk.Selected Then L.Add(Blk)
        Next

        If L.Count > 0 Then
            Dim frm As New frmPropertyPage
            frm.PropertyGrid1.SelectedObjects = L.ToArray
            frm.ShowDialog(Common.MainForm)
            frm.Dispose()
            Me.RefreshAll()
        End If

    End Sub


#End Region
#Region "pAudio DragDrop"

    ''' <summary>
    ''' The audio strip accepts only list items tagged with an audio effect.
    ''' </summary>
    Private Sub pAudio_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pAudio.DragEnter
        If e.Data.GetDataPresent(GetType(ListViewItem)) Then

            'Test Type
            Dim DraggedObject As ListViewItem = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)
            If DraggedObject Is Nothing Then Exit Sub
            If TypeOf DraggedObject.Tag Is TEffect_Audio Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    Private Sub pAudio_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pAudio.DragOver
        If e.Data.GetDataPresent(GetType(ListViewItem)) Then

            'Test Type
            Dim DraggedObject As ListViewItem = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)
            If DraggedObject Is Nothing Then Exit Sub
            If TypeOf DraggedObject.Tag Is TEffect_Audio Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the dropped track's file name into the current sequence and loads it. When loading
    ''' gives an audio object, the sequence length is set to the audio length, and the scroll range
    ''' and labels follow it.
    ''' </summary>
    Private Sub pAudio_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pAudio.DragDrop
        If e.Data.GetDataPresent(GetType(ListViewItem)) Then

            'Get Data and add Obj to Sequence
            Dim DraggedObject As ListViewItem = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)
            If DraggedObject Is Nothing Then Exit Sub
            If TypeOf DraggedObject.Tag Is TEffect_Audio Then

                Dim LoadedTrack As TEffect_Audio = DirectCast(DraggedObject.Tag, TEffect_Audio)

                'Yeah. Add Audio Stream to Sequence.
                Common.ENGINE.AktSequence.AudioFilename = LoadedTrack.AudioFilename
                Common.ENGINE.AktSequence.InitAudio(Common.ENGINE.CurrentProjectPath)
                If Not Common.ENGINE.AktSequence.GetAudioObject Is Nothing Then
                    Common.ENGINE.AktSequence.SequenceLenght = Common.ENGINE.AktSequence.AudioLenght
                    HScrollBar1.Maximum = Math.Max(0, CInt(((Common.ENGINE.AktSequence.SequenceLenght) - TimeWidth + 1) * 25))
                    ShowValues()
                End If

                RefreshAll()

            End If

        End If
    End Sub

#End Region
    ''' <summary>
    ''' Appends a block for Effect at OnTime seconds and content row PosY and makes it the only
    ''' selection. As the last entry in Blocks, it draws over the others and FindBlock finds it
    ''' first.
    ''' </summary>
    Private Sub AddEffectToSequence(ByVal OnTime As Double, ByVal PosY As Single, ByVal Effect As TBaseEffect)
        If Common.ENGINE.AktSequence Is Nothing Then Exit Sub

        Call DeSelecteAllBlocks()

        'Neuen Block in die Sequence setzen
        Dim B As New TEffect_Sequence.TBlock
        'Eigenschaften in den neuen Block übertragen.
        With B
            .Caption = Effect.Name
            .Effect = Effect
            .EffectGUID = Effect.GUID
            .PositionY = PosY
            .StartTime = OnTime
            .Selected = True
        End With
        Common.ENGINE.AktSequence.Blocks.Add(B)

        pDraw.Refresh()

    End Sub

#End Region

    ''' <summary>
    ''' A plain click on the ruler sets the song position, just as a drag does.
    ''' </summary>
    Private Sub pTime_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pTime.MouseDown
        pTime_MouseMove(sender, e)
    End Sub

    ''' <summary>
    ''' Scrubs the song position with the left button, clamped to 0..SequenceLenght, and does
    ''' nothing to it while the sequence runs. Any move over the ruler takes focus.
    ''' </summary>
    Private Sub pTime_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pTime.MouseMove

        If Common.ENGINE.AktSequence Is Nothing Then Exit Sub
        pTime.Focus()
        If Common.ENGINE.AktSequence.State = TEffect_Sequence.EffectStates.IsRun Then Exit Sub
        If e.Button = Windows.Forms.MouseButtons.Left Then

            Dim P As Double = Me.PixelToTime(e.X) + Me.TimeLeft
            If P < 0 Then P = 0
            If P > Common.ENGINE.AktSequence.SequenceLenght Then P = Common.ENGINE.AktSequence.SequenceLenght
            Common.ENGINE.AktSequence.SongPosition = P
            RefreshAll()

        End If
    End Sub

    ''' <summary>
    ''' Press point in seconds and content pixels; the anchor corner of the rubber-band rectangle.
    ''' </summary>
    Private MemMouseTime As PointF
    ''' <summary>
    ''' Rubber-band rectangle in seconds and content pixels; Empty while no rectangle is being
    ''' drawn.
    ''' </summary>
    Private SelectionRect As RectangleF = RectangleF.Empty

    ''' <summary>
    ''' Records the press point for later moves. A left press without Ctrl picks the topmost block
    ''' under the cursor. Unless Shift is held or that block is already selected, the selection is
    ''' cleared first, so pressing on a selected block keeps the group together for moving. Ctrl
    ''' clicks are handled in MouseUp.
    ''' </summary>
    Private Sub pDraw_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseDown
        If Common.ENGINE.AktSequence Is Nothing Then Exit Sub
        Me.memX = e.X
        Me.memY = e.Y
        Dim T As Double = Me.PixelToTime(e.X) + Me.TimeLeft
        Dim Y As Single = e.Y + Me.VScrollBar1.Value
        Me.MemMouseTime = New PointF(CSng(T), CSng(Y))

        If e.Button = Windows.Forms.MouseButtons.Left And Not My.Computer.Keyboard.CtrlKeyDown Then
            'Block löschen/finden
            Dim B As TEffect_Sequence.TBlock = Me.FindBlock(T, Y)
            Dim BlockAlreadySelected As Boolean = False
            If Not B Is Nothing Then If B.Selected Then BlockAlreadySelected = True
            'Select
            If Not My.Computer.Keyboard.ShiftKeyDown And Not BlockAlreadySelected Then
                Me.DeSelecteAllBlocks()
            End If
            If Not B Is Nothing Then B.Selected = True
            ' Nothing here means the press was on empty space, so a left drag draws a selection
            ' rectangle instead of moving blocks.
            Me.LastFoundBlock = B
            pDraw.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Last mouse pixel position used for incremental deltas in MouseMove; reset to the current
    ''' position after each applied move step.
    ''' </summary>
    Private memX As Single
    Private memY As Single

    ''' <summary>
    ''' Block hit by the last left press, or Nothing; cleared on MouseUp.
    ''' </summary>
    Private LastFoundBlock As TEffect_Sequence.TBlock
    ''' <summary>
    ''' Latched once a drag passes 5 px, so later small moves keep moving; cleared on MouseUp.
    ''' </summary>
    Private CanMove As Boolean = False
    ''' <summary>
    ''' Updates the cursor time label and ruler marker and scrolls the view when a left drag leaves
    ''' pDraw. It then either extends the selection rectangle or moves the selected blocks, and a
    ''' right drag pans the view.
    ''' </summary>
    Private Sub pDraw_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseMove

        If Common.ENGINE.AktSequence Is Nothing Then Exit Sub
        pDraw.Focus()
        Dim T As Double = Me.PixelToTime(e.X) + Me.TimeLeft
        Dim Y As Single = e.Y + Me.VScrollBar1.Value
        Dim Offset_x As Single = 0
        Dim Offset_y As Single = 0

        Dim TC As New FennoZa.TimeCode(T, 25)
        Me.lblCursoPos.Text = TC.ToTimeCodeString

        pTime.Refresh()
        ' The marker is drawn straight onto the ruler after its repaint and is gone at the next
        ' repaint.
        Dim g As Graphics = pTime.CreateGraphics
        g.DrawLine(Pens.Yellow, e.X, 0, e.X, pTime.Height)
        g.Dispose()

        If e.Button = Windows.Forms.MouseButtons.Left Then

            'Ermittelung der Offsets
            'X
            If e.X > pDraw.Width Then
                ' Dragging past the right edge scrolls by the overshoot: 40 px beyond the edge at
                ' 80 px/s moves TimeLeft by 0.5 s. The overshoot is also added to the block move,
                ' until the right edge reaches one second past the sequence end.
                Dim d As Double = Me.PixelToTime(e.X - pDraw.Width)
                Me.TimeLeft += d
                Offset_x = e.X - pDraw.Width
                If Me.TimeLeft + Me.TimeWidth > (Common.ENGINE.AktSequence.SequenceLenght + 1) Then
                    Me.TimeLeft = Common.ENGINE.AktSequence.SequenceLenght + 1 - Me.TimeWidth
                    Offset_x = 0
                End If

                Dim n As Integer = CInt(Me.TimeLeft * 25)
                If n >= 0 And n <= Me.HScrollBar1.Maximum Then Me.HScrollBar1.Value = n
                Me.RefreshAll()

            ElseIf e.X < 0 Then
                ' The left edge works the same way and stops at 0.
                Dim d As Double = Me.PixelToTime(e.X)
                Me.TimeLeft += d
                Offset_x = e.X
                If Me.TimeLeft <= 0 Then
                    Me.TimeLeft = 0#
                    Offset_x = 0
                End If

                Dim n As Integer = CInt(Me.TimeLeft * 25)
                If n >= 0 And n <= Me.HScrollBar1.Maximum Then Me.HScrollBar1.Value = n
                Me.RefreshAll()
            End If
            'Y
            If e.Y < 0 Then
                ' A vertical overshoot scrolls by its pixel amount, clamped to the scroll range.
                Dim d As Single = e.Y
                Dim S As Single = Me.VScrollBar1.Value
                S += d
                Offset_y = e.Y
                If S <= 0 Then
                    S = 0
                    Offset_y = 0
                End If
                Me.VScrollBar1.Value = S
                Me.RefreshAll()
            ElseIf e.Y > pDraw.Height Then
                Dim d As Single = e.Y - pDraw.Height
                Dim S As Single = Me.VScrollBar1.Value
                S += d
                If S > Me.VScrollBar1.Maximum Then S = Me.VScrollBar1.Maximum
                Me.VScrollBar1.Value = S
                Offset_y = e.Y - pDraw.Height
                Me.RefreshAll()
            End If

            If Me.LastFoundBlock Is Nothing Then
                ' With no block under the press, the rectangle spans from the press point to the
                ' current point.
                Me.CreateSelectionFrame(MemMouseTime, New PointF(CSng(T), Y))
                RefreshAll()
            End If

        End If


        'Verschieben
        If e.Button = Windows.Forms.MouseButtons.Left And Not Me.LastFoundBlock Is Nothing Then

            'OFFSETS in Sekunden und in Pixeln.
            Dim X_px As Single = e.X + Offset_x - Me.memX
            ' Pixel movement since the last applied step, including any edge overshoot.
            Dim Y_px As Single = e.Y + Offset_y - Me.memY

            ' Moving starts only once the pointer is more than 5 px from the press, which ignores
            ' jitter: an offset of 3, 4 px is exactly 5 and does not start it.
            Dim deltaMouse As Single = Math.Sqrt((X_px ^ 2) + (Y_px ^ 2))

            If deltaMouse > 5 Or CanMove = True Then
                CanMove = True
                'Neue MemValues
                Me.memX = e.X
                Me.memY = e.Y

                ' Deltas go to every selected block; Y stays in pixels and is snapped to rows on
                ' MouseUp.
                Dim deltaTime As Double = Me.PixelToTime(X_px)
                Dim deltaY As Double = (Y_px)
                Me.MoveSelectedBlocks(deltaTime, deltaY)

                pDraw.Refresh()
                pTime.Refresh()
            End If


        End If

        'Bewegen
        If e.Button = Windows.Forms.MouseButtons.Right Then

            ' Right drag pans: moving the mouse right shows earlier times and moving it down shows
            ' higher rows, clamped to the scroll ranges.
            Dim X_px As Single = e.X + Offset_x - Me.memX
            Dim Y_px As Single = e.Y + Offset_y - Me.memY
            Me.memX = e.X
            Me.memY = e.Y

            Dim deltaTime As Double = Me.PixelToTime(X_px)
            Dim deltaY As Double = Y_px

            Me.TimeLeft -= deltaTime
            If Me.TimeLeft < 0 Then
                Me.TimeLeft = 0
            End If
            ' The upper clamp matches HScrollBar1.Maximum, so TimeLeft never goes past the scroll
            ' range.
            If Int(Me.TimeLeft * 25) > Me.HScrollBar1.Maximum Then
                Me.TimeLeft = Me.HScrollBar1.Maximum / 25
            End If

            Me.HScrollBar1.Value = CInt(Int(Me.TimeLeft * 25))
            Dim d As Integer = CInt(Me.VScrollBar1.Value)
            d -= deltaY
            If d > Me.VScrollBar1.Maximum Then d = Me.VScrollBar1.Maximum
            If d < 0 Then d = 0
            Me.VScrollBar1.Value = d

            Me.RefreshAll()
        End If


    End Sub

    ''' <summary>
    ''' Ends a gesture. Ctrl+left toggles the block under the cursor, a right release over a block
    ''' opens the context menu, and a left release applies the rubber-band selection; then blocks
    ''' are snapped to rows and the drag state is cleared.
    ''' </summary>
    Private Sub pDraw_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseUp
        If Common.ENGINE.AktSequence Is Nothing Then Exit Sub
        Me.CanMove = False
        Dim T As Double = Me.PixelToTime(e.X) + Me.TimeLeft
        Dim Y As Single = e.Y + Me.VScrollBar1.Value

        If e.Button = Windows.Forms.MouseButtons.Left And My.Computer.Keyboard.CtrlKeyDown Then
            'Block löschen/finden!!!!
            Dim B As TEffect_Sequence.TBlock = Me.FindBlock(T, Y)
            If Not B Is Nothing Then B.Selected = Not B.Selected
        End If

        If e.Button = Windows.Forms.MouseButtons.Right Then
            If Not FindBlock(T, Y) Is Nothing Then
                'Kontextmenü
                cm1.Show(MousePosition)
                ' Returning here skips the row snap and the reset below.
                Exit Sub
            End If
        End If

        If e.Button = Windows.Forms.MouseButtons.Left And Not Me.SelectionRect.IsEmpty Then Me.SelectFromRect(Me.SelectionRect)

        'Selektierungsrechteck.
        Me.LastFoundBlock = Nothing
        Me.QuantizeYPos()
        Me.SelectionRect = RectangleF.Empty
        pDraw.Refresh()
    End Sub

    ''' <summary>
    ''' Turns two corners into a rectangle with non-negative width and height, whichever way the
    ''' drag went. A press at (5 s, 100) and a move to (3 s, 40) give X 3, Y 40, W 2, H 60.
    ''' </summary>
    Private Sub CreateSelectionFrame(ByVal MouseDownPos As PointF, ByVal MouseMovePos As PointF)
        Dim X As Single = MouseDownPos.X
        Dim Y As Single = MouseDownPos.Y
        Dim R As Single = MouseMovePos.X
        Dim B As Single = MouseMovePos.Y
        If R < X Then
            X = MouseMovePos.X
            R = MouseDownPos.X
        End If
        If B < Y Then
            Y = MouseMovePos.Y
            B = MouseDownPos.Y
        End If
        Dim W As Single = R - X
        Dim H As Single = B - Y
        Me.SelectionRect = New RectangleF(X, Y, W, H)
    End Sub

#Region "Selektieren"
    ''' <summary>
    ''' Clears Selected on every block; does nothing when no sequence is loaded.
    ''' </summary>
    Private Sub DeSelecteAllBlocks()
        If Common.ENGINE.AktSequence Is Nothing Then Exit Sub
        For Each Blk As TEffect_Sequence.TBlock In Common.ENGINE.AktSequence.Blocks
            'New DeSelect
            Blk.Selected = False
        Next
    End Sub

    ''' <summary>
    ''' Searches a reversed copy of Blocks, so where blocks overlap the last one, which PaintBlock
    ''' draws on top, wins. Points on the edges count as hits.
    ''' </summary>
    Private Function FindBlock(ByVal T As Double, ByVal cmy As Single) As TEffect_Sequence.TBlock
        Dim dumlist As New List(Of TEffect_Sequence.TBlock)
        dumlist.AddRange(Common.ENGINE.AktSequence.Blocks)
        dumlist.Reverse()
        For Each Blk As TEffect_Sequence.TBlock In dumlist

            'Block finden
            Dim btl As Double 'visible length, min. visible 0.1
            btl = Blk.FadeTime + Blk.DelayTime
            If btl < 0.1 Then btl = 0.1

            If T >= Blk.StartTime And T <= Blk.StartTime + btl Then
                If cmy >= Blk.PositionY And cmy <= Blk.PositionY + Me.BlockHeight Then
                    Return Blk
                End If
            End If
        Next
        Return Nothing
    End Function
#End Region

#Region "BlockMove"

    ''' <summary>
    ''' Moves every selected block by the same delta, or none of them. If any block would start
    ''' before 0, end after SequenceLenght, rise above 0 or drop below the scrollable height, the
    ''' whole step is dropped, which keeps a group's layout intact.
    ''' </summary>
    Private Sub MoveSelectedBlocks(ByVal deltaTime As Double, ByVal deltaY As Single)
        Dim allowed As Boolean = True
        For Each Blk As TEffect_Sequence.TBlock In Common.ENGINE.AktSequence.Blocks
            If Blk.Selected Then

                Dim tempbt As Double = Blk.StartTime + deltaTime
                Dim tempy As Single = Blk.PositionY + deltaY

                If tempbt < 0 Then allowed = False
                If tempy < 0 Then allowed = False
                Dim btl As Double 'visible length, min. visible 0.1
                btl = Blk.FadeTime + Blk.DelayTime
                If btl < 0.1 Then btl = 0.1
                If tempbt + btl > Common.ENGINE.AktSequence.SequenceLenght Then allowed = False
                If tempy + Me.BlockHeight > (pDraw.Height + VScrollBar1.Maximum) Then allowed = False
            End If
        Next

        If Not allowed Then Exit Sub
        For Each Blk As TEffect_Sequence.TBlock In Common.ENGINE.AktSequence.Blocks
            If Blk.Selected Then
                Blk.StartTime += deltaTime
                Blk.PositionY += deltaY
            End If

        Next

    End Sub

#End Region


    ''' <summary>
    ''' Snaps each PositionY to a multiple of 22 px by rounding: 50 gives 44 and 60 gives 66.
    ''' </summary>
    Private Sub QuantizeYPos()
        For Each Blk As TEffect_Sequence.TBlock In Common.ENGINE.AktSequence.Blocks
            Blk.PositionY = CInt(Blk.PositionY / 22) * 22
        Next
    End Sub

#Region "Options"

    ''' <summary>
    ''' After the modal settings dialog, the labels and the horizontal range are rebuilt from the
    ''' sequence.
    ''' </summary>
    Private Sub btnSeqSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeqSettings.Click
        Dim frm As New frmSeqSettings
        frm.ShowDialog(Common.MainForm)
        frm.Dispose()
        Me.ShowValues()

        ' Same range formula as SetCurrentSequence, with the integer result floored at 0.
        Dim maxi As Integer = (Common.ENGINE.AktSequence.SequenceLenght - Me.TimeWidth + 1) * 25
        If maxi < 0 Then maxi = 0
        Me.HScrollBar1.Maximum = maxi
        Me.RefreshAll()
    End Sub

    ''' <summary>
    ''' Shows audio length, sequence length and audio start as time codes, plus the sequence name;
    ''' needs a loaded sequence.
    ''' </summary>
    Private Sub ShowValues()
        Dim T As New FennoZa.TimeCode(Common.ENGINE.AktSequence.AudioLenght, 25)
        Me.lblAudioLenght.Text = T.ToTimeCodeString
        T = New FennoZa.TimeCode(Common.ENGINE.AktSequence.SequenceLenght, 25)
        Me.lblSeqLenght.Text = T.ToTimeCodeString
        T = New FennoZa.TimeCode(Common.ENGINE.AktSequence.AudioStartTime, 25)
        Me.lblAudioStartTime.Text = T.ToTimeCodeString
        Me.lblSeqName.Text = Common.ENGINE.AktSequence.Name
    End Sub


#End Region

#Region "Stream Controls"
    Private Sub SpoolTimerTick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim speed As Double = 5 'Geschwindigkeit des Balken in px pro Tick
        ' One spool step is 5 screen pixels converted to seconds at the current zoom, so spooling
        ' crosses the view at the same pace at any zoom.
        Dim deltatime As Double = Me.PixelToTime(speed)

        ' Tag 1 spools forward and 2 spools back. Any other Tag, including Nothing, makes a tick
        ' do nothing.
        If Me.SpoolTimer.Tag = 1 Then
            ' Forward steps stop when the next step would pass SequenceLenght, so the position can
            ' end just short of the exact end.
            Dim nt As Double = Common.ENGINE.AktSequence.SongPosition + deltatime
            If nt <= Common.ENGINE.AktSequence.SequenceLenght Then
                Common.ENGINE.AktSequence.SongPosition = nt
            End If

        ElseIf Me.SpoolTimer.Tag = 2 Then
            Dim nt As Double = Common.ENGINE.AktSequence.SongPosition - deltatime
            ' Backward steps stop short of going below 0.
            If nt >= 0 Then Common.ENGINE.AktSequence.SongPosition = nt
        End If

    End Sub


#End Region

#Region "Sequence Copy / Paste"
    ''' <summary>
    ''' Deletes the selected blocks after a Yes/No prompt. The selection is gathered into a list
    ''' first so that Blocks is not changed while it is being enumerated. It is also reached from
    ''' the Delete key with Nothing arguments.
    ''' </summary>
    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem.Click
        If Common.ENGINE.AktSequence Is Nothing Then Exit Sub
        'Auflisten
        Dim L As New List(Of TEffect_Sequence.TBlock)
        For Each B As TEffect_Sequence.TBlock In Common.ENGINE.AktSequence.Blocks
            If B.Selected Then
                L.Add(B)
            End If
        Next
        If L.Count <= 0 Then
            Exit Sub
        End If
        If MsgBox("Delete selected Blocks", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.Yes Then
            For Each B As TEffect_Sequence.TBlock In L
                Common.ENGINE.AktSequence.Blocks.Remove(B)
            Next
            RefreshAll()
        End If
    End Sub

    ''' <summary>
    ''' Adds a copy of each selected block 0.2 s later with a fresh GUID and deselects the original.
    ''' The list is gathered first because Blocks grows inside the loop.
    ''' </summary>
    Private Sub DuplicateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DuplicateToolStripMenuItem.Click
        'Auflisten
        Dim L As New List(Of TEffect_Sequence.TBlock)
        For Each B As TEffect_Sequence.TBlock In Common.ENGINE.AktSequence.Blocks
            If B.Selected Then
                L.Add(B)
            End If
        Next
        If L.Count <= 0 Then
            Exit Sub
        End If
        For Each B As TEffect_Sequence.TBlock In L
            Dim CLB As TEffect_Sequence.TBlock = B.Clone
            B.Selected = False
            CLB.GUID = System.Guid.NewGuid.ToString
            CLB.StartTime += 0.2
            Common.ENGINE.AktSequence.Blocks.Add(CLB)

        Next
        RefreshAll()
    End Sub

    ''' <summary>
    ''' Opens the same property page as a double-click on pDraw.
    ''' </summary>
    Private Sub PropertiesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SequencePropertiesToolStripMenuItem.Click
        pDraw_MouseDoubleClick(Nothing, Nothing)
    End Sub
#End Region

#Region "Stream Play Button"

    ''' <summary>
    ''' Locks the editing panels and navigation buttons while playing (True) and unlocks them
    ''' (False); btnPlay and btnStop stay usable.
    ''' </summary>
    Private WriteOnly Property PlayState() As Boolean
        'PlayState
        Set(ByVal value As Boolean)
            pDraw.Enabled = Not value
            pAudio.Enabled = Not value
            pTime.Enabled = Not value
            btnFirst.Enabled = Not value
            btnLast.Enabled = Not value
            btnPrev.Enabled = Not value
            btnFWD.Enabled = Not value
        End Set
    End Property

    ''' <summary>
    ''' Toggles playback: starts the sequence against the engine's time and output buffer unless it
    ''' is running, in which case it pauses it.
    ''' </summary>
    Private Sub btnPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlay.Click
        If Common.ENGINE.AktSequence.State <> TEffect_Sequence.EffectStates.IsRun Then
            'Stopped, Start
            Common.ENGINE.AktSequence.EffectStart(Common.ENGINE.SYSTIME, Common.ENGINE.OUTPUTBUFFER)
            Me.PlayState = True
        Else
            'Playing, Pause
            Common.ENGINE.AktSequence.EffectPause(Common.ENGINE.SYSTIME, Common.ENGINE.OUTPUTBUFFER)
            Me.PlayState = False
        End If
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        ' A press while the sequence is not stopped stops it and homes; a press when it is already
        ' stopped also rewinds to 0 and scrolls back to the start.
        If Common.ENGINE.AktSequence.State <> TEffect_Sequence.EffectStates.IsStop Then
            'Playing, Stop
            Common.ENGINE.AktSequence.EffectStop(Common.ENGINE.SYSTIME, Common.ENGINE.OUTPUTBUFFER)
            Tools.HomeAll()
            RefreshAll()
            Me.PlayState = False
        Else

            Common.ENGINE.AktSequence.EffectStop(Common.ENGINE.SYSTIME, Common.ENGINE.OUTPUTBUFFER)
            Me.TimeLeft = 0
            Common.ENGINE.AktSequence.SongPosition = 0
            HScrollBar1.Value = HScrollBar1.Minimum
            Tools.HomeAll()
            RefreshAll()
            Me.PlayState = False
        End If
    End Sub

    ''' <summary>
    ''' Jumps to the start; ignored while running.
    ''' </summary>
    Private Sub btnFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirst.Click
        If Common.ENGINE.AktSequence.State = TEffect_Sequence.EffectStates.IsRun Then Exit Sub
        Me.TimeLeft = 0
        Common.ENGINE.AktSequence.SongPosition = 0
    End Sub

    ''' <summary>
    ''' Jumps to the end and scrolls so that the end plus one second sits at the right edge: length
    ''' 60 and width 10 give TimeLeft 51, floored at 0.
    ''' </summary>
    Private Sub btnLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLast.Click
        If Common.ENGINE.AktSequence.State = TEffect_Sequence.EffectStates.IsRun Then Exit Sub
        Common.ENGINE.AktSequence.SongPosition = Common.ENGINE.AktSequence.SequenceLenght
        Me.TimeLeft = Common.ENGINE.AktSequence.SequenceLenght + 1 - Me.TimeWidth
        If Me.TimeLeft < 0 Then Me.TimeLeft = 0
        RefreshAll()

    End Sub

    ''' <summary>
    ''' Holding the button spools forward; the immediate tick makes a short click move one step
    ''' before the timer fires.
    ''' </summary>
    Private Sub btnFWD_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnFWD.MouseDown
        Me.SpoolTimer.Tag = 1
        SpoolTimerTick(Nothing, Nothing)
        SpoolTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Releasing the button clears the direction and stops the timer, which ends spooling.
    ''' </summary>
    Private Sub btnFWD_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnFWD.MouseUp
        Me.SpoolTimer.Tag = Nothing
        SpoolTimer.Enabled = False
    End Sub

    Private Sub btnPrev_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnPrev.MouseDown
        Me.SpoolTimer.Tag = 2
        SpoolTimerTick(Nothing, Nothing)
        SpoolTimer.Enabled = True
    End Sub

    Private Sub btnPrev_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnPrev.MouseUp
        Me.SpoolTimer.Tag = Nothing
        SpoolTimer.Enabled = False
    End Sub

#End Region

    ''' <summary>
    ''' Clicks on pDraw are handled through MouseDown and MouseUp.
    ''' </summary>
    Private Sub pDraw_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pDraw.Click
    End Sub

    Private Sub pAudio_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pAudio.Click
    End Sub

    Private Sub pnScreen_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs) Handles pnScreen.GiveFeedback

    End Sub

    Private Sub pnScreen_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnScreen.Paint

    End Sub

    Private Sub pnScreen_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles pnScreen.PreviewKeyDown

    End Sub

    Private Sub frmSequencer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

    End Sub

    Private Sub frmSequencer_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

    End Sub

    Private Sub frmSequencer_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

    End Sub
End Class
