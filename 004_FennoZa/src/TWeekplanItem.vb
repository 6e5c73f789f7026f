Public Class TWeekplanItem
    Public Property Weekdayname As String = ""
    Public Property DayplanName As String = ""
    Public Property DayplanGUID As String = ""
    ''' <summary>
    ''' Shallow copy. All members are strings, so the copy shares no state that can change under it.
    ''' </summary>
    Public Function Clone()
        Return Me.MemberwiseClone
    End Function
End Class
