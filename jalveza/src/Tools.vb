' Builds a gradient brush over a rectangle of the given size, with one colour at the centre fading
' to a darker shade at the edges; the caller owns the returned brush and must dispose it.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Math

Module Tools

    Public Function CreateColorPathBrush(ByVal ScreenWidth As Single, ByVal ScreenHeight As Single) As PathGradientBrush

        Dim ColorA As Color = Color.FromArgb(0, 96, 140)
        Dim ColorB As Color = Color.FromArgb(0, 56, 100)
        Dim drPath As New GraphicsPath()
        drPath.AddRectangle(New RectangleF(0, 0, ScreenWidth, ScreenHeight))

        Dim pthGrBrush As New PathGradientBrush(drPath)
        drPath.Dispose()
        pthGrBrush.CenterColor = Color.FromArgb(255, ColorA)
        Dim colors As Color() = {Color.FromArgb(255, ColorB)}
        pthGrBrush.SurroundColors = colors
        ' The centre is the middle of the rectangle, with each coordinate rounded by CInt.
        pthGrBrush.CenterPoint = New Point(CInt(ScreenWidth / 2), CInt(ScreenHeight / 2))

        Return pthGrBrush
    End Function

End Module
