''' <summary>
''' User control that draws a fading two-image button. A timer eases _AlphaValue toward a target
''' chosen from the highlight and checked states. Each paint then cross-fades Image_NotPressed at
''' opacity 1 − alpha into Image_Pressed at opacity alpha, with centred, shadowed text drawn between
''' them. Mouse enter and leave set the highlight, and mouse down and up set Checked unless
''' CheckedEnabled is True. Every change only starts the timer, which stops itself once the value
''' settles. MouseButtonClick is raised on every mouse-up.
''' </summary>
Public Class exButton

    Private _Image_NotPressed As Image
    Private _Image_Pressed As Image

    ''' <summary>
    ''' Fade level on a 0–100 scale, used as the percent opacity of the pressed image; the timer
    ''' settles it at 0, 40, 90 or 100.
    ''' </summary>
    Private _AlphaValue As Single = 0.0F

    Public Event MouseButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    ''' <summary>
    ''' Stored inverted: True here means the public Checked is False, so the button starts
    ''' unchecked.
    ''' </summary>
    Private _Checked As Boolean = True
    Private mTimer As Timer
    Private mText As String = "Button"
    Private _HighLite As Boolean = False
    Public Property CheckedEnabled As Boolean = False

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        mTimer = New Timer
        AddHandler mTimer.Tick, AddressOf Timer1_Tick
        mTimer.Interval = 10
        mTimer.Enabled = False

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Shadows rather than overrides, so the immediate repaint (switching the text to its faint
    ''' disabled look) happens only when the property is set through an exButton-typed reference.
    ''' </summary>
    Public Shadows Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
            Me.Refresh()
        End Set
    End Property
    Public Property HighLite As Boolean
        Get
            Return _HighLite
        End Get
        Set(ByVal value As Boolean)
            If value = _HighLite Then Exit Property
            _HighLite = value
            mTimer.Enabled = True
        End Set
    End Property

    ''' <summary>
    ''' Exponential easing that closes a fixed share of the remaining gap on each call: with Delay
    ''' 0.9, value 0 and ValueTo 90, one step gives 9, the next 17.1, so the gap shrinks by 10% per
    ''' tick and never quite reaches the target.
    ''' </summary>
    Private Sub Approach(ByVal Delay As Single, ByRef value As Single, ByVal ValueTo As Single)
        value = Delay * (value - ValueTo) + ValueTo
    End Sub

    ''' <summary>
    ''' Target table in terms of the public Checked: not highlighted and unchecked gives 0, not
    ''' highlighted and checked gives 90, highlighted and checked gives 100, and highlighted and
    ''' unchecked gives 40 with a faster 0.65 step. Each branch snaps to its target once within one
    ''' unit and stops the timer.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        If _HighLite = False Then
            If _Checked = False Then
                Approach(0.9, _AlphaValue, 90.0F)
                If _AlphaValue >= 89 Then
                    _AlphaValue = 90
                    mTimer.Enabled = False
                End If
            Else
                Approach(0.9, _AlphaValue, 0)
                If _AlphaValue <= 1 Then
                    _AlphaValue = 0
                    mTimer.Enabled = False
                End If
            End If
        Else
            If _Checked = False Then
                Approach(0.9, _AlphaValue, 100)
                If _AlphaValue >= 99 Then
                    _AlphaValue = 100
                    mTimer.Enabled = False
                End If
            Else
                Approach(0.65, _AlphaValue, 40)
                ' 40 can be approached from below (mouse enters from 0) or from above (release
                ' after a press at 100), so both sides of the window are tested.
                If _AlphaValue >= 39 And _AlphaValue <= 41 Then
                    _AlphaValue = 40
                    mTimer.Enabled = False
                End If
            End If
        End If
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Public value is the inverse of _Checked; setting the current value returns early, otherwise
    ''' the timer starts the fade toward the new target.
    ''' </summary>
    Public Property Checked As Boolean
        Get
            Return Not _Checked
        End Get
        Set(ByVal value As Boolean)
            If value = Not _Checked Then Exit Property
            _Checked = Not value
            mTimer.Enabled = True
        End Set
    End Property


    Public Property Image_NotPressed As Image
        Get
            Return _Image_NotPressed
        End Get
        Set(ByVal value As Image)
            _Image_NotPressed = value
            Me.Refresh()
        End Set
    End Property

    Public Property Image_Pressed As Image
        Get
            Return _Image_Pressed
        End Get
        Set(ByVal value As Image)
            _Image_Pressed = value
            Me.Refresh()
        End Set
    End Property

    Public Property ButtonText As String
        Get
            Return mText
        End Get
        Set(ByVal value As String)
            mText = value
            Me.Refresh()
        End Set
    End Property

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(e)

        Dim g As Graphics = e.Graphics
        Dim attr As Imaging.ImageAttributes
        Dim attr2 As Imaging.ImageAttributes


        ' alpha is the pressed image's opacity and beta the unpressed image's, so at _AlphaValue
        ' 40 they are 0.4 and 0.6 and always sum to 1.
        Dim alpha As Single = _AlphaValue / 100.0F
        Dim beta As Single = 1.0F - _AlphaValue / 100.0F

        attr2 = New Drawing.Imaging.ImageAttributes
        ' Identity matrix except the alpha scale, so every pixel's alpha is multiplied by beta
        ' while the unpressed image is stretched over the whole client area.
        Dim matrix2 As Drawing.Imaging.ColorMatrix = New Imaging.ColorMatrix(New Single()() _
            {New Single() {1, 0, 0, 0, 0},
             New Single() {0, 1, 0, 0, 0},
             New Single() {0, 0, 1, 0, 0},
             New Single() {0, 0, 0, beta, 0},
             New Single() {0, 0, 0, 0, 1}})

        attr2.SetColorMatrix(matrix2, Imaging.ColorMatrixFlag.Default, Imaging.ColorAdjustType.Bitmap)
        If Image_NotPressed IsNot Nothing Then
            g.DrawImage(_Image_NotPressed, Me.ClientRectangle, 0, 0, _Image_NotPressed.Width, _Image_NotPressed.Height, GraphicsUnit.Pixel, attr2)
        End If
        attr2.Dispose()

        ' Figure out how big the string will be when it is drawn on the screen
        Dim textSize As SizeF = g.MeasureString(mText, Me.Font)
        ' Figure out a place to start drawing the string so the middle of the string 
        ' will fall in the middle of the window.

        Dim BrushFont As New System.Drawing.SolidBrush(Drawing.Color.FromArgb(alpha * 255, Drawing.Color.Black))
        Dim BrushFont2 As New System.Drawing.SolidBrush(Me.ForeColor)

        ' Centres the text from its measured size; the first draw below is a black shadow one
        ' pixel down-right whose opacity is alpha * 255, so it deepens as the button fades toward
        ' pressed.
        Dim x As Single = Me.Width / 2 - textSize.Width / 2
        Dim y As Single = Me.Height / 2 - textSize.Height / 2
        ' When disabled, both draws share one faint brush (alpha 40 of ForeColor); the reference
        ' check after drawing keeps that shared brush from being disposed twice.
        If Enabled = False Then
            BrushFont.Dispose()
            BrushFont2.Dispose()
            BrushFont = New SolidBrush(Color.FromArgb(40, Me.ForeColor))
            BrushFont2 = BrushFont
        End If
        g.DrawString(mText, Me.Font, BrushFont, x + 1, y + 1)
        g.DrawString(mText, Me.Font, BrushFont2, x, y)
        BrushFont.Dispose()
        If BrushFont2 IsNot BrushFont Then BrushFont2.Dispose()

        attr = New Drawing.Imaging.ImageAttributes
        Dim matrix As Drawing.Imaging.ColorMatrix = New Imaging.ColorMatrix(New Single()() _
            {New Single() {1, 0, 0, 0, 0},
             New Single() {0, 1, 0, 0, 0},
             New Single() {0, 0, 1, 0, 0},
             New Single() {0, 0, 0, alpha, 0},
             New Single() {0, 0, 0, 0, 1}})

        attr.SetColorMatrix(matrix, Imaging.ColorMatrixFlag.Default, Imaging.ColorAdjustType.Bitmap)

        ' The pressed image is drawn last, over the text, so at full alpha its opaque pixels hide
        ' the text.
        If Image_Pressed IsNot Nothing Then
            g.DrawImage(_Image_Pressed, Me.ClientRectangle, 0, 0, _Image_Pressed.Width, _Image_Pressed.Height, GraphicsUnit.Pixel, attr)
        End If
        attr.Dispose()
    End Sub

    ''' <summary>
    ''' Adds nothing to the base; all drawing for the button happens in OnPaintBackground.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

    End Sub

    Private Sub exButton_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub exButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' In the default mode, press sets Checked and release clears it. With CheckedEnabled True,
        ' the mouse leaves Checked alone for the host to set.
        If CheckedEnabled = False Then
            Me.Checked = True
            mTimer.Enabled = True
        End If
    End Sub

    Private Sub exButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        ' Writes the field directly rather than through HighLite, so the timer restarts even when
        ' the value has not changed.
        _HighLite = True
        mTimer.Enabled = True
    End Sub

    Private Sub exButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        _HighLite = False
        mTimer.Enabled = True
    End Sub

    Private Sub exButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If CheckedEnabled = False Then
            Me.Checked = False
            mTimer.Enabled = True
        End If
        ' Raised on every release, whether or not CheckedEnabled is True.
        RaiseEvent MouseButtonClick(Me, e)
    End Sub

End Class
