' Runs a background thread that raises Timer_Tick, sleeps SleepTime milliseconds and repeats until
' StopTimer is called; handlers therefore run on that worker thread.
Imports System.Threading
Imports System.Globalization

Public Class ThreadTimer

#Region "Events"
    Public Event Timer_Tick()
#End Region

#Region "Public"
    Public Sub StartTimer()
        ' Only one thread runs at a time; a second start while running does nothing.
        If TH IsNot Nothing Then Exit Sub
        TH = New Thread(New ThreadStart(AddressOf TimerRun))
        TH.Name = "ThreadTimer"
        _Running = True
        TH.IsBackground = True
        TH.Start()
    End Sub

    Public Sub StopTimer()
        _Running = False
    End Sub

    Public Property SleepTime As Integer = 15
#End Region

#Region "Private"

    Private TH As Thread
    Private _Running As Boolean = False

    Private Sub TimerRun()
        ' Handlers format and parse with German culture.
        Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture("de-DE")
        Thread.CurrentThread.CurrentUICulture = CultureInfo.CreateSpecificCulture("de-DE")
        Do
            RaiseEvent Timer_Tick()
            Thread.Sleep(SleepTime)
            ' The stop flag is checked after the tick and sleep, so every start gives at least one
            ' tick.
            If _Running = False Then Exit Do
        Loop
        ' Clearing the thread lets StartTimer start it again.
        TH = Nothing
    End Sub
#End Region

End Class
