''' <summary>
''' Draws a bar of NumberOfLEDs rectangular LEDs that light up in proportion to ValuePercent.
''' ViewOrientation lays the bar out either left to right or bottom to top. Each property setter
''' stores its value, clamping where needed, and calls Refresh, so OnPaint redraws the whole bar
''' from the three fields. In OnPaint each LED gets a threshold from its index. An LED is lit when
''' its threshold is below the current value, and the threshold also picks its colour band, so each
''' position keeps its colour and only its brightness changes.
''' </summary>
Public Class VUMeter
    Dim _Orientation As Orientation = Orientation.Vertical
    Dim _Value As Single = 0
    Dim _NumLeds As Integer = 12


    Public Property ViewOrientation() As Orientation
        Get
            Return _Orientation
        End Get
        Set(ByVal Value As Orientation)
            _Orientation = Value
            Refresh()

        End Set
    End Property

    ''' <summary>
    ''' Percent level from 0 to 100; values outside are clamped, so 130 is stored as 100 and -5 as
    ''' 0.
    ''' </summary>
    Public Property ValuePercent() As Single
        Get
            Return _Value
        End Get
        Set(ByVal Value As Single)
            ' Returning early on an unchanged value avoids a repaint when the same reading is fed
            ' in repeatedly.
            If Value = _Value Then Exit Property

            _Value = Value
            If _Value < 0 Then _Value = 0
            If _Value > 100 Then _Value = 100
            Refresh()
        End Set
    End Property

    Public Property NumberOfLEDs() As Integer
        Get
            Return _NumLeds
        End Get
        Set(ByVal value As Integer)
            ' The LED count is held between 10 and 100, so the per-LED size and threshold
            ' divisions in OnPaint never divide by zero.
            If value < 10 Then value = 10
            If value > 100 Then value = 100

            _NumLeds = value
            Refresh()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Select Case _Orientation
            Case Orientation.Horizontal
                Dim PosX As Single
                Dim PosY As Single
                Dim Widthx As Single
                Dim Heightx As Single

                ' Subtracting 1 keeps the last DrawRectangle outline inside the control; each LED
                ' takes an equal share of the remaining width.
                Widthx = ((Me.Width - 1) / _NumLeds)
                Heightx = (Me.Height - 1)
                For LedNr = 0 To NumberOfLEDs - 1

                    PosX = (LedNr * Widthx)
                    PosY = 0

                    Dim aValueOfLed As Single
                    ' LED threshold: with 10 LEDs the thresholds are 0, 10, ..., 90, so at a value
                    ' of 35 the LEDs at 0, 10, 20 and 30 are lit, four in all.
                    aValueOfLed = (100.0F / _NumLeds * LedNr)

                    Dim Enlight As Boolean = False
                    If aValueOfLed < _Value Then Enlight = True

                    Dim ledcolor As New SolidBrush(Color.Black)
                    ' Thresholds up to 50 are green, above 50 up to 75 yellow, and above 75 red;
                    ' unlit LEDs use a dark shade of the same hue. With 10 LEDs that gives six
                    ' green, two yellow and two red.
                    If aValueOfLed <= 50 Then
                        If Enlight Then
                            ledcolor.Color = Color.Green
                        Else
                            ledcolor.Color = Color.FromArgb(0, 50, 0)
                        End If
                    ElseIf aValueOfLed > 50 And aValueOfLed <= 75 Then
                        If Enlight Then
                            ledcolor.Color = Color.Yellow
                        Else
                            ledcolor.Color = Color.FromArgb(50, 50, 0)
                        End If
                    Else
                        If Enlight Then
                            ledcolor.Color = Color.Red
                        Else
                            ledcolor.Color = Color.FromArgb(50, 0, 0)
                        End If
                    End If
                    e.Graphics.FillRectangle(ledcolor, PosX, PosY, Widthx, Heightx)
                    e.Graphics.DrawRectangle(Pens.Black, PosX, PosY, Widthx, Heightx)
                    ' A new brush is created and disposed for every LED on every paint.
                    ledcolor.Dispose()

                Next

            Case Orientation.Vertical
                Dim PosX As Single
                Dim PosY As Single
                Dim Widthx As Single
                Dim Heightx As Single

                Widthx = (Me.Width - 1)
                ' Same as the horizontal case with the axes swapped.
                Heightx = ((Me.Height - 1) / _NumLeds)

                For LedNr = 0 To NumberOfLEDs - 1

                    PosX = 0
                    ' Rows are counted from the bottom, so LED 0 sits at the bottom edge and the
                    ' bar fills upward as the value rises.
                    PosY = ((NumberOfLEDs - 1 - LedNr) * Heightx)

                    Dim aValueOfLed As Single
                    aValueOfLed = (100.0F / _NumLeds * LedNr)

                    Dim Enlight As Boolean = False
                    If aValueOfLed < _Value Then Enlight = True

                    Dim ledcolor As New SolidBrush(Color.Black)
                    If aValueOfLed <= 50 Then
                        If Enlight Then
                            ledcolor.Color = Color.Green
                        Else
                            ledcolor.Color = Color.FromArgb(0, 50, 0)
                        End If
                    ElseIf aValueOfLed > 50 And aValueOfLed <= 75 Then
                        If Enlight Then
                            ledcolor.Color = Color.Yellow
                        Else
                            ledcolor.Color = Color.FromArgb(50, 50, 0)
                        End If
                    Else
                        If Enlight Then
                            ledcolor.Color = Color.Red
                        Else
                            ledcolor.Color = Color.FromArgb(50, 0, 0)
                        End If
                    End If
                    e.Graphics.FillRectangle(ledcolor, PosX, PosY, Widthx, Heightx)
                    e.Graphics.DrawRectangle(Pens.Black, PosX, PosY, Widthx, Heightx)
                    ledcolor.Dispose()
                Next

        End Select
    End Sub

End Class
