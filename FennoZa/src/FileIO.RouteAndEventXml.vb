' Converts routing tables, input events, effect presets, text objects and shapes to and from
' attributes on an XmlNode through the class's AddAttribute and GetAttribute helpers. Each type
' has a writer that puts each field into one named attribute. Most types also have a reader that
' starts from a new instance and asks for the same names again, so both sides must keep identical
' attribute names, spelling included. Text objects are split into simple parts on write and
' rebuilt into a Font and a Color on read. A shape's point list is packed into a single string.
Imports System.Xml
Imports System.Drawing

Partial Public Class FileIO
    ''' <summary>
    ''' Writes four connector slots. The default indexer and the ConnectorIsInput and
    ''' MergeToConnetor arrays use indexes 0 to 3, which become the suffixes 1 to 4 in the attribute
    ''' names. The "Connetor" spelling is part of the stored name, so it must stay as it is to match
    ''' the reader.
    ''' </summary>
    Private Shared Sub OutputRouteToXML(ByVal n As XmlNode, ByVal vData As TOutputRouting)
        AddAttribute(n, "OutputConnector1OnDMXLine", vData(0))
        AddAttribute(n, "OutputConnector2OnDMXLine", vData(1))
        AddAttribute(n, "OutputConnector3OnDMXLine", vData(2))
        AddAttribute(n, "OutputConnector4OnDMXLine", vData(3))
        AddAttribute(n, "ConnectorIsInput1", vData.ConnectorIsInput(0))
        AddAttribute(n, "ConnectorIsInput2", vData.ConnectorIsInput(1))
        AddAttribute(n, "ConnectorIsInput3", vData.ConnectorIsInput(2))
        AddAttribute(n, "ConnectorIsInput4", vData.ConnectorIsInput(3))
        AddAttribute(n, "MergeToConnetor1", vData.MergeToConnetor(0))
        AddAttribute(n, "MergeToConnetor2", vData.MergeToConnetor(1))
        AddAttribute(n, "MergeToConnetor3", vData.MergeToConnetor(2))
        AddAttribute(n, "MergeToConnetor4", vData.MergeToConnetor(3))
    End Sub
    ''' <summary>
    ''' Reads the names written by OutputRouteToXML into a new TOutputRouting, mapping suffix 1 to
    ''' index 0 through suffix 4 to index 3.
    ''' </summary>
    Private Shared Function OutputRouteFromXML(ByVal n As XmlNode) As TOutputRouting
        Dim vData As New TOutputRouting
        GetAttribute(n, "OutputConnector1OnDMXLine", vData(0))
        GetAttribute(n, "OutputConnector2OnDMXLine", vData(1))
        GetAttribute(n, "OutputConnector3OnDMXLine", vData(2))
        GetAttribute(n, "OutputConnector4OnDMXLine", vData(3))

        GetAttribute(n, "ConnectorIsInput1", vData.ConnectorIsInput(0))
        GetAttribute(n, "ConnectorIsInput2", vData.ConnectorIsInput(1))
        GetAttribute(n, "ConnectorIsInput3", vData.ConnectorIsInput(2))
        GetAttribute(n, "ConnectorIsInput4", vData.ConnectorIsInput(3))

        GetAttribute(n, "MergeToConnetor1", vData.MergeToConnetor(0))
        GetAttribute(n, "MergeToConnetor2", vData.MergeToConnetor(1))
        GetAttribute(n, "MergeToConnetor3", vData.MergeToConnetor(2))
        GetAttribute(n, "MergeToConnetor4", vData.MergeToConnetor(3))

        Return vData
    End Function
    ''' <summary>
    ''' Writes each event setting as a flat attribute on the same node. The attribute names match
    ''' the field names one to one, and InputEventFromXML relies on that.
    ''' </summary>
    Private Shared Sub InputEventToXML(ByVal n As XmlNode, ByVal vData As TInputEvent)
        AddAttribute(n, "eMail_Address", vData.eMail_Address)
        AddAttribute(n, "eMail_Betreff", vData.eMail_Betreff)
        AddAttribute(n, "eMail_Text", vData.eMail_Text)
        AddAttribute(n, "eMail_Username", vData.eMail_Username)
        AddAttribute(n, "eMail_ServerName", vData.eMail_ServerName)
        AddAttribute(n, "eMail_Port", vData.eMail_Port)
        AddAttribute(n, "eMail_Passwort", vData.eMail_Passwort)
        AddAttribute(n, "eMail_EnabledSSL", vData.eMail_EnabledSSL)
        AddAttribute(n, "eMail_AbsenderName", vData.eMail_AbsenderName)
        AddAttribute(n, "Enabled", vData.Enabled)
        ' The enum is stored as its Integer value, so a file holds numbers, not member names.
        ' Changing the numeric values of the event type enum would change how existing files are
        ' read.
        AddAttribute(n, "EventType", CInt(vData.EventType))
        AddAttribute(n, "InputDMXLine", vData.InputDMXLine)
        AddAttribute(n, "InputChannel", vData.InputChannel)
        AddAttribute(n, "InvertInput", vData.InvertInput)
        AddAttribute(n, "IsTimingEvent", vData.IsTimingEvent)
        AddAttribute(n, "Merge_Channel", vData.Merge_Channel)
        AddAttribute(n, "Merge_dLine", vData.Merge_dLine)
        AddAttribute(n, "InputOverProfileGUID", vData.InputOverProfileGUID)
        AddAttribute(n, "MinInputSignalTime", vData.MinInputSignalTime)
        AddAttribute(n, "NetMessage_IPAddress", vData.NetMessage_IPAddress)
        AddAttribute(n, "NetMessage_Port", vData.NetMessage_Port)
        AddAttribute(n, "NetMessage_Text", vData.NetMessage_Text)
        AddAttribute(n, "Protocoll_Text", vData.Protocoll_Text)
        AddAttribute(n, "ReagOnUpperFlank", vData.ReagOnUpperFlank)
        AddAttribute(n, "SceneGUID", vData.SceneGUID)
        AddAttribute(n, "SequenceName", vData.SequenceName)
        AddAttribute(n, "Text", vData.Text)
        AddAttribute(n, "TimeOutTime", vData.TimeOutTime)
        AddAttribute(n, "TimingEventTime", vData.TimingEventTime)
        AddAttribute(n, "Treshold", vData.Treshold)
        AddAttribute(n, "UseTimeoutForNextEvent", vData.UseTimeoutForNextEvent)
        AddAttribute(n, "VirtualMasterIndex", vData.VirtualMasterIndex)
    End Sub
    ''' <summary>
    ''' Mirrors InputEventToXML in the same order and with the same names, filling a new
    ''' TInputEvent.
    ''' </summary>
    Private Shared Function InputEventFromXML(ByVal n As XmlNode) As TInputEvent
        Dim vData As New TInputEvent
        GetAttribute(n, "eMail_Address", vData.eMail_Address)
        GetAttribute(n, "eMail_Betreff", vData.eMail_Betreff)
        GetAttribute(n, "eMail_Text", vData.eMail_Text)
        GetAttribute(n, "eMail_Username", vData.eMail_Username)
        GetAttribute(n, "eMail_ServerName", vData.eMail_ServerName)
        GetAttribute(n, "eMail_Port", vData.eMail_Port)
        GetAttribute(n, "eMail_Passwort", vData.eMail_Passwort)
        GetAttribute(n, "eMail_EnabledSSL", vData.eMail_EnabledSSL)
        GetAttribute(n, "eMail_AbsenderName", vData.eMail_AbsenderName)
        GetAttribute(n, "Enabled", vData.Enabled)
        ' This receives the integer written through CInt in InputEventToXML, so it maps back to
        ' the same enum member only while the enum values stay unchanged.
        GetAttribute(n, "EventType", vData.EventType)
        GetAttribute(n, "InputDMXLine", vData.InputDMXLine)
        GetAttribute(n, "InputChannel", vData.InputChannel)
        GetAttribute(n, "InvertInput", vData.InvertInput)
        GetAttribute(n, "IsTimingEvent", vData.IsTimingEvent)
        GetAttribute(n, "Merge_Channel", vData.Merge_Channel)
        GetAttribute(n, "Merge_dLine", vData.Merge_dLine)
        GetAttribute(n, "InputOverProfileGUID", vData.InputOverProfileGUID)
        GetAttribute(n, "MinInputSignalTime", vData.MinInputSignalTime)
        GetAttribute(n, "NetMessage_IPAddress", vData.NetMessage_IPAddress)
        GetAttribute(n, "NetMessage_Port", vData.NetMessage_Port)
        GetAttribute(n, "NetMessage_Text", vData.NetMessage_Text)
        GetAttribute(n, "Protocoll_Text", vData.Protocoll_Text)
        GetAttribute(n, "ReagOnUpperFlank", vData.ReagOnUpperFlank)
        GetAttribute(n, "SceneGUID", vData.SceneGUID)
        GetAttribute(n, "SequenceName", vData.SequenceName)
        GetAttribute(n, "Text", vData.Text)
        GetAttribute(n, "TimeOutTime", vData.TimeOutTime)
        GetAttribute(n, "TimingEventTime", vData.TimingEventTime)
        GetAttribute(n, "Treshold", vData.Treshold)
        GetAttribute(n, "UseTimeoutForNextEvent", vData.UseTimeoutForNextEvent)
        GetAttribute(n, "VirtualMasterIndex", vData.VirtualMasterIndex)
        Return vData
    End Function
    ''' <summary>
    ''' Writes an effect preset's parameters, one attribute each.
    ''' </summary>
    Private Shared Sub EffectPresetToXML(ByVal n As XmlNode, ByVal vData As DMXEffectValue)
        AddAttribute(n, "Amplitude", vData.Amplitude)
        ' VisibleWaves is stored under the name "CutAfter". The reader uses the same pairing, so
        ' the two must be changed together.
        AddAttribute(n, "CutAfter", vData.VisibleWaves)
        AddAttribute(n, "EffectGUID", vData.EffectGUID)
        AddAttribute(n, "GoOut", vData.GoOut)
        AddAttribute(n, "MaxPhase", vData.MaxPhase)
        AddAttribute(n, "NumWaves", vData.NumWaves)
        AddAttribute(n, "Offset", vData.Offset)
        AddAttribute(n, "Phase", vData.Phase)
        AddAttribute(n, "RpM", vData.RpM)
        AddAttribute(n, "TempCenter", vData.TempCenter)
        AddAttribute(n, "TempName", vData.TempName)
    End Sub
    Private Shared Function EffectPresetFromXML(ByVal n As XmlNode) As DMXEffectValue
        Dim vData As New DMXEffectValue
        GetAttribute(n, "Amplitude", vData.Amplitude)
        GetAttribute(n, "CutAfter", vData.VisibleWaves)
        GetAttribute(n, "EffectGUID", vData.EffectGUID)
        GetAttribute(n, "GoOut", vData.GoOut)
        GetAttribute(n, "MaxPhase", vData.MaxPhase)
        GetAttribute(n, "NumWaves", vData.NumWaves)
        GetAttribute(n, "Offset", vData.Offset)
        GetAttribute(n, "Phase", vData.Phase)
        GetAttribute(n, "RpM", vData.RpM)
        GetAttribute(n, "TempCenter", vData.TempCenter)
        GetAttribute(n, "TempName", vData.TempName)
        Return vData
    End Function
    ''' <summary>
    ''' A Font is not stored as a whole. Only its family name, size, Bold and Italic are written, so
    ''' other style flags are not restored by TextObjectFromXML.
    ''' </summary>
    Private Shared Sub TextObjectToXML(ByVal n As XmlNode, ByVal vData As TTextObject)
        ' ToArgb packs alpha, red, green and blue into one Integer, and Color.FromArgb in the
        ' reader unpacks it. Opaque red, for example, is stored as -65536.
        AddAttribute(n, "ColorText", vData.ColorText.ToArgb)
        AddAttribute(n, "FontFamily", vData.FontText.FontFamily.Name)
        AddAttribute(n, "Size", vData.FontText.Size)
        AddAttribute(n, "Bold", vData.FontText.Bold)
        AddAttribute(n, "Italic", vData.FontText.Italic)

        AddAttribute(n, "Text", vData.Text)
        AddAttribute(n, "Left", vData.Left)
        AddAttribute(n, "Top", vData.Top)
        AddAttribute(n, "Freeze", vData.Freeze)

    End Sub
    Private Shared Function TextObjectFromXML(ByVal n As XmlNode) As TTextObject
        Dim o As New TTextObject
        ' The font and colour parts are collected in locals first because a Font is built from all
        ' of its parts at once in its constructor.
        Dim ArgbColor As Integer = 0, fontName As String = "", fontSize As Single = 0, fontBold As Boolean = False, fontItalic As Boolean = False
        GetAttribute(n, "ColorText", ArgbColor)
        GetAttribute(n, "FontFamily", fontName)
        GetAttribute(n, "Size", fontSize)
        GetAttribute(n, "Bold", fontBold)
        GetAttribute(n, "Italic", fontItalic)

        GetAttribute(n, "Text", o.Text)
        GetAttribute(n, "Left", o.Left)
        GetAttribute(n, "Top", o.Top)
        GetAttribute(n, "Freeze", o.Freeze)

        'Font aus Komponenten erstellen
        Dim fstyle As System.Drawing.FontStyle = FontStyle.Regular
        ' The style flags are combined with Or, so a node with Bold and Italic both true produces
        ' Bold Or Italic, and one with neither stays Regular.
        If fontBold Then fstyle = fstyle Or FontStyle.Bold
        If fontItalic Then fstyle = fstyle Or FontStyle.Italic
        ' The Font constructor throws ArgumentException for a size of 0 or less, so a usable Size
        ' value is needed for the read to succeed.
        Dim fNeu = New Font(fontName, fontSize, fstyle)

        o.FontText = fNeu
        ' Rebuilds the colour, alpha included, from the packed integer written by TextObjectToXML.
        o.ColorText = Color.FromArgb(ArgbColor)
        Return o
    End Function
    ''' <summary>
    ''' Writes a shape's placement and flip settings. ShapeType is stored as its Integer value.
    ''' </summary>
    Private Shared Sub ShapeToXML(ByVal n As XmlNode, ByVal vData As TShapesX)
        AddAttribute(n, "OffsetX", vData.OffsetX)
        AddAttribute(n, "OffsetY", vData.OffsetY)
        AddAttribute(n, "RotationY", vData.RotationY)
        AddAttribute(n, "ShapeType", CInt(vData.ShapeType))
        AddAttribute(n, "FlipX", vData.FlipX)
        AddAttribute(n, "FlipZ", vData.FlipZ)
        ' Each point becomes "X;Y:", so (1.5, 2) and (3, 4) give "1.5;2:3;4:" with a trailing
        ' colon, and an empty list gives an empty string. The & operator formats the numbers with
        ' the current culture, so the decimal separator in the text depends on the culture.
        Dim PointListString As String = ""
        For Each p As PointF In vData.PointList
            PointListString &= p.X & ";" & p.Y & ":"
        Next
        ' The attribute is named "Pointlist" with a lower-case l, and a reader has to use exactly
        ' that name.
        AddAttribute(n, "Pointlist", PointListString)
    End Sub

End Class
