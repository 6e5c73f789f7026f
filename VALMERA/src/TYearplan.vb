' Holds a year plan: a year number and a list of entries, each placing an event on a day and
' month. FromXML and ToXML read and write the identifying attributes, the year, and one event node
' per entry under items. Clone copies the list and each entry so the copy can be edited on its
' own.
Imports FennoZa

''' <summary>
''' Jahresplan
''' </summary>
Public Class TYearplan
    Inherits TBaseEffect
    ''' <summary>
    ''' The default is the current year when the object is created.
    ''' </summary>
    Public Property Yearnumber As Integer = Now.Year
    Public Property Items As New List(Of TYearPlanItem)

    Public Overrides Function Clone() As Object
        Dim ret As TYearplan = MyBase.MemberwiseClone
        ret.Items = New List(Of TYearPlanItem)
        For Each Elem As TYearPlanItem In Me.Items
            ret.Items.Add(Elem.Clone)
        Next
        Return ret
    End Function

    Public Overrides Sub FromXML(ByVal N As System.Xml.XmlNode)
        Call xmlio.GetAttribute(N, "GUID", GUID)
        Call xmlio.GetAttribute(N, "EffectGroupGUID", ParentGUID)
        Call xmlio.GetAttribute(N, "Name", Name)
        Call xmlio.GetAttribute(N, "Yearnumber", Yearnumber)
        Dim i_Node As Xml.XmlNode = xmlio.GetNode(N, "items")
        If i_Node IsNot Nothing Then
            ' Each child of items becomes an entry whatever its name. Entries are added to the
            ' existing list rather than replacing it.
            For Each elem As Xml.XmlNode In i_Node
                Dim Dp As New TYearPlanItem
                Dp.FromXML(elem)
                Items.Add(Dp)
            Next
        End If
    End Sub
    Public Overrides Sub ToXML(ByVal N As System.Xml.XmlNode)
        Call xmlio.AddAttribute(N, "GUID", GUID)
        Call xmlio.AddAttribute(N, "EffectGroupGUID", ParentGUID)
        Call xmlio.AddAttribute(N, "Name", Name)
        Call xmlio.AddAttribute(N, "Yearnumber", Yearnumber)
        Dim tmp_Node As Xml.XmlNode = xmlio.AddNode(N, "items")
        For Each item As TYearPlanItem In Me.Items
            Dim DP_Node As Xml.XmlNode = xmlio.AddNode(tmp_Node, "event")
            item.ToXML(DP_Node)
        Next
    End Sub
End Class

Public Class TYearPlanItem
    Public Property EventGUID As String
    Public Property EventName As String
    Public Property EventIsDayplan As Boolean = False
    Public Property Daynumber As Integer
    Public Property MonthNumber As Integer

    Public Property Selected As Boolean = False
    ''' <summary>
    ''' Selected is not written, so it is False again after loading. These attribute names must
    ''' match the ones FromXML reads.
    ''' </summary>
    Public Sub ToXML(ByVal N As Xml.XmlNode)
        Call xmlio.AddAttribute(N, "EventGUID", EventGUID)
        Call xmlio.AddAttribute(N, "EventName", EventName)
        Call xmlio.AddAttribute(N, "EventIsDayplan", EventIsDayplan)
        Call xmlio.AddAttribute(N, "Daynumber", Daynumber)
        Call xmlio.AddAttribute(N, "MonthNumber", MonthNumber)
    End Sub
    Public Sub FromXML(ByVal N As Xml.XmlNode)
        Call xmlio.GetAttribute(N, "EventGUID", EventGUID)
        Call xmlio.GetAttribute(N, "EventName", EventName)
        Call xmlio.GetAttribute(N, "EventIsDayplan", EventIsDayplan)
        Call xmlio.GetAttribute(N, "Daynumber", Daynumber)
        Call xmlio.GetAttribute(N, "MonthNumber", MonthNumber)
    End Sub
    Public Function Clone() As Object
        ' A shallow copy is enough because all fields are Strings, Integers or Booleans.
        Return MyBase.MemberwiseClone
    End Function
End Class
