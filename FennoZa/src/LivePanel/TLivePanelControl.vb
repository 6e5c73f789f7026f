' Holds the design-time settings and runtime state of one live panel element, such as a button,
' label, LED, gauge, picture or interactive area, and draws it with GDI+. Position and size come
' from the inherited Left, Top, Width and Height, which are read as percentages of the drawing
' surface. Paint stores the surface size in PicWidth and PicHeight, and every drawing routine
' converts through CMXtoPX and CMYToPY, so those helpers give correct pixels only after Paint has
' set the size. Paint picks one routine by ControlType and then overlays the selection frame. The
' two image properties copy chosen files into the content folder passed to the constructor and
' cache the loaded bitmaps, which PaintAsButton prefers over its drawn look.
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Image
Imports System.ComponentModel
Imports System.Drawing.Text


Namespace LivePanel

    Public Class TLivePanelControl
        Inherits TVisualObject

#Region " Kopfdaten"

        ''' <summary>
        ''' After a successful set, both image-name fields hold only a bare file name, which is
        ''' resolved against _ProjectContentPath when the image is loaded.
        ''' </summary>
        Private _ImageName_NotChecked As String = ""
        Private _ImageName_Checked As String = ""
        ''' <summary>
        ''' Content folder given to the constructor. The image setters read its FullName, so it must
        ''' be set before either image property is assigned.
        ''' </summary>
        Private _ProjectContentPath As IO.DirectoryInfo

        <Browsable(False)> Public Property ContentGUID As String
        ''' <summary>
        ''' Selects the drawing routine in Paint. The default None matches no case, so such a
        ''' control draws at most its selection frame.
        ''' </summary>
        <Browsable(False)> Public Property ControlType As TLivePanelControlType = TLivePanelControlType.None
        <Browsable(False)> Public Property Content As String = ""
        ''' <summary>
        ''' When True, Paint draws the red frame with handles on top of whatever the control type
        ''' drew.
        ''' </summary>
        <Browsable(False)> Public Property Selected As Boolean = False

        ''' <summary>
        ''' ggfs. für interne Zwecke
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False)> Public Property Tag As Object = Nothing

        'zur Laufzeit haben die Controls einen Zustand (checked, unchecked)
        <Browsable(False)> Public Property Checked As Boolean = False   'for buttons
        <Browsable(False)> Public Property Enabled As Boolean = True
        ''' <summary>
        ''' Chooses BackColor_Checked over BackColor_Unchecked as the LED colour in PaintAsLED.
        ''' </summary>
        <Browsable(False)> Public Property LED_STATE As Boolean = False 'for LED control
        ''' <summary>
        ''' Raw value shown by labels, LEDs and gauges. The gauge routines clamp it into
        ''' DMX_Min..DMX_Max and write the clamped value back to this property.
        ''' </summary>
        <Browsable(False)> Public Property DMX_Value As Integer = 0     'for gauge control


        ''' <summary>
        ''' Serves as the button caption and the label text. An interactive area also shows it
        ''' instead of its area number whenever it is not empty, which is already true for the
        ''' default.
        ''' </summary>
        <Category("Style"), DisplayName("Display text")> Public Property Text As String = "NoText"
        ''' <summary>
        ''' The unchecked colours give the idle look and the base track of a gauge. The checked
        ''' colours are used for a checked button, a lit LED and the filled part of a gauge.
        ''' </summary>
        <Category("Style"), DisplayName("Background color (state: unchecked)")> Public Property BackColor_Unchecked As Color = Color.FromArgb(0, 0, 150)
        <Category("Style"), DisplayName("Background color (state: checked)")> Public Property BackColor_Checked As Color = Color.FromArgb(150, 0, 0)
        <Category("Style"), DisplayName("Text color (state: unchecked)")> Public Property ForeColor_Unchecked As Color = Color.White
        <Category("Style"), DisplayName("Text color (state: checked)")> Public Property ForeColor_Checked As Color = Color.White
        ''' <summary>
        ''' Several routines build a copy of this font from its family, size and style for measuring
        ''' or drawing, and dispose only that copy.
        ''' </summary>
        <Category("Style"), DisplayName("Display font type")> Public Property Font As New Font("Segoe UI", 14.25!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))


        ''' <summary>
        ''' Setting a path reduces the stored value to its file name. If the file is not at the
        ''' given path, it is looked up in the content folder. Once found, it is copied there when
        ''' absent and then loaded from there into imgChecked. Example: "D:\pics\on.png" stores
        ''' "on.png", copies the file to the content folder if no "on.png" is there yet, and loads
        ''' that copy. Any exception is caught here and leaves imgChecked as Nothing.
        ''' </summary>
        <Category("Style"), Editor(GetType(FennoZa.clsImgFileName), GetType(System.Drawing.Design.UITypeEditor)), DisplayName("Image if checked"), DefaultValue("")>
        Public Property CheckedImage() As String
            Get
                Return _ImageName_Checked
            End Get
            Set(ByVal Value As String)
                Try
                    ' The comparison is made with the stored file name. Assigning exactly that
                    ' name again skips the reload, while a full path to the same file runs the
                    ' whole sequence again.
                    If Value <> _ImageName_Checked Then
                        _ImageName_Checked = Value
                        ' Cleared first, so a failed lookup or load leaves the checked state
                        ' without an image and the button is drawn instead.
                        imgChecked = Nothing

                        Dim IFI As New IO.FileInfo(_ImageName_Checked)
                        _ImageName_Checked = IFI.Name
                        ' When the name does not resolve as given, the same file name is tried
                        ' inside the content folder.
                        If IFI.Exists = False Then IFI = New IO.FileInfo(IO.Path.Combine(_ProjectContentPath.FullName, IFI.Name))
                        If IFI.Exists Then
                            Dim ProjectContentData As New IO.FileInfo(IO.Path.Combine(_ProjectContentPath.FullName, IFI.Name))
                            ' Files already in the content folder are never overwritten. A file of
                            ' the same name that is already there is used as it is.
                            If ProjectContentData.Exists = False Then
                                IFI.CopyTo(ProjectContentData.FullName)
                                _ImageName_Checked = ProjectContentData.Name
                            End If
                            ' The image is always loaded from the copy in the content folder,
                            ' never from the source path.
                            Dim FI As New FileInfo(Path.Combine(_ProjectContentPath.FullName, _ImageName_Checked))
                            imgChecked = LoadImage(FI)
                        End If
                    End If
                Catch ex As Exception

                End Try
            End Set
        End Property

        ''' <summary>
        ''' Follows the same resolve, copy and load sequence as CheckedImage, but fills imgUncheck
        ''' for the unchecked state.
        ''' </summary>
        <Category("Style"), Editor(GetType(FennoZa.clsImgFileName), GetType(System.Drawing.Design.UITypeEditor)), DefaultValue(""), DisplayName("Image if not checked")>
        Public Property UnCheckedImage() As String
            Get
                Return _ImageName_NotChecked
            End Get
            Set(ByVal Value As String)
                Try
                    If Value <> _ImageName_NotChecked Then
                        _ImageName_NotChecked = Value
                        imgUncheck = Nothing

                        Dim IFI As New IO.FileInfo(_ImageName_NotChecked)
                        _ImageName_NotChecked = IFI.Name
                        If IFI.Exists = False Then IFI = New IO.FileInfo(IO.Path.Combine(_ProjectContentPath.FullName, IFI.Name))
                        If IFI.Exists Then
                            Dim ProjectContentData As New IO.FileInfo(IO.Path.Combine(_ProjectContentPath.FullName, IFI.Name))
                            If ProjectContentData.Exists = False Then
                                IFI.CopyTo(ProjectContentData.FullName)
                                _ImageName_NotChecked = ProjectContentData.Name
                            End If
                            Dim FI As New FileInfo(Path.Combine(_ProjectContentPath.FullName, _ImageName_NotChecked))
                            imgUncheck = LoadImage(FI)
                        End If
                    End If
                Catch ex As Exception

                End Try
            End Set
        End Property

        ''' <summary>
        ''' Cached bitmaps for the two button states. Nothing makes PaintAsButton draw its gradient
        ''' look for that state.
        ''' </summary>
        Private imgChecked, imgUncheck As Image

        ''' <summary>
        ''' Returns Nothing for a missing file or any load failure instead of throwing.
        ''' Bitmap.FromFile keeps the file open for as long as the returned image lives.
        ''' </summary>
        Private Function LoadImage(ByVal File As IO.FileInfo) As Image
            Try
                If File.Exists Then
                    Dim Bild As System.Drawing.Image
                    Bild = System.Drawing.Bitmap.FromFile(File.FullName)
                    Return Bild
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' Only the content folder is taken here. All other settings start at their declared
        ''' defaults.
        ''' </summary>
        Public Sub New(ByVal ProjectContentPath As IO.DirectoryInfo)
            _ProjectContentPath = ProjectContentPath
        End Sub

#End Region

#Region " ButtonPanel"
        'Einstellungen bei SceneButton, CharacterButton, CuelistButton, AllResetButton, SequenceButton

        <Category("Button"), DisplayName("Button type")> Property ButtonType As TButtonType = TButtonType.Switch
        <Category("Button"), DisplayName("Group identify text")> Property GroupIdent As String = ""
        <Category("Button"), DisplayName("Sequence endless loop")> Property SequenceEndlessLoop As Boolean = False

        'Echte Taster sind nicht vorgesehen. Alle Taster sollen als Schalter funktionieren.

#End Region

#Region " Live Panel - Template"
        'für Masterfader, Volumenfader, Gauges, LEDs...

        <Category("Source"), DisplayName("DMX Line")> Public Property DMXLine As Integer = 1
        ''' <summary>
        ''' DMXLine, DMXChannel and DataSource describe where the value comes from. The drawing code
        ''' here reads only DMX_Value and never these three.
        ''' </summary>
        <Category("Source"), DisplayName("DMX Channel")> Public Property DMXChannel As Integer = 1
        <Category("Source"), DisplayName("Input data source")> Public Property DataSource As TDataSource = TDataSource.DMXOutput


        <Category("LED"), DisplayName("Switch point (DMX value)")> Public Property DMXSwitchpoint As Integer = 128
        <Category("Gauge"), DisplayName("Min DMX value")> Public Property DMX_Min As Integer = 0
        ''' <summary>
        ''' The span DMX_Max minus DMX_Min is the divisor for both the gauge fill and the displayed
        ''' number. With the defaults 0 and 255, a DMX_Value of 128 fills about half.
        ''' </summary>
        <Category("Gauge"), DisplayName("Max DMX value")> Public Property DMX_Max As Integer = 255
        <Category("Gauge"), DisplayName("Allow minimum (DMX value)")> Public Property Allow_Min As Integer = 30
        <Category("Gauge"), DisplayName("Allow maximum (DMX value)")> Public Property Allow_Max As Integer = 200

        ''' <summary>
        ''' Target range for the displayed number. DMX_Value is mapped linearly from
        ''' DMX_Min..DMX_Max onto this range and then clamped to it.
        ''' </summary>
        <Category("Display"), DisplayName("Display value minimum")> Public Property ViewValueMin As Single = 0.0!
        <Category("Display"), DisplayName("Display value maximum")> Public Property ViewValueMax As Single = 100.0!
        ''' <summary>
        ''' Added after the number with one space, so the defaults show text such as "50.20 %".
        ''' </summary>
        <Category("Display")> Public Property Prefix As String = "%"
        <Category("Display"), DisplayName("Display values (yes / no)")> Public Property ShowValue As Boolean = False


#End Region

#Region " MIDI"

        <Category("MIDI"), DisplayName("MIDI message number"), Browsable(True)> Public Property MidiMsgNo As Byte = 0
        <Category("MIDI"), DisplayName("MIDI controller number"), Browsable(True)> Public Property MidiControl As Byte = 0
        <Category("MIDI"), DisplayName("MIDI switchpoint (allow 0 to 127 default=64) "), Browsable(True)> Public Property MidiThreshold As Byte = 64

#End Region

#Region " Script"

        <Category("Script"), DisplayName("Command text for switch on")> Public Property CommandSwitchOn As String = ""
        <Category("Script"), DisplayName("Command text for switch off")> Public Property CommandSwitchOff As String = ""

#End Region

#Region " Interactive Live Panel"

        ''' <summary>
        ''' In edit mode, only values 1 to 4 produce the "Area No." caption. Other values show the
        ''' fallback text unless Text is set.
        ''' </summary>
        <Category("Interactive Livepanel"), DisplayName("Area Index (1 to 4) 0=none")> Public Property AreaIndex As Integer = 0

#End Region

        ''' <summary>
        ''' Surface size in pixels from the latest Paint call. The four coordinate helpers divide or
        ''' multiply by it, so before the first Paint they work with zero.
        ''' </summary>
        Private PicWidth, PicHeight As Single

        ''' <summary>
        ''' Outline vertices, in the same percentage units as Left and Top.
        ''' </summary>
        Private _InteractiveAreaPointList As New List(Of PointF)

        ''' <summary>
        ''' Records the surface size first, because every routine below converts through it. The
        ''' button-like types share PaintAsButton and both fader types share PaintAsFader. An
        ''' interactive area is drawn only when EditMode is True, so it stays invisible at runtime.
        ''' The selection frame comes last so it lies over the control.
        ''' </summary>
        Friend Sub Paint(ByVal g As Graphics, ByVal w As Single, ByVal h As Single, ByVal EditMode As Boolean)
            PicWidth = w
            PicHeight = h
            Select Case Me.ControlType
                Case Is = TLivePanelControlType.SceneButton
                    Me.PaintAsButton(g)
                Case Is = TLivePanelControlType.CuelistButton
                    Me.PaintAsButton(g)
                Case Is = TLivePanelControlType.AllReset
                    Me.PaintAsButton(g)
                Case Is = TLivePanelControlType.CommandButton
                    Me.PaintAsButton(g)
                Case Is = TLivePanelControlType.SequenceButton
                    Me.PaintAsButton(g)

                Case Is = TLivePanelControlType.Masterfader
                    Me.PaintAsFader(g)
                Case Is = TLivePanelControlType.Volumenfader
                    Me.PaintAsFader(g)

                Case Is = TLivePanelControlType.Picturebox
                    Me.PaintAsImage(g)

                Case Is = TLivePanelControlType.Label
                    Me.PaintAsLabel(g)

                Case Is = TLivePanelControlType.LED
                    Me.PaintAsLED(g)
                Case Is = TLivePanelControlType.GaugeHorizontal
                    Me.PaintAsHGauge(g)
                Case Is = TLivePanelControlType.GaugeVertical
                    Me.PaintAsVGauge(g)
                Case Is = TLivePanelControlType.InteractiveArea
                    If EditMode Then
                        Me.PaintAsInterActiveArea(g)
                    End If
            End Select

            If Me.Selected Then Me.DrawSelectionFrame(g)

        End Sub

        ''' <summary>
        ''' Draws the loaded image for the current Checked state if there is one. Otherwise it draws
        ''' a black base, a vertical gradient in the state colour, the centred caption, a grey frame
        ''' and a glossy highlight.
        ''' </summary>
        Private Sub PaintAsButton(ByVal g As Graphics)
            Dim l, t, w, h As Single
            l = CMXtoPX(Me.Left)
            t = CMYToPY(Me.Top)
            w = CMXtoPX(Me.Width)
            h = CMYToPY(Me.Height)
            ' The pixel size is held to at least 3, so the gradient brush gets two distinct points
            ' and the frame is not degenerate. The stored Width and Height are also raised to 3 in
            ' their own percentage units, which is 24 px on an 800 px wide surface.
            If h < 3 Then h = 3
            If w < 3 Then w = 3
            If Width < 3 Then Width = 3
            If Height < 3 Then Height = 3
            ' Falls back to drawing when the image for the current state is missing, even if the
            ' other state has an image.
            If (Not Me.Checked And (Me.imgUncheck Is Nothing)) Or (Me.Checked And (Me.imgChecked Is Nothing)) Then
                g.FillRectangle(Brushes.Black, l, t, w, h)

                Dim intensity As Single = 0.0F
                Dim LinGradientBrush As LinearGradientBrush = Nothing
                If Me._Checked Then
                    ' Alpha rises from 10 at the top to 150 at the bottom over the black base, so
                    ' the colour deepens downward. Because intensity stays 0, the top alpha is
                    ' exactly 10.
                    LinGradientBrush = New LinearGradientBrush(New PointF(l, t), New PointF(l, t + h), Color.FromArgb(CInt(10.0F + intensity), Me.BackColor_Checked), Color.FromArgb(150, Me.BackColor_Checked))
                Else
                    LinGradientBrush = New LinearGradientBrush(New PointF(l, t), New PointF(l, t + h), Color.FromArgb(CInt(10.0F + intensity), Me.BackColor_Unchecked), Color.FromArgb(150, Me.BackColor_Unchecked))
                End If

                g.FillRectangle(LinGradientBrush, l, t, w, h)
                LinGradientBrush.Dispose()

                ' The clip keeps the caption and the highlight inside the button. The Single
                ' coordinates are rounded to Integer for this Rectangle.
                Dim ButtonRect As New Rectangle(l, t, w, h)
                g.SetClip(ButtonRect)
                Dim CompoundOffsetX As Single = 0.0F
                Dim TextSize As SizeF = g.MeasureString(Me.Text, Me.Font)
                Dim PinselText As New SolidBrush(Me.ForeColor_Unchecked)
                If Me._Checked Then PinselText.Color = Me.ForeColor_Checked
                ' Centres the caption by subtracting half its measured size from the button
                ' centre. Text longer than the button is cut off by the clip.
                g.DrawString(Me.Text, Me.Font, PinselText, l + w / 2 - TextSize.Width / 2, t + h / 2 - TextSize.Height / 2)
                PinselText.Dispose()

                Using FramePen As New Pen(Color.FromArgb(50, 50, 50))
                    g.DrawRectangle(FramePen, l, t, w, h)
                End Using

                ' The highlight ellipse is twice the button width and as tall as the button,
                ' offset up and left so that only its lower half meets the button's top half.
                ' Example: l=0, t=0, w=100, h=40 gives an ellipse from x=-90.9 to 109.1 and y=-20
                ' to 20, so after clipping only the top 20 px are lit.
                Dim LightPath As New GraphicsPath
                LightPath.AddEllipse(l - w / 1.1F, t - h / 2, w * 2, h)
                Dim LightGradientBrush As New PathGradientBrush(LightPath)
                LightGradientBrush.CenterColor = Color.FromArgb(200, Color.White)
                Dim cls(0) As Color
                cls(0) = Color.FromArgb(120, Color.Gray)
                LightGradientBrush.SurroundColors = cls
                ' The gradient centre is set to the ellipse's bounding corner (l - w/1.1, t -
                ' h/2), rounded to an integer Point, rather than to the ellipse's middle.
                LightGradientBrush.CenterPoint = New Point(l - w / 1.1F, t - h / 2)
                g.FillEllipse(LightGradientBrush, l - w / 1.1F, t - h / 2, w * 2, h)
                LightGradientBrush.Dispose()
                LightPath.Dispose()
                ' Resetting the clip lets later drawing, such as the selection frame, extend
                ' beyond the button.
                g.ResetClip()
            Else
                If (Not Me.Checked) And Not (Me.imgUncheck Is Nothing) Then
                    g.DrawImage(Me.imgUncheck, l, t, w, h)
                ElseIf (Me.Checked) And Not (Me.imgChecked Is Nothing) Then
                    g.DrawImage(Me.imgChecked, l, t, w, h)
                End If
            End If
        End Sub

        Private Sub PaintAsFader(ByVal g As Graphics)

        End Sub

        ''' <summary>
        ''' Shows a Bitmap stored in Tag, stretched to the control bounds. Any other Tag, or none,
        ''' draws nothing, and the two image properties play no part here.
        ''' </summary>
        Private Sub PaintAsImage(ByVal g As Graphics)
            If Me.Tag Is Nothing Then Exit Sub
            Dim l, t, w, h As Single
            l = CMXtoPX(Me.Left)
            t = CMYToPY(Me.Top)
            w = CMXtoPX(Me.Width)
            h = CMYToPY(Me.Height)
            If TypeOf Me.Tag Is Bitmap Then
                Dim b As Image = CType(Me.Tag, Image)
                g.DrawImage(b, l, t, w, h)
            End If
        End Sub

        ''' <summary>
        ''' Shows Text, or the mapped DMX value when ShowValue is set, centred in the bounds. It
        ''' always uses ForeColor_Unchecked, whatever the Checked state.
        ''' </summary>
        Private Sub PaintAsLabel(ByVal g As Graphics)
            Dim l, t, w, h As Single
            l = CMXtoPX(Me.Left)
            t = CMYToPY(Me.Top)
            w = CMXtoPX(Me.Width)
            h = CMYToPY(Me.Height)

            Dim TempLabelText As String = Me.Text
            If Me.ShowValue Then
                Dim DMX_Delta As Integer = Me.DMX_Max - Me.DMX_Min
                ' Linear map and clamp. With DMX 0..255 and view 0..100, a DMX_Value of 128 gives
                ' 100/255*128 = 50.196, shown as "50.20 %". Values outside the DMX range map
                ' outside the view range and are clamped to its ends.
                Dim Wert As Single = (Me.ViewValueMax - Me.ViewValueMin) / DMX_Delta * (Me.DMX_Value - Me.DMX_Min) + Me.ViewValueMin 'Umrechnen
                If Wert < Me.ViewValueMin Then Wert = Me.ViewValueMin
                If Wert > Me.ViewValueMax Then Wert = Me.ViewValueMax
                TempLabelText = Format(Wert, "0.00") & " " & Me.Prefix
            End If

            Dim LabelFont As New Font(Me.Font.FontFamily, Me.Font.Size, Me.Font.Style)
            Dim TextSize As SizeF = g.MeasureString(TempLabelText, LabelFont)
            Dim X As Single = l + w / 2.0F - TextSize.Width / 2.0F 'Gemeinsame Zentriermaßnahme
            Dim Y As Single = t + h / 2.0F - TextSize.Height / 2.0F

            Using TextBrush As New SolidBrush(Me.ForeColor_Unchecked)
                g.DrawString(TempLabelText, LabelFont, TextBrush, X, Y)
            End Using
            LabelFont.Dispose()
        End Sub

        ''' <summary>
        ''' Draws a round LED in layers: a black ellipse as the rim, an inner radial gradient in the
        ''' colour chosen by LED_STATE, and a white sheen clipped to the inner face. When ShowValue
        ''' is set, the mapped value is centred on top.
        ''' </summary>
        Private Sub PaintAsLED(ByVal g As Graphics)
            ' The stored size is held to at least 1 percentage unit in each direction.
            If Me.Width < 1 Then Me.Width = 1
            If Me.Height < 1 Then Me.Height = 1
            Dim l, t, w, h As Single

            l = CMXtoPX(Me.Left)
            t = CMYToPY(Me.Top)
            w = CMXtoPX(Me.Width)
            h = CMYToPY(Me.Height)

            Dim LEDRectangle As New RectangleF(l, t, w, h)
            g.FillEllipse(Brushes.Black, LEDRectangle)

            ' The inner ellipse is inset 2 px on each side, which leaves a 2 px black rim.
            Dim InnerLEDRectangle As New RectangleF(l + 2, t + 2, w - 4, h - 4)

            Dim LinearColor As Color
            LinearColor = Me.BackColor_Unchecked
            If Me.LED_STATE Then LinearColor = Me.BackColor_Checked

            Dim LightPath As New GraphicsPath
            LightPath.AddEllipse(InnerLEDRectangle)
            Dim LightGradientBrush As New PathGradientBrush(LightPath)
            LightGradientBrush.CenterColor = Color.FromArgb(200, LinearColor)
            Dim cls(0) As Color
            cls(0) = Color.FromArgb(120, LinearColor)
            LightGradientBrush.SurroundColors = cls
            LightGradientBrush.CenterPoint = New Point(l + w / 2, t + h / 2)
            g.FillEllipse(LightGradientBrush, InnerLEDRectangle)

            'TopLight
            g.SetClip(LightPath)
            ' The clip was taken from the inner LED path before that path is disposed, so the
            ' sheen drawn next stays within the LED face.
            LightGradientBrush.Dispose()
            LightPath.Dispose()

            LightPath = New GraphicsPath
            LightPath.AddEllipse(l - w / 1.1F, t - h / 2, w * 2, h)
            LightGradientBrush = New PathGradientBrush(LightPath)
            LightGradientBrush.CenterColor = Color.FromArgb(200, Color.White)
            cls(0) = Color.FromArgb(120, Color.Gray)
            LightGradientBrush.SurroundColors = cls
            LightGradientBrush.CenterPoint = New Point(l - w / 1.1F, t - h / 2)
            g.FillEllipse(LightGradientBrush, l - w / 1.1F, t - h / 2, w * 2, h)
            LightGradientBrush.Dispose()
            LightPath.Dispose()

            g.ResetClip()


            If Me.ShowValue Then
                Dim DMX_Delta As Integer = Me.DMX_Max - Me.DMX_Min
                ' A zero DMX span would divide by zero in the mapping, so in that case no text is
                ' drawn.
                If DMX_Delta <> 0 Then
                    Dim Wert As Single = (Me.ViewValueMax - Me.ViewValueMin) / DMX_Delta * (Me.DMX_Value - Me.DMX_Min) + Me.ViewValueMin 'Umrechnen
                    If Wert < Me.ViewValueMin Then Wert = Me.ViewValueMin
                    If Wert > Me.ViewValueMax Then Wert = Me.ViewValueMax
                    Dim Str As String = Format(Wert, "0.00") & " " & Me.Prefix
                    ' The copied font is used only for measuring. Drawing uses Font itself, which
                    ' has the same family, size and style, so the centring still matches.
                    Dim TextFont As New Font(Me.Font.FontFamily, Me.Font.Size, Me.Font.Style)
                    Dim TextSize As System.Drawing.SizeF = g.MeasureString(Str, TextFont)
                    TextFont.Dispose()
                    Dim X As Single = l + w / 2.0F - TextSize.Width / 2.0F 'Gemeinsame Zentriermaßnahme
                    Dim Y As Single = t + h / 2.0F - TextSize.Height / 2.0F
                    Using TextBrush As New SolidBrush(Me.ForeColor_Checked)
                        g.DrawString(Str, Me.Font, TextBrush, X, Y)
                    End Using
                End If
            End If
        End Sub

        ''' <summary>
        ''' Horizontal bar: the whole track in the unchecked gradient, then the part from the left
        ''' edge up to the value in the checked gradient. Optional value text follows at the end of
        ''' the fill, and a faint sheen is clipped to the track.
        ''' </summary>
        Private Sub PaintAsHGauge(ByVal g As Graphics)

            ' The floors are in percentage units, so a horizontal bar may be as thin as 0.25 but
            ' must be at least 1 long.
            If Me.Width < 1 Then Me.Width = 1
            If Me.Height < 0.25 Then Me.Height = 0.25

            Dim l, t, w, h, MaxW, Intensity As Single

            l = CMXtoPX(Me.Left)
            t = CMYToPY(Me.Top)
            w = CMXtoPX(Me.Width)
            h = CMYToPY(Me.Height)

            ' Clamps and stores DMX_Value, so an out-of-range value is changed on the control
            ' itself and not only for drawing.
            If Me.DMX_Value < Me.DMX_Min Then
                Me.DMX_Value = Me.DMX_Min
            End If
            If Me.DMX_Value > Me.DMX_Max Then
                Me.DMX_Value = Me.DMX_Max
            End If

            ' Fill width is w/(DMX_Max-DMX_Min)*(DMX_Value-DMX_Min). Example: w=200 px, range
            ' 0..255 and value 128 give about 100.4 px, while value 0 leaves the fill empty.
            MaxW = w / (DMX_Max - DMX_Min) * (DMX_Value - DMX_Min)

            Intensity = 0.0F

            'Gradientenpinsel erzeugen
            Dim LinGradientBrush As LinearGradientBrush = Nothing
            ' Both gradients run from top to bottom over the same height, so the track and the
            ' fill share their shading and differ only in colour.
            LinGradientBrush = New LinearGradientBrush(New PointF(l, t), New PointF(l, t + h), Color.FromArgb(CInt(10.0F + Intensity), Me.BackColor_Unchecked), Color.FromArgb(150, Me.BackColor_Unchecked))

            Dim LinGradientBrushChecked As LinearGradientBrush = Nothing
            LinGradientBrushChecked = New LinearGradientBrush(New PointF(l, t), New PointF(l, t + h), Color.FromArgb(CInt(10.0F + Intensity), Me.BackColor_Checked), Color.FromArgb(150, Me.BackColor_Checked))

            Dim GaugeRect As New RectangleF(l, t, w, h)
            Dim GaugeCheckedRect As New RectangleF(l, t, MaxW, h)


            g.FillRectangle(System.Drawing.Brushes.Black, GaugeRect)
            g.FillRectangle(LinGradientBrush, GaugeRect)

            g.FillRectangle(LinGradientBrushChecked, GaugeCheckedRect)
            LinGradientBrush.Dispose()
            LinGradientBrushChecked.Dispose()

            If Me.ShowValue Then
                Dim DMX_Delta As Integer = Me.DMX_Max - Me.DMX_Min
                If DMX_Delta <> 0 Then
                    Dim Wert As Single = (Me.ViewValueMax - Me.ViewValueMin) / DMX_Delta * (Me.DMX_Value - Me.DMX_Min) + Me.ViewValueMin 'Umrechnen
                    If Wert < Me.ViewValueMin Then Wert = Me.ViewValueMin
                    If Wert > Me.ViewValueMax Then Wert = Me.ViewValueMax
                    Dim Str As String = Format(Wert, "0.00") & " " & Me.Prefix
                    Using TextBrush As New SolidBrush(Me.ForeColor_Checked)
                        ' The value text starts at the right end of the fill and aligns with the
                        ' top of the bar.
                        g.DrawString(Str, Me.Font, TextBrush, l + MaxW, t)
                    End Using
                End If
            End If

            ' The sheen uses lower alphas than the button highlight (100 at the centre, 20 at the
            ' edge), so it tints the fill less.
            g.SetClip(GaugeRect)

            Dim LightPath As New GraphicsPath
            LightPath.AddEllipse(l - w / 1.1F, t - h / 2, w * 2, h)
            Dim LightGradientBrush As New PathGradientBrush(LightPath)
            LightGradientBrush.CenterColor = Color.FromArgb(100, Color.White)
            Dim cls(0) As Color
            cls(0) = Color.FromArgb(20, Color.Gray)
            LightGradientBrush.SurroundColors = cls
            LightGradientBrush.CenterPoint = New Point(l - w / 1.1F, t - h / 2)
            g.FillEllipse(LightGradientBrush, l - w / 1.1F, t - h / 2, w * 2, h)
            LightGradientBrush.Dispose()
            LightPath.Dispose()


            g.ResetClip()
        End Sub

        ''' <summary>
        ''' Vertical counterpart of PaintAsHGauge. The fill grows upward from the bottom edge, and
        ''' the value text is centred horizontally at the top of the fill.
        ''' </summary>
        Private Sub PaintAsVGauge(ByVal g As Graphics)
            ' The floors mirror the horizontal gauge: at least 0.25 wide and 1 tall, in percentage
            ' units.
            If Me.Width < 0.25 Then Me.Width = 0.25
            If Me.Height < 1 Then Me.Height = 1
            Dim l, t, w, h, MaxH, Intensity As Single

            l = CMXtoPX(Me.Left)
            t = CMYToPY(Me.Top)
            w = CMXtoPX(Me.Width)
            h = CMYToPY(Me.Height)

            If Me.DMX_Value < Me.DMX_Min Then Me.DMX_Value = Me.DMX_Min
            If Me.DMX_Value > Me.DMX_Max Then Me.DMX_Value = Me.DMX_Max

            ' Example: h=300 px, range 0..255 and value 64 give MaxH of about 75.3 px, so the fill
            ' rectangle starts at t + 224.7 and reaches the bottom edge.
            MaxH = h / (DMX_Max - DMX_Min) * (DMX_Value - DMX_Min)

            Intensity = 0.0F

            'Gradientenpinsel erzeugen
            Dim LinGradientBrush As LinearGradientBrush = Nothing
            LinGradientBrush = New LinearGradientBrush(New PointF(l, t), New PointF(l, t + h), Color.FromArgb(CInt(10.0F + Intensity), Me.BackColor_Unchecked), Color.FromArgb(150, Me.BackColor_Unchecked))

            Dim LinGradientBrushChecked As LinearGradientBrush = Nothing
            LinGradientBrushChecked = New LinearGradientBrush(New PointF(l, t), New PointF(l, t + h), Color.FromArgb(CInt(10.0F + Intensity), Me.BackColor_Checked), Color.FromArgb(150, Me.BackColor_Checked))

            Dim GaugeRect As New RectangleF(l, t, w, h)
            Dim GaugeCheckedRect As New RectangleF(l, t + h - MaxH, w, MaxH)


            g.FillRectangle(System.Drawing.Brushes.Black, GaugeRect)
            g.FillRectangle(LinGradientBrush, GaugeRect)

            g.FillRectangle(LinGradientBrushChecked, GaugeCheckedRect)
            LinGradientBrush.Dispose()
            LinGradientBrushChecked.Dispose()

            If Me.ShowValue Then
                Dim DMX_Delta As Integer = Me.DMX_Max - Me.DMX_Min
                If DMX_Delta <> 0 Then
                    Dim Wert As Single = (Me.ViewValueMax - Me.ViewValueMin) / DMX_Delta * (Me.DMX_Value - Me.DMX_Min) + Me.ViewValueMin 'Umrechnen
                    If Wert < Me.ViewValueMin Then Wert = Me.ViewValueMin
                    If Wert > Me.ViewValueMax Then Wert = Me.ViewValueMax
                    Dim Str As String = Format(Wert, "0.00") & " " & Me.Prefix
                    Dim TextSize As SizeF = g.MeasureString(Str, Me.Font)
                    Using TextBrush As New SolidBrush(Me.ForeColor_Checked)
                        ' Text y is the top of the fill, so the text's top edge moves up with the
                        ' fill as the value rises.
                        g.DrawString(Str, Me.Font, TextBrush, l + w / 2 - TextSize.Width / 2, t + h - MaxH)
                    End Using
                End If
            End If

            g.SetClip(GaugeRect)

            Dim LightPath As New GraphicsPath
            LightPath.AddEllipse(l - w / 1.1F, t - h / 2, w * 2, h)
            Dim LightGradientBrush As New PathGradientBrush(LightPath)
            LightGradientBrush.CenterColor = Color.FromArgb(100, Color.White)
            Dim cls(0) As Color
            cls(0) = Color.FromArgb(20, Color.Gray)
            LightGradientBrush.SurroundColors = cls
            LightGradientBrush.CenterPoint = New Point(l - w / 1.1F, t - h / 2)
            g.FillEllipse(LightGradientBrush, l - w / 1.1F, t - h / 2, w * 2, h)
            LightGradientBrush.Dispose()
            LightPath.Dispose()


            g.ResetClip()
        End Sub

        ''' <summary>
        ''' Edit-mode view of a region. The vertex list is converted from percentages to pixels and
        ''' drawn as a yellow outline, with a green dot on each vertex and a caption centred on the
        ''' control's own bounds.
        ''' </summary>
        Private Sub PaintAsInterActiveArea(ByVal g As Graphics)
            Dim FontHeight As Single = 6.0F
            Dim PicWidth As Single = g.ClipBounds.Width
            Dim PicHeight As Single = g.ClipBounds.Height
            'Koordinatenumrechnungshilfe
            Dim ScreenCoordinatesPointF As New List(Of PointF)
            For Each pF As PointF In Me.InteractiveAreaPointList
                ScreenCoordinatesPointF.Add(New PointF(CMXtoPX(pF.X), CMYToPY(pF.Y)))
            Next
            ' With fewer than two points, only the dots are drawn.
            If ScreenCoordinatesPointF.Count >= 2 Then
                g.DrawLines(Pens.Yellow, ScreenCoordinatesPointF.ToArray)
                ' Closes the outline from the last point back to the first.
                g.DrawLine(Pens.Yellow, ScreenCoordinatesPointF.Item(ScreenCoordinatesPointF.Count - 1), ScreenCoordinatesPointF.Item(0))
            End If

            For Each PD As PointF In ScreenCoordinatesPointF
                ' FontHeight serves as the dot radius here, so each dot is 12 px across.
                g.FillEllipse(Brushes.Green, New RectangleF(PD.X - FontHeight, PD.Y - FontHeight, 2 * FontHeight, 2 * FontHeight))
            Next

            Dim centerPoint As New PointF
            ' The centre is computed in percentage units and converted afterwards. It is the
            ' middle of Left, Top, Width and Height, not of the vertex polygon.
            centerPoint.X = Me.Left + Me.Width / 2.0F
            centerPoint.Y = Me.Top + Me.Height / 2.0F

            ' Caption priority: a non-empty Text wins, then "Area No. n" for AreaIndex 1 to 4,
            ' then the fallback text.
            Dim Str As String = "No area assigned."
            If Me.AreaIndex >= 1 And Me.AreaIndex <= 4 Then
                Str = "Area No. " & CStr(Me.AreaIndex)
            End If
            If Me.Text <> "" Then Str = Me.Text

            Dim TextFont As New Font(Me.Font.FontFamily, Me.Font.Size, Me.Font.Style)
            Dim TextSize As System.Drawing.SizeF = g.MeasureString(Str, TextFont)

            Dim zentriertesZiel As New PointF
            zentriertesZiel.X = CMXtoPX(centerPoint.X) - TextSize.Width / 2
            zentriertesZiel.Y = CMYToPY(centerPoint.Y) - TextSize.Height / 2

            g.DrawString(Str, TextFont, New SolidBrush(Me.ForeColor_Unchecked), zentriertesZiel.X, zentriertesZiel.Y)
        End Sub

        ''' <summary>
        ''' The getter hands out the live list, so callers add or move points on it directly. The
        ''' setter replaces the list by reference.
        ''' </summary>
        Public Property InteractiveAreaPointList As List(Of PointF)
            Get
                Return _InteractiveAreaPointList
            End Get
            Set(value As List(Of PointF))
                _InteractiveAreaPointList = value
            End Set
        End Property

        ''' <summary>
        ''' Draws a red outline around the bounds plus eight 8 px handles, centred on the corners
        ''' and edge midpoints. boxSize is the half-width, so each handle straddles the outline.
        ''' </summary>
        Private Sub DrawSelectionFrame(ByVal g As Graphics)
            Dim l, t, w, h As Single
            l = CMXtoPX(Me.Left)
            t = CMYToPY(Me.Top)
            w = CMXtoPX(Me.Width)
            h = CMYToPY(Me.Height)
            'Umrandung
            g.DrawRectangle(Pens.Red, l, t, w, h)

            Dim boxSize As Single = 4.0F
            Dim boxSize2 As Single = 2.0F * boxSize


            'Z.B. oberer linker Punkt
            g.DrawRectangle(Pens.Red, l - boxSize, t - boxSize, boxSize2, boxSize2)
            'Z.B. oberer rechter Punkt
            g.DrawRectangle(Pens.Red, l + w - boxSize, t - boxSize, boxSize2, boxSize2)
            'Z.B. unterer rechter Punkt
            g.DrawRectangle(Pens.Red, l + w - boxSize, t + h - boxSize, boxSize2, boxSize2)
            'Z.B. unterer linker Punkt
            g.DrawRectangle(Pens.Red, l - boxSize, t + h - boxSize, boxSize2, boxSize2)
            'Z.B. oberer mittlerer Punkt
            g.DrawRectangle(Pens.Red, l + w / 2 - boxSize, t - boxSize, boxSize2, boxSize2)
            'Z.B. rechter mittlerer Punkt
            g.DrawRectangle(Pens.Red, l + w - boxSize, t + h / 2 - boxSize, boxSize2, boxSize2)
            'Z.B. unterer mittlerer Punkt
            g.DrawRectangle(Pens.Red, l + w / 2 - boxSize, t + h - boxSize, boxSize2, boxSize2)
            'Z.B. linker mittlerer Punkt
            g.DrawRectangle(Pens.Red, l - boxSize, t + h / 2 - boxSize, boxSize2, boxSize2)
        End Sub

        ''' <summary>
        ''' MemberwiseClone makes a shallow copy. The clone shares reference-type members with the
        ''' original, such as the point list, Font, cached images, Tag and content folder, while
        ''' value-type settings are copied.
        ''' </summary>
        Public Function Clone() As Object
            Return Me.MemberwiseClone
        End Function


        ''' <summary>
        ''' Inverse of CMXtoPX, converting pixels to a percentage of the surface width. Example: on
        ''' an 800 px surface, 200 px gives 25.
        ''' </summary>
        Private Function pxXToCM(ByVal px As Single) As Single
            Return 100 / PicWidth * px
        End Function

        ''' <summary>
        ''' Same conversion as pxXToCM, but based on the surface height.
        ''' </summary>
        Private Function pxYToCM(ByVal py As Single) As Single
            Return 100 / PicHeight * py
        End Function

        ''' <summary>
        ''' Converts a percentage of the surface width to pixels, so 25 on an 800 px surface gives
        ''' 200 px.
        ''' </summary>
        Private Function CMXtoPX(ByVal cmx As Single) As Single
            Return PicWidth / 100 * cmx
        End Function

        ''' <summary>
        ''' Same conversion as CMXtoPX, but with PicHeight. For example, 50 on a 600 px tall surface
        ''' gives 300 px.
        ''' </summary>
        Private Function CMYToPY(ByVal cmy As Single) As Single
            Return PicHeight / 100 * cmy
        End Function
    End Class
End Namespace
