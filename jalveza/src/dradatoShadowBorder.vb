''' <summary>
''' Paints the control's whole client area as four triangles that meet at its centre: top, right,
''' bottom and left. Each triangle is filled with a path gradient that runs from the inside colour
''' at the centre to the outside colour at the edges. Together they give a bevelled, shadowed
''' border. Setting either colour property repaints the control at once. Paint builds new paths and
''' brushes each time and disposes them when it finishes.
''' </summary>
Public Class dradatoShadowBorder
    ''' <summary>
    ''' Edge colour used in every triangle's gradient.
    ''' </summary>
    Private _ColorOutside As Color = Color.FromArgb(40, 40, 40)
    Private _ColorInSide As Color = Color.FromArgb(10, 10, 10)

    Public Property ColorOutside() As Color
        Get
            Return _ColorOutside

        End Get
        Set(ByVal value As Color)
            ' Refresh repaints right away, so the new colour shows without waiting for another
            ' invalidation.
            _ColorOutside = value
            Refresh()
        End Set
    End Property

    Public Property ColorInside() As Color
        Get
            Return _ColorInSide
        End Get
        Set(ByVal value As Color)
            _ColorInSide = value
            Refresh()
        End Set
    End Property


    Private Sub dradatoShadowBorder_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' The centre is kept fractional: with Width 101 and Height 60, it is (50.5, 30).
        Dim centerX As Single = CSng(Width / 2)
        Dim centerY As Single = CSng(Height / 2)
        Dim lp1 As New List(Of PointF)
        ' Each point list starts and ends at the centre, so every path is a closed triangle built
        ' on one side of the control.
        lp1.AddRange(New PointF() {New PointF(centerX, centerY), New PointF(0, 0), New PointF(Width, 0), New PointF(centerX, centerY)})

        Dim lp2 As New List(Of PointF)
        lp2.AddRange(New PointF() {New PointF(centerX, centerY), New PointF(Width, 0), New PointF(Width, Height), New PointF(centerX, centerY)})

        Dim lp3 As New List(Of PointF)
        lp3.AddRange(New PointF() {New PointF(centerX, centerY), New PointF(Width, Height), New PointF(0, Height), New PointF(centerX, centerY)})

        Dim lp4 As New List(Of PointF)
        lp4.AddRange(New PointF() {New PointF(centerX, centerY), New PointF(0, Height), New PointF(0, 0), New PointF(centerX, centerY)})

        Dim gp1 As New Drawing2D.GraphicsPath
        gp1.AddLines(lp1.ToArray)
        Dim gp2 As New Drawing2D.GraphicsPath
        gp2.AddLines(lp2.ToArray)
        Dim gp3 As New Drawing2D.GraphicsPath
        gp3.AddLines(lp3.ToArray)
        Dim gp4 As New Drawing2D.GraphicsPath
        gp4.AddLines(lp4.ToArray)

        Dim pgb1 As New Drawing2D.PathGradientBrush(gp1)
        Dim pgb2 As New Drawing2D.PathGradientBrush(gp2)
        Dim pgb3 As New Drawing2D.PathGradientBrush(gp3)
        Dim pgb4 As New Drawing2D.PathGradientBrush(gp4)
        ' Alpha is forced to 255, so any transparency in either colour property is ignored.
        pgb1.CenterColor = Color.FromArgb(255, _ColorInSide)
        pgb1.SurroundColors = New Drawing.Color() {Color.FromArgb(255, _ColorOutside)}
        ' CInt uses banker's rounding, so a centre of 50.5 becomes 50, half a pixel off the
        ' triangle's fractional apex.
        pgb1.CenterPoint = New Point(CInt(centerX), CInt(centerY))
        e.Graphics.FillPath(pgb1, gp1)

        pgb2.CenterColor = Color.FromArgb(255, _ColorInSide)
        pgb2.SurroundColors = New Drawing.Color() {Color.FromArgb(255, _ColorOutside)}
        pgb2.CenterPoint = New Point(CInt(centerX), CInt(centerY))
        e.Graphics.FillPath(pgb2, gp2)

        pgb3.CenterColor = Color.FromArgb(255, _ColorInSide)
        pgb3.SurroundColors = New Drawing.Color() {Color.FromArgb(255, _ColorOutside)}
        pgb3.CenterPoint = New Point(CInt(centerX), CInt(centerY))
        e.Graphics.FillPath(pgb3, gp3)

        pgb4.CenterColor = Color.FromArgb(255, _ColorInSide)
        pgb4.SurroundColors = New Drawing.Color() {Color.FromArgb(255, _ColorOutside)}
        pgb4.CenterPoint = New Point(CInt(centerX), CInt(centerY))
        e.Graphics.FillPath(pgb4, gp4)
        ' These objects are created on every paint and released here after all four fills.
        pgb1.Dispose() : pgb2.Dispose() : pgb3.Dispose() : pgb4.Dispose()
        gp1.Dispose() : gp2.Dispose() : gp3.Dispose() : gp4.Dispose()
    End Sub

End Class
