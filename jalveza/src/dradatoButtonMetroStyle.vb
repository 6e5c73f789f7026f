' Implements a clickable tile control whose whole face is drawn in OnPaintBackground. The
' background is BackColor, or BackColor_Checked when Checked is set. An optional state-specific
' image sits left of the right-aligned title, the description runs along the bottom edge, and a
' dark overlay covers everything while disabled. Property setters store their backing field and
' call Refresh, so each change repaints at once. Font sizes follow the parent ScalePanel's
' horizontal factor when that panel has auto-scaling on. A mouse press shows a 3D border, and the
' release clears it and raises ButtonClick, without ever changing Checked.
Imports System.ComponentModel

''' <summary>
''' DefaultEvent makes a designer double-click generate a ButtonClick handler rather than a Load or
''' Click one.
''' </summary>
<DefaultEvent("ButtonClick")> _
Public Class dradatoButtonMetroStyle

    Public Sub New()


        InitializeComponent()
    End Sub

    'Definierung der Events
    Public Event ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Unlike the properties below, setting this does not call Refresh, so a new color appears only
    ''' on the next repaint.
    ''' </summary>
    Public Property BackColor_Checked As Color = Color.Green 'Background color if button is checked


    ' Globale Vars festlegen mit Defaultwerten
    Dim _FontTitle As New Font(Font.FontFamily, 14.0)
    Dim _FontDescription As New Font(Font.FontFamily, 8.0)
    Dim _MetroImage As Image = Nothing
    Dim _MetroImageChecked As Image = Nothing
    Dim _ForeColorTitle As Color = Color.White ' Standard
    Dim _ForeColorDescription As Color = Color.White ' Standard
    Dim _TextTitle As String = "New Metrostyle Button"
    Dim _TextDescription As String = "Description of Metrostyle Button function!"
    Dim _Checked As Boolean = False


    ''' <summary>
    ''' Each property from here on follows the same pattern: Refresh paints synchronously, so the
    ''' tile reflects the new value before the setter returns.
    ''' </summary>
    Public Property Font_Title As Font
        Get
            Return _FontTitle
        End Get
        Set(value As Font)
            _FontTitle = value
            Refresh()
        End Set
    End Property

    Public Property Font_Description As Font
        Get
            Return _FontDescription
        End Get
        Set(value As Font)
            _FontDescription = value
            Refresh()
        End Set
    End Property

    Public Property Metro_Image As Image
        Get
            Return _MetroImage
        End Get
        Set(value As Image)
            _MetroImage = value
            Refresh()
        End Set
    End Property

    Public Property Metro_Image_Checked As Image
        Get
            Return _MetroImageChecked
        End Get
        Set(value As Image)
            _MetroImageChecked = value
            Refresh()
        End Set
    End Property

    Public Property ForeColor_Title As Color
        Get
            Return _ForeColorTitle
        End Get
        Set(value As Color)
            _ForeColorTitle = value
            Refresh()
        End Set
    End Property

    Public Property ForeColor_Description As Color
        Get
            Return _ForeColorDescription
        End Get
        Set(value As Color)
            _ForeColorDescription = value
            Refresh()
        End Set
    End Property

    Public Property Text_Title As String
        Get
            Return _TextTitle
        End Get
        Set(value As String)
            _TextTitle = value
            Refresh()
        End Set
    End Property

    Public Property Text_Description As String
        Get
            Return _TextDescription
        End Get
        Set(value As String)
            _TextDescription = value
            Refresh()
        End Set
    End Property

    Protected Overrides Sub OnEnabledChanged(e As System.EventArgs)
        ' Repainting here is what adds or removes the semi-transparent disabled overlay drawn at
        ' the end of OnPaintBackground.
        Refresh()
        MyBase.OnEnabledChanged(e)
    End Sub

    Public Property [Checked] As Boolean
        Get
            Return _Checked
        End Get
        Set(value As Boolean)
            _Checked = value
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' All drawing, text and images included, happens here instead of in OnPaint, so the background
    ''' pass produces the complete tile.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        MyBase.OnPaintBackground(e)

        ' Background der Checkbox zeichnen wenn unchecked
        If _Checked = False Then
            e.Graphics.Clear(BackColor)
        Else
            e.Graphics.Clear(BackColor_Checked) 'If checked change color
        End If


        ' Sicherstellen das Änderungen und Texte auch auf skalierten Dockingsteltern korrekt angepasst werden
        Dim fScaleX As Single = 1.0
        Dim fScaleY As Single = 1.0
        ' Outside a ScalePanel, or with its auto-scaling off, both factors stay 1.0 and the fonts
        ' keep their set sizes.
        If TypeOf Me.Parent Is ScalePanel Then
            Dim pnlParent As ScalePanel = Me.Parent
            If pnlParent.AutoScaleEnabled Then
                fScaleX = pnlParent.ScaleFactorX
                fScaleY = pnlParent.ScaleFactorY
            End If
        End If

        Dim ForeColorTitle As Color = _ForeColorTitle
        Dim ForeColorDescription As Color = ForeColor_Description

        'Metro Font größe anpassen
        Dim MyFontTitle As New Font(_FontTitle.FontFamily, _FontTitle.Size * fScaleX)
        Dim MyFontDescription As New Font(_FontDescription.FontFamily, _FontDescription.Size * fScaleX)

        'Textgröße messen
        Dim MaX As SizeF = e.Graphics.MeasureString(_TextTitle, MyFontTitle)

        'Draw the Metro Image (if assigned)
        If Not _MetroImage Is Nothing And _Checked = False Then
            ' Example: Width 200 and a title measuring 120 by 25 give Xpos = 200 - 120 - 25 - 40 =
            ' 15, so the image ends at 40 while the title starts at 70.
            Dim Xpos As Single = Me.Width - MaX.Width - MaX.Height - Me.Width / 5.0R
            ' The image shares the title's vertical position, centred and then raised by 10% of
            ' the height; with Height 100 that is 50 - 12.5 - 10 = 27.5.
            Dim Ypos As Single = Me.Height / 2.0R - MaX.Height / 2.0F - Me.Height * 0.1
            e.Graphics.DrawImage(_MetroImage, Xpos, Ypos, MaX.Height, MaX.Height)
        ElseIf Not _MetroImageChecked Is Nothing And _Checked = True Then 'Draw 'on' image if checked
            Dim Xpos As Single = Me.Width - MaX.Width - MaX.Height - Me.Width / 5.0R
            Dim Ypos As Single = Me.Height / 2.0R - MaX.Height / 2.0F - Me.Height * 0.1
            e.Graphics.DrawImage(_MetroImageChecked, Xpos, Ypos, MaX.Height, MaX.Height)
        End If

        ' Draw the Title
        Dim xPosText As Single = Me.Width - MaX.Width - 10.0F
        Dim yPostText As Single = Me.Height / 2.0R - MaX.Height / 2.0F - Me.Height * 0.1
        Using brTitle As New SolidBrush(ForeColorTitle)
            e.Graphics.DrawString(_TextTitle, MyFontTitle, brTitle, xPosText, yPostText)
        End Using

        ' Draw the Description
        Dim MaXDesc As SizeF = e.Graphics.MeasureString(_TextDescription, MyFontDescription)
        Dim xPosTextDesc As Single = Me.Width - MaXDesc.Width - 10.0F
        ' The description sits at the bottom right, lifted by 5% of the control height from the
        ' lower edge.
        Dim yPostTextDesc As Single = Me.Height - MaXDesc.Height - Me.Height * 0.05
        Using brDescription As New SolidBrush(ForeColorDescription)
            e.Graphics.DrawString(_TextDescription, MyFontDescription, brDescription, xPosTextDesc, yPostTextDesc)
        End Using

        ' Disabled
        If Not Enabled Then
            ' An alpha of 150 dims the colors, text and image already drawn instead of hiding
            ' them.
            Using si As New SolidBrush(Color.FromArgb(150, Color.Black))
                e.Graphics.FillRectangle(si, Me.ClientRectangle)
            End Using
        End If

        ' The scaled fonts are created anew on every paint, so they are released here.
        MyFontTitle.Dispose()
        MyFontDescription.Dispose()

    End Sub

    Private Sub dradatoButtonMetroStyle_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' The sunken border is the only visual feedback while the button is held down.
        BorderStyle = Windows.Forms.BorderStyle.Fixed3D
    End Sub

    Private Sub dradatoButtonMetroStyle_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        BorderStyle = Windows.Forms.BorderStyle.None
        ' The event fires on every mouse-up, for any button and wherever the pointer was released.
        RaiseEvent ButtonClick(Me, New EventArgs) 'Fire Event
    End Sub

    Private Sub dradatoButtonMetroStyle_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        ' Every drawn position is derived from Width and Height, so a resize needs a full repaint.
        Refresh()
    End Sub

    Private Sub dradatoButtonMetroStyle_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    End Sub
End Class
