' Draws a two-state image button entirely in its Paint handler: Checked chooses between two image
' sets, and a hover flag set on MouseEnter and cleared on MouseLeave switches to the highlight
' image when one is set. Text is placed by ButtonTextAlign, drawn either under or over the image,
' and the font grows with the ScaleFactorX of a ScalePanel parent so it tracks that panel's
' scaling. Most property setters call Refresh so changes appear at once. A left mouse-button
' release raises UserMouseClick, and clicking does not flip Checked, so callers must set it
' themselves.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports FennoZa

''' <summary>
''' 两态按钮控件
''' </summary>
<DefaultEvent("UserMouseClick")> _
Public Class dradatoButton
    Inherits UserControl


    Private _Checked As Boolean
    Private _imageUnchecked As Image = Nothing
    Private _imageChecked As Image = Nothing

    Private _ImageHightLite_Unchecked As Image = Nothing
    Private _ImageHighLight_Checked As Image = Nothing
    Private IsHightLite As Boolean = False

    Private _Text As String = ""
    Private _ButtonTextAlign As ContentAlignment = ContentAlignment.MiddleCenter

    Public Event UserMouseClick(ByVal sender As Object, ByVal e As EventArgs)

    Private _BackgroundTransparent As Boolean = False


    Public Sub New()
        MyBase.New()

        InitializeComponent()

        SetStyles()
    End Sub

    ''' <summary>
    ''' In transparent mode the control paints everything itself without double buffering and with
    ''' Opaque set, so no background is erased first; otherwise it only turns on double buffering.
    ''' The constructor runs this while the flag is still False.
    ''' </summary>
    Private Sub SetStyles()
        If BackgroundTransparent Then
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            SetStyle(ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.UserPaint, True)
            SetStyle(ControlStyles.OptimizedDoubleBuffer, False)
            SetStyle(ControlStyles.Opaque, True)
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
            UpdateStyles()
        Else
            DoubleBuffered = True
        End If
    End Sub
    Public Property BackgroundTransparent As Boolean
        Get
            Return _BackgroundTransparent
        End Get
        Set(value As Boolean)
            _BackgroundTransparent = value
            SetStyles()
        End Set
    End Property

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' Adds the transparent extended window style on every handle creation, whatever
            ' BackgroundTransparent is set to.
            cp.ExStyle = cp.ExStyle Or &H20 '   WS_EX_TRANSPARENT 
            Return cp
        End Get
    End Property

    Public Property ImageSwitch_Checked As Image
        Get
            Return _imageChecked
        End Get
        Set(ByVal value As Image)
            _imageChecked = value
            Refresh()
        End Set
    End Property

    Public Property ImageSwitch_Unchecked As Image
        Get
            Return _imageUnchecked
        End Get
        Set(ByVal value As Image)
            _imageUnchecked = value
            Refresh()
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other image setters, the highlight setters do not call Refresh, so a new
    ''' highlight image appears at the next repaint.
    ''' </summary>
    Public Property ImageHighLight_Unchecked As Image
        Get
            Return _ImageHightLite_Unchecked
        End Get
        Set(ByVal value As Image)
            _ImageHightLite_Unchecked = value
        End Set
    End Property
    Public Property ImageHighLight_Checked As Image
        Get
            Return _ImageHighLight_Checked
        End Get
        Set(ByVal value As Image)
            _ImageHighLight_Checked = value
        End Set
    End Property
    ''' <summary>
    ''' Fill colours Paint uses for the unchecked and checked states whenever BackColor is not
    ''' Transparent.
    ''' </summary>
    Public Property BackColorSwitchOn As Color = Color.FromArgb(255, 100, 0)


    Public Property BackColorSwitchOff As Color = Color.FromArgb(200, 0, 0)


    Public Property ForeColorSwitchOn As Color = Color.White
    Public Property ForeColorSwitchOff As Color = Color.LightGray

    Public Property ButtonText As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
            Refresh()
        End Set
    End Property


    Public Property ButtonTextAlign As ContentAlignment
        Get
            Return _ButtonTextAlign
        End Get
        Set(ByVal value As ContentAlignment)
            _ButtonTextAlign = value
            Refresh()
        End Set
    End Property

    Public Property Checked As Boolean
        Get
            Return _Checked
        End Get
        Set(ByVal value As Boolean)
            _Checked = value
            Refresh()
        End Set
    End Property

    Private Sub dradatoButton_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

    End Sub


    Private Sub dradatoButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp


        ' Fires on release of the left button, with no test of whether the pointer is still over
        ' the control.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            RaiseEvent UserMouseClick(Me, New EventArgs)
        End If
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        ' Repaints so the disabled overlay at the end of Paint is added or removed.
        Refresh()
        MyBase.OnEnabledChanged(e)
    End Sub

    ''' <summary>
    ''' When true, text is drawn before the images, so an opaque image stretched over the whole
    ''' control hides it.
    ''' </summary>
    Public Property DrawTextBehindImage As Boolean = False
    Private Sub dradatoButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        ' With a Transparent BackColor nothing is cleared, so whatever lies underneath shows
        ' through.
        If Me.BackColor <> Color.Transparent Then
            If _Checked = False Then
                e.Graphics.Clear(BackColorSwitchOff)
            Else
                e.Graphics.Clear(BackColorSwitchOn)
            End If
        End If

        ' Example: a 10pt font inside a ScalePanel widened from 400 to 600 is drawn at 15pt.
        Dim fSize As Single = Me.Font.Size
        If TypeOf Me.Parent Is ScalePanel Then
            Dim pnl As ScalePanel = CType(Me.Parent, ScalePanel)
            Dim fscale As Single = pnl.ScaleFactorX
            fSize = fSize * fscale
        End If

        Dim fnt As New Font(Me.Font.FontFamily, fSize)
        Dim fx As Single = 0
        Dim fy As Single = 0
        ' Offsets come from the measured text size; for MiddleCenter on a 100x40 control with
        ' 60x20 text, fx = 20 and fy = 10. Text larger than the control gets negative offsets and
        ' is clipped. An alignment not listed leaves the text at 0,0.
        If _Text <> "" Then
            Dim size As SizeF = e.Graphics.MeasureString(_Text, fnt)
            Select Case _ButtonTextAlign
                Case ContentAlignment.BottomCenter
                    fy = Me.Height - size.Height
                    fx = (Me.Width / 2) - (size.Width / 2)
                Case ContentAlignment.BottomLeft
                    fy = Me.Height - size.Height
                    fx = 0
                Case ContentAlignment.BottomRight
                    fy = Me.Height - size.Height
                    fx = Me.Width - size.Width
                Case ContentAlignment.MiddleCenter
                    fy = (Me.Height / 2) - (size.Height / 2)
                    fx = (Me.Width / 2) - (size.Width / 2)
                Case ContentAlignment.MiddleLeft
                    fy = (Me.Height / 2) - (size.Height / 2)
                    fx = 0
                Case ContentAlignment.MiddleRight
                    fy = (Me.Height / 2) - (size.Height / 2)
                    fx = Me.Width - size.Width
                Case ContentAlignment.TopCenter
                    fy = 0
                    fx = (Me.Width / 2) - (size.Width / 2)
                Case ContentAlignment.TopLeft
                    fy = 0
                    fx = 0
                Case ContentAlignment.TopRight
                    fy = 0
                    fx = Me.Width - size.Width
            End Select
        End If
        If _Text <> "" And DrawTextBehindImage Then
            Using br As New SolidBrush(Me.ForeColor)
                e.Graphics.DrawString(_Text, fnt, br, fx, fy)
            End Using
        End If
        If _Checked = False Then
            ' The normal image is drawn when not hovered, or when hovered but no highlight image
            ' exists; the highlight image is drawn only while hovered. Each image fills the whole
            ' client area.
            If (_imageUnchecked IsNot Nothing And IsHightLite = False) Or (_ImageHightLite_Unchecked Is Nothing And _imageUnchecked IsNot Nothing) Then
                e.Graphics.DrawImage(_imageUnchecked, 0, 0, Me.Width, Me.Height)
            End If
            If _ImageHightLite_Unchecked IsNot Nothing And IsHightLite = True Then
                e.Graphics.DrawImage(_ImageHightLite_Unchecked, 0, 0, Me.Width, Me.Height)
            End If
        Else
            If (_imageChecked IsNot Nothing And IsHightLite = False) Or (_ImageHighLight_Checked Is Nothing And _imageChecked IsNot Nothing) Then
                e.Graphics.DrawImage(_imageChecked, 0, 0, Me.Width, Me.Height)
            End If
            If _ImageHighLight_Checked IsNot Nothing And IsHightLite = True Then
                e.Graphics.DrawImage(_ImageHighLight_Checked, 0, 0, Me.Width, Me.Height)
            End If
        End If
        If _Text <> "" And DrawTextBehindImage = False Then
            Using br As New SolidBrush(Me.ForeColor)
                e.Graphics.DrawString(_Text, fnt, br, fx, fy)
            End Using
        End If
        ' The light sheen is drawn only when not hovered and not transparent, so hovering makes
        ' the button look brighter.
        If IsHightLite = False And Me.BackColor <> Color.Transparent Then

            Dim LineGBrush As LinearGradientBrush
            Dim fpoint1 As New PointF(0.0F, 0.0F)
            Dim fpoint2 As New PointF(CSng(Me.Width), CSng(Me.Height))
            LineGBrush = New LinearGradientBrush(fpoint1, fpoint2, Color.FromArgb(90, 100, 100, 100), Color.FromArgb(20, 15, 15, 15))

            e.Graphics.FillRectangle(LineGBrush, Me.ClientRectangle)
            LineGBrush.Dispose()
        End If

        ' The dark disabled overlay comes last, on top of the images and text.
        If (Not Enabled) Then
            Dim LineGBrush As LinearGradientBrush
            Dim fpoint1 As New PointF(0.0F, 0.0F)
            Dim fpoint2 As New PointF(CSng(Me.Width), CSng(Me.Height))
            LineGBrush = New LinearGradientBrush(fpoint1, fpoint2, Color.FromArgb(90, 30, 30, 30), Color.FromArgb(20, 15, 15, 15))
            e.Graphics.FillRectangle(LineGBrush, Me.ClientRectangle)
            LineGBrush.Dispose()
        End If
        ' The font is created fresh on every paint because its size depends on the parent's
        ' current scale.
        fnt.Dispose()

    End Sub
    Private Sub dradatoButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        ' Refresh repaints immediately, so the highlight image and sheen change as soon as the
        ' pointer enters or leaves.
        IsHightLite = True
        Me.Refresh()
    End Sub

    Private Sub dradatoButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        IsHightLite = False
        Me.Refresh()
    End Sub

    Private Sub dradatoButton_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub dradatoButton_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Images are stretched to the full size and text offsets depend on it, so every resize
        ' needs a full repaint.
        Me.Refresh()
    End Sub
End Class
