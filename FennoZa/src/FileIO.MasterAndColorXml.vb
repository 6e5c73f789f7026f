' Converts program settings objects to and from XML nodes: shapes, light colours, DMX routing
' items, virtual masters, selection orders and an aggregate layout record. Each ToXML method
' writes plain values as attributes of the node it is given, and writes lists as child elements
' under a fixed container node. The matching FromXML method reads the same attribute names back
' into a fresh object. Both directions rely on shared AddAttribute, GetAttribute, AddNode and
' GetNode helpers, so attribute names must match exactly between writer and reader.
Imports System.Xml
Imports FennoZa.share
Imports System.Drawing

Partial Public Class FileIO


    ''' <summary>
    ''' Builds a shape from its attributes, then rebuilds its point list from one packed string.
    ''' </summary>
    Private Shared Function ShapeFromXML(ByVal n As XmlNode) As TShapesX
        Dim CV As New TShapesX
        GetAttribute(n, "OffsetX", CV.OffsetX)
        GetAttribute(n, "OffsetY", CV.OffsetY)
        GetAttribute(n, "RotationY", CV.RotationY)
        GetAttribute(n, "ShapeType", CV.ShapeType)
        GetAttribute(n, "FlipX", CV.FlipX)
        GetAttribute(n, "FlipZ", CV.FlipZ)
        Dim pl As String
        pl = ""
        ' Pointlist is read into an empty string first, so a missing attribute leaves pl empty and
        ' the shape ends up with no points.
        GetAttribute(n, "Pointlist", pl)
        Dim lp() As String
        ' Points are separated by ":" and the coordinates by ";". For example "1.5;2:3;4:" gives
        ' (1.5,2) and (3,4), and the empty piece after the trailing colon is skipped.
        lp = Split(pl, ":")
        For Each vp As String In lp
            If vp <> "" Then
                Dim elements() As String
                elements = Split(vp, ";")
                ' Only pieces with exactly two parts become points. A piece such as "1;2;3" is
                ' dropped without an error.
                If elements.Length = 2 Then
                    ' CType converts each coordinate text to Single, so a non-numeric coordinate
                    ' throws here rather than being skipped.
                    Dim p As New PointF(CType(elements(0), Single), CType(elements(1), Single))
                    CV.PointList.Add(p)
                End If
            End If
        Next
        Return CV
    End Function

    ''' <summary>
    ''' Writes the same eight attribute names that LightColorFromXML reads, so the two methods must
    ''' change together.
    ''' </summary>
    Private Shared Sub LightColorToXML(ByVal n As XmlNode, ByVal vData As TLightColorDefined)
        AddAttribute(n, "red", vData.red)
        AddAttribute(n, "green", vData.green)
        AddAttribute(n, "blue", vData.blue)
        AddAttribute(n, "amber", vData.amber)
        AddAttribute(n, "white", vData.white)
        AddAttribute(n, "intensity", vData.intensity)
        AddAttribute(n, "CellX", vData.CellX)
        AddAttribute(n, "CellY", vData.CellY)
    End Sub

    ''' <summary>
    ''' Attributes that are not present keep whatever defaults a new TLightColorDefined has.
    ''' </summary>
    Private Shared Function LightColorFromXML(ByVal n As XmlNode) As TLightColorDefined
        Dim CV As New TLightColorDefined
        GetAttribute(n, "red", CV.red)
        GetAttribute(n, "green", CV.green)
        GetAttribute(n, "blue", CV.blue)
        GetAttribute(n, "amber", CV.amber)
        GetAttribute(n, "white", CV.white)
        GetAttribute(n, "intensity", CV.intensity)
        GetAttribute(n, "CellX", CV.CellX)
        GetAttribute(n, "CellY", CV.CellY)

        Return CV
    End Function

    ''' <summary>
    ''' Reads the flat routing attributes first, then rebuilds the ArtNet and WECS address lists
    ''' from their container nodes.
    ''' </summary>
    Public Shared Function DMXOutputRouteItemFromXML(ByVal n As XmlNode) As TDMXRoutingItem
        Dim CV As New TDMXRoutingItem


        GetAttribute(n, "ConfigName", CV.ConfigName)

        GetAttribute(n, "PrePatch", CV.PrePatch)
        GetAttribute(n, "DestArtNetEnabled", CV.DestArtNetEnabled)
        GetAttribute(n, "DestWECSEnabled", CV.DestWECSEnabled)
        GetAttribute(n, "DestArtNetUniv", CV.DestArtNetUniv)
        GetAttribute(n, "DestDMXOutputEnabled", CV.DestDMXOutputEnabled)
        GetAttribute(n, "DestDMXOutputUniv", CV.DestDMXOutputUniv)
        GetAttribute(n, "DestV3DEnabled", CV.DestV3DEnabled)
        GetAttribute(n, "DestV3DUniv", CV.DestV3DUniv)
        GetAttribute(n, "DestWECSUniv", CV.DestWECSUniv)
        GetAttribute(n, "DestVPadEnabled", CV.DestVPadEnabled)
        GetAttribute(n, "DestVPadUniv", CV.DestVPadUniv)

        GetAttribute(n, "SrcArtNetEnabled", CV.SrcArtNetEnabled)
        GetAttribute(n, "SrcArtNetUniv", CV.SrcArtNetUniv)
        GetAttribute(n, "SrcDMXInputEnabled", CV.SrcDMXInputEnabled)
        GetAttribute(n, "SrcDMXInputUniv", CV.SrcDMXInputUniv)
        GetAttribute(n, "SrcInternEnabled", CV.SrcInternEnabled)
        GetAttribute(n, "SrcInternUniv", CV.SrcInternUniv)
        GetAttribute(n, "SrcVPadEnabled", CV.SrcVPadEnabled)
        GetAttribute(n, "SrcVPadUniv", CV.SrcVPadUniv)
        GetAttribute(n, "RDM_Enabled", CV.RDM_Enabled)

        '--------------------- neu artnet --------------------------
        Dim thisNode, thisWecsNode As XmlNode
        Dim newIP As String
        Dim newWECSIP As String
        'artnet-------------------
        CV.DestArtNetIP.Clear()
        ' The ArtNet list is cleared just above, so it holds only the addresses read here. When
        ' the "Nodes" container is absent, the list stays empty.
        thisNode = GetNode(n, "Nodes")
        If Not thisNode Is Nothing Then
            ' Every child of the container is visited whatever its element name. The writer names
            ' them "NodeIP", but the reader depends only on the attribute.
            For Each thisNode In thisNode
                newIP = ""
                ' GetAttribute's result is used as a found flag, so a child without DestArtNetIP
                ' adds nothing instead of adding an empty string.
                If GetAttribute(thisNode, "DestArtNetIP", newIP) Then
                    CV.DestArtNetIP.Add(newIP)
                End If
            Next
        End If
        'wecs-------------------
        thisWecsNode = GetNode(n, "wecs")
        ' Works like the ArtNet loop, but reads DestWECSIP from the children of "wecs".
        If Not thisWecsNode Is Nothing Then
            For Each thisWecsNode In thisWecsNode
                newWECSIP = ""
                If GetAttribute(thisWecsNode, "DestWECSIP", newWECSIP) Then
                    CV.DestWECSIP.Add(newWECSIP)
                End If
            Next
        End If
        '-------------------------------------------------------

        Return CV
    End Function

    ''' <summary>
    ''' Must use the attribute and container names that DMXOutputRouteItemFromXML expects. The order
    ''' of attributes does not matter to the reader.
    ''' </summary>
    Public Shared Sub DMXOutputRouteItemToXML(ByVal n As XmlNode, ByVal vData As TDMXRoutingItem)
        AddAttribute(n, "ConfigName", vData.ConfigName)

        AddAttribute(n, "PrePatch", vData.PrePatch)
        AddAttribute(n, "DestArtNetEnabled", vData.DestArtNetEnabled)
        AddAttribute(n, "DestWECSEnabled", vData.DestWECSEnabled)
        AddAttribute(n, "DestArtNetUniv", vData.DestArtNetUniv)
        AddAttribute(n, "DestDMXOutputEnabled", vData.DestDMXOutputEnabled)
        AddAttribute(n, "DestDMXOutputUniv", vData.DestDMXOutputUniv)
        AddAttribute(n, "DestV3DEnabled", vData.DestV3DEnabled)
        AddAttribute(n, "DestV3DUniv", vData.DestV3DUniv)
        AddAttribute(n, "DestVPadEnabled", vData.DestVPadEnabled)
        AddAttribute(n, "DestVPadUniv", vData.DestVPadUniv)

        AddAttribute(n, "DestWECSUniv", vData.DestWECSUniv)

        AddAttribute(n, "SrcArtNetEnabled", vData.SrcArtNetEnabled)
        AddAttribute(n, "SrcArtNetUniv", vData.SrcArtNetUniv)
        AddAttribute(n, "SrcDMXInputEnabled", vData.SrcDMXInputEnabled)
        AddAttribute(n, "SrcDMXInputUniv", vData.SrcDMXInputUniv)
        AddAttribute(n, "SrcInternEnabled", vData.SrcInternEnabled)

        AddAttribute(n, "SrcInternUniv", vData.SrcInternUniv)
        AddAttribute(n, "SrcVPadEnabled", vData.SrcVPadEnabled)
        AddAttribute(n, "SrcVPadUniv", vData.SrcVPadUniv)
        AddAttribute(n, "RDM_Enabled", vData.RDM_Enabled)

        Dim thisNode As XmlNode
        ' Both container nodes are always written, even when a list is empty, so the reader finds
        ' them and adds nothing.
        thisNode = AddNode(n, "Nodes")
        Dim vi As String
        Dim thisChildNode As XmlNode
        ' Each address gets its own child element, so the list keeps its order and can hold
        ' duplicates.
        For Each vi In vData.DestArtNetIP
            thisChildNode = AddNode(thisNode, "NodeIP")
            AddAttribute(thisChildNode, "DestArtNetIP", vi)
        Next
        Dim thisWECSNode As XmlNode
        thisWECSNode = AddNode(n, "wecs")
        Dim wi As String
        Dim thisChildNodeWECS As XmlNode
        For Each wi In vData.DestWECSIP
            thisChildNodeWECS = AddNode(thisWECSNode, "wecsIP")
            AddAttribute(thisChildNodeWECS, "DestWECSIP", wi)
        Next
    End Sub

    ''' <summary>
    ''' Writes the three attributes that VirtualMasterFromXML reads back.
    ''' </summary>
    Private Shared Sub VirtualMasterToXML(ByVal n As XmlNode, ByVal vData As TVirtualMaster)
        AddAttribute(n, "Name", vData.Name)
        AddAttribute(n, "OnGrandMasterID", vData.OnGrandMasterID)
        AddAttribute(n, "Value", vData.Value)
    End Sub
    Private Shared Function VirtualMasterFromXML(ByVal n As XmlNode) As TVirtualMaster
        Dim CV As New TVirtualMaster
        GetAttribute(n, "Name", CV.Name)
        GetAttribute(n, "OnGrandMasterID", CV.OnGrandMasterID)
        GetAttribute(n, "Value", CV.Value)
        Return CV
    End Function
    ''' <summary>
    ''' Always writes the new style, with one "item" child per entry under "entrys" that holds
    ''' PatchID and Index.
    ''' </summary>
    Private Shared Sub SelectionOrderToXML(ByVal n As XmlNode, ByVal vData As TSelectionOrder)
        AddAttribute(n, "GUID", vData.GUID)
        AddAttribute(n, "Name", vData.Name)
        Dim en As XmlNode
        en = AddNode(n, "entrys")
        Dim sData As String
        sData = ""
        Dim vi As TSelectionOrderItem
        Dim ksn As XmlNode
        For Each vi In vData.PatchIDList
            ksn = AddNode(en, "item")
            AddAttribute(ksn, "PatchID", vi.PatchID)
            AddAttribute(ksn, "Index", vi.SelectionIndex)
        Next
    End Sub

    ''' <summary>
    ''' Reads two layouts. The old one keeps a comma-separated PatchID attribute on the order node
    ''' itself. The new one keeps "item" children under "entrys".
    ''' </summary>
    Private Shared Function SelectionOrderFromXML(ByVal n As XmlNode) As TSelectionOrder
        Dim CV As New TSelectionOrder
        GetAttribute(n, "GUID", CV.GUID)
        GetAttribute(n, "Name", CV.Name)
        Dim sData As String
        sData = ""
        Dim pid As Integer
        pid = 1
        ' The format is chosen by this attribute. A non-empty PatchID means the old layout, and
        ' anything else falls through to the "entrys" children.
        GetAttribute(n, "PatchID", sData)
        Dim ar() As String
        If sData <> "" Then
            'old style
            ar = Split(sData, ",")
            If Not ar Is Nothing Then
                Dim vi As String
                Dim pi As Integer
                Dim epi As TSelectionOrderItem
                For Each vi In ar
                    ' Val reads any leading number and gives 0 for text that is not a number. CInt
                    ' then turns the result into an integer.
                    pi = CInt(Val(vi))
                    ' IDs of zero or below are skipped, and they do not use up a selection index.
                    If pi > 0 Then
                        epi = New TSelectionOrderItem
                        epi.PatchID = pi
                        ' In the old layout, indexes are numbered in list order starting at 1. For
                        ' example "5,x,7" gives (5,1) and (7,2), because "x" becomes 0 and is
                        ' skipped.
                        epi.SelectionIndex = pid
                        pid += 1
                        CV.PatchIDList.Add(epi)

                    End If
                Next
            End If
        Else
            ' new style
            Dim ksn As XmlNode
            ' If "entrys" is missing, the order is returned with an empty list.
            ksn = GetNode(n, "entrys")
            If Not ksn Is Nothing Then
                Dim vxn As XmlNode
                Dim epi As TSelectionOrderItem
                ' In the new layout, each child is read as stored, with no filtering, and an
                ' attribute that is not present keeps the item's default.
                For Each vxn In ksn
                    epi = New TSelectionOrderItem
                    GetAttribute(vxn, "PatchID", epi.PatchID)
                    GetAttribute(vxn, "Index", epi.SelectionIndex)
                    CV.PatchIDList.Add(epi)
                Next
            End If
        End If

        Return CV
    End Function
    ''' <summary>
    ''' Writes the layout, display-flag attributes and fixture list. Fixture GUIDs go under a
    ''' "fixtures" container, one "entry" child each.
    ''' </summary>
    Private Shared Sub DRADATOAggregatToXML(ByVal n As XmlNode, ByVal vData As TWPSOld)

        AddAttribute(n, "GUID", vData.GUID)
        AddAttribute(n, "AggIndex", vData.AggIndex)
        AddAttribute(n, "Height", vData.Height)
        AddAttribute(n, "LayerGUID", vData.LayerGUID)
        AddAttribute(n, "Left", vData.Left)
        AddAttribute(n, "Name", vData.Name)
        AddAttribute(n, "Top", vData.Top)
        AddAttribute(n, "WaterPictureGUID", vData.WaterPictureGUID)
        AddAttribute(n, "Width", vData.Width)
        AddAttribute(n, "ThumbnailFlipH", vData.ThumbnailFlipH)
        AddAttribute(n, "ThumbnailFlipV", vData.ThumbnailFlipV)
        AddAttribute(n, "ShowLightColor", vData.ShowLightColor)
        AddAttribute(n, "ShowPumpOnOff", vData.ShowPumpOnOff)
        AddAttribute(n, "ShowPumpSpeed", vData.ShowPumpSpeed)

        Dim xn As XmlNode
        ' The container is written even when there are no fixtures.
        xn = AddNode(n, "fixtures")
        Dim va As String
        Dim fbn As XmlNode
        ' Each GUID is stored as the FixGUID attribute of its own "entry" child, in list order.
        For Each va In vData.FixtureGUIDs
            fbn = AddNode(xn, "entry")
            AddAttribute(fbn, "FixGUID", va)
        Next
    End Sub

End Class
