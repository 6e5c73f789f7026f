' Holds a day plan as a list of entries and converts it to and from XML. FromXML reads the GUID,
' the parent GUID (stored as EffectGroupGUID) and the name, then builds one TDayplanItem per child
' of the items node. ToXML writes the same attributes and puts one event node per entry under a
' new items node. Clone returns a copy with its own list of item copies.
Imports FennoZa

''' <summary>
''' Tagesplan
''' </summary>
Public Class TDayplan
    Inherits TBaseEffect
    Public Overrides Sub FromXML(ByVal N As System.Xml.XmlNode)
        Call xmlio.GetAttribute(N, "GUID", GUID)
        Call xmlio.GetAttribute(N, "EffectGroupGUID", ParentGUID)
        Call xmlio.GetAttribute(N, "Name", Name)

        Dim i_Node As Xml.XmlNode = xmlio.GetNode(N, "items")
        If i_Node IsNot Nothing Then
            ' Every child node of items becomes an entry, whatever its name. Entries are appended,
            ' so loading into a plan that already has entries keeps the old ones.
            For Each elem As Xml.XmlNode In i_Node
                Dim Dp As New TDayplanItem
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
        For Each item As TDayplanItem In Me.Items
            Dim DP_Node As Xml.XmlNode = xmlio.AddNode(tmp_Node, "event")
            item.ToXML(DP_Node)
        Next
    End Sub

    Public Property Items As New List(Of TDayplanItem)
    Public Overrides Function Clone() As Object
        ' MemberwiseClone copies every instance field, inherited ones included, but the copy would
        ' share Items with the original. The list is therefore replaced and filled with per-item
        ' clones.
        Dim ret As TDayplan = MyBase.MemberwiseClone
        ret.Items = New List(Of TDayplanItem)
        For Each Elem As TDayplanItem In Me.Items
            ret.Items.Add(Elem.Clone)
        Next
        Return ret
    End Function
End Class

''' <summary>
''' Eigenschaften eines Tagesplaneintrages
''' </summary>
Public Class TDayplanItem
    Public Property EventName As String
    Public Property EventType As Integer = 1
    Public Property StartBy As String = "00:00:00"
    Public Property Counts As String = "1"
    Public Property Lenght As Integer
    Public Property ContentGUID As String
    Public Property Selected As Boolean = False
    ''' <summary>
    ''' A shallow copy is enough because every field is a String, Integer or Boolean.
    ''' </summary>
    Public Function Clone() As Object
        Return MyBase.MemberwiseClone
    End Function
    Public Sub FromXML(ByVal N As System.Xml.XmlNode)
        Call xmlio.GetAttribute(N, "EventName", EventName)
        Call xmlio.GetAttribute(N, "EventType", EventType)
        Call xmlio.GetAttribute(N, "StartBy", StartBy)
        Call xmlio.GetAttribute(N, "Counts", Counts)
        Call xmlio.GetAttribute(N, "Lenght", Lenght)
        Call xmlio.GetAttribute(N, "ContentGUID", ContentGUID)
    End Sub

    ''' <summary>
    ''' Selected is not written, so after a save and load it is back to False. These attribute names
    ''' must match the ones FromXML reads.
    ''' </summary>
    Public Sub ToXML(ByVal N As System.Xml.XmlNode)
        Call xmlio.AddAttribute(N, "EventName", EventName)
        Call xmlio.AddAttribute(N, "EventType", EventType)
        Call xmlio.AddAttribute(N, "StartBy", StartBy)
        Call xmlio.AddAttribute(N, "Counts", Counts)
        Call xmlio.AddAttribute(N, "Lenght", Lenght)
        Call xmlio.AddAttribute(N, "ContentGUID", ContentGUID)
    End Sub
End Class
