' Holds a week plan that starts with one entry per weekday. It converts to and from XML in the
' same layout as the day plan: identifying attributes on the node and one event child per entry
' under items. Clone copies the list and each entry.
Imports FennoZa

''' <summary>
''' Wochenplan
''' </summary>
Public Class TWeekplan
    Inherits TBaseEffect
    Public Overrides Sub FromXML(ByVal N As System.Xml.XmlNode)
        Call xmlio.GetAttribute(N, "GUID", GUID)
        Call xmlio.GetAttribute(N, "EffectGroupGUID", ParentGUID)
        Call xmlio.GetAttribute(N, "Name", Name)

        Dim i_Node As Xml.XmlNode = xmlio.GetNode(N, "items")
        If i_Node IsNot Nothing Then
            ' The constructor has already added seven weekday entries, so without this Clear a
            ' load would keep them ahead of the stored ones. If there is no items node, the seven
            ' defaults stay.
            Items.Clear()
            For Each elem As Xml.XmlNode In i_Node
                Dim Dp As New TWeekplanItem
                Dp.FromXML(elem)
                Items.Add(Dp)
            Next
        End If
    End Sub
    Public Overrides Sub ToXML(ByVal N As System.Xml.XmlNode)
        Call xmlio.AddAttribute(N, "GUID", GUID)
        Call xmlio.AddAttribute(N, "EffectGroupGUID", ParentGUID)
        Call xmlio.AddAttribute(N, "Name", Name)
        Dim tmp_Node As Xml.XmlNode = xmlio.AddNode(N, "items")
        For Each item As TWeekplanItem In Me.Items
            Dim DP_Node As Xml.XmlNode = xmlio.AddNode(tmp_Node, "event")
            item.ToXML(DP_Node)
        Next
    End Sub
    Public Property Items As New List(Of TWeekplanItem)

    Sub New()
        'Montag bis Sonntag hinzufügen
        For i As Integer = 0 To 6
            Dim tmp As New TWeekplanItem
            ' With Monday as the first day, index 1 yields Monday and 7 yields Sunday. So i = 0 to
            ' 6 gives Monday to Sunday as full names.
            tmp.Weekdayname = WeekdayName(i + 1, False, FirstDayOfWeek.Monday)
            Me.Items.Add(tmp)
        Next
    End Sub

    Public Overrides Function Clone() As Object
        Dim ret As TWeekplan = MyBase.MemberwiseClone
        ret.Items = New List(Of TWeekplanItem)
        For Each Elem As TWeekplanItem In Me.Items
            ret.Items.Add(Elem.Clone)
        Next
        Return ret
    End Function
End Class
