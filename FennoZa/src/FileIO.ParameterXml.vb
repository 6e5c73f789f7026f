' Converts RDM device records and fixture parameter data between objects and XML nodes through the
' xmlio helper. RDMDeviceFromXML builds a device from a node's attributes and from its optional
' ParameterInformation and SlotInformation child lists. ParameterToXML writes a parameter's type
' and index, then nests each function under a "functions" node through FunctionToXML, which hands
' each preset on to PresetToXML. ParameterFromXML reads that same layout back. The FileInLibrary
' flag decides whether profile names and contents are written alongside their GUIDs.
Imports System.Math
Imports System.Runtime.Serialization.Formatters.Binary


Partial Public Class FileIO

#Region "RDMDevice"
	Public Shared Function RDMDeviceFromXML(ByVal n As Xml.XmlNode) As RDMDevice

		'dim the needed vars
		Dim s As String = ""
		' Nothing on an Integer is 0, so the sub-device ID starts at 0 before the attribute is
		' read.
		Dim d As Integer = Nothing
		Dim aN As Xml.XmlNode, I As Xml.XmlNode
		Dim ParameterInfoDescription As RDMDefines.PARAMETER_INFO_DESCRIPTION
		Dim aM As Xml.XmlNode, SlotInformation As RDMSlotInformation


		'get the attributes from the node 
		xmlio.GetAttribute(n, "SubDeviceID", d)
		xmlio.GetAttribute(n, "UniqueID", s)
		'create the device with the attributes
		RDMDeviceFromXML = New RDMDevice(s, d)
		With RDMDeviceFromXML
			' Each call pairs an attribute name with the device member it is read into.
			xmlio.GetAttribute(n, "BootSoftwareVersionID", .DeviceInformations.BootSoftwareVersionID)
			xmlio.GetAttribute(n, "BootSoftwareVersionLabel", .DeviceInformations.BootSoftwareVersionLabel)
			xmlio.GetAttribute(n, "DeviceLabel", .DeviceInformations.DeviceLabel)
			xmlio.GetAttribute(n, "DeviceModelDescription", .DeviceInformations.DeviceModelDescription)
			xmlio.GetAttribute(n, "DeviceModelID", .DeviceInformations.DeviceModelID)
			xmlio.GetAttribute(n, "DMXFootprint", .DeviceInformations.DMXFootprint)
			xmlio.GetAttribute(n, "DMXPersonality", .DeviceInformations.DMXPersonality)
			xmlio.GetAttribute(n, "DMXStartAddress", .DeviceInformations.DMXStartAddress)
			xmlio.GetAttribute(n, "Manufacturer", .DeviceInformations.Manufacturer)
			xmlio.GetAttribute(n, "PersonalityDescription", .DeviceInformations.PersonalityDescription)
			xmlio.GetAttribute(n, "ProductCategory", .DeviceInformations.ProductCategory)
			xmlio.GetAttribute(n, "RDMProtocolVersion", .DeviceInformations.RDMProtocolVersion)
			xmlio.GetAttribute(n, "Sensor", .DeviceInformations.Sensor)
			xmlio.GetAttribute(n, "SoftwareVersionID", .DeviceInformations.SoftwareVersionID)
			xmlio.GetAttribute(n, "SoftwareVersionLabel", .DeviceInformations.SoftwareVersionLabel)
			xmlio.GetAttribute(n, "SubDeviceCount", .DeviceInformations.SubDeviceCount)
			xmlio.GetAttribute(n, "FoundOnDMXLine", .FoundOnDMXLine)
			xmlio.GetAttribute(n, "ServerGUID", .ServerGUID)
			xmlio.GetAttribute(n, "IsPatched", .IsPatched)
			xmlio.GetAttribute(n, "ConnectedFixtureGUID", .ConnectedFixtureGUID)

			' Clearing and refilling happen only when the child node is present. Otherwise the
			' list keeps whatever the constructor put there.
			aN = xmlio.GetNode(n, "ParameterInformation")
			If aN IsNot Nothing Then
				.ParameterInformations.Clear()
				' Every child of ParameterInformation becomes one entry, in document order. The
				' child element names are not checked.
				For Each I In aN
					' A new description is created for each child, so one entry's values are not
					' reused for the next.
					ParameterInfoDescription = New RDMDefines.PARAMETER_INFO_DESCRIPTION
					xmlio.GetAttribute(I, "Command", ParameterInfoDescription.Command)
					xmlio.GetAttribute(I, "DataType", ParameterInfoDescription.DataType)
					xmlio.GetAttribute(I, "DefaultValue", ParameterInfoDescription.DefaultValue)
					xmlio.GetAttribute(I, "Description", ParameterInfoDescription.Description)
					xmlio.GetAttribute(I, "MaxValidValue", ParameterInfoDescription.MaxValidValue)
					xmlio.GetAttribute(I, "MinValidValue", ParameterInfoDescription.MinValidValue)
					xmlio.GetAttribute(I, "PDLSize", ParameterInfoDescription.PDLSize)
					xmlio.GetAttribute(I, "PID", ParameterInfoDescription.PID)
					xmlio.GetAttribute(I, "Prefix", ParameterInfoDescription.Prefix)
					xmlio.GetAttribute(I, "Type", ParameterInfoDescription.Type)
					xmlio.GetAttribute(I, "Unit", ParameterInfoDescription.Unit)

					.ParameterInformations.Add(ParameterInfoDescription)
				Next
			End If


			' Slot information follows the same rule as parameter information: the list is
			' replaced only when the node exists.
			aM = xmlio.GetNode(n, "SlotInformation")
			If aM IsNot Nothing Then
				.SlotInformations.Clear()
				For Each I In aM
					SlotInformation = New RDMSlotInformation
					xmlio.GetAttribute(I, "SlotDescription", SlotInformation.SlotDescription)
					xmlio.GetAttribute(I, "SlotID", SlotInformation.SlotID)
					xmlio.GetAttribute(I, "SlotLabelID", SlotInformation.SlotLabelID)
					xmlio.GetAttribute(I, "SlotType", SlotInformation.SlotType)
					xmlio.GetAttribute(I, "SlotValue", SlotInformation.SlotValue)

					.SlotInformations.Add(SlotInformation)
				Next
			End If
		End With
	End Function
#End Region


	' make parameter persistent
	Private Shared Sub ParameterToXML(ByVal n As Xml.XmlNode, ByVal vData As TParameter)
		Dim s, aN As Xml.XmlNode
		Dim F As TFunction

		' The type goes through CByte and is stored as a number, for example a type value of 3 is
		' written as "3". A value outside 0 to 255 makes CByte throw an OverflowException.
		xmlio.AddAttribute(n, "ParameterFunction", CStr(CByte(vData.ParameterType)))
		xmlio.AddAttribute(n, "ParameterIndex", CStr(vData.ParameterIndex))

		' The "functions" node is always written, even for a parameter with no functions, so
		' readers find an empty node.
		s = xmlio.AddNode(n, "functions")
		For Each F In vData.Functions
			aN = xmlio.AddNode(s, "entry")
			FunctionToXML(aN, F)
		Next

	End Sub

	' read parameter from xml
	Private Shared Sub ParameterFromXML(ByVal n As Xml.XmlNode, ByRef vData As TParameter)
		Dim s, aN As Xml.XmlNode
		Dim F As TFunction

		xmlio.GetAttribute(n, "ParameterFunction", vData.ParameterType)
		xmlio.GetAttribute(n, "ParameterIndex", vData.ParameterIndex)

		s = xmlio.GetNode(n, "functions")
		' If the "functions" node is absent, the function list is left untouched.
		If s IsNot Nothing Then
			For Each aN In s
				F = New TFunction
				FunctionFromXML(aN, F)
				vData.Functions.Add(F)
			Next
		End If
	End Sub

	' make function persistent
	Private Shared Sub FunctionToXML(ByVal n As Xml.XmlNode, ByVal vData As TFunction)
		' Values are stored through CStr, so Booleans become "True" or "False" and numbers use
		' CStr's formatting.
		xmlio.AddAttribute(n, "UID", CStr(vData.UID))
		xmlio.AddAttribute(n, "UID_Fine", CStr(vData.UID_Fine))
		xmlio.AddAttribute(n, "PatternGUID", vData.PatternGUID)
		xmlio.AddAttribute(n, "SpecifiedObjectGUID", vData.SpecifiedObjectGUID)
		xmlio.AddAttribute(n, "Channel", CStr(vData.Channel))
		xmlio.AddAttribute(n, "ChannelFine", CStr(vData.ChannelFine))
		xmlio.AddAttribute(n, "Secondary", CStr(vData.IsSecondary))
		xmlio.AddAttribute(n, "FunctionType", CStr(vData.FunctionType))
		xmlio.AddAttribute(n, "Name", vData.Name)
		xmlio.AddAttribute(n, "Home", CStr(vData.Home))
		xmlio.AddAttribute(n, "HTP", CStr(vData.HTP))
		xmlio.AddAttribute(n, "PrevTime", CStr(vData.PrevTime))
		xmlio.AddAttribute(n, "DelayTime", CStr(vData.DelayTime))
		xmlio.AddAttribute(n, "Invert", CStr(vData.Invert))
		xmlio.AddAttribute(n, "InvertInSimulation", CStr(vData.InvertInSimulation))
		xmlio.AddAttribute(n, "Snap", CStr(vData.Snap))

		xmlio.AddAttribute(n, "ALC_Switchpoint", CStr(vData.ALC_Switchpoint))

		xmlio.AddAttribute(n, "Master1", CStr(vData.Master1))
		xmlio.AddAttribute(n, "Master2", CStr(vData.Master2))
		xmlio.AddAttribute(n, "Master3", CStr(vData.Master3))
		xmlio.AddAttribute(n, "Master4", CStr(vData.Master4))
		xmlio.AddAttribute(n, "Master5", CStr(vData.Master5))
		xmlio.AddAttribute(n, "Master6", CStr(vData.Master6))
		xmlio.AddAttribute(n, "Master7", CStr(vData.Master7))
		xmlio.AddAttribute(n, "Master8", CStr(vData.Master8))
		xmlio.AddAttribute(n, "Master9", CStr(vData.Master9))
		xmlio.AddAttribute(n, "Master10", CStr(vData.Master10))

		xmlio.AddAttribute(n, "MinDMX", CStr(vData.MinDMX))
		xmlio.AddAttribute(n, "MaxDMX", CStr(vData.MaxDMX))
		xmlio.AddAttribute(n, "FountainHeightOffset", CStr(vData.FountainHeightOffset))
		xmlio.AddAttribute(n, "FountainHeightOffsetMaster", CStr(vData.FountainHeightOffsetMaster))
		xmlio.AddAttribute(n, "MaxPulseTime", CStr(vData.MaxPulseTime))
		xmlio.AddAttribute(n, "UseHighLight", CStr(vData.UseHighLight))
		xmlio.AddAttribute(n, "HighLightValue", CStr(vData.HighLightValue))


		' Profile names and profile contents are written only when FileInLibrary is set, while
		' GUIDs are always written. Outside a library, a profile is therefore referenced by its
		' GUID alone. Readers must use the attribute names exactly as spelled here.
		If FileInLibrary Then xmlio.AddAttribute(n, "PreeProfileName", vData.PreProfile.Name)
		xmlio.AddAttribute(n, "PreeProfileGUID", vData.PreProfile.GUID)

		If FileInLibrary Then xmlio.AddAttribute(n, "PreeProfileValue", vData.PreProfile.GetXMLString)

		If FileInLibrary Then xmlio.AddAttribute(n, "PostProfileName", vData.PostProfile.Name)
		xmlio.AddAttribute(n, "PostProfileGUID", vData.PostProfile.GUID)

		If FileInLibrary Then xmlio.AddAttribute(n, "PostProfileValue", vData.PostProfile.GetXMLString)

		If FileInLibrary Then xmlio.AddAttribute(n, "SimuProfileName", vData.SimulationProfile.Name)
		xmlio.AddAttribute(n, "SimuProfileGUID", vData.SimulationProfile.GUID)

		If FileInLibrary Then xmlio.AddAttribute(n, "SimuProfileValue", vData.SimulationProfile.GetXMLString)

		Dim aPres As Xml.XmlNode, aPre As Xml.XmlNode, aPreItem As TPreset
		' Unlike the functions node, "presetitems" is created only when at least one preset
		' exists.
		If vData.Presets.Count > 0 Then
			aPres = xmlio.AddNode(n, "presetitems")
			For Each aPreItem In vData.Presets
				aPre = xmlio.AddNode(aPres, "entry")
				PresetToXML(aPre, aPreItem)
			Next
		End If
	End Sub

End Class
