''' <summary>
''' Links one weekday to a day plan by plan name and GUID, all as strings that default to empty.
''' ToXML and FromXML write and read the same three attribute names through xmlio, so a round trip
''' restores the item. Clone gives a memberwise copy.
''' </summary>
Public Class TWeekplanItem
    Public Property Weekdayname As String = ""
    Public Property DayplanName As String = ""
    Public Property DayplanGUID As String = ""
    Public Function Clone()
        Return Me.MemberwiseClone
    End Function
    ''' <summary>
    ''' Same attributes as the time-planner file (FileIO WeekPlanItemToXML).
    ''' </summary>
    Public Sub ToXML(ByVal n As System.Xml.XmlNode)
        xmlio.AddAttribute(n, "Weekdayname", Weekdayname)
        xmlio.AddAttribute(n, "DayplanName", DayplanName)
        xmlio.AddAttribute(n, "DayplanGUID", DayplanGUID)
    End Sub
    Public Sub FromXML(ByVal n As System.Xml.XmlNode)
        xmlio.GetAttribute(n, "Weekdayname", Weekdayname)
        xmlio.GetAttribute(n, "DayplanName", DayplanName)
        xmlio.GetAttribute(n, "DayplanGUID", DayplanGUID)
    End Sub
End Class
