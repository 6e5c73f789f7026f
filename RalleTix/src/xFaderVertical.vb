' Vertical fader with an integer Value kept between Min and Max. It is drawn as a scale, a groove
' and a knob image whose centre sits at the top for Max and at the bottom for Min. A left-button
' drag changes Value in proportion to vertical pointer movement, and the wheel steps it by one.
' Both input paths write the field directly, clamp, repaint and raise OnScrollFader, while the
' public setters repaint without raising it. Paint records the knob centre in CurrentPointer for
' MouseDown. A timer fades _AlphaValue between 0 and 100 on hover to tint the groove green.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D


Public Class xFaderVertical

    Private FaderTop As Single = 30
    ''' <summary>
    ''' Recomputed from the control height on every paint; MouseMove uses the value left by the last
    ''' paint.
    ''' </summary>
    Private FaderBottom As Single = Me.Height - FaderTop
    Dim ScalaWidth As Single = 40

    Private _Value As Integer
    Private _Min As Integer = 0
    Private _Max As Integer = 255
    Private _Style As Integer = 0

    Public Enum enStyle
        MGS
    End Enum
    Private _memPxY As Single
    ''' <summary>
    ''' Fraction of a value unit left over from the previous drag step. It lies in [0, 1) after each
    ''' move and is reset to 0 on a press.
    ''' </summary>
    Private _dragRest As Single
    Private CurrentPointer As Single
    Private IsHiLite As Boolean = False

    Public Event OnScrollFader(ByVal sender As Object)
    Private _HighLite As Boolean = False
    Dim _AlphaValue As Single = 0

    Public Property Style() As Integer
        Get
            Return _Style
        End Get
        Set(ByVal value As Integer)
            _Style = value
            Me.Refresh()
        End Set
    End Property

    Public Property Min() As Integer
        Get
            Return _Min
        End Get
        Set(ByVal value As Integer)
            If _Min = value Then Exit Property
            _Min = value
            If _Value < _Min Then
                Me.Value = _Min
            End If
            Me.Refresh()
        End Set
    End Property
    Public Property Max() As Integer
        Get
            Return _Max
        End Get
        Set(ByVal value As Integer)
            If _Max = value Then Exit Property
            _Max = value
            If _Value > _Max Then
                Me.Value = _Max
            End If
            Me.Refresh()
        End Set
    End Property
    Public Property Value() As Integer
        Get
            Return _Value
        End Get
        Set(ByVal value As Integer)
            ' The comparison runs before clamping, so setting an out-of-range value while Value
            ' already sits at that limit still clamps and repaints. Setting Value never raises
            ' OnScrollFader.
            If value = _Value Then Exit Property
            _Value = value
            If _Value < _Min Then
                _Value = _Min
            End If
            If _Value > _Max Then
                _Value = _Max
            End If
            Me.Refresh()
        End Set
    End Property

    Private Sub xFaderVertical_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown

        If e.Button = Windows.Forms.MouseButtons.Left Then

            Dim current As Single = CurrentPointer
            ' This is the distance from the click to the knob centre. Moving the cursor by it
            ' makes the drag start on the knob, so the knob does not jump. A click at y 200 with
            ' the knob centre at 120 moves the cursor up 80 pixels and stores 120.
            Dim ddiff As Single = current - e.Y

            Cursor.Position = New Point(Cursor.Position.X, Cursor.Position.Y + ddiff)

            _memPxY = e.Y + ddiff
            _dragRest = 0

        End If

    End Sub

    Private Sub xFaderVertical_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        ' Focus lets the control receive MouseWheel events.
        Me.Focus()
        IsHiLite = True
        Me.Refresh()
    End Sub

    Private Sub xFaderVertical_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        IsHiLite = False
        Me.Refresh()
    End Sub

    Private Sub xFaderVertical_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Dim FaderHeight As Single = FaderBottom - FaderTop
        If e.Button = Windows.Forms.MouseButtons.Left Then

            Dim my As Single = e.Y - _memPxY
            _memPxY = e.Y
            ' With Min 0, Max 255 and a fader height of 340 pixels, one pixel is 0.75 units. A
            ' 3-pixel move down gives 2.25, so Value drops by 2 and 0.25 is kept. Moving down
            ' lowers Value because screen y grows downward.
            Dim ddiff As Single = (_Max - _Min) / FaderHeight * my + _dragRest

            ' Only whole units are applied; the fractional part is carried to the next move.
            Dim stepValue As Integer = CInt(Math.Floor(ddiff))
            _dragRest = ddiff - stepValue
            _Value -= stepValue

            If _Value > _Max Then _Value = _Max
            If _Value < _Min Then _Value = _Min

            Me.Refresh()

            RaiseEvent OnScrollFader(Me)
        End If
    End Sub

    Private Sub xFaderVertical_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp

    End Sub

    Private Sub xFaderVertical_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        Dim ddiff As Single = 0
        If e.Delta < 0 Then
            ddiff = 1
        Else
            ddiff = -1
        End If

        _Value -= ddiff

        If _Value > _Max Then _Value = _Max
        If _Value < _Min Then _Value = _Min

        Me.Refresh()

        RaiseEvent OnScrollFader(Me)
    End Sub

    Public Property FaderButton() As Image

    Private Sub xFaderVertical_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        FaderBottom = Me.Height - FaderTop
        Dim FaderHeight As Single = FaderBottom - FaderTop

        Dim FaderWidth As Single = Me.Width / 2

        Dim FaderButtonWidth As Single = 27
        Dim FaderButtonHeight As Single = 50

        Dim ButtonY As Single
        Dim ButtonX As Single
        Dim currentValue As Integer
        Dim FColor As Color
        Dim Bcolor As Color


        ' Equal Min and Max would divide by zero in the knob position, so nothing is drawn in that
        ' case.
        If (_Max - _Min) = 0 Then

        Else

            e.Graphics.FillEllipse(Brushes.Black, New Rectangle((FaderWidth - 5), 10, 10, 10))
            e.Graphics.FillEllipse(Brushes.Black, New Rectangle((FaderWidth - 5), (Me.Height - 20), 10, 10))

            For z As Integer = 0 To 10
                Dim y As Single = ((FaderHeight - 3) / 10) * z + FaderTop
                Dim x0 As Single = FaderWidth - (ScalaWidth / 2)
                Dim X1 As Single = FaderWidth + (ScalaWidth / 2)
                Using scalePen As New Pen(Color.FromArgb(50, 60, 50))
                    e.Graphics.DrawLine(scalePen, x0, y, X1, y)
                End Using
            Next


            Bcolor = Color.Black
            FColor = System.Drawing.Color.FromArgb(40, 50, 40)

            ' Green rises from 0 to 50 as the hover fade goes from 0 to 100, taking the groove
            ' from black to dark green.
            Bcolor = Color.FromArgb(0 * _AlphaValue, 0.5 * _AlphaValue, 0 * _AlphaValue)
            FColor = Color.FromArgb(40, 50, 60)

            Using grooveBrush As New SolidBrush(Bcolor), groovePen As New Pen(FColor)
                e.Graphics.FillRectangle(grooveBrush, New Rectangle(FaderWidth - 3, FaderTop, 6, FaderHeight))
                e.Graphics.DrawLine(groovePen, FaderWidth + 3, FaderTop, FaderWidth + 3, FaderTop + FaderHeight)
                e.Graphics.DrawLine(groovePen, FaderWidth - 3, FaderTop + FaderHeight, FaderWidth + 3, FaderTop + FaderHeight)
            End Using


            ' This counts units from the top. Max gives 0 and a knob centre at FaderTop; Min gives
            ' Max - Min and a centre at FaderBottom. ButtonY is the image top, half the knob
            ' height above that centre.
            currentValue = (_Max - _Min) - (_Value - _Min)
            ButtonY = FaderHeight / (_Max - _Min) * currentValue + FaderTop - (FaderButtonHeight / 2)
            ButtonX = FaderWidth - (FaderButtonWidth / 2)
            If FaderButton IsNot Nothing Then
                e.Graphics.DrawImage(FaderButton, ButtonX, ButtonY, FaderButtonWidth, FaderButtonHeight)

            End If

            ' MouseDown reads this, so a press lines up with the knob only after at least one
            ' paint.
            Me.CurrentPointer = ButtonY + (FaderButtonHeight / 2)

        End If
    End Sub

    Private Sub xFaderVertical_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Dim mTimer As System.Windows.Forms.Timer

    Private Sub exButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        _HighLite = True
        mTimer.Enabled = True
        Me.Focus()
    End Sub

    Private Sub exButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        _HighLite = False
        mTimer.Enabled = True
    End Sub

    Private Sub Approach(ByVal Delay As Single, ByRef value As Single, ByVal ValueTo As Single)
        ' Each call keeps Delay of the remaining distance. With 0.9 the level goes 0, 10, 19, 27.1
        ' toward 100 and passes 99 after 44 ticks.
        value = Delay * (value - ValueTo) + ValueTo
    End Sub


    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)


        If _HighLite = False Then
            Me.Approach(0.9, _AlphaValue, 0)
            ' The approach never lands exactly on the target, so the level snaps once it is within
            ' 1 and the timer stops.
            If _AlphaValue <= 1 Then
                _AlphaValue = 0
                mTimer.Enabled = False
            End If
        Else
            Me.Approach(0.9, _AlphaValue, 100)
            If _AlphaValue >= 99 Then
                _AlphaValue = 100
                mTimer.Enabled = False
            End If
        End If

        Me.Refresh()
    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        mTimer = New System.Windows.Forms.Timer()
        ' The timer is created in code, so it is wired here rather than with Handles. It stays off
        ' until the mouse enters or leaves.
        AddHandler mTimer.Tick, AddressOf Me.Timer1_Tick
        mTimer.Interval = 10
        mTimer.Enabled = False

    End Sub

End Class
