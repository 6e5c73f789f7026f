Imports System
Imports System.Collections.Generic
Partial Public Class TTimePlaner

    Public Event StartSequence(ByVal sender As Object, ByVal SequenceName As String, ByVal BreakeRunningSequence As Boolean,
                               ByRef Cancel As Boolean)
    Public Event EndAll(ByVal sender As Object)
    Public Event StartCueList(ByVal sender As Object, ByVal CueListGUID As String)
    Public Event AddMessageToLogFile(ByVal sender As Object, ByVal Message As String)


    Public Property GUID As String = System.Guid.NewGuid.ToString()
    Public Property PlanName As String = "Unnamed Plan"
    Public Property CreateDate As DateTime = Now
    Public Property LastUpdate As DateTime = Now

    Public DayPlans As New List(Of TDayplan)
    Public WeekPlans As New List(Of TWeekplan)
    Public YearPlans As New List(Of TYearplan)

    Dim _IsRunning As Boolean = False

    'Vars währen run
    Dim AktYearPlan As TYearplan
    Dim AktWeekPlan As TWeekplan
    Public AktDayPlan As TDayplan
    Public LastDayPlanEvent As TDayPlanItem
    Public AktDayPlanEvent As TDayPlanItem
    Public NextDayPlanEvent As TDayPlanItem
    Dim AktSequenceName As String

    Property CueLists As New List(Of TCueList)


    Sub StartTimePlan()
        Me._IsRunning = True
    End Sub
    Sub StopTimePlan()
        Me._IsRunning = False
    End Sub
    ReadOnly Property IsRunning As Boolean
        Get
            Return Me._IsRunning
        End Get
    End Property
    ReadOnly Property ActiveDayplanName As String
        Get
            If Me.AktDayPlan IsNot Nothing Then
                Return Me.AktDayPlan.Name
            Else
                Return ""
            End If

        End Get
    End Property
    ReadOnly Property ActiveWeekPlanName As String
        Get
            If Me.AktWeekPlan IsNot Nothing Then
                Return Me.AktWeekPlan.Name
            Else
                Return ""
            End If

        End Get
    End Property
    ReadOnly Property ActiveYearPlanName As String
        Get
            If Me.AktYearPlan IsNot Nothing Then
                Return Me.AktYearPlan.Yearnumber
            Else
                Return ""
            End If

        End Get
    End Property
    ReadOnly Property ActiveEventName As String
        Get
            If Me.AktDayPlanEvent IsNot Nothing Then
                Return Me.AktDayPlanEvent.EventName
            Else
                Return ""
            End If

        End Get
    End Property
    ReadOnly Property NextEventName As String
        Get
            If Me.NextDayPlanEvent IsNot Nothing Then
                Return Me.NextDayPlanEvent.EventName & " at " & Me.NextDayPlanEvent.StartBy
            Else
                Return "No more events today."
            End If
        End Get
    End Property

    Dim AktEvent As TDayPlanItem
    Dim NextEvent As TDayPlanItem
    Dim LastSecond As Integer


    Sub Clock(ByVal MFCTIme As Double)
        'Call from Timer from FormMain
        'Every second
        If Me._IsRunning = False Then Exit Sub


        ' Runs the schedule at most once per wall-clock second, however often the timer ticks.
        If Now.Second = LastSecond Then Exit Sub
        LastSecond = Now.Second

        'Get the active YearPlan (Contains WeekPlans)
        Dim CurrentDateTime As DateTime = Now


        Me.AktYearPlan = Me.GetActiveYearplan(CurrentDateTime)
        If Me.AktYearPlan Is Nothing Then
            'No Yearplans available
            Exit Sub
        End If

        'Get the active week plan
        Me.AktWeekPlan = Me.GetActiveWeekPlan(CurrentDateTime, Me.AktYearPlan)
        'Get the active day in the selected weekplan
        'Check if a special day on this date is available from the selected yearplan

        'Oct 18, 2017
        Dim AktSpecialDayPlan As TDayplan = Me.GetActiveSpecialDayFromYearPlan(CurrentDateTime, Me.AktYearPlan)

        ' A special day from the year plan overrides the week plan. If neither yields a day plan,
        ' AktDayPlan keeps the value from the previous tick.
        If AktSpecialDayPlan Is Nothing And Me.AktWeekPlan IsNot Nothing Then
            'Get the Dayplan as defined in active WeekPlan
            Me.AktDayPlan = Me.GetActiveDayPlanFromWeekPlan(CurrentDateTime, Me.AktWeekPlan)
        ElseIf AktSpecialDayPlan IsNot Nothing Then
            'On a special day we use the daplan from the Yearplans day items
            Me.AktDayPlan = AktSpecialDayPlan
        End If

        If Me.AktDayPlan Is Nothing Then Exit Sub


        Dim _NewEvent As Boolean = False
        Dim newDayPlanEvent As TDayPlanItem = Me.GetActiveEventromDayPlan(CurrentDateTime, Me.AktDayPlan)
        ' _NewEvent is passed as BreakeRunningSequence, so only an item with Counts equal to 1
        ' interrupts a running sequence.
        If newDayPlanEvent IsNot Me.NextEvent And newDayPlanEvent IsNot Nothing Then
            Me.NextEvent = newDayPlanEvent
            _NewEvent = False
            If Val(Me.NextEvent.Counts) = 1 Then _NewEvent = True
        End If

        ' AktEvent is the scheduled item. AktDayPlanEvent is its clone, which carries the
        ' countdown, so the item in the day plan keeps its own TempCounter.
        If Me.AktEvent IsNot Nothing Then
            If Me.NextEvent IsNot Nothing Then
                Me.LastDayPlanEvent = Me.AktEvent.Clone  ' LastEvent: endet
                Me.AktEvent = Me.NextEvent
                Me.NextEvent = Nothing
                Me.AktDayPlanEvent = Nothing
            End If
            If Me.AktDayPlanEvent Is Nothing Then
                Me.AktDayPlanEvent = Me.AktEvent.Clone
                ' A Counts value of zero becomes 9999 starts, with at most one per tick.
                If Val(Me.AktDayPlanEvent.Counts) = 0 Then
                    Me.AktDayPlanEvent.TempCounter = 9999
                Else
                    Me.AktDayPlanEvent.TempCounter = Val(Me.AktDayPlanEvent.Counts)
                End If
            Else
                If Me.AktEvent.EventName <> Me.AktDayPlanEvent.EventName Then
                    Me.AktDayPlanEvent = Nothing
                End If
            End If
        Else
            If Me.AktDayPlanEvent IsNot Nothing Then
                ' Items with a Counts value of zero are never dropped here. They stay until
                ' another item takes over.
                If Me.AktDayPlanEvent.TempCounter <= 0 And Val(Me.AktDayPlanEvent.Counts) > 0 Then 'Only if Counts <> 0 = endless
                    Me.AktDayPlanEvent = Nothing
                End If
            Else
                Me.AktEvent = Me.NextEvent
            End If
        End If


        If Me.AktDayPlanEvent IsNot Nothing Then

            If Me.AktDayPlanEvent.EventType = TDayplanEventTypes.etSequence Then
                Dim _Cancel = False
                ' The start is asked for on every tick while the counter is positive. A handler
                ' that sets Cancel leaves the counter unchanged, so the same start is requested
                ' again next second.
                If Me.AktDayPlanEvent.TempCounter > 0 Then
                    RaiseEvent StartSequence(Me, Me.AktDayPlanEvent.EventName, _NewEvent, _Cancel) 'Wenn _NewEvent als 3. Param übergeben wird bricht er die aktulle Sequenz ab
                End If


                If _Cancel = False Then
                    Me.AktDayPlanEvent.TempCounter -= 1
                    ' The counter is clamped because this branch also decrements when it is
                    ' already zero.
                    If Me.AktDayPlanEvent.TempCounter < 0 Then Me.AktDayPlanEvent.TempCounter = 0
                End If
            ElseIf Me.AktDayPlanEvent.EventType = TDayplanEventTypes.etCueList Then
                ' Cue lists and EndAll have no cancel, so each firing uses up one count.
                If Me.AktDayPlanEvent.TempCounter > 0 Then
                    RaiseEvent StartCueList(Me, Me.AktDayPlanEvent.ContentGUID)
                    Me.AktDayPlanEvent.TempCounter -= 1
                    Me.AddToLOG("Start CueList " & Me.AktDayPlanEvent.EventName)
                End If

            ElseIf Me.AktDayPlanEvent.EventType = TDayplanEventTypes.etEndAll Then
                If Me.AktDayPlanEvent.TempCounter > 0 Then
                    RaiseEvent EndAll(Me)
                    Me.AktDayPlanEvent.TempCounter -= 1
                    Me.AddToLOG("Start EndAll")
                End If

            End If

        End If

    End Sub
    Private Sub AddToLOG(ByVal txt As String)
        RaiseEvent AddMessageToLogFile(Me, txt)
    End Sub

    ''' <summary>
    ''' Starts the latest cue-list item whose start time is at or before now. For example, with
    ''' items at 08:00 and 12:00, a call at 10:30 picks 08:00. Relies on TempTotalSeconds filled in
    ''' by GetActiveEventromDayPlan, so it needs at least one Clock pass with this day plan.
    ''' </summary>
    Public Sub CheckStartCueList_AfterRun()
        If Me.AktDayPlan Is Nothing Then Exit Sub

        Dim X As Date = Now
        Dim CurTimeinSeconds As Integer = X.Hour * 3600 + X.Minute * 60 + X.Second
        Dim li = From TDayplanItem In Me.AktDayPlan.Items
                 Order By TDayplanItem.TempTotalSeconds

        Dim myLi As New List(Of TDayPlanItem)
        myLi.AddRange(li)
        Dim x1 As TDayPlanItem = Nothing

        ' The list is sorted ascending, so the last match is the latest one.
        For Each Item In myLi
            If Item.EventType = TDayplanEventTypes.etCueList Then
                Dim M As Integer = Item.TempTotalSeconds
                If M <= CurTimeinSeconds Then
                    x1 = Item
                End If
            End If
        Next

        If x1 IsNot Nothing Then
            'Note: If the CueList is endless (one item only) the engine 
            'will replace previouse list even if the caled cuelist is not ended.

            RaiseEvent StartCueList(Me, x1.ContentGUID)
        End If

    End Sub
    ''' <summary>
    ''' Returns the plan with the highest Yearnumber not above the current year. For example, plans
    ''' for two years ago and for next year give the one from two years ago. With no match, every
    ''' year down to 0 is tried before Nothing is returned.
    ''' </summary>
    Private Function GetActiveYearplan(ByVal CurrentDateTime As DateTime) As TYearplan
        'Enthält die Definition welcher Wochenplan wieder ab welchem Datum gilt
        For i As Integer = CurrentDateTime.Year To 0 Step -1
            For Each YearPlanItem In Me.YearPlans
                If YearPlanItem.Yearnumber = i Then
                    Return YearPlanItem
                End If
            Next
        Next
        Return Nothing
    End Function

    Private Function GetActiveDayPlanFromWeekPlan(ByVal CurrentDateTime As DateTime, ByVal FromWeekPlan As TWeekplan) As TDayplan
        'Time 27.06.2011

        Dim CurrentWeekday As Integer = DateAndTime.Weekday(CurrentDateTime, Microsoft.VisualBasic.FirstDayOfWeek.Monday) - 1
        ' Weekday counted from Monday gives 1 to 7, so CurrentWeekday runs from 0 for Monday to 6
        ' for Sunday, and Items needs at least seven entries.
        Dim ActiveDayPlanGUID As String = FromWeekPlan.Items(CurrentWeekday).DayplanGUID
        ' Returns Nothing when the GUID matches no day plan.
        For Each px In Me.DayPlans
            If px.GUID = ActiveDayPlanGUID Then
                Return px
            End If
        Next

        Return Nothing

    End Function
    Private Function GetActiveSpecialDayFromYearPlan(ByVal CurrentDateTime As DateTime,
                                                     ByVal FromYearPlan As TYearplan) As TDayplan
        'From the selected Year check if we have yearday obects for this year
        'If yes, then check for defined Weekday by GUID
        '(should now use the date and bnot the Item.WeekdayNumber)
        For Each YAw In FromYearPlan.Items
            ' Only day and month are compared, since the year is already settled by the chosen
            ' year plan. The first matching item wins.
            If YAw.EventIsDayplan = True And YAw.Daynumber = CurrentDateTime.Day And YAw.MonthNumber = CurrentDateTime.Month Then
                'YAw is a DayObject we found an active Dayplan for the given Weekday, Month and Year

                For Each px In Me.DayPlans
                    If px.GUID = YAw.EventGUID Then
                        '==> Special Event from Year found
                        Return px
                    End If
                Next
            End If
        Next

        Return Nothing

    End Function
    Private Function GetActiveEventromDayPlan(ByVal CurrentDateTime As DateTime, ByVal FromDayPlan As TDayplan) As TDayPlanItem

        'M = min 
        'H = hour(s)
        'S = seconds
        'RM = RAM
        'ST =  Startzeitpunkt
        'RT = Runtime

        Dim CurrentTimeInSeconds As Double = TimeCode.ToSeconds(New TimeCode(CurrentDateTime.Hour, CurrentDateTime.Minute,
                                                                             CurrentDateTime.Second, 0, 30))

        ' {Note: ST und RT Aus Zugehöriger Cue]

        For Each Item In FromDayPlan.Items
            ' Start times are recomputed on every call, so an edited StartBy takes effect at the
            ' next tick.
            Item.TempTotalSeconds = TimeCode.ToSeconds(Item.StartBy, 30)
        Next

        'Sort the list from least to heigest starttime
        Dim xSorted = From TDayplanItem In FromDayPlan.Items
                      Order By TDayplanItem.TempTotalSeconds
        Dim xList As New List(Of TDayPlanItem)
        xList.AddRange(xSorted)

        'Get the next active item from sorted list
        '==========================================================================
        Static xEvent As TDayPlanItem = Nothing

        Dim ActiveDayPlanEvent As TDayPlanItem = Nothing

        For Each xi In xList
            Dim ST As Double = xi.TempTotalSeconds

            ' An item counts as active for three whole seconds, from ST to ST + 2, so a skipped
            ' tick does not lose it. The earliest-starting match wins.
            If CurrentTimeInSeconds >= ST And CurrentTimeInSeconds <= ST + 2 Then
                ActiveDayPlanEvent = xi
                ' Resets the countdown on the list item each time it is matched.
                ActiveDayPlanEvent.TempCounter = Val(ActiveDayPlanEvent.Counts)
                Exit For
            End If
        Next

        Me.NextDayPlanEvent = Nothing

        Dim x11 As TDayPlanItem = Nothing
        ' NextDayPlanEvent becomes the first item after now. x11 keeps an "endless" item only
        ' while it is the latest item before now; any later past item clears it.
        For Each xi In xList
            Dim SecondsFromMidnight As Double = xi.TempTotalSeconds
            If SecondsFromMidnight > CurrentTimeInSeconds Then
                'This is the next one ...
                Me.NextDayPlanEvent = xi
                Exit For
            ElseIf SecondsFromMidnight < CurrentTimeInSeconds And xi.Counts = "endless" Then
                'If this is the last Item then this one is the next one ...
                x11 = xi
            Else
                x11 = Nothing
            End If

        Next


        ' With nothing active and nothing running, the planner resumes that endless item, for
        ' example after being started mid-day.
        If ActiveDayPlanEvent Is Nothing AndAlso Me.AktDayPlanEvent Is Nothing Then
            Me.AktEvent = x11
        End If


        ' Each item is handed on once in its window; the later ticks of that window give Nothing.
        If ActiveDayPlanEvent Is xEvent Then Return Nothing
        xEvent = ActiveDayPlanEvent
        Return ActiveDayPlanEvent
        '==========================================================================
    End Function

End Class
