' Converts fixture data (functions, dependencies, groups and their items, presets, profiles and
' motor objects) between in-memory records and XML attributes and child nodes through the shared
' xmlio helpers. Each writer calls xmlio.AddAttribute and its reader calls xmlio.GetAttribute with
' the same attribute names, so a name must be changed on both sides at once or saved values stop
' being read back. Nested data takes a fixed path: function presets come from a "presetitems"
' child through PresetFromXML, and group items go in and out of an "items" child through
' GroupItemToXML and GroupItemFromXML. Profile content travels as one string made by GetXMLString
' and is rebuilt with CreateFromXMLString. The shared FileInLibrary flag decides whether a
' function's profile names and contents are read or only their GUIDs.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.ComponentModel

Partial Public Class FileIO
#Region "Fixture Functions"
    ''' <summary>
    ''' Fills an existing TFunction from a function node. The stored attribute "Secondary" maps to
    ''' IsSecondary, so the XML name and the member name differ. Presets are appended to
    ''' vData.Presets without clearing it first, so reading twice into the same object gives
    ''' duplicate presets.
    ''' </summary>
    Private Shared Sub FunctionFromXML(ByVal n As XmlNode, ByRef vData As TFunction)
        xmlio.GetAttribute(n, "UID", vData.UID)
        xmlio.GetAttribute(n, "UID_Fine", vData.UID_Fine)
        xmlio.GetAttribute(n, "PatternGUID", vData.PatternGUID)
        xmlio.GetAttribute(n, "SpecifiedObjectGUID", vData.SpecifiedObjectGUID)
        xmlio.GetAttribute(n, "Channel", vData.Channel)
        xmlio.GetAttribute(n, "ChannelFine", vData.ChannelFine)
        xmlio.GetAttribute(n, "Secondary", vData.IsSecondary)
        xmlio.GetAttribute(n, "FunctionType", vData.FunctionType)
        xmlio.GetAttribute(n, "Name", vData.Name)
        xmlio.GetAttribute(n, "Home", vData.Home)
        xmlio.GetAttribute(n, "HTP", vData.HTP)
        xmlio.GetAttribute(n, "PrevTime", vData.PrevTime)
        xmlio.GetAttribute(n, "DelayTime", vData.DelayTime)
        xmlio.GetAttribute(n, "Invert", vData.Invert)
        xmlio.GetAttribute(n, "InvertInSimulation", vData.InvertInSimulation)
        xmlio.GetAttribute(n, "Snap", vData.Snap)
        xmlio.GetAttribute(n, "ALC_Switchpoint", vData.ALC_Switchpoint)
        xmlio.GetAttribute(n, "Master1", vData.Master1)
        xmlio.GetAttribute(n, "Master2", vData.Master2)
        xmlio.GetAttribute(n, "Master3", vData.Master3)
        xmlio.GetAttribute(n, "Master4", vData.Master4)
        xmlio.GetAttribute(n, "Master5", vData.Master5)
        xmlio.GetAttribute(n, "Master6", vData.Master6)
        xmlio.GetAttribute(n, "Master7", vData.Master7)
        xmlio.GetAttribute(n, "Master8", vData.Master8)
        xmlio.GetAttribute(n, "Master9", vData.Master9)
        xmlio.GetAttribute(n, "Master10", vData.Master10)
        xmlio.GetAttribute(n, "MinDMX", vData.MinDMX)
        xmlio.GetAttribute(n, "MaxDMX", vData.MaxDMX)
        xmlio.GetAttribute(n, "FountainHeightOffset", vData.FountainHeightOffset)
        xmlio.GetAttribute(n, "FountainHeightOffsetMaster", vData.FountainHeightOffsetMaster)
        xmlio.GetAttribute(n, "MaxPulseTime", vData.MaxPulseTime)
        xmlio.GetAttribute(n, "UseHighLight", vData.UseHighLight)
        xmlio.GetAttribute(n, "HighLightValue", vData.HighLightValue)
        ' The GUIDs of the pre, post and simulation profiles are read in every case, but their
        ' names and contents only when FileInLibrary is True; otherwise the profile keeps whatever
        ' name and content it already had. The "Pree" spelling in these attribute names is part of
        ' the stored format and must be kept as written.
        If FileInLibrary = True Then
            xmlio.GetAttribute(n, "PreeProfileName", vData.PreProfile.Name)
        End If
        xmlio.GetAttribute(n, "PreeProfileGUID", vData.PreProfile.GUID)
        If FileInLibrary = True Then
            ' The profile's current content is serialised and passed as the starting value, and
            ' CreateFromXMLString then rebuilds the profile from whatever string GetAttribute
            ' leaves in value. The post and simulation profiles below follow the same pattern.
            Dim value As String = vData.PreProfile.GetXMLString
            xmlio.GetAttribute(n, "PreeProfileValue", value)
            vData.PreProfile.CreateFromXMLString(value)
        End If
        If FileInLibrary = True Then
            xmlio.GetAttribute(n, "PostProfileName", vData.PostProfile.Name)
        End If
        xmlio.GetAttribute(n, "PostProfileGUID", vData.PostProfile.GUID)
        If FileInLibrary = True Then
            Dim value As String = vData.PostProfile.GetXMLString
            xmlio.GetAttribute(n, "PostProfileValue", value)
            vData.PostProfile.CreateFromXMLString(value)
        End If
        If FileInLibrary = True Then
            xmlio.GetAttribute(n, "SimuProfileName", vData.SimulationProfile.Name)
        End If
        xmlio.GetAttribute(n, "SimuProfileGUID", vData.SimulationProfile.GUID)
        If FileInLibrary = True Then
            Dim value As String = vData.SimulationProfile.GetXMLString
            xmlio.GetAttribute(n, "SimuProfileValue", value)
            vData.SimulationProfile.CreateFromXMLString(value)
        End If
        Dim d As XmlNode
        ' Every child node of "presetitems", whatever its element name, becomes a new TPreset that
        ' is filled by PresetFromXML and added in document order. If the node is absent, the
        ' preset list is left unchanged.
        Dim o As XmlNode = xmlio.GetNode(n, "presetitems")
        If o IsNot Nothing Then
            For Each d In o
                Dim p As New TPreset
                PresetFromXML(d, p)
                vData.Presets.Add(p)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes and reads the four dependency attributes. The names here must match
    ''' DependencieFromXML exactly, because each value is read back by name.
    ''' </summary>
    Private Shared Sub DependencieToXML(ByVal n As XmlNode, ByVal vData As TDependencies)
        xmlio.AddAttribute(n, "DependencieType", vData.DependencieType)
        xmlio.AddAttribute(n, "UID", vData.UID)
        xmlio.AddAttribute(n, "Index", vData.Index)
        xmlio.AddAttribute(n, "InvertDependencieValue", vData.InvertDependencieValue)
    End Sub
    Private Shared Sub DependencieFromXML(ByVal n As XmlNode, ByRef vData As TDependencies)
        xmlio.GetAttribute(n, "DependencieType", vData.DependencieType)
        xmlio.GetAttribute(n, "UID", vData.UID)
        xmlio.GetAttribute(n, "Index", vData.Index)
        xmlio.GetAttribute(n, "InvertDependencieValue", vData.InvertDependencieValue)
    End Sub
    ''' <summary>
    ''' Writes the group's attributes onto n, then one "items" child that holds an "entry" node for
    ''' each TGroupItem, in list order. The order of the x, z and y attributes has no effect on
    ''' reading, since GroupFromXML looks each one up by name.
    ''' </summary>
    Private Shared Sub GroupToXML(ByVal n As XmlNode, ByVal vData As TGroup)
        xmlio.AddAttribute(n, "GUID", vData.GUID)
        xmlio.AddAttribute(n, "Name", vData.Name)
        xmlio.AddAttribute(n, "ImageFile", vData.ImageFile)
        xmlio.AddAttribute(n, "Freeze", vData.Freeze)
        xmlio.AddAttribute(n, "x", vData.x)
        xmlio.AddAttribute(n, "z", vData.z)
        xmlio.AddAttribute(n, "y", vData.y)
        xmlio.AddAttribute(n, "Width", vData.Width)
        xmlio.AddAttribute(n, "Height", vData.Height)
        xmlio.AddAttribute(n, "SelectReverse", vData.SelectReverse)
        xmlio.AddAttribute(n, "SelectInStep", vData.SelectInStep)
        xmlio.AddAttribute(n, "FreezePosition", vData.FreezePosition)
        ' The "items" node is created even when Items is empty, so GroupFromXML then finds an
        ' empty node and adds nothing.
        Dim c As XmlNode = xmlio.AddNode(n, "items")
        For Each a As TGroupItem In vData.Items
            Dim d As XmlNode = xmlio.AddNode(c, "entry")
            GroupItemToXML(d, a)
        Next
    End Sub
    ''' <summary>
    ''' Mirrors GroupToXML attribute by attribute. Items are appended to vData.Items without
    ''' clearing it, and a missing "items" node leaves the list as it was.
    ''' </summary>
    Private Shared Sub GroupFromXML(ByVal n As XmlNode, ByRef vData As TGroup)
        xmlio.GetAttribute(n, "GUID", vData.GUID)
        xmlio.GetAttribute(n, "Name", vData.Name)
        xmlio.GetAttribute(n, "ImageFile", vData.ImageFile)
        xmlio.GetAttribute(n, "Freeze", vData.Freeze)
        xmlio.GetAttribute(n, "x", vData.x)
        xmlio.GetAttribute(n, "z", vData.z)
        xmlio.GetAttribute(n, "y", vData.y)
        xmlio.GetAttribute(n, "Width", vData.Width)
        xmlio.GetAttribute(n, "Height", vData.Height)
        xmlio.GetAttribute(n, "SelectReverse", vData.SelectReverse)
        xmlio.GetAttribute(n, "SelectInStep", vData.SelectInStep)
        xmlio.GetAttribute(n, "FreezePosition", vData.FreezePosition)

        Dim c As XmlNode = xmlio.GetNode(n, "items")
        If c IsNot Nothing Then
            For Each d As XmlNode In c
                ' Unlike the other readers, GroupItemFromXML builds and returns a new item instead
                ' of filling one passed in.
                Dim e As TGroupItem = GroupItemFromXML(d)
                vData.Items.Add(e)
            Next
        End If
    End Sub
    Private Shared Sub GroupItemToXML(ByVal n As XmlNode, ByVal vData As TGroupItem)
        xmlio.AddAttribute(n, "FixGUID", vData.FixGUID)
        xmlio.AddAttribute(n, "SelectionIndex", vData.SelectionIndex)
    End Sub
    ''' <summary>
    ''' Creates a fresh TGroupItem, so any value that GetAttribute does not set keeps the default
    ''' that TGroupItem gives it.
    ''' </summary>
    Private Shared Function GroupItemFromXML(ByVal n As XmlNode) As TGroupItem
        Dim vData As New TGroupItem
        xmlio.GetAttribute(n, "FixGUID", vData.FixGUID)
        xmlio.GetAttribute(n, "SelectionIndex", vData.SelectionIndex)
        Return vData
    End Function
    ''' <summary>
    ''' Writes fourteen preset attributes on n. PresetFromXML reads the same fourteen names, so
    ''' adding a field to one means adding it to the other.
    ''' </summary>
    Private Shared Sub PresetToXML(ByVal n As XmlNode, ByVal vData As TPreset)
        xmlio.AddAttribute(n, "Name", vData.Name)
        xmlio.AddAttribute(n, "ImageFile", vData.ImageFile)
        xmlio.AddAttribute(n, "PresetType", vData.PresetType)
        xmlio.AddAttribute(n, "MinValue", vData.MinValue)
        xmlio.AddAttribute(n, "DefaultValue", vData.DefaultValue)
        xmlio.AddAttribute(n, "MaxValue", vData.MaxValue)
        xmlio.AddAttribute(n, "CustomValue", vData.CustomValue)
        xmlio.AddAttribute(n, "Invert", vData.Invert)
        xmlio.AddAttribute(n, "AggSceneGUID", vData.AggSceneGUID)
        xmlio.AddAttribute(n, "ControlByBits", vData.ControlByBits)
        xmlio.AddAttribute(n, "SecondCondition", vData.SecondCondition)
        xmlio.AddAttribute(n, "SecondConditionChannel", vData.SecondConditionChannel)
        xmlio.AddAttribute(n, "SecondConditionMax", vData.SecondConditionMax)
        xmlio.AddAttribute(n, "SecondConditionMin", vData.SecondConditionMin)
    End Sub
    ''' <summary>
    ''' Called by FunctionFromXML for each child of "presetitems"; the caller adds the preset to the
    ''' function's list after this returns.
    ''' </summary>
    Private Shared Sub PresetFromXML(ByVal n As XmlNode, ByVal vData As TPreset)
        xmlio.GetAttribute(n, "Name", vData.Name)
        xmlio.GetAttribute(n, "ImageFile", vData.ImageFile)
        xmlio.GetAttribute(n, "PresetType", vData.PresetType)
        xmlio.GetAttribute(n, "MinValue", vData.MinValue)
        xmlio.GetAttribute(n, "DefaultValue", vData.DefaultValue)
        xmlio.GetAttribute(n, "MaxValue", vData.MaxValue)
        xmlio.GetAttribute(n, "CustomValue", vData.CustomValue)
        xmlio.GetAttribute(n, "Invert", vData.Invert)
        xmlio.GetAttribute(n, "AggSceneGUID", vData.AggSceneGUID)
        xmlio.GetAttribute(n, "ControlByBits", vData.ControlByBits)
        xmlio.GetAttribute(n, "SecondCondition", vData.SecondCondition)
        xmlio.GetAttribute(n, "SecondConditionChannel", vData.SecondConditionChannel)
        xmlio.GetAttribute(n, "SecondConditionMax", vData.SecondConditionMax)
        xmlio.GetAttribute(n, "SecondConditionMin", vData.SecondConditionMin)
    End Sub
    ''' <summary>
    ''' Stores the whole profile content as a single attribute, "xmlValue", beside GUID and Name.
    ''' The XML writer escapes any markup in that string as attribute text, and ProfileFromXML turns
    ''' it back into a profile.
    ''' </summary>
    Public Shared Sub ProfileToXML(ByVal n As XmlNode, ByVal vData As TProfile)
        xmlio.AddAttribute(n, "GUID", vData.GUID)
        xmlio.AddAttribute(n, "Name", vData.Name)
        xmlio.AddAttribute(n, "xmlValue", vData.GetXMLString)
    End Sub
    Public Shared Sub ProfileFromXML(ByVal n As XmlNode, ByRef vData As TProfile)
        xmlio.GetAttribute(n, "GUID", vData.GUID)
        xmlio.GetAttribute(n, "Name", vData.Name)
        ' Unlike FunctionFromXML, the starting value here is not taken from the existing profile.
        ' The profile is rebuilt from whatever string GetAttribute returns.
        Dim value As String = ""
        xmlio.GetAttribute(n, "xmlValue", value)
        vData.CreateFromXMLString(value)
    End Sub
#End Region
#Region "Fixture Object"
    ''' <summary>
    ''' Writes the attributes shared by all objects through NullObjectToXML first, then adds the
    ''' motor-specific channel, speed, angle and movement attributes to the same node. An attribute
    ''' name used in both places would therefore be written twice on one element.
    ''' </summary>
    Private Shared Sub MotorObjectToXML(ByVal n As XmlNode, ByVal vData As TMotorObject)
        NullObjectToXML(n, vData)
        xmlio.AddAttribute(n, "FunctionChannel", vData.FunctionChannel)
        xmlio.AddAttribute(n, "SpeedChannel", vData.SpeedChannel)
        xmlio.AddAttribute(n, "DegreePerSecond", vData.DegreePerSecond)
        xmlio.AddAttribute(n, "MinDegreePerSecond", vData.MinDegreePerSecond)
        xmlio.AddAttribute(n, "AutoRotation", vData.AutoRotation)
        xmlio.AddAttribute(n, "Axis", vData.Axis)
        xmlio.AddAttribute(n, "MinAngle", vData.MinAngle)
        xmlio.AddAttribute(n, "MaxAngle", vData.MaxAngle)
        xmlio.AddAttribute(n, "Swivel", vData.Swivel)
        xmlio.AddAttribute(n, "Smooth", vData.Smooth)
        xmlio.AddAttribute(n, "DependOnPumpSpeed", vData.DependOnPumpSpeed)
        xmlio.AddAttribute(n, "MoveMode", vData.MoveMode)
        xmlio.AddAttribute(n, "WeightedMovement", vData.WeightedMovement)
        xmlio.AddAttribute(n, "MovementWeight", vData.MovementWeight)
    End Sub
#End Region
End Class
