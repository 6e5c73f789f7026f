''' <summary>
''' Paints a gradient-filled button with centred text that fades in on hover, and works either as a
''' momentary push button or as a toggle. Mouse enter and leave set a target fade level and start a
''' 10 ms timer. Each tick moves the current level toward that target and repaints, and the paint
''' handler turns the level into the alpha at the top of the fill. Mouse down and up update Checked
''' before raising the button's own events, so handlers see the new state. An optional glossy
''' highlight is drawn last, clipped to a rounded outline whose arc paths are cached until the
''' control is resized.
''' </summary>
Public Class xButton
    ''' <summary>
    ''' Drawn pressed state: for a push button it is true only while the mouse is held down; for a
    ''' check button it flips on each release.
    ''' </summary>
    Dim _Checked As Boolean = False
    Dim _IsCheckButton As Boolean = False


    Public Event ButtonMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event ButtonMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    Protected Overrides Sub OnChangeUICues(ByVal e As System.Windows.Forms.UICuesEventArgs)
        MyBase.OnChangeUICues(e)
    End Sub

    ''' <summary>
    ''' ShowMirrorLight enables the gloss together with either the border or the rounded clip, and
    ''' IsRounded chooses between those two.
    ''' </summary>
    Property ShowMirrorLight As Boolean = False
    Property IsRounded As Boolean = False


    Property Color_Default As Color = Color.FromArgb(0, 60, 20)
    Property Color_Pressed As Color = Color.FromArgb(0, 255, 0)
    Property Color_TextDefault As Color = Color.FromArgb(200, 200, 200)
    Property Color_TextPressed As Color = Color.FromArgb(0, 50, 0)
    Property Button_Text As String = "Button"


    Public Property IsCheckbutton() As Boolean
        Get
            Return _IsCheckButton
        End Get
        Set(ByVal Value As Boolean)
            If Value = _IsCheckButton Then Exit Property
            _IsCheckButton = Value
            Me.Refresh()
        End Set
    End Property

    Public Property Checked() As Boolean
        Get
            Return _Checked
        End Get
        Set(ByVal Value As Boolean)
            If Value = _Checked Then Exit Property
            _Checked = Value
            Me.Refresh()
        End Set
    End Property


    Dim FadeTimer As New Timer
    Dim IsHighlight As Boolean = False
    Dim IsPressed As Boolean = False
    ''' <summary>
    ''' AktFade is the current hover level and SollFade its target, both on a 0 to 100 scale that
    ''' the paint handler adds to the gradient alpha.
    ''' </summary>
    Dim AktFade As Single = 0
    Dim SollFade As Single = 0


    Sub New()
        InitializeComponent()
        AddHandler FadeTimer.Tick, AddressOf Timer_Tick
        FadeTimer.Enabled = False
        FadeTimer.Interval = 10
    End Sub

    ''' <summary>
    ''' True when the rounded arc paths must be rebuilt on the next paint; it starts true and is set
    ''' again on every resize.
    ''' </summary>
    Dim CreateRoundet As Boolean = True
    Dim RPathTop As System.Drawing.Drawing2D.GraphicsPath
    Dim RPathBottom As System.Drawing.Drawing2D.GraphicsPath

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        ' Fades out by 5 and in by 10 per tick, so going from 0 to 100 takes 10 ticks and going
        ' back takes 20. Both steps are multiples of 5, so the level always lands exactly on its
        ' target. For example, re-entering at 95 gives 105 and then 100, after which the timer
        ' stops.
        If AktFade > SollFade Then
            AktFade = AktFade - 5
        ElseIf AktFade < SollFade Then
            AktFade = AktFade + 10
        Else
            FadeTimer.Enabled = False

        End If
        Me.Refresh()
    End Sub


    Private Sub xButton_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles Me.MouseEnter
        IsHighlight = True
        SollFade = 100
        Me.Refresh()
        FadeTimer.Enabled = True
    End Sub

    Private Sub xButton_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles Me.MouseLeave
        IsHighlight = False
        SollFade = 0
        FadeTimer.Enabled = True
        Me.Refresh()

    End Sub

    Private Sub xButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' A push button shows the pressed look only while the mouse is down; a check button waits
        ' for the release to toggle.
        If _IsCheckButton = False Then
            _Checked = True
            Me.Refresh()
        End If
        RaiseEvent ButtonMouseDown(Me, e)
    End Sub


    Private Sub xButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If IsCheckbutton = False Then
            _Checked = False
            Me.Refresh()
        Else
            _Checked = Not _Checked
            Me.Refresh()
        End If

        RaiseEvent ButtonMouseUp(sender, e)
        ' ButtonClick fires on every mouse release, together with ButtonMouseUp and after Checked
        ' is updated; unlike ButtonMouseDown, these two pass on the original sender.
        RaiseEvent ButtonClick(sender, e)

    End Sub


    Private Sub xButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint


        Dim GpX As Single = 0
        Dim GpY As Single = 0
        Dim GpW As Single = Me.Width()
        Dim GpH As Single = Me.Height()

        Dim GpWx As Single = GpW - GpX
        Dim GpHx As Single = GpH - GpY
        Dim GpBrush As Drawing2D.LinearGradientBrush = Nothing

        ' The gradient top gets alpha 10 plus the fade level, from 10 when idle up to 110 at full
        ' hover, while the bottom stays at 150; Checked switches to the pressed colour.
        If _Checked Then
            GpBrush = New Drawing2D.LinearGradientBrush(New PointF(GpX, GpY) _
           , New PointF(GpX, GpY + GpHx) _
           , Color.FromArgb(10 + AktFade, Color_Pressed) _
           , Color.FromArgb(150, Color_Pressed))
        Else
            GpBrush = New Drawing2D.LinearGradientBrush(New PointF(GpX, GpY) _
            , New PointF(GpX, GpY + GpHx) _
            , Color.FromArgb(10 + AktFade, Color_Default) _
            , Color.FromArgb(150, Color_Default))
        End If


        e.Graphics.FillRectangle(GpBrush, GpX, GpY, GpWx, GpHx)
        GpBrush.Dispose()



        Dim LetterStringYDiff As Single = Me.Height / 4 / 100 * AktFade / 6

        Dim MySize As SizeF = e.Graphics.MeasureString(Button_Text, Me.Font)

        Dim TextColorBrush As New SolidBrush(Color_TextDefault)
        If _Checked Then TextColorBrush.Color = Color_TextPressed

        ' The text is centred by offsetting half its measured size from the control's centre.
        e.Graphics.DrawString(Button_Text, Me.Font, TextColorBrush, CSng((Me.Width / 2) - MySize.Width / 2), CSng((Me.Height / 2) - MySize.Height / 2))
        TextColorBrush.Dispose()

        If ShowMirrorLight Then
            If IsRounded Then
                If CreateRoundet Then
                    ' D is the diameter of each corner arc, half the shorter side: an 80 by 40
                    ' button gets arcs 20 pixels wide, which means corners of radius 10.
                    Dim D As Single = Math.Min(Me.Width, Me.Height) / 2
                    RPathTop = New System.Drawing.Drawing2D.GraphicsPath : RPathBottom = New System.Drawing.Drawing2D.GraphicsPath
                    RPathTop.AddArc(0, 0, D, D, 180, 90) : RPathTop.AddArc(Me.Width - D - 1, 0, D, D, 270, 90)
                    RPathBottom.AddArc(Me.Width - D - 1, Me.Height - D - 1, D, D, 0, 90) : RPathBottom.AddArc(0, Me.Height - D - 1, D, D, 90, 90)
                    CreateRoundet = False
                End If

                Dim myClipGraphic As New System.Drawing.Drawing2D.GraphicsPath
                ' Joining the points of both cached paths gives a closed outline, and clipping to
                ' it keeps the gloss inside the rounded shape.
                myClipGraphic.AddLines(RPathTop.PathPoints)
                myClipGraphic.AddLines(RPathBottom.PathPoints)
                e.Graphics.SetClip(myClipGraphic)
                myClipGraphic.Dispose()
            Else

                Using OutlinePen As New Pen(Color.FromArgb(50, 50, 50))
                    e.Graphics.DrawRectangle(OutlinePen, Me.ClientRectangle)
                End Using
            End If

            Dim path As New System.Drawing.Drawing2D.GraphicsPath()
            ' The ellipse is twice the control's width and as tall as the control, shifted up by
            ' half the height and to the left. It therefore covers the upper half across the width
            ' and fades from translucent white toward grey.
            path.AddEllipse((-Me.Width()) / 1.1F, -Me.Height / 2.0F, Me.Width * 2.0F, Me.Height)
            Dim brush As New System.Drawing.Drawing2D.PathGradientBrush(path)
            brush.CenterColor = Color.FromArgb(200, Color.White)
            Dim colors As Color() = {Color.FromArgb(120, Color.Gray)}
            brush.SurroundColors = colors
            brush.CenterPoint = New Point((-Me.Width()) / 1.1F, -Me.Height / 2.0F)


            e.Graphics.FillEllipse(brush, (-Me.Width()) / 1.1F, -Me.Height / 2.0F, Me.Width * 2.0F, Me.Height)
            brush.Dispose()
            path.Dispose()
            ' Resetting the clip stops later drawing on this Graphics from being limited to the
            ' rounded shape.
            e.Graphics.ResetClip()
        End If

    End Sub

    ''' <summary>
    ''' Returns a new 32-bit ARGB copy of Image with each pixel's alpha multiplied by Alpha/100
    ''' through the colour matrix, so Alpha 50 halves it; the caller owns the returned bitmap.
    ''' </summary>
    Function SetImageAlpha(ByVal Image As Image, ByVal Alpha As Single) As Image
        '-----------------------------------------
        Dim imageatt As New System.Drawing.Imaging.ImageAttributes
        Dim ColorMat As System.Drawing.Imaging.ColorMatrix = New System.Drawing.Imaging.ColorMatrix(New Single()() _
                                               {
            New Single() {1, 0, 0, 0, 0}, _
            New Single() {0, 1, 0, 0, 0}, _
            New Single() {0, 0, 1, 0, 0}, _
            New Single() {0, 0, 0, (Alpha / 100), 0}, _
            New Single() {0, 0, 0, 0, 1}}
                                                        )
        imageatt.SetColorMatrix(ColorMat)
        '-----------------------------------------
        Dim Bmp As New Bitmap(Image.Width, Image.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Bmp.SetResolution(Image.HorizontalResolution, Image.VerticalResolution)
        Dim Gph As Graphics = Graphics.FromImage(Bmp)
        Gph.DrawImage(Image, _
                      New Rectangle(0, 0, Bmp.Width, Bmp.Height), _
                      0, 0, Image.Width, Image.Height, _
                      GraphicsUnit.Pixel, imageatt
                      )
        Gph.Dispose()
        imageatt.Dispose()
        Return Bmp
        '-----------------------------------------
    End Function


    Private Sub xButton_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Forces the corner paths to be rebuilt for the new size on the next paint.
        CreateRoundet = True
    End Sub
End Class
