' Fills a fixture record from its XML node by copying the node's attributes into the record's
' fields and then reading its child collections. Every "parameter" group adds its mode name to
' FixtureModes, but only the group chosen by ModeID is expanded into Parameters. Dependencies, RDM
' devices and RDM device info come from optional child nodes. The method appends to the record's
' lists and never clears them, so the record should start with empty lists.
Imports System.Drawing

Partial Public Class FileIO

    ''' <summary>
    ''' vData is passed ByRef and filled in place. ModeID is the zero-based index of the parameter
    ''' group to load.
    ''' </summary>
    Public Shared Sub FixtureFromXML(ByVal n As Xml.XmlNode, ByRef vData As TFixture, Optional ModeID As Integer = 0)
        Dim c As Integer

        Dim l1 As List(Of Xml.XmlNode)
        Dim pr, pl, pg As Xml.XmlNode
        Dim i As Integer
        Dim modename As String
        Dim modeorder As String
        Dim param As TParameter
        Dim np As Xml.XmlNode
        Dim DP As TDependencies
        Dim n1 As Xml.XmlNode
        Dim rd As RDMDevice
        Dim rnd As Xml.XmlNode
        Dim rdevinfo As TRDMDevInfo
        Dim rndinfo As Xml.XmlNode

        With vData
            GetAttribute(n, "LibGUID", .LibGUID)
            GetAttribute(n, "FixGUID", .FixGUID)
            GetAttribute(n, "LayerGUID", .LayerGUID)
            GetAttribute(n, "FixtureRessourceFile", .FixtureRessourceFile)
            GetAttribute(n, "FullFilename", .FullFilename)
            GetAttribute(n, "IsPatched", .IsPatched)
            GetAttribute(n, "ModuleGUID", .ModuleGUID)
            GetAttribute(n, "AggregatTypeGUID", .AggregatTypeGUID)
            GetAttribute(n, "AggregatGUID", .AggregatGUID)
            GetAttribute(n, "IsAggregat", .IsAggregat)
            GetAttribute(n, "GlueGUID", .GlueGUID)
            GetAttribute(n, "IncludeMatrixGUID", .IncludeMatrixGUID)
            GetAttribute(n, "FixType", .FixType)
            GetAttribute(n, "PatchID", .PatchID)

            GetAttribute(n, "FixtureImage", .FixtureImage)
            GetAttribute(n, "Thumbnail", .Thumbnail)
            GetAttribute(n, "Name", .Name)
            GetAttribute(n, "Manufacturer", .Manufacturer)
            GetAttribute(n, "Description", .Description)
            GetAttribute(n, "DMXLine", .DMXLine)
            GetAttribute(n, "DMXAddress", .DMXAddress)
            GetAttribute(n, "UnpachedFixture", .UnpachedFixture)
            GetAttribute(n, "SerialNo", .SerialNo)
            GetAttribute(n, "SerialNo2", .SerialNo2)
            GetAttribute(n, "SerialNo3", .SerialNo3)
            GetAttribute(n, "SerialNo4", .SerialNo4)
            GetAttribute(n, "Revision", .Revision)
            GetAttribute(n, "IdentManufID", .IdentManufID)
            GetAttribute(n, "IdentMode", .IdentMode)
            GetAttribute(n, "IdentVersion", .IdentVersion)
            GetAttribute(n, "Location", .Location)
            GetAttribute(n, "WaterPicture", .WaterPicture)
            GetAttribute(n, "Section", .Section)
            GetAttribute(n, "LightCount", .LightCount)
            GetAttribute(n, "LightSpeed", .LightSpeed)
            GetAttribute(n, "Lumen", .Lumen)
            GetAttribute(n, "MoveSpeed", .MoveSpeed)
            GetAttribute(n, "Voltage", .Voltage)
            GetAttribute(n, "Wattage", .Wattage)


            GetAttribute(n, "CurrentDef", .CurrentDef)
            GetAttribute(n, "CurrentPeak", .CurrentPeak)
            GetAttribute(n, "VP_Cell_BL", .VP_Cell_BL)
            GetAttribute(n, "VP_Cell_BR", .VP_Cell_BR)
            GetAttribute(n, "VP_Cell_TL", .VP_Cell_TL)
            GetAttribute(n, "VP_Cell_TR", .VP_Cell_TR)
            GetAttribute(n, "Width", .Width)
            GetAttribute(n, "Height", .Height)
            GetAttribute(n, "Freeze", .Freeze)
            GetAttribute(n, "ToDelete", .ToDelete)
            GetAttribute(n, "ManufacturerDate", .ManufacturerDate)

            GetAttribute(n, "DSPDeviceNumber", .DSPDeviceNumber)
            GetAttribute(n, "LaserRepeat", .LaserRepeat)
            GetAttribute(n, "MediaSourceNTC", .MediaSourceNTC)
            GetAttribute(n, "Timeout", .Timeout)
            GetAttribute(n, "AutoShutdown", .AutoShutdown)
            GetAttribute(n, "OrderNo", .OrderNo)
            GetAttribute(n, "Weight", .Weight)
            GetAttribute(n, "WebLink", .WebLink)
            GetAttribute(n, "ThumbnailFlipH", .ThumbnailFlipH)
            GetAttribute(n, "ThumbnailFlipV", .ThumbnailFlipV)
            ' The colour goes through an Integer because the attribute holds an ARGB value.
            ' Seeding c with the current colour means the existing PatchColor comes back through
            ' FromArgb if GetAttribute leaves c untouched.
            c = .PatchColor.ToArgb
            GetAttribute(n, "PatchColor", c)
            .PatchColor = Color.FromArgb(c)

            l1 = GetNodes(n, "parameter")

            ' With no "parameter" groups, FixtureModes and Parameters get nothing and ModeID plays
            ' no part.
            If l1.Count > 0 Then
                For i = 0 To l1.Count - 1
                    ' Both strings are reset on each pass so that one group's values cannot carry
                    ' over to the next group when an attribute is absent. Only mode_name is
                    ' stored.
                    modeorder = ""
                    modename = ""
                    GetAttribute(l1(i), "mode_order", modeorder)
                    GetAttribute(l1(i), "mode_name", modename)
                    ' FixtureModes gets one entry per group, in document order, so an index into
                    ' it matches the ModeID that selects that group.
                    .FixtureModes.Add(modename)
                Next
                ' An index past the last group falls back to the first. For example, with 3 groups
                ' ModeID 5 becomes 0, while ModeID 2 stays 2 and loads the third group.
                If ModeID > l1.Count - 1 Then
                    ModeID = 0
                End If

                pg = l1.Item(ModeID)
                ' Each child node of the chosen group becomes a new TParameter, added in document
                ' order.
                For Each np In pg
                    param = New TParameter
                    ParameterFromXML(np, param)
                    .Parameters.Add(param)
                Next

            End If

            ' The dependencies node is optional. Without it, Dependencies gets nothing.
            pr = GetNode(n, "dependencies")
            If pr IsNot Nothing Then
                For Each n1 In pr
                    DP = New TDependencies
                    DependencieFromXML(n1, DP)
                    .Dependencies.Add(DP)
                Next
            End If

            ' The variable pl is reused here and again for the device-info node below.
            pl = GetNode(n, "rdmdevices")
            If pl IsNot Nothing Then
                For Each rnd In pl
                    ' Devices are added exactly as RDMDeviceFromXML returns them, with no Nothing
                    ' check.
                    rd = RDMDeviceFromXML(rnd)
                    .RDM_Devices.Add(rd)
                Next
            End If

            pl = GetNode(n, "rdmdevinfo")
            If pl IsNot Nothing Then
                For Each rndinfo In pl
                    rdevinfo = RDMDevInfoFromXML(rndinfo)
                    ' Unlike the devices above, entries for which RDMDevInfoFromXML returns
                    ' Nothing are skipped rather than added.
                    If rdevinfo IsNot Nothing Then
                        .RDMDeviceInfo.Add(rdevinfo)
                    End If
                Next
            End If

        End With
    End Sub


End Class
