' Rotary knob control whose Value runs from 0 to 100 and is shown as a pointer mark on an arc of
' RangeAngle degrees centred on the top of the control. Dragging with the left button turns the
' pointer position into an angle and then a value, optionally snaps it to the nearest tick, stores
' it and raises ChangedValue. RastIndex converts between a tick index and Value. Paint draws the
' tick spokes, hides their inner part under three stacked discs, then calls DrawValue, which uses
' the same start angle so Value 0 sits on the first tick and 100 on the last.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.Design


Public Class xDrehCoder

    ''' <summary>
    ''' Visible tick length in pixels: Paint draws the black disc this far inside the spoke ends, so
    ''' only this outer part of each spoke stays visible.
    ''' </summary>
    Public Property Ticklenght() As Single = 10
    Public Property RangeAngle() As Single = 180
    Public Property TickCount() As Integer = 9
    Public Property TickColor() As Color = Color.FromArgb(80, 80, 80)
    Public Property ValuePinLenght() As Single = 6
    Public Property Raste() As Boolean = True

    Public Event ChangedValue(ByVal sender As Object, ByVal NewValue As Single)

    Private _Value As Single = 0
    Public Property Value() As Single
        Get
            Return _Value
        End Get
        Set(ByVal value As Single)
            If value = _Value Then Exit Property
            ' There is no clamping here, so a Value outside 0 to 100 draws the pointer past the
            ' end ticks.
            _Value = value
            Me.Refresh()
        End Set
    End Property

    Private Sub xDrehCoder_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove

        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Pointer offset from the centre with y pointing up, so the swapped Atan2(x, y) below
            ' measures clockwise from straight up: up is 0, right is 90, left is -90.
            Dim x As Single = e.X - Me.Width / 2
            Dim y As Single = Me.Height / 2 - e.Y
            Dim minR As Single = 180 - RangeAngle / 2
            Dim maxR As Single = 180 + RangeAngle / 2
            ' With RangeAngle 180, minR is 90: pointing up gives 180 + 0 - 90 = 90 degrees and v =
            ' 100 / 180 * 90 = 50, pointing right gives v = 100 and left gives 0. Below the centre
            ' the angle jumps to near 0 or 360, so v clamps to 0 on the left side and 100 on the
            ' right.
            Dim deg As Integer = CInt(180 + Math.Atan2(x, y) * (180 / Math.PI) - minR)
            Dim v As Single = 100 / (maxR - minR) * deg
            If v < 0 Then v = 0
            If v > 100 Then v = 100
            ' With 9 ticks there are 8 intervals, so the snap step is 100 / 8 = 12.5 and v is
            ' rounded to the nearest drawn tick.
            Dim rastT As Single = 100 / (TickCount - 1)
            If Raste Then v = Math.Round(v / rastT) * rastT

            Value = v

            RaiseEvent ChangedValue(Me, v)
            Me.Refresh()
        End If
    End Sub

    Public Property RastIndex() As Integer
        Get
            ' With 9 ticks and Value 50 this gives 4. Rounded to three places first, so a set
            ' index whose Value is not exact in Single still reads back as that index.
            Return Int(Math.Round((TickCount - 1) / 100 * Value, 3))
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then value = 0
            If value > TickCount - 1 Then value = TickCount - 1
            ' Index 8 with 9 ticks gives Value 100, the last tick.
            Me.Value = 100 / (TickCount - 1) * value
            Me.Refresh()
        End Set
    End Property

    Private Sub xDrehCoder_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        Dim mpx As Single = Me.Width / 2
        Dim mpy As Single = Me.Height / 2
        Dim radX As Single = mpx * 0.8F
        Dim radY As Single = mpy * 0.8F
        Dim win As Single = RangeAngle / (TickCount - 1)
        ' Screen y grows downward, so -90 degrees points straight up, and subtracting half the
        ' range centres the arc on the top. With RangeAngle 180 the first tick is at -180 (left)
        ' and the last at 0 (right).
        Dim degStart As Single = -RangeAngle / 2 - 90
        For z As Integer = 0 To TickCount - 1
            Dim deg As Single = z * win
            Dim rad As Single = (degStart + deg) / (180 / Math.PI)
            Dim x As Single = mpx + radX * Math.Cos(rad)
            Dim y As Single = mpy + radY * Math.Sin(rad)
            e.Graphics.DrawLine(New Pen(TickColor), x, y, mpx, mpy)
        Next

        Dim radMAX As Single = Ticklenght
        Dim radTicks As Single = radMAX + 4
        Dim radD As Single = radMAX + 6

        ' Layers from back to front: a black disc that leaves Ticklenght of each spoke visible, a
        ' diagonal gradient disc 4 pixels smaller that leaves a thin black ring, and a radial
        ' gradient face 2 pixels smaller again.
        FillCircle(e.Graphics, mpx, mpy, radX - radMAX, radY - radMAX, Color.Black, Color.Black)

        'Die OberflÑche:
        'linear verkippt
        FillCircle(e.Graphics, mpx, mpy, radX - radTicks, radY - radTicks, Color.Silver, Color.FromArgb(40, 40, 40))
        'radial verkippt
        FillRadialCircle(e.Graphics, mpx, mpy, radX - radD, radY - radD, Color.FromArgb(200, 200, 200), Color.FromArgb(150, 150, 150))

        DrawValue(e.Graphics)

    End Sub

    Private Sub FillCircle(ByVal g As Graphics, ByVal mpx As Single, ByVal mpy As Single, ByVal radX As Single, ByVal radY As Single, ByVal Color1 As Color, ByVal Color2 As Color)
        'Fertigt einen Kreis mit einem linearen Verlauf:
        Dim x = mpx - radX
        Dim y = mpy - radY
        Dim width = radX * 2
        Dim height = radY * 2
        Dim B As New Drawing2D.LinearGradientBrush(New PointF(x, y), New PointF(x + width, y + height), Color1, Color2)
        g.FillEllipse(B, x, y, width, height)

    End Sub

    Private Sub FillRadialCircle(ByVal g As Graphics, ByVal mpx As Single, ByVal mpy As Single, ByVal radx As Single, ByVal rady As Single, ByVal ColorCenter As Color, ByVal ColorSurraund As Color)
        'Fertigt einen Kreis mit radialem verlauf:
        Dim x As Single = mpx - radx
        Dim y As Single = mpy - rady
        Dim width = radx * 2
        Dim height = rady * 2
        Dim mPath = New Drawing2D.GraphicsPath
        mPath.AddEllipse(x, y, width, height)
        Dim mPRadialBrush As New Drawing2D.PathGradientBrush(mPath)
        mPRadialBrush.CenterColor = Color.FromArgb(255, ColorCenter)
        Dim mColors() As Color = {Color.FromArgb(255, ColorSurraund)}
        mPRadialBrush.SurroundColors = mColors
        mPRadialBrush.CenterPoint = New Point(mpx, mpy)
        g.FillEllipse(mPRadialBrush, x, y, width, height)
        g.ResetClip()
    End Sub

    Private Sub DrawValue(ByVal g As Graphics)
        Dim mpx As Single = Me.Width / 2
        Dim mpy As Single = Me.Height / 2
        Dim radX As Single = mpx * 0.8F
        Dim radY As Single = mpy * 0.8F

        ' The mark lies between Ticklenght + 12 and Ticklenght + 12 + ValuePinLenght pixels inside
        ' the rim, within the face drawn at Ticklenght + 6. With the defaults that is 22 to 28
        ' pixels in.
        Dim radV As Single = Ticklenght + 12
        Dim radV2 As Single = Ticklenght + 12 + ValuePinLenght
        Dim degStart As Single = -RangeAngle / 2 - 90
        ' Value is a percentage of RangeAngle: Value 50 with RangeAngle 180 gives 90 degrees past
        ' the start, which is straight up.
        Dim deg As Single = RangeAngle / 100 * Value
        Dim rad As Single = (degStart + deg) / (180 / Math.PI)
        Dim x As Single = mpx + (radX - radV) * Math.Cos(rad)
        Dim y As Single = mpy + (radY - radV) * Math.Sin(rad)
        Dim x2 As Single = mpx + (radX - radV2) * Math.Cos(rad)
        Dim y2 As Single = mpy + (radY - radV2) * Math.Sin(rad)
        g.DrawLine(New Pen(Brushes.Black, 2), x, y, x2, y2)

    End Sub

End Class
