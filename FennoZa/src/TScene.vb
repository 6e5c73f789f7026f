' Describes a scene as a list of TSceneItem values, one per function UID, with in/out fade and
' delay times, way points and an optional gradient color bar. Clone deep-copies the items, way
' points and gradient bar so the copy can be edited on its own. AddItem, GetItem and RemoveItem
' all find items by the function's UID.
Imports System.ComponentModel

Public Class TScene
    '
    ' ACD Parameter
    '
    Dim ACDUsed As Boolean =False
    Dim ACDInFadeTime As Double
    Dim ACDInDelayTime As Double
    Dim ACDOutFadeTime As Double
    Dim ACDOutDelayTime As Double
    '
    Property Name As String ="Scene"
    Property InFadeTime As Double = 0.0
    Property InDelayTime As Double = 0.0
    Property OutFadeTime As Double = 0.0
    Property OutDelayTime As Double =0.0
    ''' <summary>
    ''' Browsable(False) hides these properties from property-grid editors, which never list fields
    ''' either, so only Name and the four fade and delay times show there.
    ''' </summary>
    <Browsable(False)> Property GroupGUID As String = ""
    <Browsable(False)> Property GUID As String=System.Guid.NewGuid.ToString
    <Browsable(False)> Property AggTypeGUID As String
    '
    <Browsable(False)> Property ALC_Used As Boolean
    <Browsable(False)> Property ALC_InFadetime As Double
    <Browsable(False)> Property ALC_OutFadetime As Double
    <Browsable(False)> Property ALC_InDelaytime As Double
    <Browsable(False)> Property ALC_OutDelaytime As Double
    <Browsable(False)> Property Items As New List(Of TSceneItem)
    <Browsable(False)> Property IsUniqueBlockScene As Boolean = false
    <Browsable(False)> Property WayPoints As New List(Of PointF)
    <Browsable(False)> Property UsedSplines As Boolean = true
   '
    ' Gradient BarArray
    '
    <Browsable(False)> Property GardientColorBar As TColorMove = Nothing
    '
    Public TMPStartZeit As Double
    Public TMPStopZeit As Double
    Public TMPBlock As TBlock
    Public tmpAllWaiPoints As List(Of PointF)

    Public Overrides Function ToString() As String
        Return( Name)
    End Function
    '
    ' Clone
    '
    Public Function Clone()
        Dim CE As TScene = MemberwiseClone()
        '
        ' Item nacharbeiten
        '
        CE.Items =New List(Of TSceneItem)
        For Each Item As TSceneItem In Items
            CE.Items.Add(Item.Clone)
        Next
        '
        ' WayPoints clonen
        '
        CE.WayPoints = New List(Of PointF)
        For Each Point As PointF In WayPoints
            CE.WayPoints.Add(Point)
        Next
        ' The copy keeps Nothing when the source has no gradient bar.
        If (GardientColorBar IsNot Nothing) Then CE.GardientColorBar = GardientColorBar.Clone
        '
        Return( CE)
    End Function
    '
    '
    Public  Sub RemoveItem(ByVal UID As Integer)
        ' Only the first item with a matching UID is removed, and an unknown UID changes nothing.
        ' Leaving the loop right after Remove is required, because changing a List during For Each
        ' makes the next step throw.
        For Each Item As TSceneItem In Items
            If  Item.UID = UID Then
                Items.Remove(Item)
                Exit Sub
            End If
        Next

    End Sub
    '
    '
    '
    Public Function AddItem(ByVal FN As TFunction) As TSceneItem
        ' An existing item for the same function is returned unchanged, so repeated calls never
        ' add a second item with that UID.
        Dim NewItem As TSceneItem= GetItem(FN)
        If  NewItem IsNot Nothing Then Return( NewItem)

        NewItem = New TSceneItem(FN.UID)
        NewItem.UID = FN.UID
        NewItem.tmpHomeValue = FN.Home
        ' Snap functions start with InFadePoint 0, all others with 100.
        If  FN.Snap Then
            NewItem.InFadePoint =0
        Else
            NewItem.InFadePoint = 100
        End If
        Items.Add(NewItem)
        Return( NewItem)
    End Function
    Public  Function GetItem(ByVal FN As TFunction) As TSceneItem
        For Each Item As TSceneItem In Items
            If  Item.UID = FN.UID Then Return( Item)
        Next
        Return( Nothing)
    End Function
End Class
