' Converts scene data between in-memory objects and XML nodes, using the shared AddAttribute,
' AddNode, GetAttribute and GetNode helpers. Writers store each scalar field as an attribute and
' add child nodes for items, waypoints and gradient colors; readers rebuild the same structure
' from those names. Scene items are handled by separate Friend methods, which the scene reader and
' writer call once per item. A round trip works only while the attribute and node names in the
' matching writer and reader stay identical.
Imports System.IO.Compression
Imports System.Xml
Partial Public Class FileIO

    ''' <summary>
    ''' Copies each attribute into the caller's vData through ByRef, then adjusts Z and TempGUID
    ''' after reading.
    ''' </summary>
    Private Shared Sub NullObjectFromXML(ByVal n As XmlNode, ByRef vData As TNullObject)
        GetAttribute(n, "ObjectType", vData.ObjectType)
        GetAttribute(n, "GUID", vData.GUID)
        GetAttribute(n, "TempGUID", vData.TempGUID)
        GetAttribute(n, "Name", vData.Name)
        GetAttribute(n, "RotX", vData.RotX)
        GetAttribute(n, "RotY", vData.RotY)
        GetAttribute(n, "RotZ", vData.RotZ)
        GetAttribute(n, "ScaleX", vData.ScaleX)
        GetAttribute(n, "ScaleY", vData.ScaleY)
        GetAttribute(n, "ScaleZ", vData.ScaleZ)
        GetAttribute(n, "X", vData.X)
        GetAttribute(n, "Y", vData.Y)
        GetAttribute(n, "Z", vData.Z)
        ' Z is negated after loading, so the file and the object use opposite signs; for example,
        ' an attribute Z="5" becomes -5 in memory.
        vData.Z = vData.Z * -1
        GetAttribute(n, "MinQualityProfile", vData.MinQualityProfile)
        GetAttribute(n, "Visible", vData.Visible)
        ' Nothing also compares equal to "" in Visual Basic, so every loaded null object ends up
        ' with a non-empty TempGUID, freshly generated when the file had none.
        If vData.TempGUID = "" Then vData.TempGUID = System.Guid.NewGuid.ToString
    End Sub

    Private Shared Sub SceneToXml(ByVal n As XmlNode, ByVal vData As TScene)
        AddAttribute(n, "GroupGUID", vData.GroupGUID)
        AddAttribute(n, "GUID", vData.GUID)
        AddAttribute(n, "AggTypeGUID", vData.AggTypeGUID)
        AddAttribute(n, "InDelayTime", vData.InDelayTime)
        AddAttribute(n, "InFadeTime", vData.InFadeTime)
        AddAttribute(n, "Name", vData.Name)
        AddAttribute(n, "OutDelayTime", vData.OutDelayTime)
        AddAttribute(n, "OutFadeTime", vData.OutFadeTime)
        AddAttribute(n, "IsUniqueBlockScene", vData.IsUniqueBlockScene)
        AddAttribute(n, "UsedSplines", vData.UsedSplines)

        ' Each item gets its own Item child in list order, and SceneFromXML appends them back in
        ' the same order.
        Dim items As XmlNode = AddNode(n, "Items")
        For Each oItem As TSceneItem In vData.Items
            Dim N_Item As XmlNode = AddNode(items, "Item")
            SceneItemToXML(N_Item, oItem)
        Next

        Dim tmpWayPoints As XmlNode = AddNode(n, "WayPoints")
        ' Waypoints are packed into one attribute as "X:Y" pairs separated by semicolons, rather
        ' than as child nodes.
        Dim pLine As String = ""
        For Each p As PointF In vData.WayPoints
            pLine &= p.X & ":" & p.Y & ";"
        Next
        ' Drops the trailing separator, so (1,2),(3.5,4) gives "1:2;3.5:4;" and then "1:2;3.5:4".
        ' The check skips Left on an empty list, where the length would be -1.
        If pLine <> "" Then pLine = Left(pLine, pLine.Length - 1)
        AddAttribute(tmpWayPoints, "PointData", pLine)

        ' The GardientColor node is written only when a bar exists, and the reader creates a bar
        ' only when the node exists, so a missing bar stays Nothing after a round trip.
        If vData.GardientColorBar IsNot Nothing Then
            Dim tmpGardientColor As XmlNode = AddNode(n, "GardientColor")
            For Each k As TColorMoveItem In vData.GardientColorBar.GardientColors
                Dim tmpColor As XmlNode = AddNode(tmpGardientColor, "item")
                ' The color is stored as a single ARGB integer and rebuilt with Color.FromArgb on
                ' load.
                AddAttribute(tmpColor, "ColorValue", k.PointColor.ToArgb)
                AddAttribute(tmpColor, "ColorPosition", k.Position)
            Next
        End If
    End Sub

    Friend Shared Sub SceneItemToXML(ByVal n As XmlNode, ByVal vData As TSceneItem)
        AddAttribute(n, "UID", vData.UID)
        AddAttribute(n, "PatternGUID", vData.PatternGUID)
        AddAttribute(n, "Amplitude", vData.Amplitude)
        AddAttribute(n, "Center", vData.Center)
        AddAttribute(n, "EffectGUID", vData.EffectGUID)
        AddAttribute(n, "InDelayPoint", vData.InDelayPoint)
        AddAttribute(n, "InFadePoint", vData.InFadePoint)
        AddAttribute(n, "Offset", vData.Offset)
        AddAttribute(n, "OutDelayPoint", vData.OutDelayPoint)
        AddAttribute(n, "OutFadePoint", vData.OutFadePoint)
        AddAttribute(n, "MaxPhase", vData.MaxPhase)
        AddAttribute(n, "Phase", vData.Phase)
        AddAttribute(n, "RpM", vData.RpM)
        AddAttribute(n, "NumWaves", vData.NumWaves)
        AddAttribute(n, "GoOut", vData.GoOut)
        ' VisibleWaves is written twice, under CutAfter and VisibleWaves. The reader reads
        ' CutAfter first and VisibleWaves last, so the VisibleWaves attribute wins when both are
        ' present.
        AddAttribute(n, "CutAfter", vData.VisibleWaves)
        AddAttribute(n, "SelectionIndex", vData.SelectionIndex)
        AddAttribute(n, "Direction", vData.Direction)
        AddAttribute(n, "TogleWinkelLeft", vData.TogleWinkelLeft)
        AddAttribute(n, "TogleWinkelRight", vData.TogleWinkelRight)
        AddAttribute(n, "VisibleWaves", vData.VisibleWaves)
        AddAttribute(n, "BNC_StartReverse", vData.BNC_StartReverse)
        AddAttribute(n, "ValueOffset", vData.ValueOffset)
        ' The nested FadeOption.FadeType is stored flat under the name FadePathType.
        AddAttribute(n, "FadePathType", vData.FadeOption.FadeType)
    End Sub

    Private Shared Function SceneFromXML(ByVal n As XmlNode) As TScene
        Dim newScene As New TScene
        GetAttribute(n, "GroupGUID", newScene.GroupGUID)
        GetAttribute(n, "GUID", newScene.GUID)
        GetAttribute(n, "AggTypeGUID", newScene.AggTypeGUID)
        GetAttribute(n, "InDelayTime", newScene.InDelayTime)
        GetAttribute(n, "InFadeTime", newScene.InFadeTime)
        GetAttribute(n, "Name", newScene.Name)
        GetAttribute(n, "OutDelayTime", newScene.OutDelayTime)
        GetAttribute(n, "OutFadeTime", newScene.OutFadeTime)
        GetAttribute(n, "IsUniqueBlockScene", newScene.IsUniqueBlockScene)
        GetAttribute(n, "UsedSplines", newScene.UsedSplines)

        Dim NItems As XmlNode = GetNode(n, "Items")
        If NItems IsNot Nothing Then
            ' Every child of Items is treated as an item, whatever its element name.
            For Each NItem As XmlNode In NItems
                newScene.Items.Add(SceneItemFromXML(NItem))
            Next
        End If

        Dim NWayPoint As XmlNode = GetNode(n, "WayPoints")
        If NWayPoint IsNot Nothing Then
            Dim pLine As String = ""
            GetAttribute(NWayPoint, "PointData", pLine)
            ' For "1:2;3.5:4" this gives "1:2" and "3.5:4". An empty PointData yields one empty
            ' entry, which the two-part check below skips, as it also skips any malformed entry.
            Dim tmpPoints() As String = Split(pLine, ";")
            For Each item As String In tmpPoints
                Dim coord() As String = Split(item, ":")
                If coord.Length = 2 Then
                    ' The strings are converted to Single implicitly, and text that is not numeric
                    ' makes the conversion fail.
                    Dim X As Single = coord(0)
                    Dim Y As Single = coord(1)
                    newScene.WayPoints.Add(New PointF(X, Y))
                End If
            Next
        End If

        Dim NGardientColor As XmlNode = GetNode(n, "GardientColor")
        If NGardientColor IsNot Nothing Then
            newScene.GardientColorBar = New TColorMove
            For Each xml_item As XmlNode In NGardientColor
                ' If an item lacks ColorValue or ColorPosition, it falls back to black at position
                ' 0.
                Dim tmpColorValue As Integer = Color.Black.ToArgb
                Dim tmpColorPosition As Single = 0

                GetAttribute(xml_item, "ColorValue", tmpColorValue)
                GetAttribute(xml_item, "ColorPosition", tmpColorPosition)
                Dim newGardienColorItem As New TColorMoveItem(Color.FromArgb(tmpColorValue), tmpColorPosition)
                newScene.GardientColorBar.GardientColors.Add(newGardienColorItem)
            Next
        End If
        Return newScene
    End Function

    Friend Shared Function SceneItemFromXML(ByVal n As XmlNode) As TSceneItem
        ' The new item is filled from attributes, with VisibleWaves read twice in the same order
        ' SceneItemToXML writes it.
        Dim newSceneItem As New TSceneItem(0)
        GetAttribute(n, "UID", newSceneItem.UID)
        GetAttribute(n, "PatternGUID", newSceneItem.PatternGUID)
        GetAttribute(n, "Amplitude", newSceneItem.Amplitude)
        GetAttribute(n, "Center", newSceneItem.Center)
        GetAttribute(n, "EffectGUID", newSceneItem.EffectGUID)
        GetAttribute(n, "InDelayPoint", newSceneItem.InDelayPoint)
        GetAttribute(n, "InFadePoint", newSceneItem.InFadePoint)
        GetAttribute(n, "Offset", newSceneItem.Offset)
        GetAttribute(n, "OutDelayPoint", newSceneItem.OutDelayPoint)
        GetAttribute(n, "OutFadePoint", newSceneItem.OutFadePoint)
        GetAttribute(n, "MaxPhase", newSceneItem.MaxPhase)
        GetAttribute(n, "Phase", newSceneItem.Phase)
        GetAttribute(n, "RpM", newSceneItem.RpM)
        GetAttribute(n, "NumWaves", newSceneItem.NumWaves)
        GetAttribute(n, "GoOut", newSceneItem.GoOut)
        GetAttribute(n, "CutAfter", newSceneItem.VisibleWaves)
        GetAttribute(n, "SelectionIndex", newSceneItem.SelectionIndex)
        GetAttribute(n, "Direction", newSceneItem.Direction)
        GetAttribute(n, "TogleWinkelLeft", newSceneItem.TogleWinkelLeft)
        GetAttribute(n, "TogleWinkelRight", newSceneItem.TogleWinkelRight)
        GetAttribute(n, "VisibleWaves", newSceneItem.VisibleWaves)
        GetAttribute(n, "BNC_StartReverse", newSceneItem.BNC_StartReverse)
        GetAttribute(n, "ValueOffset", newSceneItem.ValueOffset)
        ' The fade type is written into the FadeOption member that already exists on the new item.
        GetAttribute(n, "FadePathType", newSceneItem.FadeOption.FadeType)
        Return newSceneItem
    End Function


End Class
