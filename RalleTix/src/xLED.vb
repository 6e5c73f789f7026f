' Round LED indicator: Led_On picks Color_On or Color_Off, and each property setter repaints.
' Paint draws a black disc, then a radial gradient face inset 2 pixels in the chosen colour. It
' then adds a white-to-gray highlight clipped to that face and disposes the paths and brushes it
' created.
Imports System.ComponentModel

Public Class xLED

    Private _Color_Off As Color = Color.Red
    Private _Color_On As Color = Color.Green


    Public Property Color_Off() As Color
        Get
            Return _Color_Off
        End Get
        Set(ByVal value As Color)
            _Color_Off = value
            Me.Refresh()
        End Set
    End Property
    Public Property Color_On() As Color
        Get
            Return _Color_On
        End Get
        Set(ByVal value As Color)
            _Color_On = value
            Me.Refresh()
        End Set
    End Property

    Private _LedOn As Boolean = False
    Public Property Led_On() As Boolean
        Get
            Return _LedOn
        End Get
        Set(ByVal value As Boolean)
            If value = _LedOn Then Exit Property
            _LedOn = value
            Me.Refresh()
        End Set
    End Property

    Private Sub xLED_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        Dim CColor As Color

        If Me.Width < 1 Then Me.Width = 1
        If Me.Height < 1 Then Me.Height = 1

        Dim X As Single = 0, Y As Single = 0, W As Single = Me.Width, H As Single = Me.Height

        e.Graphics.FillEllipse(Brushes.Black, New RectangleF(X, Y, W, H))

        CColor = _Color_Off
        If _LedOn Then CColor = _Color_On

        Dim np As New RectangleF(X + 2, Y + 2, W - 4, H - 4)
        Dim ssb As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath()
        ssb.AddEllipse(np)

        Dim ssb_pathBrush As New Drawing2D.PathGradientBrush(ssb)
        ' The centre is drawn at alpha 200 and the edge at 120, so more of the black disc shows
        ' through toward the rim.
        ssb_pathBrush.CenterColor = Color.FromArgb(200, CColor)
        Dim ssb_colors() As Color = {Color.FromArgb(120, CColor)}
        ssb_pathBrush.SurroundColors = ssb_colors
        ssb_pathBrush.CenterPoint = New Point(X + W / 2, Y + H / 2)
        e.Graphics.FillEllipse(ssb_pathBrush, np)
        ' Clipping to the face keeps the oversized highlight ellipse inside the LED; ResetClip
        ' below removes the clip.
        e.Graphics.SetClip(ssb)

        Dim watter As New Drawing2D.GraphicsPath()
        ' For a 20 by 20 LED the highlight spans x from -18.2 to 21.8 and y from -10 to 10, so
        ' after clipping it covers only the upper half of the face.
        watter.AddEllipse(X - W / 1.1F, Y - H / 2, W * 2, H)

        Dim watter_pathBrush As New Drawing2D.PathGradientBrush(watter)
        watter_pathBrush.CenterColor = Color.FromArgb(200, Color.White)
        Dim watter_colors() As Color = {Color.FromArgb(120, Color.Gray)}
        watter_pathBrush.SurroundColors = watter_colors
        watter_pathBrush.CenterPoint = New Point(X - W / 1.1F, Y - H / 2)
        e.Graphics.FillEllipse(watter_pathBrush, X - W / 1.1F, Y - H / 2, W * 2, H)

        e.Graphics.ResetClip()
        watter_pathBrush.Dispose()
        watter.Dispose()
        ssb_pathBrush.Dispose()
        ssb.Dispose()
    End Sub

   
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
End Class
