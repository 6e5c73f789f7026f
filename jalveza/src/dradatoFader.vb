''' <summary>
''' Implements a vertical fader holding a percentage in _Value, drawn as a filled column whose
''' boundary is marked by a bar image. A mouse press warps the cursor onto the bar and stores its Y
''' in mem. Each left-button move turns the pixel change since mem into a percent change, clamps it
''' to 0–100, repaints and raises SliderValueChange, and mouse-up raises SliderValueChanged. The Hot
''' and Pressed flags only pick which bar image is drawn. Setting ValuePercent in code repaints but
''' raises neither event.
''' </summary>
Public Class dradatoFader

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    'Globals

    Private _Value As Single = 0.0
    ''' <summary>
    ''' MaxTop and MaxBottom together give the bar image's height of 50; half of that sum is taken
    ''' off the control height to form the usable track Hge.
    ''' </summary>
    Dim MaxTop As Single = 25.0
    Dim MaxBottom As Single = 25.0
    ''' <summary>
    ''' Paint overwrites this every time with 15% of the width, so this starting value is never the
    ''' one used.
    ''' </summary>
    Dim RandLeftRight As Single = 23.0

    Public Event SliderValueChange(ByVal sender As Object, ByVal newPercentValue As Single)
    Public Event SliderValueChanged(ByVal sender As Object)
    Public Property BackColorValue As Color = Color.LightBlue

    Private mem As Single
    Private Hot As Boolean = False
    Private Pressed As Boolean = False

    ''' <summary>
    ''' Shadowing lets a change through this property repaint; Paint then shows a grey column at 0
    ''' percent regardless of _Value.
    ''' </summary>
    Public Shadows Property Enabled As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(value As Boolean)
            MyBase.Enabled = value
            Refresh()
        End Set
    End Property


    Public Property ValuePercent As Single
        Get
            Return _Value
        End Get
        Set(value As Single)
            ' Values are neither clamped nor announced here, so out-of-range input is drawn as
            ' given.
            If value <> _Value Then
                _Value = value
                Refresh()
            End If
        End Set
    End Property

    ' Pinsel Aktiv
    Private Sub dradatoFader_MouseEnter(sender As Object, e As System.EventArgs) Handles Me.MouseEnter
        Hot = True
        Refresh()
    End Sub

    ' Pinsel inAktiv
    Private Sub dradatoFader_MouseLeave(sender As Object, e As System.EventArgs) Handles Me.MouseLeave
        Hot = False
        Refresh()
    End Sub

    Private Sub dradatoFader_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim YPos As Single
        ' Example: Height 225 gives Hge = 200, and a value of 75 puts the bar at 200 * 0.25 + 12.5
        ' = 62.5, the same position Paint uses.
        Dim Hge As Single = Me.Height - (MaxTop + MaxBottom) / 2
        YPos = Hge * (1 - _Value / 100) + MaxTop / 2

        ' Moving the pointer onto the bar makes a drag start from the bar itself wherever the
        ' click landed; mem is then read back in client coordinates.
        Cursor.Position = PointToScreen(New Point(e.X, YPos))
        mem = PointToClient(Cursor.Position).Y

        Pressed = True
        Refresh()

    End Sub

    ' Bewegung wenn Maus gedrückt wurde
    Private Sub dradatoFader_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        If e.Button = Windows.Forms.MouseButtons.Left Then

            Dim Hge As Single = Me.Height - (MaxTop + MaxBottom) / 2
            ' Dragging works on relative deltas; with Hge 200, moving 10 pixels up gives DeltaY
            ' -10 and AV -5, raising the value by 5.
            Dim DeltaY As Single = e.Y - mem
            mem = e.Y
            Dim AV As Single = 100 / Hge * DeltaY
            _Value = _Value - AV 'Wert ändern
            ' Clamping happens after the subtraction, so a fast drag past either end stops at
            ' exactly 100 or 0.
            If _Value > 100 Then _Value = 100.0
            If _Value < 0 Then _Value = 0.0
            Refresh()


            ' The event is raised on every left-button move, even while the value stays pinned at
            ' a limit.
            RaiseEvent SliderValueChange(Me, _Value) 'Event

        End If

    End Sub

    ' Bestätigung des neuen Wertes bei wnn losgelassen
    Private Sub dradatoFader_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Pressed = False

        Refresh()

        ' The event is raised on each release, even if the press did not move the value.
        RaiseEvent SliderValueChanged(Me) 'Event
    End Sub

    Private Sub dradatoFader_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        RandLeftRight = Me.Width / 100 * 15


        e.Graphics.Clear(Color.FromArgb(30, 30, 30))

        Dim Hge As Single = Me.Height - (MaxTop + MaxBottom) / 2
        Dim mV As Single = _Value
        ' While disabled the column is drawn as empty, but _Value is kept for when the control is
        ' enabled again.
        If Not Enabled Then
            mV = 0
        End If
        ' This is the same mapping as in MouseDown, which keeps the warped cursor and the drawn
        ' bar aligned.
        Dim Top As Single = Hge * (1 - mV / 100) + MaxTop / 2

        Dim BrushAboveValue As New SolidBrush(Me.BackColor)


        If Not Enabled Then
            BrushAboveValue.Dispose()
            BrushAboveValue = New SolidBrush(Color.FromArgb(69, 69, 69))
        End If

        ' The column above the boundary is filled with BackColor, and the part below it with
        ' BackColorValue, down to the bottom edge.
        e.Graphics.FillRectangle(BrushAboveValue, RandLeftRight, 0, Me.Width - RandLeftRight * 2, Top)
        BrushAboveValue.Dispose()

        Dim FillColor As New SolidBrush(BackColorValue)

        If Not Enabled Then
            FillColor.Dispose()
            FillColor = New SolidBrush(Color.FromArgb(69, 69, 69))
        End If

        Dim FillColorHeight As Single = Me.Height - Top
        e.Graphics.FillRectangle(FillColor, RandLeftRight, Top, Me.Width - RandLeftRight * 2, FillColorHeight)
        FillColor.Dispose()

        Dim Hoehe As Single = MaxTop + MaxBottom
        Dim I As Image = My.Resources.Sliderbar_Disabled

        If Enabled Then
            I = My.Resources.Sliderbar
            If Hot Then I = My.Resources.Sliderbar_Hot
            If Pressed Then I = My.Resources.Sliderbar_Pressed
        End If

        ' The bar image spans the full width and reaches MaxTop above the boundary, so it is
        ' centred on the boundary.
        Dim r As New RectangleF(0, Top - MaxTop, Me.Width, Hoehe)
        e.Graphics.DrawImage(I, r)
    End Sub

    Private Sub dradatoFader_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
