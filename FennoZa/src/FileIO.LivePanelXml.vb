' Converts live-panel pages and their controls, message cues and network receiver settings to and
' from XML attributes, always through the shared xmlio helpers. Each writer and its reader are
' mirror images: they must use the same attribute names, and a new field has to be added to both
' sides. A page is read by turning each child of its "controls" node into a control, in document
' order. A control's font and its optional list of interactive-area points get extra handling, and
' everything else is copied one attribute per value.
Imports System
Imports System.Data.SqlClient
Imports System.Math
Imports System.Xml
Imports System.IO


Partial Public Class FileIO

    ' speicher für inhalte

    ''' <summary>
    ''' Schreibt ein Live-Panel-Steuerelement als XML-Attribute
    ''' </summary>
    ''' <param name="vData">Daten die geschrieben werden sollen</param>
    Private Shared Sub LivePanelControlToXML(ByVal n As XmlNode, ByVal vData As LivePanel.TLivePanelControl)

        ' Three colours are stored under names that differ from their properties:
        ' BackColor_Checked goes to BackColor_Bottom_Checked, BackColor_Unchecked to BackColor_Top
        ' and ForeColor_Unchecked to ForeColor. LivePanelControlFromXML maps them back the same
        ' way. Colours are written as signed 32-bit ARGB integers, so opaque red becomes -65536
        ' (0xFFFF0000).
        xmlio.AddAttribute(n, "BackColor_Bottom_Checked", vData.BackColor_Checked.ToArgb)
        xmlio.AddAttribute(n, "BackColor_Top", vData.BackColor_Unchecked.ToArgb)
        xmlio.AddAttribute(n, "ForeColor", vData.ForeColor_Unchecked.ToArgb)
        xmlio.AddAttribute(n, "ForeColor_Checked", vData.ForeColor_Checked.ToArgb)
        xmlio.AddAttribute(n, "Content", vData.Content)
        xmlio.AddAttribute(n, "ContentGUID", vData.ContentGUID)
        xmlio.AddAttribute(n, "ControlType", vData.ControlType)
        xmlio.AddAttribute(n, "Enabled", vData.Enabled)
        ' Only the font's name and size are saved. Style and unit are not, and the reader always
        ' rebuilds the font as bold in points.
        xmlio.AddAttribute(n, "FontName", vData.Font.Name)
        xmlio.AddAttribute(n, "FontSize", vData.Font.Size)
        xmlio.AddAttribute(n, "Height", vData.Height)
        xmlio.AddAttribute(n, "Left", vData.Left)
        xmlio.AddAttribute(n, "Text", vData.Text)
        xmlio.AddAttribute(n, "Top", vData.Top)
        xmlio.AddAttribute(n, "Visible", vData.Visible)
        xmlio.AddAttribute(n, "Width", vData.Width)
        xmlio.AddAttribute(n, "ButtonType", vData.ButtonType)
        xmlio.AddAttribute(n, "GroupIdent", vData.GroupIdent)
        xmlio.AddAttribute(n, "DMXLine", vData.DMXLine)
        xmlio.AddAttribute(n, "DMXChannel", vData.DMXChannel)
        xmlio.AddAttribute(n, "DMXSwitchpoint", vData.DMXSwitchpoint)
        xmlio.AddAttribute(n, "DMX_Min", vData.DMX_Min)
        xmlio.AddAttribute(n, "DMX_Max", vData.DMX_Max)
        xmlio.AddAttribute(n, "Allow_Min", vData.Allow_Min)
        xmlio.AddAttribute(n, "Allow_Max", vData.Allow_Max)
        xmlio.AddAttribute(n, "DataSource", vData.DataSource)
        xmlio.AddAttribute(n, "MidiControl", vData.MidiControl)
        xmlio.AddAttribute(n, "MidiMsgNo", vData.MidiMsgNo)
        xmlio.AddAttribute(n, "MidiThreshold", vData.MidiThreshold)
        xmlio.AddAttribute(n, "CommandSwitchOn", vData.CommandSwitchOn)
        xmlio.AddAttribute(n, "CommandSwitchOff", vData.CommandSwitchOff)
        xmlio.AddAttribute(n, "SequenceEndlessLoop", vData.SequenceEndlessLoop)
        xmlio.AddAttribute(n, "ViewValueMin", vData.ViewValueMin)
        xmlio.AddAttribute(n, "ViewValueMax", vData.ViewValueMax)
        xmlio.AddAttribute(n, "Prefix", vData.Prefix)
        xmlio.AddAttribute(n, "ShowValue", vData.ShowValue)
        xmlio.AddAttribute(n, "AreaIndex", vData.AreaIndex)
        xmlio.AddAttribute(n, "CheckedImage", vData.CheckedImage)
        xmlio.AddAttribute(n, "UnCheckedImage", vData.UnCheckedImage)

        ' Interactive Area 
        If vData.InteractiveAreaPointList.Count > 0 Then
            ' The "InteractivePointList" element is only created when there are points, so an
            ' empty list leaves no element at all. The reader treats a missing element as an empty
            ' list.
            Dim _Points As XmlNode = xmlio.AddNode(n, "InteractivePointList")
            Dim _pcn As XmlNode
            ' Points are written as "point" children in list order, and the reader appends them in
            ' that same order, so the order of the area's outline survives a round trip.
            For Each xxx As PointF In vData.InteractiveAreaPointList
                _pcn = xmlio.AddNode(_Points, "point")
                xmlio.AddAttribute(_pcn, "x", xxx.X)
                xmlio.AddAttribute(_pcn, "y", xxx.Y)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Liest eine Live-Panel-Seite aus XML ein
    ''' </summary>
    ''' <param name="n">Datenstruktur</param>
    Private Shared Function LivePanelFromXML(ByVal n As XmlNode, ByVal ContentPath As DirectoryInfo) As LivePanel.TLivePanelPage
        ' Builds the page from its attributes and then adds one control for each child of the
        ' "controls" node.
        Dim res As New LivePanel.TLivePanelPage
        ' bc and fc start as the new page's own colours, so if GetAttribute leaves them untouched,
        ' the page keeps its default colours.
        Dim bc As Integer = res.Backcolor.ToArgb, fc As Integer = res.Forecolor.ToArgb
        xmlio.GetAttribute(n, "Backcolor", bc)
        xmlio.GetAttribute(n, "Forecolor", fc)
        ' The ARGB integers read above are turned back into Color values, the reverse of ToArgb.
        res.Backcolor = Color.FromArgb(bc) : res.Forecolor = Color.FromArgb(fc)
        xmlio.GetAttribute(n, "GUID", res.GUID)
        xmlio.GetAttribute(n, "Name", res.Name)
        xmlio.GetAttribute(n, "ShowOnServer", res.ShowOnServer)

        ' A page without a "controls" node loads with no controls instead of failing.
        Dim mx As XmlNode = xmlio.GetNode(n, "controls")
        If mx Is Nothing = False Then
            Dim o As XmlNode
            For Each o In mx
                ' The content directory is handed on to every control, because the control's
                ' constructor requires it.
                res.Controls.Add(LivePanelControlFromXML(o, ContentPath))
            Next
        End If
        Return res
    End Function

    Private Shared Function LivePanelControlFromXML(ByVal n As XmlNode, ByVal ProjectContentPath As DirectoryInfo) As LivePanel.TLivePanelControl
        ' The project content directory is passed to the constructor before any attribute is read.
        Dim res As New LivePanel.TLivePanelControl(ProjectContentPath)

        ' B through B4 start at 0. If GetAttribute does not assign them, the colour becomes ARGB
        ' 0, which is fully transparent black, not the control's default.
        Dim B As Integer
        xmlio.GetAttribute(n, "BackColor_Bottom_Checked", B)
        res.BackColor_Checked = Color.FromArgb(B)

        Dim B2 As Integer
        xmlio.GetAttribute(n, "BackColor_Top", B2)
        res.BackColor_Unchecked = Color.FromArgb(B2)

        Dim B3 As Integer
        xmlio.GetAttribute(n, "ForeColor", B3)
        res.ForeColor_Unchecked = Color.FromArgb(B3)
        Dim B4 As Integer
        xmlio.GetAttribute(n, "ForeColor_Checked", B4)
        res.ForeColor_Checked = Color.FromArgb(B4)

        xmlio.GetAttribute(n, "Content", res.Content)
        xmlio.GetAttribute(n, "ContentGUID", res.ContentGUID)
        xmlio.GetAttribute(n, "ControlType", res.ControlType)
        xmlio.GetAttribute(n, "Enabled", res.Enabled)

        xmlio.GetAttribute(n, "Height", res.Height)
        xmlio.GetAttribute(n, "Left", res.Left)
        xmlio.GetAttribute(n, "Text", res.Text)
        xmlio.GetAttribute(n, "Top", res.Top)
        xmlio.GetAttribute(n, "Visible", res.Visible)
        xmlio.GetAttribute(n, "Width", res.Width)

        xmlio.GetAttribute(n, "ButtonType", res.ButtonType)
        xmlio.GetAttribute(n, "GroupIdent", res.GroupIdent)

        xmlio.GetAttribute(n, "DMXLine", res.DMXLine)
        xmlio.GetAttribute(n, "DMXChannel", res.DMXChannel)
        xmlio.GetAttribute(n, "DMXSwitchpoint", res.DMXSwitchpoint)
        xmlio.GetAttribute(n, "DMX_Min", res.DMX_Min)
        xmlio.GetAttribute(n, "DMX_Max", res.DMX_Max)
        xmlio.GetAttribute(n, "Allow_Min", res.Allow_Min)
        xmlio.GetAttribute(n, "Allow_Max", res.Allow_Max)

        xmlio.GetAttribute(n, "DataSource", res.DataSource)
        xmlio.GetAttribute(n, "MidiControl", res.MidiControl)
        xmlio.GetAttribute(n, "MidiMsgNo", res.MidiMsgNo)
        xmlio.GetAttribute(n, "MidiThreshold", res.MidiThreshold)
        xmlio.GetAttribute(n, "CommandSwitchOn", res.CommandSwitchOn)
        xmlio.GetAttribute(n, "CommandSwitchOff", res.CommandSwitchOff)
        xmlio.GetAttribute(n, "SequenceEndlessLoop", res.SequenceEndlessLoop)

        xmlio.GetAttribute(n, "ViewValueMin", res.ViewValueMin)
        xmlio.GetAttribute(n, "ViewValueMax", res.ViewValueMax)
        xmlio.GetAttribute(n, "Prefix", res.Prefix)
        xmlio.GetAttribute(n, "ShowValue", res.ShowValue)
        xmlio.GetAttribute(n, "AreaIndex", res.AreaIndex)

        ' Laden der Schriften
        Dim fnt_name As String = ""
        ' The font name and size are gathered into locals first, because the Font is built in one
        ' step after all attributes are read.
        Dim fnt_size As Single = 0.0
        xmlio.GetAttribute(n, "FontName", fnt_name)
        xmlio.GetAttribute(n, "FontSize", fnt_size)

        xmlio.GetAttribute(n, "CheckedImage", res.CheckedImage)
        xmlio.GetAttribute(n, "UnCheckedImage", res.UnCheckedImage)


        ' The size has to be positive, because the Font constructor rejects a size of zero or
        ' less. If FontSize is absent, fnt_size stays 0.0. The style is always Bold and the
        ' character set 0, whatever the font looked like when it was saved.
        res.Font = New Font(fnt_name, fnt_size, FontStyle.Bold, GraphicsUnit.Point, 0)

        ' Interactive Area lesten
        Dim xxx As XmlNode = FennoZa.xmlio.GetNode(n, "InteractivePointList")
        ' check if the tag exists
        If xxx Is Nothing = False Then
            ' Each child node is read as one point with x and y attributes. A PointF is created
            ' for each point and appended.
            Dim n3 As XmlNode
            ' read all tag into list
            For Each n3 In xxx
                ' act_Point is a fresh local structure on each pass, so its X and Y can be filled
                ' by reference before the point is added to the list.
                Dim act_Point As New System.Drawing.PointF
                xmlio.GetAttribute(n3, "x", act_Point.X)
                xmlio.GetAttribute(n3, "y", act_Point.Y)
                res.InteractiveAreaPointList.Add(act_Point)
            Next
        End If

        Return res

    End Function


    ''' <summary>
    ''' Writes every field of the cue as a flat attribute. The cue can be serial, network, MIDI or
    ''' virtual-master, and fields that its type does not use are written as well.
    ''' </summary>
    Private Shared Sub MsgCueToXML(ByVal n As XmlNode, ByVal vData As TMsgCue)

        ' These 22 attribute names must match those in MsgCueFromXML exactly, including the
        ' spelling "Boudrate".
        xmlio.AddAttribute(n, "GUID", vData.GUID)
        xmlio.AddAttribute(n, "Name", vData.Name)
        xmlio.AddAttribute(n, "StartAt", vData.StartAt)
        xmlio.AddAttribute(n, "CueType", vData.CueType)
        xmlio.AddAttribute(n, "PortName", vData.PortName)
        xmlio.AddAttribute(n, "Boudrate", vData.Boudrate)
        xmlio.AddAttribute(n, "StartBits", vData.StartBits)
        xmlio.AddAttribute(n, "StopBits", vData.StopBits)
        xmlio.AddAttribute(n, "ParityBits", vData.ParityBits)
        xmlio.AddAttribute(n, "AddCR", vData.AddCR)
        xmlio.AddAttribute(n, "AddLF", vData.AddLF)
        xmlio.AddAttribute(n, "EncodingType", vData.EncodingType)
        xmlio.AddAttribute(n, "IPAddress", vData.IPAddress)
        xmlio.AddAttribute(n, "NetPort", vData.NetPort)
        xmlio.AddAttribute(n, "OverTCP", vData.OverTCP)
        xmlio.AddAttribute(n, "LogFilename", vData.LogFilename)
        xmlio.AddAttribute(n, "Message", vData.Message)
        xmlio.AddAttribute(n, "VirtualMasterID", vData.VirtualMasterID)
        xmlio.AddAttribute(n, "VirtualMasterValue", vData.VirtualMasterValue)
        xmlio.AddAttribute(n, "MidiChannel", vData.MidiChannel)
        xmlio.AddAttribute(n, "MidiControl", vData.MidiControl)
        xmlio.AddAttribute(n, "MidiValue", vData.MidiValue)


    End Sub
    ''' <summary>
    ''' Reads back the same 22 attributes written by MsgCueToXML into a new TMsgCue. There is no
    ''' check that the fields fit the cue's CueType.
    ''' </summary>
    Private Shared Function MsgCueFromXML(ByVal n As XmlNode) As TMsgCue
        Dim result As New TMsgCue
        xmlio.GetAttribute(n, "GUID", result.GUID)
        xmlio.GetAttribute(n, "Name", result.Name)
        xmlio.GetAttribute(n, "StartAt", result.StartAt)
        xmlio.GetAttribute(n, "CueType", result.CueType)
        xmlio.GetAttribute(n, "PortName", result.PortName)
        xmlio.GetAttribute(n, "Boudrate", result.Boudrate)
        xmlio.GetAttribute(n, "StartBits", result.StartBits)
        xmlio.GetAttribute(n, "StopBits", result.StopBits)
        xmlio.GetAttribute(n, "ParityBits", result.ParityBits)
        xmlio.GetAttribute(n, "AddCR", result.AddCR)
        xmlio.GetAttribute(n, "AddLF", result.AddLF)
        xmlio.GetAttribute(n, "EncodingType", result.EncodingType)
        xmlio.GetAttribute(n, "IPAddress", result.IPAddress)
        xmlio.GetAttribute(n, "NetPort", result.NetPort)
        xmlio.GetAttribute(n, "OverTCP", result.OverTCP)
        xmlio.GetAttribute(n, "LogFilename", result.LogFilename)
        xmlio.GetAttribute(n, "Message", result.Message)
        xmlio.GetAttribute(n, "VirtualMasterID", result.VirtualMasterID)
        xmlio.GetAttribute(n, "VirtualMasterValue", result.VirtualMasterValue)
        xmlio.GetAttribute(n, "MidiChannel", result.MidiChannel)
        xmlio.GetAttribute(n, "MidiControl", result.MidiControl)
        xmlio.GetAttribute(n, "MidiValue", result.MidiValue)
        Return result
    End Function

    ''' <summary>
    ''' A receiver is stored as three attributes: its universe, its IP address and whether it is in
    ''' use.
    ''' </summary>
    Private Shared Sub NetConfigToXML(ByVal n As XmlNode, ByVal vData As TNetReceiverConfig)

        xmlio.AddAttribute(n, "Universe", vData.Universe)
        xmlio.AddAttribute(n, "IPAddress", vData.IPAddress)
        xmlio.AddAttribute(n, "Used", vData.Used)

    End Sub
    ''' <summary>
    ''' Mirrors NetConfigToXML. Any attribute that GetAttribute does not fill keeps the value of a
    ''' newly created TNetReceiverConfig.
    ''' </summary>
    Private Shared Function NetConfigFromXML(ByVal n As XmlNode) As TNetReceiverConfig
        Dim result As New TNetReceiverConfig

        xmlio.GetAttribute(n, "Universe", result.Universe)
        xmlio.GetAttribute(n, "IPAddress", result.IPAddress)
        xmlio.GetAttribute(n, "Used", result.Used)

        Return result
    End Function

End Class
