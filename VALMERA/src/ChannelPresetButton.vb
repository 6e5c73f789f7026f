''' <summary>
''' Draws a custom button face entirely in OnPaint: a vertical gradient background whose color pair
''' depends on Checked, a centered square image, one caption at the top and one at the bottom, an
''' optional selection border, and a translucent overlay when disabled. Every public property setter
''' stores its value and calls Refresh, so each change repaints at once. The image, text, Selected
''' and Checked setters first skip unchanged values; the color setters always repaint.
''' </summary>
Public Class ChannelPresetButton
    Inherits Control

    Public Sub New()
        MyBase.New()
        ' Double buffering paints into an off-screen buffer first, which keeps the many Refresh
        ' calls from flickering.
        Me.DoubleBuffered = True
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        'Bypassing The OnEnabledChanged Event to support repainting
        MyBase.OnEnabledChanged(e)
        ' Refresh rather than a deferred invalidate repaints immediately, so the disabled overlay
        ' drawn at the end of OnPaint appears or clears as soon as Enabled changes.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Unchecked gradient colors, top to bottom, used by OnPaint when Checked is False.
    ''' </summary>
    Private _ColorTop As System.Drawing.Color = Color.FromArgb(119, 175, 251), _
         _ColorBottom As System.Drawing.Color = Color.FromArgb(62, 129, 202)

    Public Property ColorTop() As System.Drawing.Color
        Get
            Return _ColorTop
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _ColorTop = Value
            Me.Refresh()
        End Set
    End Property

    Public Property ColorBottom() As System.Drawing.Color
        Get
            Return _ColorBottom
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _ColorBottom = Value
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Checked gradient colors, used instead of the pair above whenever Checked is True.
    ''' </summary>
    Private _ColorTopChecked As System.Drawing.Color = Color.FromArgb(82, 30, 30), _
         _ColorBottomChecked As System.Drawing.Color = Color.FromArgb(255, 90, 90)

    Public Property ColorTopChecked() As System.Drawing.Color
        Get
            Return _ColorTopChecked
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _ColorTopChecked = Value
            Me.Refresh()
        End Set
    End Property
    Public Property ColorBottomChecked() As System.Drawing.Color
        Get
            Return _ColorBottomChecked
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _ColorBottomChecked = Value
            Me.Refresh()
        End Set
    End Property

    Private _PresetImage As Image = Nothing

    Public Property PresetImage() As Image
        Get
            Return _PresetImage
        End Get
        Set(ByVal Value As Image)
            ' Is compares references, so assigning the same Image instance skips the repaint,
            ' while a different instance with identical pixels still repaints.
            If Value Is _PresetImage Then Exit Property
            _PresetImage = Value
            Me.Refresh()
        End Set
    End Property

    Private _Text1 As String
    Private _Text2 As String
    Public Property Text1() As String
        Get
            Return _Text1
        End Get
        Set(ByVal Value As String)
            If Value = _Text1 Then Exit Property
            _Text1 = Value
            Me.Refresh()
        End Set
    End Property

    Public Property Text2() As String
        Get
            Return _Text2
        End Get
        Set(ByVal Value As String)
            If Value = _Text2 Then Exit Property
            _Text2 = Value
            Me.Refresh()
        End Set
    End Property

    Private _Selected As Boolean = False

    Public Property Selected() As Boolean
        Get
            Return _Selected
        End Get
        Set(ByVal Value As Boolean)
            ' Returning early on an unchanged value keeps repeated assignments from forcing a
            ' synchronous repaint each time.
            If _Selected = Value Then Exit Property
            _Selected = Value
            Me.Refresh()
        End Set
    End Property

    Private _Checked As Boolean = False
    Public Property Checked() As Boolean
        Get
            Return _Checked
        End Get
        Set(ByVal Value As Boolean)
            If _Checked = Value Then Exit Property
            _Checked = Value
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Paint order matters: background first, then image and captions on top, then the selection
    ''' border, and last the disabled overlay so it tints everything beneath it.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pevent)

        If Not _Checked Then
            ' The gradient runs from y 0 to the control height, so ColorTop sits at the top edge
            ' and ColorBottom at the bottom, whatever the width.
            Dim MyBrush As New Drawing2D.LinearGradientBrush( _
                    New PointF(0.0F, 0.0F), _
                    New PointF(0.0F, Me.Height), _
                    _ColorTop, _
                    ColorBottom)

            pevent.Graphics.FillRectangle(MyBrush, Me.ClientRectangle)
            MyBrush.Dispose()
        Else
            Dim MyBrush As New Drawing2D.LinearGradientBrush( _
                    New PointF(0.0F, 0.0F), _
                    New PointF(0.0F, Me.Height), _
                    _ColorTopChecked, _
                    _ColorBottomChecked)

            pevent.Graphics.FillRectangle(MyBrush, Me.ClientRectangle)
            MyBrush.Dispose()
        End If

        ' The image is drawn as a square 65 percent of the width, centered on both axes regardless
        ' of its aspect ratio; for an 80 by 100 control, iw = ih = 52, x = 14 and y = 24.
        Dim iw As Single = Me.Width * 0.65
        Dim ih As Single = iw

        Dim x As Single = (Me.Width / 2) - (iw / 2)
        Dim y As Single = (Me.Height / 2) - (ih / 2)

        If _PresetImage Is Nothing Then
        Else
            pevent.Graphics.DrawImage(_PresetImage, x, y, iw, ih)
        End If

        ' Text1 is centered horizontally from its measured width and sits 2 pixels below the top
        ' edge.
        Dim sz As SizeF = pevent.Graphics.MeasureString(_Text1, Me.Font)
        Dim x1 As Single = (Me.Width / 2) - (sz.Width / 2)
        Dim y1 As Single = 2
        Using fb1 As New SolidBrush(Me.ForeColor)
            pevent.Graphics.DrawString(_Text1, Me.Font, fb1, x1, y1)
        End Using

        Dim sz2 As SizeF = pevent.Graphics.MeasureString(_Text2, Me.Font)
        Dim x2 As Single = (Me.Width / 2) - (sz2.Width / 2)
        ' Text2 is placed so its measured height ends 2 pixels above the bottom edge; with height
        ' 100 and a 15-pixel line, y2 = 83.
        Dim y2 As Single = (Me.Height - sz2.Height) - 2
        Using fb2 As New SolidBrush(Me.ForeColor)
            pevent.Graphics.DrawString(_Text2, Me.Font, fb2, x2, y2)
        End Using

        If _Selected Then
            ' A 2-pixel pen at offset 1 keeps the outline inside the client area.
            Dim p As New Pen(Brushes.LightCyan, 2)
            pevent.Graphics.DrawRectangle(p, 1, 1, Me.Width - 2, Me.Height - 2)
            p.Dispose()
        End If

        If Not Me.Enabled Then
            ' Alpha 100 of 255 lets the face show through a blue tint while disabled.
            Dim b As New SolidBrush(Color.FromArgb(100, 0, 50, 200))
            pevent.Graphics.FillRectangle(b, Me.ClientRectangle)
            b.Dispose()
        End If
    End Sub


    Private Sub DrawBackground(ByVal g As Graphics)

    End Sub

End Class
