''' <summary>
''' Implements a vertical fader whose Value runs from 0 at the bottom to 1 at the top. Each handler
''' recomputes its geometry from the control height: LeftBound, one twelfth of the height, is the
''' knob height, and AvailableHeight is the travel of the knob's top edge. MouseDown warps the
''' cursor to the knob center and stores that y in mem; MouseMove then turns each vertical movement
''' into a value change, repaints and raises ScrollFader. The paint handler draws ticks, track, a
''' yellow band from SetBandValue, an optional shaded preset range and the knob, in that order, so
''' the knob is on top.
''' </summary>
Public Class Fader

    ''' <summary>
    ''' Raised only from mouse dragging, with the clamped new value; setting Value in code does not
    ''' raise it.
    ''' </summary>
    Public Event ScrollFader(ByVal sender As Object, ByVal NewValue As Single)

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Current position, kept between 0 and 1 by both the Value setter and the drag handler.
    ''' </summary>
    Private mValue As Single = 0
    Private _NumTicks As Integer = 11

    Public Property NumTicks() As Integer
        Get
            Return _NumTicks
        End Get
        Set(ByVal nTicks As Integer)
            _NumTicks = nTicks
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Client y of the last mouse position that was applied to the value; MouseMove measures each
    ''' drag step from here.
    ''' </summary>
    Private mem As Single
    Private _PresetMin As Single = 0
    Private _PresetMax As Single = 1
    Private _ShowPresetRange As Boolean = False
    ''' <summary>
    ''' Stores the limits without repainting, so the shaded range appears on the next paint.
    ''' </summary>
    Public Sub SetPresetRange(ByVal sngMin As Single, ByVal sngMax As Single, _
                                ByVal RangeVisible As Boolean)
        _PresetMin = sngMin
        _PresetMax = sngMax
        _ShowPresetRange = RangeVisible
    End Sub

    Public Sub ClearPresetRange()
        _ShowPresetRange = False
    End Sub

    Private _BandValue As Single
    Public Sub SetBandValue(ByVal vBand As Single)

        If _BandValue = vBand Then Exit Sub
        _BandValue = vBand
        Me.Refresh()

    End Sub

    Public Property Value() As Single

        Get
            Return mValue
        End Get
        Set(ByVal nvalue As Single)

            ' Out-of-range input is clamped, e.g. 1.3 becomes 1, before the equality check, so a
            ' clamped duplicate also skips the repaint.
            If nvalue < 0 Then nvalue = 0
            If nvalue > 1 Then nvalue = 1
            If nvalue = mValue Then Exit Property

            mValue = nvalue
            Me.Refresh()

        End Set

    End Property

    Private Sub Fader_MouseDown(ByVal sender As Object, _
                               ByVal e As System.Windows.Forms.MouseEventArgs) _
                               Handles Me.MouseDown
        Dim LeftBound As Single = Me.Height / 12

        Dim iw As Single = Me.Width - 6
        Dim AvailableHeight As Single
        AvailableHeight = Me.Height - LeftBound - 2

        Dim y As Single

        ' This is the knob center: the knob's top edge is AvailableHeight * (1 - value), plus half
        ' of LeftBound. Height 120 gives LeftBound 10 and AvailableHeight 108, so value 0.5 yields
        ' y = 59.
        y = AvailableHeight - (AvailableHeight / 1) * mValue + LeftBound / 2
        ' Moving the cursor onto the knob center makes the drag start from the knob, not from
        ' wherever the user clicked.
        Cursor.Position = Me.PointToScreen(New Point(e.X, CInt(y)))

        mem = y

    End Sub

    Private Sub Fader_MouseMove(ByVal sender As Object, _
                                ByVal e As System.Windows.Forms.MouseEventArgs) _
                                Handles Me.MouseMove
        Dim SnapSize As Single = 20
        Dim LeftBound As Single = Me.Height / 12

        Dim AvailableHeight As Single
        AvailableHeight = Me.Height - LeftBound - 2

        ' Only left or right drags move the fader; plain hovering exits here.
        If Not e.Button = Windows.Forms.MouseButtons.Left And _
                Not e.Button = Windows.Forms.MouseButtons.Right Then Exit Sub

        ' Moving down gives a positive d and lowers the value; with AvailableHeight 108 and mem
        ' 59, e.Y = 70 gives d = 11 and v ≈ 0.102, so 0.5 becomes about 0.398.
        Dim d As Single = (e.Y - mem)
        Dim v As Single = 1 / (AvailableHeight) * d
        Dim NewValue As Single
        If _ShowPresetRange Then
            NewValue = mValue - v
            ' With the right button the fader cannot leave the preset range at all.
            If e.Button = Windows.Forms.MouseButtons.Right And NewValue < _PresetMin Then Exit Sub
            If e.Button = Windows.Forms.MouseButtons.Right And NewValue > _PresetMax Then Exit Sub

            ' With the left button, leaving the range needs a pull of at least SnapSize pixels.
            ' Because mem is not updated on these early exits, d keeps growing from the last
            ' applied position until it reaches 20; then the range display is turned off and the
            ' whole move is applied.
            If NewValue < _PresetMin And Math.Abs(d) < SnapSize Then Exit Sub
            If NewValue > _PresetMax And Math.Abs(d) < SnapSize Then Exit Sub
            If NewValue < _PresetMin And Math.Abs(d) >= SnapSize Then _ShowPresetRange = False
            If NewValue > _PresetMax And Math.Abs(d) >= SnapSize Then _ShowPresetRange = False
        End If


        mValue -= v
        mem = e.Y
        ' Clamping happens after subtracting, so dragging past either end pins the value at 0 or 1
        ' while mem still follows the mouse.
        If mValue < 0 Then mValue = 0
        If mValue > 1 Then mValue = 1
        Me.Refresh()
        RaiseEvent ScrollFader(Me, mValue)

    End Sub

    Private Sub Fader_Paint(ByVal sender As Object, _
                               ByVal e As System.Windows.Forms.PaintEventArgs) _
                               Handles Me.Paint

        Dim LeftBound As Single = Me.Height / 12
        Dim iw As Single = Me.Width - 6


        Dim AvailableHeight As Single
        AvailableHeight = Me.Height - LeftBound - 2

        'Zeichnen der Hilfslinien
        Dim y As Single
        Dim i As Integer
        For i = 0 To NumTicks - 1
            ' Ticks are spaced evenly from LeftBound / 2 to AvailableHeight + LeftBound / 2, the
            ' span of the knob center; 11 ticks over 108 pixels are 10.8 apart.
            y = (AvailableHeight / (NumTicks - 1)) * i + LeftBound / 2

            ' Each tick is 30 pixels wide and centered; the black line one pixel above the blue
            ' one gives a bevel.
            Dim l As Single = Me.Width / 2 - 30 / 2
            Dim r As Single = Me.Width / 2 + 30 / 2
            e.Graphics.DrawLine(Pens.Black, l, y - 1, r, y - 1)

            Using p As New Pen(Color.FromArgb(150, 150, 250))
                e.Graphics.DrawLine(p, l, y, r, y)
            End Using
        Next

        '3D Look
        Using bem As New Pen(Brushes.Black, 2), bms As New Pen(Color.FromArgb(20, 30, 20))
            ' Two lines either side of the center form the track along the knob center's full
            ' travel.
            e.Graphics.DrawLine(bem, Me.Width / 2.0F - 1, 0 + LeftBound / 2, Me.Width / 2.0F - 1, Me.Height - LeftBound / 2)
            e.Graphics.DrawLine(bms, Me.Width / 2.0F + 1, 0 + LeftBound / 2, Me.Width / 2.0F + 1, Me.Height - LeftBound / 2)
        End Using

        DrawBand(e.Graphics)

        If _ShowPresetRange Then DrawPresetRange(e.Graphics)

        ' Knob top edge; with height LeftBound, its center matches the y that MouseDown moves the
        ' cursor to.
        Dim y1 As Single = (AvailableHeight / 1) * (1 - mValue)

        Using ms As New Drawing2D.LinearGradientBrush(New PointF(0, y1), _
                                              New PointF(0, y1 + LeftBound), _
                                              Color.FromArgb(100, 0, 0, 0), _
                                              Color.FromArgb(100, 55, 155, 55))
            e.Graphics.FillRectangle(ms, Me.Width / 2.0F - iw / 2, y1, iw, LeftBound)
        End Using

        Using frame As New Pen(Color.FromArgb(0, 100, 30))
            e.Graphics.DrawRectangle(frame, _
                      Me.Width / 2.0F - iw / 2, y1, iw, LeftBound)
        End Using

        ' Highlight along the knob's top edge.
        e.Graphics.DrawLine(Pens.GreenYellow, Me.Width / 2.0F - iw / 2 + 3, y1, iw - 3, y1)


    End Sub

    Private Sub DrawPresetRange(ByVal g As Graphics)
        Dim LeftBound As Single = Me.Height / 12
        Dim iw As Single = Me.Width - 6


        Dim AvailableHeight As Single
        AvailableHeight = Me.Height - LeftBound - 2

        ' Unlike the other geometry, the range is scaled by the full height: Height 120, min 0.25
        ' and max 0.75 give a1 = 30, a2 = 90 and a 60-pixel band across the whole width.
        Dim a1 As Single = Me.Height - Me.Height * _PresetMax
        Dim a2 As Single = Me.Height - Me.Height * _PresetMin
        Dim d As Single = a2 - a1
        Using b As New SolidBrush(Color.FromArgb(80, 0, 100, 0))
            g.FillRectangle(b, 0, a1, Me.Width, d)
        End Using

    End Sub

    Private Sub DrawBand(ByVal g As Graphics)
        Dim LeftBound As Single = Me.Height / 12
        Dim iw As Single = Me.Width - 6


        Dim AvailableHeight As Single
        AvailableHeight = Me.Height - LeftBound - 2

        Dim x1 As Single = (Me.Width / 2) - 1
        ' The band's top is where the knob center would be for _BandValue, and its height reaches
        ' down to the bottom of the travel; band 0.25 with AvailableHeight 108 gives top 86 and
        ' height 27, ending at 113.
        Dim x2 As Single = AvailableHeight * (1 - _BandValue) + LeftBound / 2
        Dim d As Single = AvailableHeight * _BandValue

        g.FillRectangle(Brushes.Yellow, x1, x2, 2, d)

    End Sub
End Class
