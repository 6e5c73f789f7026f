''' <summary>
''' Runs a repeating animation of small dots sliding across the top edge of the control. StartGauge
''' resets the state and enables a WinForms timer. Each tick repaints, and while CanStartNewPoints
''' is set it adds a dot every 16 ticks until nine have been started. Each Paint advances every dot
''' by one degree, maps that angle to an X position and removes dots at 270 degrees. Once all dots
''' are gone a new wave is allowed, so the waves repeat until EndGauge stops the timer.
''' </summary>
Public Class dradatoGauge

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        DoubleBuffered = True

        Tim = New Timer
        ' The interval is 1 millisecond, but tick frequency is still bounded by the system timer
        ' resolution.
        Tim.Interval = 1
        AddHandler Tim.Tick, AddressOf TimerTick
        ' The timer is disposed along with the control, which stops its ticks.
        AddHandler Me.Disposed, Sub(s As Object, ev As EventArgs) Tim.Dispose()

    End Sub

    Private lstPoints As New List(Of tpPoint)
    Private CanStartNewPoints As Boolean = False
    Private StartCounter As Integer = 0
    Private PointCounter As Integer = 0
    Private ExitThread As Boolean = False


    Private Delegate Sub cbTimerTick()
    Dim Tim As Timer


    ''' <summary>
    ''' This only enables the timer and resets none of the counters, unlike StartGauge.
    ''' </summary>
    Private Sub ThreadLoop()
        Debug.Print("Start")
        Tim.Enabled = True
    End Sub


    Private Sub TimerTick(sender As Object, e As EventArgs)
        Try
            ' Refresh runs Paint synchronously, and Paint moves the dots, so the animation speed
            ' is tied to the tick rate.
            Refresh()

            If CanStartNewPoints Then
                ' StartCounter cycles from 0 to 15, so a dot is added on every 16th tick;
                ' PointCounter stops the wave after nine dots.
                If StartCounter = 0 And CanStartNewPoints Then
                    StartPoint()
                    PointCounter += 1
                End If
                StartCounter += 1
                If StartCounter > 15 Then StartCounter = 0

                If PointCounter >= 9 Then CanStartNewPoints = False

            End If

        Catch ex As Exception
            ' Any exception stops the animation until StartGauge is called again.
            Tim.Enabled = False
            Debug.Print("TimerTick: " & ex.ToString())
        End Try
    End Sub


    Public Sub StartGauge()
        ExitThread = False
        lstPoints.Clear()
        StartCounter = 0
        PointCounter = 0
        CanStartNewPoints = True
        Tim.Enabled = True
    End Sub

    Public Sub EndGauge()
        Tim.Enabled = False
        ExitThread = True
        ' This blocks the calling thread for 100 milliseconds.
        System.Threading.Thread.Sleep(100)
    End Sub


    Private Sub StartPoint()
        Dim tp As New tpPoint
        tp.AktWinkel = 90
        lstPoints.Add(tp)
    End Sub

    Private Class tpPoint
        Public AktWinkel As Single = 0.0
    End Class

    Private Sub dradatoGauge_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim lstRem As New List(Of tpPoint)

        For Each laeuft In lstPoints
            laeuft.AktWinkel += 1


            ' Entfernen wenn am Ende angelangt
            If laeuft.AktWinkel >= 270 Then lstRem.Add(laeuft)

            ' The constant is 180 divided by pi, converting the angle to radians for Cos.
            Dim rad As Single = Math.Cos(laeuft.AktWinkel / 57.29577951308232)

            ' X Pos berechnen ( Winkel - Bereich 90° bis 180° )
            Dim xPos As Single
            If laeuft.AktWinkel < 180 Then
                ' From 90 to 180 degrees the cosine falls from 0 to -1, moving X from 0 to half
                ' the width; from 180 to 270 the other branch carries it on to the full width.
                xPos = Me.Width / 2 - Me.Width / 2 * (rad + 1.0)
            Else    ' X Pos berechnen ( Winkel  bis 1ß0° )
                xPos = Me.Width / 2 * (rad + 1.0) + Me.Width / 2
            End If
            e.Graphics.FillEllipse(Brushes.LightSteelBlue, xPos, 2, 5, 5)


        Next

        ' Preisgabe entfernen
        For Each zuEntfernen In lstRem
            lstPoints.Remove(zuEntfernen)
        Next

        'Den Vorgang als Beendet kennzeichnen
        If lstPoints.Count = 0 Then
            ' The timer keeps running, so clearing the list starts the next wave of nine dots;
            ' StartCounter is not reset here.
            CanStartNewPoints = True
            PointCounter = 0
        End If

    End Sub

    Private Sub dradatoGauge_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
