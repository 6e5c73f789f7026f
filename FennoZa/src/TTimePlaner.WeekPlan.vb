Partial Public Class TTimePlaner

    ''' <summary>
    ''' The week plan in force on CurrentDateTime: of the year plan's items that are not day plans
    ''' (each names the week plan that applies from its day and month on), the one with the latest
    ''' date not after CurrentDateTime. Nothing if none has started yet or its GUID matches no week
    ''' plan.
    ''' </summary>
    Private Function GetActiveWeekPlan(ByVal CurrentDateTime As DateTime, ByVal FromYearPlan As TYearplan) As TWeekplan
        Dim Found As TYearPlanItems = Nothing
        Dim FoundDate As DateTime = DateTime.MinValue
        For Each YAw In FromYearPlan.Items
            If YAw.EventIsDayplan = False Then
                If YAw.MonthNumber < 1 Or YAw.MonthNumber > 12 Or YAw.Daynumber < 1 Then Continue For
                Dim Day As Integer = Math.Min(YAw.Daynumber, DateTime.DaysInMonth(CurrentDateTime.Year, YAw.MonthNumber))
                Dim StartDate As New DateTime(CurrentDateTime.Year, YAw.MonthNumber, Day)
                If StartDate <= CurrentDateTime.Date And (Found Is Nothing OrElse StartDate >= FoundDate) Then
                    Found = YAw
                    FoundDate = StartDate
                End If
            End If
        Next
        If Found Is Nothing Then Return Nothing
        For Each wp In Me.WeekPlans
            If wp.GUID = Found.EventGUID Then Return wp
        Next
        Return Nothing
    End Function

End Class
