' Holds one scheduled entry of a day plan: its "HH:MM:SS" start time, what to trigger and how
' often, plus Temp fields that the time planner fills and reads while running.
Imports System
Imports System.Drawing
Public Class TDayPlanItem
    Public Property TempGUID As String = System.Guid.NewGuid.ToString()
    Public Property StartBy As String = "00:00:00"
    Public Property EventName As String = ""
    Public Property EventType As TDayplanEventTypes = TDayplanEventTypes.etNone
    ''' <summary>
    ''' Kept as text because the planner reads it with Val, so "endless" gives 0, and its clock then
    ''' counts down from 9999.
    ''' </summary>
    Public Property Counts As String = "1"
    Public Property Lenght As Double = 0.0R
    Public Property InFadeTime As Double = 0.0R
    Public Property InDelayTime As Double = 0.0R
    Public Property ContentGUID As String = ""
    Public Property Color As Color = Color.FromArgb(0, 149, 218)
    Public Property TempCounter As Integer = 0
    Public Property TempTotalSeconds As Integer = 0
    Public Property TempOldTime As String
    Public Property Selected As Boolean = False
    ''' <summary>
    ''' A member copy is enough here, since every field is a string or a value type.
    ''' </summary>
    Public Function Clone() As Object
        Return MemberwiseClone()
    End Function
    Public Overrides Function ToString() As String
        Return Me.StartBy & "  " & Me.EventName
    End Function
End Class
