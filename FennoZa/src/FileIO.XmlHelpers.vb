' Reads one aggregate record from an XML element into a TWPSOld object, and supplies shared
' helpers for building and reading XML trees. The reader copies named attributes through
' GetAttribute, then uses GetNode to find the child "fixtures" element and collects each child's
' FixGUID. On the writing side, CreateFirstNode prepares the document and returns a root element,
' which AddNode and AddAttribute then grow. Name lookups ignore case.
Imports FennoZa.xmlio
Imports System.Xml
Imports CabLib

Partial Public Class FileIO

    Public Delegate Sub ShowMessageEventHandler(ByVal Message As String)

    ''' <summary>
    ''' When an attribute is absent, GetAttribute leaves the member at the value it already had.
    ''' Present values come back as strings and are converted to the member's type when the ByRef
    ''' argument is copied back.
    ''' </summary>
    Private Shared Function DRADATOAggreagtFromXML(ByVal n As XmlNode) As TWPSOld
        Dim xDRADATO As New TWPSOld
        Dim xAddr As String

        GetAttribute(n, "GUID", xDRADATO.GUID)
        GetAttribute(n, "AggIndex", xDRADATO.AggIndex)
        GetAttribute(n, "Height", xDRADATO.Height)
        GetAttribute(n, "LayerGUID", xDRADATO.LayerGUID)
        GetAttribute(n, "Left", xDRADATO.Left)
        GetAttribute(n, "Name", xDRADATO.Name)
        GetAttribute(n, "Top", xDRADATO.Top)
        GetAttribute(n, "WaterPictureGUID", xDRADATO.WaterPictureGUID)
        GetAttribute(n, "Width", xDRADATO.Width)
        GetAttribute(n, "ThumbnailFlipH", xDRADATO.ThumbnailFlipH)
        GetAttribute(n, "ThumbnailFlipV", xDRADATO.ThumbnailFlipV)
        GetAttribute(n, "ShowLightColor", xDRADATO.ShowLightColor)
        GetAttribute(n, "ShowPumpOnOff", xDRADATO.ShowPumpOnOff)
        GetAttribute(n, "ShowPumpSpeed", xDRADATO.ShowPumpSpeed)
        ' A missing "fixtures" element gives Nothing, and FixtureGUIDs then stays as the new
        ' object left it.
        Dim FixItems As XmlNode = xmlio.GetNode(n, "fixtures")
        If FixItems Is Nothing = False Then
            For Each FixItem As XmlNode In FixItems
                ' Resetting xAddr on each pass stops a child without FixGUID from adding the
                ' previous child's GUID again. Empty values are skipped.
                xAddr = ""
                GetAttribute(FixItem, "FixGUID", xAddr)
                If xAddr <> "" Then xDRADATO.FixtureGUIDs.Add(xAddr)
            Next
        End If
        Return xDRADATO
    End Function

    Private Structure tpPresetTypeImages
        Public Image As Image
        Public [Type] As TPresetType
    End Structure
End Class

Public Class xmlio
    Public Shared Function CreateFirstNode(ByVal DOC As System.Xml.XmlDocument, ByVal HeaderText As String) As XmlNode
        ' Only the declaration is appended to the document. The returned root element is not
        ' attached, so the caller must append it.
        DOC.AppendChild(DOC.CreateXmlDeclaration("1.0", "utf-8", ""))
        Return DOC.CreateNode(XmlNodeType.Element, "", HeaderText, "")
    End Function

    ''' <summary>
    ''' Adds a new Node to the ParentNode
    ''' </summary>
    Public Shared Function AddNode(ByVal Parent As XmlNode, ByVal NodeName As String) As XmlNode
        Dim XMLREFChild As XmlNode = Nothing  ''NEW REFERENCE VARIABLE

        XMLREFChild = Parent.OwnerDocument.CreateNode(XmlNodeType.Element, "", NodeName, "")
        ' A single space is set as text, so the element holds a text child and is not written as
        ' an empty element.
        XMLREFChild.InnerText = " "
        Parent.AppendChild(XMLREFChild)
        Return XMLREFChild
    End Function

    Public Shared Sub AddAttribute(ByVal Parent As XmlNode, ByVal PropertyName As String, ByVal Value As String)
        Dim XmlRefAttibute As XmlAttribute = Nothing

        XmlRefAttibute = Parent.OwnerDocument.CreateAttribute(PropertyName)
        XmlRefAttibute.InnerText = Value
        Parent.Attributes.Append(XmlRefAttibute)
    End Sub

    Public Shared Function GetNode(ByVal ParentNode As XmlNode, ByVal NodeName As String) As XmlNode
        Dim NodeReturn As XmlNode = Nothing
        Dim returnNode As XmlNode = Nothing

        If ParentNode Is Nothing = False Then
            For Each NodeReturn In ParentNode.ChildNodes
                ' Both names are upper-cased, so "Fixtures" matches "fixtures". The first match
                ' wins, and the result is Nothing if there is no match or no parent.
                If UCase(NodeReturn.Name) = UCase(NodeName) Then
                    returnNode = NodeReturn
                    Exit For
                End If
            Next
        End If
        Return returnNode
    End Function

    Public Shared Function GetNodes(ByVal ParentNode As XmlNode, ByVal NodeName As String) As System.Collections.Generic.List(Of XmlNode)
        Dim Node As XmlNode = Nothing
        Dim List As New System.Collections.Generic.List(Of XmlNode)

        ' A Nothing parent yields an empty list, not Nothing.
        If ParentNode Is Nothing = False Then
            For Each Node In ParentNode.ChildNodes
                If UCase(Node.Name) = UCase(NodeName) Then
                    List.Add(Node)
                End If
            Next
        End If
        Return List
    End Function

    Public Shared Function GetAttribute(ByVal ParentNode As XmlNode, ByVal PropertyName As String, ByRef returnValue As Object) As Boolean
        Dim XmlRefAttibute As XmlAttribute = Nothing

        XmlRefAttibute = ParentNode.Attributes.ItemOf(PropertyName)
        ' The result is True only when the attribute exists. Otherwise returnValue is left
        ' untouched, so callers set defaults first.
        If XmlRefAttibute Is Nothing = False Then
            returnValue = XmlRefAttibute.InnerText
            Return True
        End If
        Return False
    End Function
End Class
