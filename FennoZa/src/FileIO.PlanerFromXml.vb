' Converts planner data (day, week and year plans, cue lists) and Modbus and live-panel settings
' between objects and XML nodes, using the shared xmlio helper for every attribute and child node.
' Each reader creates a new object and copies attributes into its fields. If the optional
' container child exists, the reader walks each child node and appends whatever the matching
' per-item reader returns. Writers work the other way: they add attributes and child nodes under a
' node the caller has already created. Container names differ by data kind, "items" for plans and
' "Items" for cue lists, so each reader looks up exactly the name shown here.
Imports CabLib.LIB
Imports System.Drawing

Partial Public Class FileIO
    ''' <summary>
    ''' Writes the same attribute names that CueListItemFromXML reads. The "Scene" child is added
    ''' only when a scene is attached, so an item without one reads back with Scene left as
    ''' constructed.
    ''' </summary>
    Private Shared Sub CueListItemToXML(ByVal n As System.Xml.XmlNode, ByVal vData As tpCueListItem)
        xmlio.AddAttribute(n, "GUID", vData.GUID)
        xmlio.AddAttribute(n, "SceneGUID", vData.SceneGUID)
        xmlio.AddAttribute(n, "SceneName", vData.SceneName)
        xmlio.AddAttribute(n, "StartAt", vData.StartAt)
        xmlio.AddAttribute(n, "Tracking", vData.Tracking)
        If vData.Scene IsNot Nothing Then
            Dim nChild As System.Xml.XmlNode
            nChild = xmlio.AddNode(n, "Scene")
            SceneToXml(nChild, vData.Scene)
        End If
    End Sub

    ''' <summary>
    ''' Items are read in document order from the optional "items" child. If that child is missing,
    ''' the plan keeps whatever Items collection TDayplan was constructed with, and no error is
    ''' raised.
    ''' </summary>
    Private Shared Function DayPlanFromXML(ByVal n As System.Xml.XmlNode) As TDayplan
        Dim n2 As System.Xml.XmlNode
        Dim result As New TDayplan
        xmlio.GetAttribute(n, "GUID", result.GUID)
        xmlio.GetAttribute(n, "Name", result.Name)
        n2 = xmlio.GetNode(n, "items")
        If n2 IsNot Nothing Then
            ' Each child node is passed to DayPlanItemFromXML whatever its element name, so the
            ' container is expected to hold only item nodes.
            For Each item As System.Xml.XmlNode In n2
                result.Items.Add(DayPlanItemFromXML(item))
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' The attribute keys match the field names exactly, including "Lenght". Renaming either one
    ''' changes which attribute is read.
    ''' </summary>
    Private Shared Function DayPlanItemFromXML(ByVal n As System.Xml.XmlNode) As TDayPlanItem
        Dim result As New TDayPlanItem
        xmlio.GetAttribute(n, "EventName", result.EventName)
        xmlio.GetAttribute(n, "EventType", result.EventType)
        xmlio.GetAttribute(n, "StartBy", result.StartBy)
        xmlio.GetAttribute(n, "Counts", result.Counts)
        xmlio.GetAttribute(n, "Lenght", result.Lenght)
        xmlio.GetAttribute(n, "InFadeTime", result.InFadeTime)
        xmlio.GetAttribute(n, "InDelayTime", result.InDelayTime)
        xmlio.GetAttribute(n, "ContentGUID", result.ContentGUID)

        ' Color is stored as a single ARGB integer. col is pre-filled so that GetAttribute starts
        ' from a default. For example, FromArgb(0,149,218) is opaque, so ToArgb gives &HFF0095DA,
        ' which is -16738854 as a signed Integer.
        Dim col As Integer
        col = Color.FromArgb(0, 149, 218).ToArgb
        xmlio.GetAttribute(n, "Color", col)
        ' Color.FromArgb(Integer) unpacks all four bytes, including alpha. A stored -16738854
        ' therefore returns the same opaque blue that the ToArgb call produced.
        result.Color = Color.FromArgb(col)


        Return result
    End Function

    ''' <summary>
    ''' Same pattern as DayPlanFromXML: a missing "items" child leaves the plan's Items as
    ''' constructed.
    ''' </summary>
    Private Shared Function WeekPlanFromXML(ByVal n As System.Xml.XmlNode) As TWeekplan
        Dim n2 As System.Xml.XmlNode
        Dim result As New TWeekplan
        xmlio.GetAttribute(n, "GUID", result.GUID)
        xmlio.GetAttribute(n, "Name", result.Name)
        n2 = xmlio.GetNode(n, "items")
        If n2 IsNot Nothing Then
            For Each item As System.Xml.XmlNode In n2
                result.Items.Add(WeekPlanItemFromXML(item))
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Each weekday entry points to a day plan by both name and GUID. Both are copied as stored,
    ''' and nothing here checks that they agree.
    ''' </summary>
    Private Shared Function WeekPlanItemFromXML(ByVal n As System.Xml.XmlNode) As TWeekplanItem
        Dim result As New TWeekplanItem
        xmlio.GetAttribute(n, "Weekdayname", result.Weekdayname)
        xmlio.GetAttribute(n, "DayplanName", result.DayplanName)
        xmlio.GetAttribute(n, "DayplanGUID", result.DayplanGUID)
        Return result
    End Function


    ''' <summary>
    ''' Year plans are identified by GUID and Yearnumber rather than a Name attribute. Their items
    ''' come from the lowercase "items" child.
    ''' </summary>
    Private Shared Function YearPlanFromXML(ByVal n As System.Xml.XmlNode) As TYearplan
        Dim n2 As System.Xml.XmlNode
        Dim result As New TYearplan
        xmlio.GetAttribute(n, "GUID", result.GUID)
        xmlio.GetAttribute(n, "Yearnumber", result.Yearnumber)
        n2 = xmlio.GetNode(n, "items")
        If n2 IsNot Nothing Then
            For Each item As System.Xml.XmlNode In n2
                result.Items.Add(YearPlanItemFromXML(item))
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Daynumber and MonthNumber are taken as stored, with no range check, so an out-of-range date
    ''' passes through unchanged.
    ''' </summary>
    Private Shared Function YearPlanItemFromXML(ByVal n As System.Xml.XmlNode) As TYearPlanItems
        Dim result As New TYearPlanItems
        xmlio.GetAttribute(n, "EventGUID", result.EventGUID)
        xmlio.GetAttribute(n, "EventName", result.EventName)
        xmlio.GetAttribute(n, "EventIsDayplan", result.EventIsDayplan)
        xmlio.GetAttribute(n, "Daynumber", result.Daynumber)
        xmlio.GetAttribute(n, "MonthNumber", result.MonthNumber)
        Return result
    End Function

    ''' <summary>
    ''' Loops is read alongside the identity fields. The container here is "Items" with a capital I,
    ''' unlike the plan readers, so the node name has to match what CueListItemToXML's caller
    ''' writes.
    ''' </summary>
    Private Shared Function CueListFromXML(ByVal n As System.Xml.XmlNode) As TCueList
        Dim n2 As System.Xml.XmlNode
        Dim result As New TCueList
        xmlio.GetAttribute(n, "GUID", result.GUID)
        xmlio.GetAttribute(n, "Name", result.Name)
        xmlio.GetAttribute(n, "Loops", result.Loops)
        n2 = xmlio.GetNode(n, "Items")
        If n2 IsNot Nothing Then
            For Each item As System.Xml.XmlNode In n2
                result.Items.Add(CueListItemFromXML(item))
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Mirror of CueListItemToXML. The nested scene is parsed through SceneFromXML only when a
    ''' "Scene" child is present.
    ''' </summary>
    Private Shared Function CueListItemFromXML(ByVal n As System.Xml.XmlNode) As tpCueListItem
        Dim result As New tpCueListItem
        xmlio.GetAttribute(n, "GUID", result.GUID)
        xmlio.GetAttribute(n, "SceneGUID", result.SceneGUID)
        xmlio.GetAttribute(n, "SceneName", result.SceneName)
        xmlio.GetAttribute(n, "StartAt", result.StartAt)
        xmlio.GetAttribute(n, "Tracking", result.Tracking)
        Dim n2 As System.Xml.XmlNode
        n2 = xmlio.GetNode(n, "Scene")
        If (n2 IsNot Nothing) Then
            result.Scene = SceneFromXML(n2)
        End If
        Return result
    End Function


    ''' <summary>
    ''' All three container nodes are always created, even for empty lists, in the order Units,
    ''' Outputs, Inputs. Each list element becomes its own child under its container.
    ''' </summary>
    Private Shared Sub ModBusToXML(ByVal n As System.Xml.XmlNode, ByVal vData As FennoZa.Modbus.TModBus)
        xmlio.AddAttribute(n, "ModbusOutputEnabled", vData.ModbusOutputEnabled)
        xmlio.AddAttribute(n, "ModbusInputEnabled", vData.ModbusInputEnabled)
        Dim nUnits, nOutputs, nInputs As System.Xml.XmlNode
        nUnits = xmlio.AddNode(n, "Units")
        nOutputs = xmlio.AddNode(n, "Outputs")
        nInputs = xmlio.AddNode(n, "Inputs")
        For Each mu In vData.Units
            Dim nUnit As System.Xml.XmlNode
            nUnit = xmlio.AddNode(nUnits, "Unit")
            ModBusUnitToXML(nUnit, mu)
        Next
        For Each mo In vData.Outputs
            Dim nOutput As System.Xml.XmlNode
            nOutput = xmlio.AddNode(nOutputs, "Output")
            ModBusOutputToXML(nOutput, mo)
        Next
        For Each mi In vData.Inputs
            Dim nInput As System.Xml.XmlNode
            nInput = xmlio.AddNode(nInputs, "Input")
            ModBusInputToXML(nInput, mi)
        Next

    End Sub

    Private Shared Sub ModBusUnitToXML(ByVal n As System.Xml.XmlNode, ByVal vData As FennoZa.Modbus.TModbusUnit)
        xmlio.AddAttribute(n, "UnitID", vData.UnitID)
        xmlio.AddAttribute(n, "Name", vData.Name)
        xmlio.AddAttribute(n, "IP", vData.IP)
        xmlio.AddAttribute(n, "Enabled", vData.Enabled)
        xmlio.AddAttribute(n, "OutStart", vData.OutStart)
        xmlio.AddAttribute(n, "OutEnd", vData.OutEnd)
        xmlio.AddAttribute(n, "InpStart", vData.InpStart)
        xmlio.AddAttribute(n, "InpEnd", vData.InpEnd)
        xmlio.AddAttribute(n, "IsMerker", vData.IsMerker)

    End Sub

    Private Shared Sub ModBusOutputToXML(ByVal n As System.Xml.XmlNode, ByVal vData As FennoZa.Modbus.TModbusOutputChannel)
        xmlio.AddAttribute(n, "UnitID", vData.UnitID)
        xmlio.AddAttribute(n, "UID", vData.UID)
        ' OP is written as its Byte value, so the attribute holds a number rather than a symbolic
        ' name.
        xmlio.AddAttribute(n, "OP", CByte(vData.OP))
        xmlio.AddAttribute(n, "Word", vData.Word)
        xmlio.AddAttribute(n, "Bit", vData.Bit)
    End Sub

    Private Shared Sub ModBusInputToXML(ByVal n As System.Xml.XmlNode, ByVal vData As FennoZa.Modbus.TModbusInputChannel)
        xmlio.AddAttribute(n, "Text", vData.Text)
        xmlio.AddAttribute(n, "UnitID", vData.UnitID)
        ' Input channels also carry a DMX destination (line and channel) that output channels
        ' lack. The two writers therefore are not interchangeable.
        xmlio.AddAttribute(n, "OP", CByte(vData.OP))
        xmlio.AddAttribute(n, "Word", vData.Word)
        xmlio.AddAttribute(n, "Bit", vData.Bit)
        xmlio.AddAttribute(n, "DestDMXLine", vData.DestDMXLine)
        xmlio.AddAttribute(n, "DestDMXChan", vData.DestDMXChan)
    End Sub

    ''' <summary>
    ''' Each of the three containers is optional. A missing one leaves the corresponding list as
    ''' constructed, and the other lists still load.
    ''' </summary>
    Private Shared Function ModBusFromXML(ByVal n As System.Xml.XmlNode) As FennoZa.Modbus.TModBus
        Dim result As New FennoZa.Modbus.TModBus

        xmlio.GetAttribute(n, "ModbusOutputEnabled", result.ModbusOutputEnabled)
        xmlio.GetAttribute(n, "ModbusInputEnabled", result.ModbusInputEnabled)
        Dim nUnits, nOutputs, nInputs As System.Xml.XmlNode
        nUnits = xmlio.GetNode(n, "Units")
        nOutputs = xmlio.GetNode(n, "Outputs")
        nInputs = xmlio.GetNode(n, "Inputs")
        If nUnits IsNot Nothing Then
            For Each mu As System.Xml.XmlNode In nUnits
                result.Units.Add(ModBusUnitFromXML(mu))
            Next
        End If
        If nOutputs IsNot Nothing Then
            For Each mo As System.Xml.XmlNode In nOutputs
                result.Outputs.Add(ModBusOutputFromXML(mo))
            Next
        End If
        If nInputs IsNot Nothing Then
            For Each mi As System.Xml.XmlNode In nInputs
                result.Inputs.Add(ModBusInputFromXML(mi))
            Next
        End If

        ' Reorg runs only after all units, outputs and inputs have been added, so it sees the
        ' complete configuration rather than a partial one.
        result.Reorg()
        Return result

    End Function
    ''' <summary>
    ''' Reads back exactly the nine attributes ModBusUnitToXML writes. The OutStart/OutEnd and
    ''' InpStart/InpEnd pairs are taken as stored, without checking their order.
    ''' </summary>
    Private Shared Function ModBusUnitFromXML(ByVal n As System.Xml.XmlNode) As FennoZa.Modbus.TModbusUnit
        Dim result As New FennoZa.Modbus.TModbusUnit
        xmlio.GetAttribute(n, "UnitID", result.UnitID)
        xmlio.GetAttribute(n, "Name", result.Name)
        xmlio.GetAttribute(n, "IP", result.IP)
        xmlio.GetAttribute(n, "Enabled", result.Enabled)
        xmlio.GetAttribute(n, "OutStart", result.OutStart)
        xmlio.GetAttribute(n, "OutEnd", result.OutEnd)
        xmlio.GetAttribute(n, "InpStart", result.InpStart)
        xmlio.GetAttribute(n, "InpEnd", result.InpEnd)
        xmlio.GetAttribute(n, "IsMerker", result.IsMerker)
        Return result

    End Function
    ''' <summary>
    ''' OP is read directly into the field. The numeric value written by ModBusOutputToXML is
    ''' converted back through xmlio's GetAttribute overload for that field's type.
    ''' </summary>
    Private Shared Function ModBusOutputFromXML(ByVal n As System.Xml.XmlNode) As FennoZa.Modbus.TModbusOutputChannel
        Dim result As New FennoZa.Modbus.TModbusOutputChannel
        xmlio.GetAttribute(n, "UnitID", result.UnitID)
        xmlio.GetAttribute(n, "UID", result.UID)
        xmlio.GetAttribute(n, "OP", result.OP)
        xmlio.GetAttribute(n, "Word", result.Word)
        xmlio.GetAttribute(n, "Bit", result.Bit)
        Return result
    End Function
    ''' <summary>
    ''' Field-for-field mirror of ModBusInputToXML, including the DMX destination attributes.
    ''' </summary>
    Private Shared Function ModBusInputFromXML(ByVal n As System.Xml.XmlNode) As FennoZa.Modbus.TModbusInputChannel
        Dim result As New FennoZa.Modbus.TModbusInputChannel
        xmlio.GetAttribute(n, "Text", result.Text)
        xmlio.GetAttribute(n, "UnitID", result.UnitID)
        xmlio.GetAttribute(n, "OP", result.OP)
        xmlio.GetAttribute(n, "Word", result.Word)
        xmlio.GetAttribute(n, "Bit", result.Bit)
        xmlio.GetAttribute(n, "DestDMXLine", result.DestDMXLine)
        xmlio.GetAttribute(n, "DestDMXChan", result.DestDMXChan)

        Return result
    End Function

    ''' <summary>
    ''' Colours are saved as ARGB integers. For example, opaque white gives ToArgb() =
    ''' &amp;HFFFFFFFF, which is -1. Each control gets its own "control" child under a single
    ''' "controls" node, in collection order, and is filled in by LivePanelControlToXML.
    ''' </summary>
    Private Shared Sub LivePanelToXML(ByVal n As System.Xml.XmlNode, ByVal vData As FennoZa.LivePanel.TLivePanelPage)
        xmlio.AddAttribute(n, "Backcolor", vData.Backcolor.ToArgb())
        xmlio.AddAttribute(n, "Forecolor", vData.Forecolor.ToArgb())
        xmlio.AddAttribute(n, "GUID", vData.GUID)
        xmlio.AddAttribute(n, "Name", vData.Name)
        xmlio.AddAttribute(n, "ShowOnServer", vData.ShowOnServer)

        Dim nControls As System.Xml.XmlNode
        nControls = xmlio.AddNode(n, "controls")
        For Each c In vData.Controls
            Dim nc As System.Xml.XmlNode
            nc = xmlio.AddNode(nControls, "control")
            LivePanelControlToXML(nc, c)
        Next

    End Sub


End Class
