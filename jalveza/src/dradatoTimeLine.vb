' A scrollable timeline control that draws a time scale, a stretched waveform image, cue markers
' and a playhead. It maps seconds to pixels through TimeLeft (the time at the left edge) and
' TimeWidth (the seconds across the full width). Mouse presses split at 55% of the height: above
' the split, a press or drag moves the playhead; below it, a press either picks cue markers to
' drag or starts scrolling the view. On release, a scroll drag continues as an eased glide, in
' which a timer moves TimeLeft toward ScrollToLeftTime, and every cue time is passed through
' TimeCode. Changes are reported through ScrollLeftTime, ScrollSongposition and CueTimeChange.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Image
Imports System.Math
Imports FennoZa

Public Class dradatoTimeline

    Private _TimeLeft As Double = 0
    Public Property TimeLeft() As Double
        Get
            Return _TimeLeft
        End Get
        Set(ByVal value As Double)
            _TimeLeft = value
            ' Keeping the glide target equal to the new value stops a running glide from pulling
            ' TimeLeft back toward an older target. The ScrollLeftTime event is not raised here.
            ScrollToLeftTime = _TimeLeft
            Me.Refresh()
        End Set
    End Property

    Private _TimeWidth As Double = 10
    Public Property TimeWidth() As Double
        Get
            Return _TimeWidth
        End Get
        Set(ByVal value As Double)
            _TimeWidth = value
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Playhead time in seconds. Setting it through the property only repaints; ScrollSongposition
    ''' is raised only from mouse input.
    ''' </summary>
    Private _SongPosition As Double = 0

    Public Property SongPosition() As Double
        Get
            Return _SongPosition
        End Get
        Set(ByVal value As Double)
            _SongPosition = value
            Me.Refresh()
        End Set
    End Property

    Private _ScalaLineColor As Color = Color.Gray

    Public Property ScalaLineColor() As System.Drawing.Color
        Get
            Return _ScalaLineColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _ScalaLineColor = value
            Me.Refresh()
        End Set
    End Property

    Public Event ScrollLeftTime(ByVal sender As Object, ByVal newLeftTime As Double)
    Public Event ScrollSongposition(ByVal sender As Object, ByVal newSongPosition As Double)
    Public Event CueTimeChange(ByVal CueGUID As String, ByVal NewTime As Double)

    ''' <summary>
    ''' curMemX holds the X of the last handled mouse event, so each move applies only the change
    ''' since then. LastDeltaTime keeps the most recent scroll step in seconds for the glide after
    ''' release.
    ''' </summary>
    Private curMemX As Single = 0
    Private LastDeltaTime As Double = 0

    Private STimer As Timer = New Timer()

    ''' <summary>
    ''' Each tick closes one tenth of the distance to ScrollToLeftTime, so the glide slows as it
    ''' nears the target. Example: a remaining distance of 1 s moves 0.1 s, then 0.09 s, and so on.
    ''' Once the distance measured before the step is under 0.01 s, TimeLeft snaps to the target and
    ''' the timer stops.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim d As Double = ScrollToLeftTime - _TimeLeft
        Dim newd As Double = d / 10

        _TimeLeft += newd

        If Abs(d) < 0.01 Then
            _TimeLeft = ScrollToLeftTime
            STimer.Enabled = False
        End If

        Me.Refresh()
        RaiseEvent ScrollLeftTime(Me, _TimeLeft)
    End Sub

    ''' <summary>
    ''' The TimeLeft setter and the scroll drag set this to the current value, so the timer glides
    ''' only toward the target set on mouse release.
    ''' </summary>
    Private ScrollToLeftTime As Double = 0

    Private _WaveImage As Bitmap = Nothing
    Private _AudioLenght As Double = 0
    Private _AudioStartTime As Double = 0

    ''' <summary>
    ''' The bitmap is stretched over secAudioLenght seconds of timeline, starting at AudioStartTime,
    ''' so its pixel width changes with TimeWidth.
    ''' </summary>
    Public Sub SetWaveImage(ByVal Img As Bitmap, ByVal secAudioLenght As Double)
        _WaveImage = Img
        _AudioLenght = secAudioLenght
        Me.Refresh()
    End Sub

    Public Property AudioStartTime() As Double
        Get
            Return _AudioStartTime
        End Get
        Set(ByVal value As Double)
            _AudioStartTime = value
            Me.Refresh()
        End Set
    End Property

    Public Sub New()
        InitializeComponent()

        AddHandler STimer.Tick, AddressOf Timer_Tick
        STimer.Interval = 30
        STimer.Enabled = False
    End Sub

    Private DownArea As Integer = 0

    ''' <summary>
    ''' One cue on the timeline. OnTime is in seconds, and Selected starts False for a new marker.
    ''' </summary>
    Public Class dradatoTimeLineMarker
        Public OnTime As Double
        Public Name As String
        Public CueGUID As String
        Public Enabled As Boolean
        Public Selected As Boolean
        Public Sub New(ByVal mTime As Double, ByVal mName As String, ByVal mCueGUID As String, ByVal mEnabled As Boolean)
            OnTime = mTime
            Name = mName
            CueGUID = mCueGUID
            Enabled = mEnabled
        End Sub
    End Class

    Private _AllCueMarker As New List(Of dradatoTimeLineMarker)

    Private FoundCueMarker As dradatoTimeLineMarker

    Private Sub dradatoTimeline_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        curMemX = e.X
        LastDeltaTime = 0

        ' Rows at or below 55% of the height belong to the scroll and cue area (DownArea 1); this
        ' is the same line PaintAudio draws as the split. Rows above it move the playhead.
        Dim s As Single = Height * 0.55

        If e.Y >= s Then
            DownArea = 1
        Else
            DownArea = 0
        End If
        FoundCueMarker = Nothing
        ' Cues are picked only between the split and the bottom of the cue images (PaintCueMarker). A
        ' lower-area press outside that band leaves FoundCueMarker Nothing, so the drag scrolls.
        If DownArea = 1 And e.Y < Height * 0.65 + 25 Then
            Dim newMarker As dradatoTimeLineMarker = FindCueMarker(PixelToTime(e.X) + _TimeLeft)
            ' With neither Shift nor Ctrl held, a press clears the selection first, so a plain
            ' click selects only the hit cue or nothing. Shift adds the hit cue and Ctrl toggles
            ' it.
            If Not My.Computer.Keyboard.ShiftKeyDown And Not My.Computer.Keyboard.CtrlKeyDown Then
                DeSelectAllCueMarker()
            End If
            If Not newMarker Is Nothing Then
                If Not My.Computer.Keyboard.CtrlKeyDown Then
                    newMarker.Selected = True
                Else
                    newMarker.Selected = Not newMarker.Selected
                End If
            End If
            FoundCueMarker = newMarker
        End If

        ' Handles the press as a first move, so a click in the upper area moves the playhead at
        ' once. LastDeltaTime was reset above, so a click without a drag or a cue drag leaves no
        ' momentum.
        dradatoTimeline_MouseMove(sender, e)
    End Sub

    ''' <summary>
    ''' Returns the live list, not a copy, so callers add or remove markers directly and the change
    ''' shows on the next repaint.
    ''' </summary>
    Public ReadOnly Property CueMarker() As List(Of dradatoTimeLineMarker)
        Get
            Return _AllCueMarker
        End Get
    End Property

    ''' <summary>
    ''' Each flag is True while a left-button drag has the pointer beyond the matching edge of the
    ''' control; both reset on mouse release.
    ''' </summary>
    Private _ScrollLeft As Boolean = False
    Private _ScrollRight As Boolean = False
    Public ReadOnly Property ScrollLeft() As Boolean
        Get
            Return _ScrollLeft
        End Get
    End Property
    Public ReadOnly Property ScrollRight() As Boolean
        Get
            Return _ScrollRight
        End Get
    End Property


    ''' <summary>
    ''' Acts only while the left button is held. The press fixes one of three modes: a lower-area
    ''' press with no cue hit scrolls, a lower-area press with a cue hit drags the selected cues,
    ''' and an upper-area press moves the playhead.
    ''' </summary>
    Private Sub dradatoTimeline_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then

            If e.X > Width Then
                _ScrollRight = True
            Else
                _ScrollRight = False
            End If

            If e.X < 0 Then
                _ScrollLeft = True
            Else
                _ScrollLeft = False
            End If

            If DownArea = 1 And FoundCueMarker Is Nothing Then
                ' Dragging right moves the view earlier in time. Example: Width 500 and TimeWidth
                ' 10 give 50 px per second, so a 25 px move to the right takes 0.5 s off TimeLeft,
                ' clamped at 0.
                Dim d As Single = e.X - curMemX
                Dim dt As Double = PixelToTime(d)
                LastDeltaTime = dt

                curMemX = e.X

                _TimeLeft -= dt

                If _TimeLeft < 0 Then
                    _TimeLeft = 0
                End If

                ScrollToLeftTime = _TimeLeft
                Me.Refresh()

                RaiseEvent ScrollLeftTime(Me, _TimeLeft)

            Else
                If DownArea = 1 And Not FoundCueMarker Is Nothing Then
                    ' Uses the same pixel-to-time step as scrolling but leaves LastDeltaTime at 0,
                    ' so releasing a cue drag starts no glide.
                    Dim d As Single = e.X - curMemX
                    Dim dt As Double = PixelToTime(d)
                    curMemX = e.X
                    MoveAllSelectedCueMarker(dt)

                    Me.Refresh()


                Else
                    If DownArea = 0 Then
                        ' The playhead time is the left-edge time plus the pointer's offset,
                        ' passed through TimeCode at 25 before it is stored. A pointer left of the
                        ' control gives a negative time, which is clamped to 0.
                        Dim t As Double = _TimeLeft + PixelToTime(e.X)

                        Dim tc As New TimeCode(t, 25)

                        _SongPosition = TimeCode.ToSeconds(tc)

                        If _SongPosition < 0 Then
                            _SongPosition = 0
                        End If

                        Me.Refresh()
                        RaiseEvent ScrollSongposition(Me, _SongPosition)

                    End If
                End If
            End If
        End If

    End Sub
    Private Sub dradatoTimeline_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim s As Single = Height * 0.55
            If e.Y > s Then
                ' The glide target lies five last drag steps further in the drag's direction.
                ' Example: a last step of 0.08 s puts the target 0.4 s beyond the current
                ' TimeLeft, never below 0. The test uses the release row, not DownArea.
                ScrollToLeftTime = Max(0, _TimeLeft - (LastDeltaTime * 5))
                STimer.Interval = 1
                STimer.Enabled = True
            End If
        End If
        QuantizeCueMarker()
        _ScrollLeft = False
        _ScrollRight = False

        Me.Refresh()
    End Sub

    Private Sub dradatoTimeline_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        ' A negative TimeLeft is clamped here. Nothing is drawn
        ' before time 0.
        If _TimeLeft < 0 Then
            _TimeLeft = 0
        End If

        ' The playhead is drawn last so it lies over the cues, the waveform and the scale.
        PaintScala(e.Graphics)
        PaintAudio(e.Graphics)
        PaintCueMarker(e.Graphics)
        PaintSongposition(e.Graphics)
    End Sub

    ''' <summary>
    ''' Picks a labelled major step and a minor step from the visible span. Up to 3 s gives 1 s and
    ''' 0.04 s, up to 30 s gives 1 s and 0.5 s, up to 300 s gives 10 s and 1 s, and beyond that 60 s
    ''' and 10 s.
    ''' </summary>
    Private Sub PaintScala(ByVal g As Graphics)
        Dim Linestep As Double = 1
        Dim MinorLineStep As Double = 0.04

        If _TimeWidth <= 3 Then
            Linestep = 1
            MinorLineStep = 0.04
        End If
        If _TimeWidth > 3 And _TimeWidth <= 30 Then
            Linestep = 1
            MinorLineStep = 0.5
        End If

        If _TimeWidth > 30 And _TimeWidth <= 300 Then
            Linestep = 10
            MinorLineStep = 1
        End If

        If _TimeWidth > 300 Then
            Linestep = 60
            MinorLineStep = 10
        End If

        ' The range starts one major step before the step at or below TimeLeft and ends one step
        ' after the visible end, so ticks and labels at both edges are not cut off. Example:
        ' TimeLeft 12.3, TimeWidth 60 and a step of 10 give 0 to 80.
        Dim fromT As Double = (Int(_TimeLeft / Linestep) * Linestep) - Linestep
        Dim toT As Double = (Int((_TimeLeft + _TimeWidth) / Linestep) * Linestep) + Linestep

        Dim scalaPen As New Pen(_ScalaLineColor)

        If MinorLineStep > 0 Then

            For t As Double = fromT To toT Step MinorLineStep
                Dim ctime As New TimeCode(t, 25)
                Dim ts As Double = TimeCode.ToSeconds(ctime)

                Dim d As Single = TimeToPixel(ts - _TimeLeft)

                g.DrawLine(scalaPen, d, 5, d, 15)
            Next
        End If

        For t1 As Double = fromT To toT Step Linestep

            Dim ctime As New TimeCode(t1, 25)
            Dim ts As Double = TimeCode.ToSeconds(ctime)

            Dim d As Single = TimeToPixel(ts - _TimeLeft)

            g.DrawLine(scalaPen, d, 5, d, 20)

            Dim cts As String = ctime.ToTimeCodeString

            Dim sm As SizeF = g.MeasureString(cts, Font)

            ' Centres the label on its tick.
            Dim tzd As Single = d - (sm.Width / 2)

            g.DrawString(cts, Font, Brushes.White, tzd, 25)
        Next

        scalaPen.Dispose()

    End Sub

    Private Sub PaintAudio(ByVal g As Graphics)
        Using scalePen As New Pen(Color.FromArgb(150, 150, 150))
            g.DrawLine(scalePen, 0, 40, Width, 40)
        End Using

        ' Split line at 55% of the height; the mouse handlers use the same fraction to pick the
        ' area.
        Dim my As Single = Height * 0.55F

        Using splitPen As New Pen(Color.FromArgb(80, 80, 80))
            g.DrawLine(splitPen, 0, my, Width, my)
        End Using

        If Not _WaveImage Is Nothing Then
            ' The waveform fills the band from just under the line at y 40 down to the split, with
            ' its left edge at AudioStartTime on the visible scale.
            Dim px_width As Single = TimeToPixel(_AudioLenght)
            Dim px_start As Single = TimeToPixel(_AudioStartTime - TimeLeft)
            g.DrawImage(_WaveImage, px_start, 41, px_width, my - 41)
        End If

    End Sub

    ''' <summary>
    ''' Draws only markers whose OnTime lies inside the visible span. The colour rules run in order,
    ''' so later ones win: blue, then yellow if selected, dark if disabled, and red with the hot
    ''' image when the playhead sits exactly on the cue.
    ''' </summary>
    Private Sub PaintCueMarker(ByVal g As Graphics)

        Dim ScaleX As Single = 1
        Dim ScaleY As Single = 1

        ' Inside a ScalePanel, the cue image and its offset are scaled by the panel's factors.
        If TypeOf Me.Parent Is ScalePanel Then
            Dim SCP As ScalePanel = Me.Parent
            ScaleX = SCP.ScaleFactorX
            ScaleY = SCP.ScaleFactorY
        End If

        For Each m As dradatoTimeLineMarker In _AllCueMarker
            If m.OnTime >= _TimeLeft And m.OnTime <= _TimeLeft + _TimeWidth Then
                Dim CueImage As Image = My.Resources.CueButton
                Dim px_pos As Single = TimeToPixel(m.OnTime - _TimeLeft)

                Dim mBrush As New SolidBrush(Color.FromArgb(0, 50, 150))

                If m.Selected Then
                    mBrush.Color = Color.FromArgb(255, 255, 0)
                End If

                If Not m.Enabled Then
                    mBrush.Color = Color.FromArgb(30, 31, 32)
                End If

                If _SongPosition = m.OnTime Then
                    mBrush.Color = Color.FromArgb(200, 0, 0)
                    CueImage.Dispose()
                    CueImage = My.Resources.CueButton_Hot
                    If Not m.Enabled Then
                        mBrush.Color = Color.FromArgb(200, 0, 0)
                    End If
                End If

                ' The image spans from 30 scaled pixels left of the cue line to 10 scaled pixels
                ' right of it; FindCueMarker picks within 35 px left of the line.
                Dim PPosX As Single = px_pos - (30 * ScaleX)
                Dim PPosY As Single = Height * 0.65

                ' A disabled cue gets only a line from the split up to y 2, with no image.
                If Not m.Enabled Then
                    PPosY = Height * 0.55
                End If

                Dim mPen As New Pen(mBrush.Color)

                g.DrawLine(mPen, px_pos, PPosY, px_pos, 2)

                If m.Enabled Then
                    g.DrawImage(CueImage, PPosX, PPosY - 15, 40 * ScaleX, 40 * ScaleY)
                End If

                mPen.Dispose()
                mBrush.Dispose()
                CueImage.Dispose()

            End If
        Next

    End Sub

    ''' <summary>
    ''' Draws a 2 px yellow line over the full height at the playhead's time.
    ''' </summary>
    Private Sub PaintSongposition(ByVal g As Graphics)
        Dim px_pos As Single = TimeToPixel(_SongPosition - TimeLeft)

        Dim yellowpen As New Pen(Brushes.Yellow, 2)
        g.DrawLine(yellowpen, px_pos, 0, px_pos, Height)
        yellowpen.Dispose()

    End Sub

    ''' <summary>
    ''' Width / TimeWidth is pixels per second. Example: Width 800 and TimeWidth 10 give 80 px/s, so
    ''' 2.5 s maps to 200 px. The division is done in Double, so a zero TimeWidth gives infinity
    ''' rather than an exception.
    ''' </summary>
    Private Function TimeToPixel(ByVal T As Double) As Single
        Return (Width / TimeWidth) * T
    End Function

    Private Function PixelToTime(ByVal px As Single) As Double
        Return (_TimeWidth / Width) * px
    End Function

    ''' <summary>
    ''' Returns the first enabled marker in list order whose line lies 0 to 35 px right of the given
    ''' time, which matches a click on the image left of the line. Disabled markers are never
    ''' picked.
    ''' </summary>
    Private Function FindCueMarker(ByVal OnTime As Double) As dradatoTimeLineMarker
        Dim findRange As Double = PixelToTime(35)

        For Each m As dradatoTimeLineMarker In CueMarker
            If OnTime >= m.OnTime - findRange And OnTime <= m.OnTime And m.Enabled Then
                Return m
            End If
        Next

        Return Nothing

    End Function

    Private Sub DeSelectAllCueMarker()
        For Each m As dradatoTimeLineMarker In CueMarker
            m.Selected = False
        Next
    End Sub

    ''' <summary>
    ''' Moves each selected marker by deltaTime unless an enabled neighbour within 0.2 s lies in the
    ''' direction of travel; a neighbour at the same time or behind never blocks. Distances are
    ''' measured from the current OnTime, before the step. Example: with A at 1.0 and B at 1.1 both
    ''' selected and moving +0.05, B blocks A, while B, with A behind it, moves to 1.15.
    ''' CueTimeChange is raised for each marker that moves.
    ''' </summary>
    Private Sub MoveAllSelectedCueMarker(ByVal deltaTime As Double)
        For i = 0 To CueMarker.Count - 1
            Dim validPosition = True
            If CueMarker(i).Selected Then
                Dim NewTime As Double = CueMarker(i).OnTime + deltaTime
                'Check AntiBlockage
                For Each mb As dradatoTimeLineMarker In CueMarker
                    If Not mb Is CueMarker(i) And mb.Enabled Then
                        Dim difTime As Double = mb.OnTime - CueMarker(i).OnTime
                        If Abs(difTime) < 0.2 Then
                            validPosition = False
                        End If
                        If difTime > 0 And deltaTime < 0 Then
                            validPosition = True
                        End If
                        If difTime < 0 And deltaTime > 0 Then
                            validPosition = True
                        End If
                        If difTime = 0 Then
                            validPosition = True
                        End If
                        If Not validPosition Then
                            ' The first blocking neighbour ends the scan for this marker.
                            Exit For
                        End If
                    End If
                Next
                'Change Time in Cue
                If validPosition Then
                    CueMarker(i).OnTime = NewTime
                    RaiseEvent CueTimeChange(CueMarker(i).CueGUID, CueMarker(i).OnTime)
                End If

            End If

        Next
    End Sub

    ''' <summary>
    ''' Runs on every mouse release over every marker, selected or not, sending each OnTime through
    ''' TimeCode at 25 and back to seconds.
    ''' </summary>
    Private Sub QuantizeCueMarker()
        For Each m As dradatoTimeLineMarker In CueMarker
            Dim tc As New TimeCode(m.OnTime, 25)
            m.OnTime = TimeCode.ToSeconds(tc)
        Next
    End Sub

    Private Sub dradatoTimeline_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
End Class
