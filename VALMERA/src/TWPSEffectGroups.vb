' Models a tree of named effect groups with an image resource name and parent back-links. Clone
' copies the whole subtree, giving each node a new GUID and keeping the previous one in
' TempGUIDbevoreClone. ToXML and FromXML write and read the tree recursively, with each child
' stored as an entry under a childs node.
Imports System.Xml
Imports FennoZa

Public Class TWPSEffectGroups
    Public Sub New()
        GUID = System.Guid.NewGuid.ToString
        Name = "Unnamed"
        ChildGroups = New List(Of TWPSEffectGroups)
        Parent = Nothing
    End Sub
    Public Property GUID As String
    Public Property Name As String
    Public Property ChildGroups As List(Of TWPSEffectGroups)
    Public Property ImageRessourceName As String
    Public Property Parent As TWPSEffectGroups

    Public Property TempGUIDbevoreClone As String

    ''' <summary>
    ''' MemberwiseClone also copies Parent, so the top clone points at the source's parent without
    ''' being in that parent's ChildGroups.
    ''' </summary>
    Public Function Clone() As Object
        Dim newEffGroup As TWPSEffectGroups = CType(Me.MemberwiseClone, TWPSEffectGroups)
        newEffGroup.TempGUIDbevoreClone = newEffGroup.GUID
        newEffGroup.GUID = System.Guid.NewGuid.ToString
        ' A new list is needed because MemberwiseClone would otherwise share the source's child
        ' list.
        newEffGroup.ChildGroups = New List(Of TWPSEffectGroups)

        For Each c As TWPSEffectGroups In Me.ChildGroups
            Dim newch As TWPSEffectGroups = CType(c.Clone, TWPSEffectGroups)
            newch.Parent = newEffGroup
            newEffGroup.ChildGroups.Add(newch)
        Next
        Return newEffGroup
    End Function

    Public Sub ToXML(ByVal n As Xml.XmlNode)
        xmlio.AddAttribute(n, "GUID", Me.GUID)
        xmlio.AddAttribute(n, "Name", Me.Name)
        xmlio.AddAttribute(n, "ImageRessourceName", Me.ImageRessourceName)

        Dim sc As XmlNode = xmlio.AddNode(n, "childs")

        For Each c As TWPSEffectGroups In Me.ChildGroups
            Dim efco As XmlNode = xmlio.AddNode(sc, "entry")
            c.ToXML(efco)
        Next
    End Sub

    ''' <summary>
    ''' Children are appended to the existing ChildGroups without clearing it, so loading twice
    ''' duplicates them.
    ''' </summary>
    Public Sub FromXML(ByVal n As Xml.XmlNode)
        xmlio.GetAttribute(n, "GUID", Me.GUID)
        xmlio.GetAttribute(n, "Name", Me.Name)
        xmlio.GetAttribute(n, "ImageRessourceName", Me.ImageRessourceName)

        Dim sc As XmlNode = xmlio.GetNode(n, "childs")

        If sc IsNot Nothing Then
            ' Every child node under childs is read as a group, whatever its element name.
            For Each c As XmlNode In sc
                Dim efco As New TWPSEffectGroups
                efco.FromXML(c)
                efco.Parent = Me
                Me.ChildGroups.Add(efco)
            Next
        End If
    End Sub
End Class
