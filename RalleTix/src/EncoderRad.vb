''' <summary>
''' A rotary knob control that draws a shaded dial with a small touch point and turns left-button
''' drags into angle steps. Mouse down stores the pointer's angle around the control's center; each
''' drag move compares the new angle with the stored one, raises EncoderChange with the negated
''' whole-degree difference, shifts the drawn angle Winkel and repaints.
''' </summary>
Public Class EncoderRad

    Public Property CoderColor As System.Drawing.Color = Color.FromArgb(20, 30, 40)
    Public Property CoderTouchPointColor As System.Drawing.Color = Color.FromArgb(10, 20, 30)
    Public Property CoderBackColor As System.Drawing.Color = Color.FromArgb(50, 50, 90)

    ''' <summary>
    ''' Angle of the touch point in degrees, kept between 0 and 360 by MouseMove; at 0 the point
    ''' sits straight below the center.
    ''' </summary>
    Dim Winkel As Single = 0

    Public Event EncoderChange(ByVal sender As Object, ByVal delta As Single)

    Private Sub EncoderRad_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' The inner dial is inset 8 pixels on each side, so a width of 100 gives an ellipse 84
        ' wide.
        Dim size As Single = Me.Width - 16
        Dim innerSizeH As Single = Me.Height - 16
        Dim innerSizeW As Single
        Dim innerMargin As Single = 8
        Dim aussenW As Single
        Dim aussenH As Single
        Dim aussenMargin As Single = 8
        Dim mCoder As New Drawing2D.LinearGradientBrush(New PointF(Width, 0), New PointF(0, Height), Me.CoderBackColor, Color.FromArgb(0, 0, 0))
        Dim aCoder As New Drawing2D.LinearGradientBrush(New PointF(Width, 0), New PointF(0, Height), Me.CoderColor, Color.FromArgb(5, 5, 5))
        Dim oCoder As New Drawing2D.LinearGradientBrush(New PointF(Width, 0), New PointF(0, Height), Color.FromArgb(150, 150, 150), Color.FromArgb(0, 0, 0))

        e.Graphics.FillEllipse(mCoder, 0, 0, Me.Width, Me.Height)
        ' Drawn one pixel larger than the aCoder ellipse on top of it, leaving a thin gradient
        ' rim.
        e.Graphics.FillEllipse(oCoder, innerMargin - 1, aussenMargin - 1, size + 2, innerSizeH + 2)
        e.Graphics.FillEllipse(aCoder, innerMargin, aussenMargin, size, innerSizeH)

        Dim cx As Single = size / 2 + innerMargin
        Dim cy As Single = innerSizeH / 2 + aussenMargin
        Dim radx As Single = size / 3
        Dim rady As Single = innerSizeH / 3
        ' Winkel is converted to radians; 90 puts the point to the right of center at one third of
        ' the inner width.
        Dim px As Single = cx + radx * Math.Sin(Winkel / (180 / Math.PI))
        Dim py As Single = cy + rady * Math.Cos(Winkel / (180 / Math.PI))
        ' The touch point is 20% of the inner size and is centered on (px, py) below.
        innerSizeW = size * 0.2
        innerSizeH = innerSizeH * 0.2
        aussenW = px - innerSizeW / 2
        aussenH = py - innerSizeH / 2

        Dim bCoder As New Drawing2D.LinearGradientBrush(New PointF(aussenW + innerSizeW, aussenH), New PointF(aussenW, aussenH + innerSizeH), Me.CoderTouchPointColor, Color.FromArgb(100, 100, 100))

        e.Graphics.FillEllipse(bCoder, aussenW, aussenH, innerSizeW, innerSizeH)
        bCoder.Dispose()
        aCoder.Dispose()
        oCoder.Dispose()
        mCoder.Dispose()

    End Sub
    Private Function ComputeAngle(P As System.Drawing.PointF) As Single
        Dim cx As Single = Me.Width / 2
        Dim cy As Single = Me.Height / 2
        Dim px As Single = P.X - cx
        Dim py As Single = P.Y - cy
        ' Radians from -π to π, measured from the positive x axis with y growing downward.
        Return Math.Atan2(py, px)
    End Function

    Private Sub EncoderRad_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Dim MemWinkel As Single = 0

    Private Sub EncoderRad_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Baseline for the first move of the drag.
        MemWinkel = Me.ComputeAngle(New PointF(e.X, e.Y)) * (180 / Math.PI)

    End Sub

    Private Sub EncoderRad_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim delta As Single
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim npos As Single = Me.ComputeAngle(New PointF(e.X, e.Y)) * (180 / Math.PI)
            ' Stored 10 and new 15 give delta -5: the event receives +5 and Winkel drops by 5.
            delta = MemWinkel - npos
            MemWinkel = npos
            Dim delta_Int As Integer = CInt(delta)

            ' Jumps over 30 degrees, such as crossing the ±180 seam (170 to -170 gives 340), raise
            ' no event and no repaint, but MemWinkel has already moved on.
            If Math.Abs(delta_Int) > 30 Then
                If delta < 0 Then
                    delta_Int = -30
                End If
                If delta > 0 Then
                    delta_Int = +30
                End If
                Exit Sub
            End If

            RaiseEvent EncoderChange(Me, -delta_Int)

            Winkel = Winkel + delta
            ' A single wrap suffices because steps that reach here are at most about 30 degrees.
            If Winkel > 360 Then Winkel = Winkel - 360
            If Winkel < 0 Then Winkel = Winkel + 360
            Me.Refresh()
        End If
    End Sub

End Class
