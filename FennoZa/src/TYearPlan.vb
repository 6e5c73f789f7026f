''' <summary>
''' A year plan holds a GUID, a year (defaulting to the current one) and a list of day entries. Each
''' entry has a day and month, an event name and GUID, a flag for whether the event is a day plan,
''' and a selection flag. Clone builds a new list of memberwise-copied entries, so editing the
''' copy's list leaves the original alone. The copy keeps the same GUID.
''' </summary>
Public Class TYearplan
    Public Property GUID As String = System.Guid.NewGuid.ToString
    Public Property Yearnumber As Integer = Now.Year
    Public Property Items As New List(Of TYearPlanItems)
    Public Overrides Function ToString() As String
        Return Yearnumber
    End Function
    Public Function Clone()

        Dim tmp As TYearplan = Me.MemberwiseClone
        tmp.Items = New List(Of TYearPlanItems)
        For Each Item In Me.Items
            tmp.Items.Add(Item.Clone)
        Next
        Return tmp
    End Function
End Class
Public Class TYearPlanItems
    Public Property Daynumber As Integer
    Public Property MonthNumber As Integer
    Public Property EventName As String
    Public Property EventGUID As String
    Public Property EventIsDayplan As Boolean = False
    Public Property Selected As Boolean = False
    Public tempDate As Date
    Public Function Clone()
        Return Me.MemberwiseClone
    End Function

End Class
