''' <summary>
''' Panel that paints itself in its Paint handler as two stacked vertical gradients with a one-pixel
''' outline. The upper band blends ColorFrom into ColorTo, the lower band blends ColorMirrorFrom
''' into ColorMirrorTo, and the outline uses ColorMirrorTo. The four colour properties are plain
''' auto-properties read on each paint, so a change shows only after the panel is next redrawn.
''' </summary>
Public Class SNPanel : Inherits System.Windows.Forms.Panel

    Public Property ColorFrom As System.Drawing.Color = System.Drawing.Color.FromArgb(84, 103, 122)
    Public Property ColorTo As System.Drawing.Color = System.Drawing.Color.FromArgb(36, 55, 74)
    Public Property ColorMirrorFrom As System.Drawing.Color = System.Drawing.Color.FromArgb(16, 35, 54)
    Public Property ColorMirrorTo As System.Drawing.Color = System.Drawing.Color.FromArgb(51, 99, 147)

    Private Sub SNPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Me.DoubleBuffered = True
        ' Despite its name this is one third of the height: for Height 90 it is 30, so the top
        ' band is 30 pixels tall and orginalHeight below is 60.
        Dim halfHeight As Single = Me.Height / 3
        Dim orginalHeight As Single = Me.Height - halfHeight
        Using gbrush As System.Drawing.Drawing2D.LinearGradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(0, 0 + halfHeight + 1), ColorFrom, ColorTo)
            Using gbrushMirror As System.Drawing.Drawing2D.LinearGradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(New Point(0, halfHeight - 1), New Point(0, Me.Height), ColorMirrorFrom, ColorMirrorTo)
                Using borderPen As New System.Drawing.Pen(ColorMirrorTo)
                    e.Graphics.FillRectangle(gbrush, 0, 0, Me.Width, halfHeight)
                    e.Graphics.FillRectangle(gbrushMirror, 0, halfHeight, Me.Width, orginalHeight)
                    e.Graphics.DrawRectangle(borderPen, 0, 0, Me.Width, Me.Height)
                End Using
            End Using
        End Using
    End Sub

End Class
