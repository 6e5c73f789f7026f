' Reads and writes scene objects, layers, fixtures and RDM device data on XML nodes through the
' shared xmlio attribute helpers. ObjectFromXML first reads only the base null-object attributes
' to learn the object type, then builds the matching class, reads the base attributes into it
' again and lets a type-specific reader fill in the rest. It then recurses into every child
' element that has an ObjectType attribute. The writers add attributes to a node the caller
' supplies and append named child sections for collections. Attribute names on the write side and
' the read side must match exactly for a value to survive a round trip.
Imports System.Drawing
Imports System.Xml

Partial Public Class FileIO

    ''' <summary>
    ''' Returns Nothing when the stored type matches none of the handled branches; ModeID is passed
    ''' on only to an ordinary fixture at this level.
    ''' </summary>
    Public Shared Function ObjectFromXML(ByVal n As XmlNode, Optional ByVal ModeID As Integer = 0) As TNullObject
        Dim otype As TObjectType
        ' This temporary object exists only to read ObjectType before the concrete class is
        ' chosen; it is discarded afterwards.
        Dim res As TNullObject = New TNullObject
        NullObjectFromXML(n, res)
        otype = res.ObjectType
        ' Stays Nothing for an unhandled type; the children are still parsed below but then
        ' dropped.
        Dim ret1 As TNullObject = Nothing


        If otype = TObjectType.FixtureObject Then
            Dim xobj As TFixture = New TFixture
            NullObjectFromXML(n, xobj)
            ' The check runs on the name read by the preceding NullObjectFromXML call and ignores
            ' case, so "FixtureModul" and "FIXTUREMODUL" both select the module branch.
            If xobj.Name.ToLower <> "fixturemodul" Then
                FixtureFromXML(n, xobj, ModeID)
                ret1 = xobj
            Else
                Dim xobj2 As TFixtureModul = New TFixtureModul(0, 0, 0)
                NullObjectFromXML(n, xobj2)
                ' A module is always read with mode 0, whatever ModeID the caller passed.
                FixtureFromXML(n, xobj2, 0)
                ret1 = xobj2
            End If
        ElseIf otype = TObjectType.FountainObject Then
            Dim xobj As TFountainObject = New TFountainObject
            NullObjectFromXML(n, xobj)
            FountainObjectFromXML(n, xobj)
            ret1 = xobj
        ElseIf otype = TObjectType.MotorObject Then
            Dim xobj As TMotorObject = New TMotorObject
            NullObjectFromXML(n, xobj)
            MotorObjectFromXML(n, xobj)
            ret1 = xobj
        ElseIf otype = TObjectType.WorldObject Then
            Dim xobj As TObject3D = New TObject3D
            NullObjectFromXML(n, xobj)
            Object3DFromXML(n, xobj)
            ret1 = xobj
        ElseIf otype = TObjectType.Nozzle Then
            Dim xobj As TNozzle = New TNozzle
            NullObjectFromXML(n, xobj)
            NozzleObjectFromXML(n, xobj)
            ret1 = xobj
        ElseIf otype = TObjectType.NullObject Then
            Dim xobj As TNullObject = New TNullObject
            NullObjectFromXML(n, xobj)
            ret1 = xobj
        ElseIf otype = TObjectType.Lights Then
            Dim xobj As TLight = New TLight
            NullObjectFromXML(n, xobj)
            LightObjectFromXML(n, xobj)
            ret1 = xobj
        End If

        Dim s As String
        ' Enumerating an XmlNode visits its direct child nodes, so each nesting level is handled
        ' by its own recursive call.
        For Each x As XmlNode In n
            ' s is cleared for each child so that only a child yielding a non-empty ObjectType
            ' counts as a nested object; other child elements, such as parameter sections, are
            ' skipped here.
            s = ""
            xmlio.GetAttribute(x, "ObjectType", s)
            If s <> "" Then
                ' The recursive call uses the default ModeID of 0, so nested fixtures do not
                ' inherit the caller's mode.
                Dim ret2 As TNullObject = ObjectFromXML(x)
                ' A child is attached only when both parent and child were built, so an unhandled
                ' child type, or an unhandled parent, loses that subtree.
                If ret1 IsNot Nothing And ret2 IsNot Nothing Then
                    ret1.Childs.Add(ret2)
                End If
            End If
        Next
        Return ret1
    End Function

    ''' <summary>
    ''' Colour is stored as a signed 32-bit ARGB integer; for example, opaque white is written as
    ''' -1.
    ''' </summary>
    Public Shared Sub LayerToXML(ByVal n As XmlNode, ByVal vData As TLayer)
        xmlio.AddAttribute(n, "GUID", vData.GUID)
        xmlio.AddAttribute(n, "Name", vData.Name)
        xmlio.AddAttribute(n, "Visible", vData.Visible)
        xmlio.AddAttribute(n, "Color", vData.Color.ToArgb)
    End Sub

    ''' <summary>
    ''' Reads the same four attribute names that LayerToXML writes, into the passed layer's members.
    ''' </summary>
    Public Shared Sub LayerFromXML(ByVal n As XmlNode, ByRef vData As TLayer)
        xmlio.GetAttribute(n, "GUID", vData.GUID)
        xmlio.GetAttribute(n, "Name", vData.Name)
        xmlio.GetAttribute(n, "Visible", vData.Visible)
        ' Seeded with white's ARGB value (-1), so FromArgb receives white whenever GetAttribute
        ' leaves _col unchanged.
        Dim _col As Int32 = Color.White.ToArgb
        xmlio.GetAttribute(n, "Color", _col)
        vData.Color = Color.FromArgb(_col)
    End Sub

    ''' <summary>
    ''' Writes the base null-object attributes first, then the fixture's own attributes, then one
    ''' child section for each non-empty collection.
    ''' </summary>
    Public Shared Sub FixtureToXML(n As XmlNode, vData As TFixture)
        NullObjectToXML(n, vData)

        xmlio.AddAttribute(n, "LibGUID", vData.LibGUID)
        xmlio.AddAttribute(n, "FixGUID", vData.FixGUID)
        xmlio.AddAttribute(n, "LayerGUID", vData.LayerGUID)
        xmlio.AddAttribute(n, "FixtureRessourceFile", vData.FixtureRessourceFile)
        xmlio.AddAttribute(n, "FullFilename", vData.FullFilename)
        xmlio.AddAttribute(n, "IsPatched", vData.IsPatched)
        xmlio.AddAttribute(n, "ModuleGUID", vData.ModuleGUID)
        xmlio.AddAttribute(n, "AggregatTypeGUID", vData.AggregatTypeGUID)
        xmlio.AddAttribute(n, "AggregatGUID", vData.AggregatGUID)
        xmlio.AddAttribute(n, "IsAggregat", vData.IsAggregat)
        xmlio.AddAttribute(n, "GlueGUID", vData.GlueGUID)
        xmlio.AddAttribute(n, "IncludeMatrixGUID", vData.IncludeMatrixGUID)
        ' The FixType enum is narrowed to Byte, so its value must lie in 0 to 255 or the
        ' conversion throws an overflow error.
        xmlio.AddAttribute(n, "FixType", CType(vData.FixType, Byte))
        xmlio.AddAttribute(n, "PatchID", vData.PatchID)


        xmlio.AddAttribute(n, "FixtureImage", vData.FixtureImage)
        xmlio.AddAttribute(n, "Thumbnail", vData.Thumbnail)
        xmlio.AddAttribute(n, "Name", vData.Name)
        xmlio.AddAttribute(n, "Manufacturer", vData.Manufacturer)
        xmlio.AddAttribute(n, "Description", vData.Description)
        xmlio.AddAttribute(n, "DMXLine", vData.DMXLine)
        xmlio.AddAttribute(n, "DMXAddress", vData.DMXAddress)
        xmlio.AddAttribute(n, "UnpachedFixture", vData.UnpachedFixture)
        xmlio.AddAttribute(n, "SerialNo", vData.SerialNo)
        xmlio.AddAttribute(n, "SerialNo2", vData.SerialNo2)
        xmlio.AddAttribute(n, "SerialNo3", vData.SerialNo3)
        xmlio.AddAttribute(n, "SerialNo4", vData.SerialNo4)
        xmlio.AddAttribute(n, "Revision", vData.Revision)

        xmlio.AddAttribute(n, "IdentManufID", vData.IdentManufID)
        xmlio.AddAttribute(n, "IdentMode", vData.IdentMode)
        xmlio.AddAttribute(n, "IdentVersion", vData.IdentVersion)
        xmlio.AddAttribute(n, "Location", vData.Location)
        xmlio.AddAttribute(n, "WaterPicture", vData.WaterPicture)
        xmlio.AddAttribute(n, "Section", vData.Section)
        xmlio.AddAttribute(n, "LightCount", vData.LightCount)
        xmlio.AddAttribute(n, "LightSpeed", vData.LightSpeed)
        xmlio.AddAttribute(n, "Lumen", vData.Lumen)
        xmlio.AddAttribute(n, "MoveSpeed", vData.MoveSpeed)
        xmlio.AddAttribute(n, "Voltage", vData.Voltage)
        xmlio.AddAttribute(n, "Wattage", vData.Wattage)
        xmlio.AddAttribute(n, "CurrentDef", vData.CurrentDef)
        xmlio.AddAttribute(n, "CurrentPeak", vData.CurrentPeak)
        ' The four VP cell values are written as their Integer form rather than by name.
        xmlio.AddAttribute(n, "VP_Cell_BL", CType(vData.VP_Cell_BL, Integer))
        xmlio.AddAttribute(n, "VP_Cell_BR", CType(vData.VP_Cell_BR, Integer))
        xmlio.AddAttribute(n, "VP_Cell_TL", CType(vData.VP_Cell_TL, Integer))
        xmlio.AddAttribute(n, "VP_Cell_TR", CType(vData.VP_Cell_TR, Integer))
        xmlio.AddAttribute(n, "Width", vData.Width)
        xmlio.AddAttribute(n, "Height", vData.Height)
        xmlio.AddAttribute(n, "Freeze", vData.Freeze)
        ' Stored as a signed ARGB integer, using the same encoding as the layer colour.
        xmlio.AddAttribute(n, "PatchColor", vData.PatchColor.ToArgb)
        xmlio.AddAttribute(n, "ToDelete", vData.ToDelete)
        xmlio.AddAttribute(n, "ManufacturerDate", vData.ManufacturerDate)
        xmlio.AddAttribute(n, "DSPDeviceNumber", vData.DSPDeviceNumber)
        xmlio.AddAttribute(n, "LaserRepeat", vData.LaserRepeat)
        xmlio.AddAttribute(n, "MediaSourceNTC", vData.MediaSourceNTC)
        xmlio.AddAttribute(n, "Timeout", vData.Timeout)
        xmlio.AddAttribute(n, "AutoShutdown", vData.AutoShutdown)
        xmlio.AddAttribute(n, "OrderNo", vData.OrderNo)
        xmlio.AddAttribute(n, "Weight", vData.Weight)
        xmlio.AddAttribute(n, "WebLink", vData.WebLink)
        xmlio.AddAttribute(n, "ThumbnailFlipH", vData.ThumbnailFlipH)
        xmlio.AddAttribute(n, "ThumbnailFlipV", vData.ThumbnailFlipV)
        ' Parameter in Sektion
        If vData.Parameters.Count > 0 Then
            ' Each collection gets one container element with one child per item; the item
            ' elements are named "entry", except RDM devices, which use "rdmdev".
            Dim parmaster As XmlNode = xmlio.AddNode(n, "parameter")
            For Each p As TParameter In vData.Parameters
                Dim xp As XmlNode = xmlio.AddNode(parmaster, "entry")
                ParameterToXML(xp, p)
            Next
        End If

        If vData.Dependencies.Count > 0 Then
            Dim parmaster As XmlNode = xmlio.AddNode(n, "dependencies")
            For Each p As TDependencies In vData.Dependencies
                Dim xp As XmlNode = xmlio.AddNode(parmaster, "entry")
                DependencieToXML(xp, p)
            Next
        End If

        If vData.RDM_Devices.Count > 0 Then
            Dim parmaster As XmlNode = xmlio.AddNode(n, "rdmdevices")
            For Each p As RDMDevice In vData.RDM_Devices
                Dim xp As XmlNode = xmlio.AddNode(parmaster, "rdmdev")
                RDMDeviceToXML(xp, p)
            Next
        End If

        If vData.RDMDeviceInfo.Count > 0 Then
            Dim parmaster As XmlNode = xmlio.AddNode(n, "rdmdevinfo")
            For Each p As TRDMDevInfo In vData.RDMDeviceInfo
                Dim xp As XmlNode = xmlio.AddNode(parmaster, "entry")
                RDMDevInfoToXML(xp, p)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Writes the same five attribute names that RDMDevInfoFromXML reads back.
    ''' </summary>
    Private Shared Sub RDMDevInfoToXML(ByVal n As XmlNode, ByVal vData As TRDMDevInfo)
        xmlio.AddAttribute(n, "DeviceName", vData.DeviceName)
        xmlio.AddAttribute(n, "UniqueID", vData.UniqueID)
        xmlio.AddAttribute(n, "SubDevID", vData.SubDevID)
        xmlio.AddAttribute(n, "SerialNumber", vData.SerialNumber)
        xmlio.AddAttribute(n, "DMXLine", vData.DMXLine)
    End Sub
    ''' <summary>
    ''' Builds a new TRDMDevInfo and fills its fields from the same five attribute names used by
    ''' RDMDevInfoToXML.
    ''' </summary>
    Private Shared Function RDMDevInfoFromXML(ByVal n As XmlNode) As TRDMDevInfo
        Dim retValue As TRDMDevInfo = New TRDMDevInfo

        xmlio.GetAttribute(n, "DeviceName", retValue.DeviceName)
        xmlio.GetAttribute(n, "UniqueID", retValue.UniqueID)
        xmlio.GetAttribute(n, "SubDevID", retValue.SubDevID)
        xmlio.GetAttribute(n, "SerialNumber", retValue.SerialNumber)
        xmlio.GetAttribute(n, "DMXLine", retValue.DMXLine)


        Return retValue
    End Function
    ''' <summary>
    ''' Flattens the nested DeviceInformations values onto the device element next to the
    ''' device-level fields, then writes two child sections for parameter and slot details.
    ''' </summary>
    Public Shared Sub RDMDeviceToXML(ByVal n As XmlNode, ByVal vData As RDMDevice)
        xmlio.AddAttribute(n, "BootSoftwareVersionID", vData.DeviceInformations.BootSoftwareVersionID)
        xmlio.AddAttribute(n, "BootSoftwareVersionLabel", vData.DeviceInformations.BootSoftwareVersionLabel)
        xmlio.AddAttribute(n, "DeviceLabel", vData.DeviceInformations.DeviceLabel)
        xmlio.AddAttribute(n, "DeviceModelDescription", vData.DeviceInformations.DeviceModelDescription)
        xmlio.AddAttribute(n, "DeviceModelID", vData.DeviceInformations.DeviceModelID)
        xmlio.AddAttribute(n, "DMXFootprint", vData.DeviceInformations.DMXFootprint)
        xmlio.AddAttribute(n, "DMXPersonality", vData.DeviceInformations.DMXPersonality)
        xmlio.AddAttribute(n, "DMXStartAddress", vData.DeviceInformations.DMXStartAddress)
        xmlio.AddAttribute(n, "Manufacturer", vData.DeviceInformations.Manufacturer)
        xmlio.AddAttribute(n, "PersonalityDescription", vData.DeviceInformations.PersonalityDescription)
        xmlio.AddAttribute(n, "ProductCategory", vData.DeviceInformations.ProductCategory)
        xmlio.AddAttribute(n, "RDMProtocolVersion", vData.DeviceInformations.RDMProtocolVersion)
        xmlio.AddAttribute(n, "Sensor", vData.DeviceInformations.Sensor)
        xmlio.AddAttribute(n, "SoftwareVersionID", vData.DeviceInformations.SoftwareVersionID)
        xmlio.AddAttribute(n, "SoftwareVersionLabel", vData.DeviceInformations.SoftwareVersionLabel)
        xmlio.AddAttribute(n, "SubDeviceCount", vData.DeviceInformations.SubDeviceCount)
        xmlio.AddAttribute(n, "FoundOnDMXLine", vData.FoundOnDMXLine)
        xmlio.AddAttribute(n, "SubDeviceID", vData.SubDeviceID)
        xmlio.AddAttribute(n, "UniqueID", vData.UniqueID)
        xmlio.AddAttribute(n, "ServerGUID", vData.ServerGUID)
        xmlio.AddAttribute(n, "IsPatched", vData.IsPatched)
        xmlio.AddAttribute(n, "ConnectedFixtureGUID", vData.ConnectedFixtureGUID)

        ' Unlike the fixture collections, this section is added even when there are no parameter
        ' descriptions, leaving an empty element.
        Dim n2 As XmlNode = xmlio.AddNode(n, "ParameterInformation")
        For Each pi As RDMDefines.PARAMETER_INFO_DESCRIPTION In vData.ParameterInformations
            Dim n3 As XmlNode = xmlio.AddNode(n2, "entry")
            xmlio.AddAttribute(n3, "Command", pi.Command)
            xmlio.AddAttribute(n3, "DataType", pi.DataType)
            xmlio.AddAttribute(n3, "DefaultValue", pi.DefaultValue)
            xmlio.AddAttribute(n3, "Description", pi.Description)
            xmlio.AddAttribute(n3, "MaxValidValue", pi.MaxValidValue)
            xmlio.AddAttribute(n3, "MinValidValue", pi.MinValidValue)
            xmlio.AddAttribute(n3, "PDLSize", pi.PDLSize)
            xmlio.AddAttribute(n3, "PID", pi.PID)
            xmlio.AddAttribute(n3, "Prefix", pi.Prefix)
            xmlio.AddAttribute(n3, "Type", pi.Type)
            xmlio.AddAttribute(n3, "Unit", pi.Unit)
        Next

        ' n2 is reused for the slot section, which is likewise added even when SlotInformations is
        ' empty.
        n2 = xmlio.AddNode(n, "SlotInformation")
        For Each si As RDMSlotInformation In vData.SlotInformations
            Dim n3 As XmlNode = xmlio.AddNode(n2, "entry")
            xmlio.AddAttribute(n3, "SlotDescription", si.SlotDescription)
            xmlio.AddAttribute(n3, "SlotID", si.SlotID)
            xmlio.AddAttribute(n3, "SlotLabelID", si.SlotLabelID)
            xmlio.AddAttribute(n3, "SlotType", si.SlotType)
            xmlio.AddAttribute(n3, "SlotValue", si.SlotValue)
        Next

    End Sub

End Class
