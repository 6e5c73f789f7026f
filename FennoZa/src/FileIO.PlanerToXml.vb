' Maps timeline and scheduler objects to and from XML nodes through the xmlio helper, with one
' shared routine per object kind. Readers create a fresh object, copy named attributes into its
' fields, then descend into known child nodes and hand each child to the matching reader. Writers
' mirror this by adding attributes and child container nodes. A track's blocks get a
' back-reference to the track being built, and the track type decides which extra payload node is
' read. The time planner nests day, week and year plans and cue lists under fixed container names,
' so attribute and node names must match exactly on both sides for a round trip.
Option Explicit On

Imports System.IO.File
Imports CABLib.General

Partial Public Class FileIO

    ''' <summary>
    ''' Builds a marker from its OnTime and Name attributes only; no child nodes are read.
    ''' </summary>
    Private Shared Function TimeMarkerFromXML(n As System.Xml.XmlNode) As TSequenceMarker

        Dim resp As New TSequenceMarker

        xmlio.GetAttribute(n, "OnTime", resp.OnTime)
        xmlio.GetAttribute(n, "Name", resp.Name)

        Return resp

    End Function

    ''' <summary>
    ''' Reads a track's attributes, its blocks and then a type-specific payload; the scalar
    ''' attributes come first because the payload branch tests TrackType.
    ''' </summary>
    Private Shared Function TrackFromXML(n As System.Xml.XmlNode) As TTrack

        Dim nBlock As TBlock
        Dim l As System.Xml.XmlNode
        Dim d As System.Xml.XmlNode

        Dim resp As New TTrack

        xmlio.GetAttribute(n, "GUID", resp.GUID)
        xmlio.GetAttribute(n, "TrackType", resp.TrackType)
        xmlio.GetAttribute(n, "TrackAudioFile", resp.TrackAudioFile)
        xmlio.GetAttribute(n, "TrackSequenceFile", resp.TrackSequenceFile)

        xmlio.GetAttribute(n, "Hide", resp.Hide)
        xmlio.GetAttribute(n, "Mute", resp.Mute)
        xmlio.GetAttribute(n, "Name", resp.Name)
        xmlio.GetAttribute(n, "Solo", resp.Solo)
        xmlio.GetAttribute(n, "Collapsed", resp.Collapsed)

        xmlio.GetAttribute(n, "ShortcutKey", resp.ShortcutKey)
        xmlio.GetAttribute(n, "DefaultACLEnabled", resp.DefaultACLEnabled)
        xmlio.GetAttribute(n, "DefaultTracking", resp.DefaultTracking)

        xmlio.GetAttribute(n, "SceneGroupGUID", resp.SceneGroupGUID)
        xmlio.GetAttribute(n, "SceneGUID", resp.SceneGUID)
        xmlio.GetAttribute(n, "StreamFileTitel", resp.StreamFileTitel)
        xmlio.GetAttribute(n, "StreamingDMXLine", resp.StreamingDMXLine)

        xmlio.GetAttribute(n, "AudioVolumen", resp.AudioVolumen)
        xmlio.GetAttribute(n, "UsedUniqueChase", resp.UsedUniqueChase)

        ' Colors are stored as ARGB integers, so they are read into Integer buffers seeded with
        ' the track's current colors and converted back afterwards.
        Dim b1 As Integer = resp.TrackBackColor.ToArgb
        Dim b2 As Integer = resp.TrackForeColor.ToArgb

        xmlio.GetAttribute(n, "TrackBackColor", b1)
        xmlio.GetAttribute(n, "TrackForeColor", b2)

        ' Zero is treated as unset and replaced with FromArgb(60,70,80), which has alpha 255; ARGB
        ' 0 itself would be fully transparent black.
        If b1 = 0 Then
            b1 = Drawing.Color.FromArgb(60, 70, 80).ToArgb
        End If

        ' Likewise a zero fore color becomes opaque white, whose ARGB integer is -1.
        If b2 = 0 Then
            b2 = Drawing.Color.FromArgb(255, 255, 255).ToArgb
        End If

        resp.TrackBackColor = Drawing.Color.FromArgb(b1)
        resp.TrackForeColor = Drawing.Color.FromArgb(b2)

        'blocks

        d = xmlio.GetNode(n, "blocks")
        If Not d Is Nothing Then

            ' Each child of blocks is parsed in document order, and TempTrack links the block back
            ' to the owning track before it is added.
            For Each l In d
                nBlock = BlockFromXML(l)
                nBlock.TempTrack = resp
                resp.Blocks.Add(nBlock)
            Next

        End If

        ' Scene tracks and color tracks both carry a full scene under scenedata.
        If resp.TrackType = TTrackTypes.TT_Scene Or resp.TrackType = TTrackTypes.TT_ColorTrack Then  'Szenen & Farbtrack

            d = xmlio.GetNode(n, "scenedata")
            If Not d Is Nothing Then
                resp.objTrackScene = SceneFromXML(d)
            End If
            ' SceneGUID is read again here, but the embedded scene's own GUID overrides it
            ' whenever a scene was parsed, so the scene data wins over the attribute.
            xmlio.GetAttribute(n, "SceneGUID", resp.SceneGUID)
            If Not resp.objTrackScene Is Nothing Then
                resp.SceneGUID = resp.objTrackScene.GUID
            End If

        ElseIf resp.TrackType = TTrackTypes.TT_Audio Then

            d = xmlio.GetNode(n, "audiodata")

        ElseIf resp.TrackType = TTrackTypes.TT_Message Then

            d = xmlio.GetNode(n, "messagedata")
            If Not d Is Nothing Then
                resp.objMessageCue = MsgCueFromXML(d)
            End If

        ElseIf resp.TrackType = TTrackTypes.TT_Sequence Then

            d = xmlio.GetNode(n, "sequencedata")

        ElseIf resp.TrackType = TTrackTypes.TT_DMXStream Then

            ' DMX stream tracks get a fresh, empty stream object rather than data from the file.
            resp.objDMXStream = New TDMXStream

        End If

        Return resp

    End Function

    ''' <summary>
    ''' Reads one block; the attribute names are the persisted format, so spellings such as Lenght
    ''' must stay as they are or existing files stop loading those values.
    ''' </summary>
    Private Shared Function BlockFromXML(n As System.Xml.XmlNode) As TBlock

        Dim resp As New TBlock

        xmlio.GetAttribute(n, "Name", resp.Name)
        xmlio.GetAttribute(n, "StartTime", resp.StartTime)
        xmlio.GetAttribute(n, "Lenght", resp.Lenght)

        xmlio.GetAttribute(n, "FadeInTime", resp.FadeInTime)
        xmlio.GetAttribute(n, "FadeOutTime", resp.FadeOutTime)
        xmlio.GetAttribute(n, "DelayInTime", resp.DelayInTime)
        xmlio.GetAttribute(n, "DelayOutTime", resp.DelayOutTime)

        xmlio.GetAttribute(n, "BeatsPerMinute", resp.BeatsPerMinute)

        ' The XML keys use an ACD prefix while the fields use ALC; renaming either side alone
        ' breaks loading of existing files.
        xmlio.GetAttribute(n, "UseACD", resp.UseALC)
        xmlio.GetAttribute(n, "ACD_InDelay", resp.ALC_InDelay)
        xmlio.GetAttribute(n, "ACD_InFade", resp.ALC_InFade)
        xmlio.GetAttribute(n, "ACD_OutDelay", resp.ALC_OutDelay)
        xmlio.GetAttribute(n, "ACD_OutFade", resp.ALC_OutFade)

        xmlio.GetAttribute(n, "Mute", resp.Mute)
        xmlio.GetAttribute(n, "Freeze", resp.Freeze)
        xmlio.GetAttribute(n, "Tracking", resp.Tracking)

        xmlio.GetAttribute(n, "EffectSpeedOffset", resp.EffectSpeedOffset)

        xmlio.GetAttribute(n, "MultiSceneGUID", resp.MultiSceneGUID)
        xmlio.GetAttribute(n, "CueListGUID", resp.CueListGUID)

        ' Fade parameters are flat attributes on the block node but are written into the nested
        ' FadeOption object.
        xmlio.GetAttribute(n, "FadeCenter", resp.FadeOption.FadeCenter)
        xmlio.GetAttribute(n, "FadeAmplitude", resp.FadeOption.FadeAmplitude)
        xmlio.GetAttribute(n, "FadePhase", resp.FadeOption.FadePhase)
        xmlio.GetAttribute(n, "FadeRpM", resp.FadeOption.FadeRpM)

        xmlio.GetAttribute(n, "UsedCenter", resp.FadeOption.UsedCenter)
        xmlio.GetAttribute(n, "UsedAmplitude", resp.FadeOption.UsedAmplitude)
        xmlio.GetAttribute(n, "UsedPhase", resp.FadeOption.UsedPhase)
        xmlio.GetAttribute(n, "UsedRpM", resp.FadeOption.UsedRpM)

        xmlio.GetAttribute(n, "InFadeRate", resp.FadeOption.InFadeRate)
        xmlio.GetAttribute(n, "OutFadeRate", resp.FadeOption.OutFadeRate)

        xmlio.GetAttribute(n, "FadeType", resp.FadeOption.FadeType)

        Dim nColor As Integer = resp.LightColor.ToArgb
        xmlio.GetAttribute(n, "LightColor", nColor)

        ' A zero ARGB value is treated as unset and replaced by opaque white, ARGB -1.
        If nColor = 0 Then
            nColor = Drawing.Color.White.ToArgb()
        End If

        resp.LightColor = Drawing.Color.FromArgb(nColor)

        Dim d As System.Xml.XmlNode
        d = xmlio.GetNode(n, "LightColorX")
        ' When the extended color node exists, the parsed channels are re-wrapped into a new
        ' TLightColorDefined before being stored on the block.
        If Not d Is Nothing Then
            resp.LightColorX = LightColorFromXML(d)
            Dim nX As New TLightColorDefined(resp.LightColorX.red, resp.LightColorX.green, resp.LightColorX.blue, resp.LightColorX.white, resp.LightColorX.amber, resp.LightColorX.intensity)
            resp.LightColorX = nX
        Else
            ' Without LightColorX, the extended color is derived from the RGB LightColor, with
            ' white and amber at 0 and intensity 255; for example, the white default gives
            ' (255,255,255,0,0,255).
            resp.LightColorX = New TLightColorDefined(resp.LightColor.R, resp.LightColor.G, resp.LightColor.B, 0, 0, 255)
        End If

        Return resp

    End Function

    ''' <summary>
    ''' Writes a user effect as attributes only; the effect body is serialized by GetXMLString into
    ''' the single Data attribute.
    ''' </summary>
    Private Shared Sub UserEffectToXML(n As System.Xml.XmlNode, vData As TUserEffect)

        xmlio.AddAttribute(n, "GUID", vData.GUID)
        xmlio.AddAttribute(n, "IsSpline", vData.IsSpline)
        xmlio.AddAttribute(n, "Name", vData.Name)

        Dim s As String = vData.GetXMLString

        xmlio.AddAttribute(n, "Data", s)

    End Sub

    ''' <summary>
    ''' Fills an existing effect object in place instead of returning a new one;
    ''' CreateFXfromXMLString is only called when Data yields text, so otherwise this method leaves
    ''' the effect body as it was.
    ''' </summary>
    Private Shared Sub UserEffectFromXML(n As System.Xml.XmlNode, vData As TUserEffect)

        xmlio.GetAttribute(n, "GUID", vData.GUID)
        xmlio.GetAttribute(n, "IsSpline", vData.IsSpline)
        xmlio.GetAttribute(n, "Name", vData.Name)

        Dim s As String = ""

        xmlio.GetAttribute(n, "Data", s)

        If s <> "" Then
            vData.CreateFXfromXMLString(s)
        End If

    End Sub

    ''' <summary>
    ''' Writes the planner header, then always creates all four container nodes, even for empty
    ''' collections, so the reader finds the same layout every time.
    ''' </summary>
    Private Shared Sub TimePlanerToXML(n As System.Xml.XmlNode, vData As TTimePlaner)

        xmlio.AddAttribute(n, "GUID", vData.GUID)
        xmlio.AddAttribute(n, "CreateDate", vData.CreateDate)
        xmlio.AddAttribute(n, "LastUpdate", vData.LastUpdate)
        xmlio.AddAttribute(n, "PlanName", vData.PlanName)

        'Übergabe der Termine
        Dim xDayplans As System.Xml.XmlNode = xmlio.AddNode(n, "Dayplans")
        Dim xWeekplans As System.Xml.XmlNode = xmlio.AddNode(n, "Weekplans")
        Dim xYearplans As System.Xml.XmlNode = xmlio.AddNode(n, "Yearplans")
        Dim xCueLists As System.Xml.XmlNode = xmlio.AddNode(n, "CueList")

        ' Each collection is written in list order, one child element per entry, and the element's
        ' content comes from the matching writer.
        For Each oDay As TDayplan In vData.DayPlans

            Dim xDay As System.Xml.XmlNode = xmlio.AddNode(xDayplans, "Day")
            DayPlanToXML(xDay, oDay)

        Next

        For Each oWeek As TWeekplan In vData.WeekPlans

            Dim xWeek As System.Xml.XmlNode = xmlio.AddNode(xWeekplans, "Week")
            WeekPlanToXML(xWeek, oWeek)

        Next

        For Each oYear As TYearplan In vData.YearPlans

            Dim xYear As System.Xml.XmlNode = xmlio.AddNode(xYearplans, "Year")
            YearPlanToXML(xYear, oYear)

        Next

        For Each oCueList As TCueList In vData.CueLists

            Dim xCueList As System.Xml.XmlNode = xmlio.AddNode(xCueLists, "entry")
            CueListToXML(xCueList, oCueList)

        Next

    End Sub

    ''' <summary>
    ''' Reverses TimePlanerToXML using the same container names; a missing container leaves that
    ''' collection as the constructor created it.
    ''' </summary>
    Private Shared Function TimePlanerFromXML(n As System.Xml.XmlNode) As TTimePlaner

        Dim resp As New TTimePlaner

        xmlio.GetAttribute(n, "GUID", resp.GUID)
        xmlio.GetAttribute(n, "CreateDate", resp.CreateDate)
        xmlio.GetAttribute(n, "LastUpdate", resp.LastUpdate)
        xmlio.GetAttribute(n, "PlanName", resp.PlanName)

        'Übergabe der Termine

        Dim xDayplans As System.Xml.XmlNode = xmlio.GetNode(n, "Dayplans")
        Dim xWeekplans As System.Xml.XmlNode = xmlio.GetNode(n, "Weekplans")
        Dim xYearplans As System.Xml.XmlNode = xmlio.GetNode(n, "Yearplans")
        Dim xCueLists As System.Xml.XmlNode = xmlio.GetNode(n, "CueList")

        If Not xDayplans Is Nothing Then
            ' Every child node of a container goes to the reader without any check of its element
            ' name, and results are appended in document order.
            For Each xDay As System.Xml.XmlNode In xDayplans
                resp.DayPlans.Add(DayPlanFromXML(xDay))
            Next
        End If

        If Not xWeekplans Is Nothing Then
            For Each xWeek As System.Xml.XmlNode In xWeekplans
                resp.WeekPlans.Add(WeekPlanFromXML(xWeek))
            Next
        End If

        If Not xYearplans Is Nothing Then
            For Each xYear As System.Xml.XmlNode In xYearplans
                resp.YearPlans.Add(YearPlanFromXML(xYear))
            Next
        End If

        If Not xCueLists Is Nothing Then
            For Each xCueList As System.Xml.XmlNode In xCueLists
                resp.CueLists.Add(CueListFromXML(xCueList))
            Next
        End If


        Return resp

    End Function

    ''' <summary>
    ''' Day, week and year plans share one shape: identity attributes on the plan node and an items
    ''' container holding one event element per entry.
    ''' </summary>
    Private Shared Sub DayPlanToXML(n As System.Xml.XmlNode, vData As TDayplan)

        xmlio.AddAttribute(n, "GUID", vData.GUID)
        xmlio.AddAttribute(n, "Name", vData.Name)

        Dim Alarme As System.Xml.XmlNode = xmlio.AddNode(n, "items")

        For Each iData As TDayPlanItem In vData.Items

            Dim nalarm As System.Xml.XmlNode = xmlio.AddNode(Alarme, "event")

            DayPlanItemToXML(nalarm, iData)

        Next

    End Sub

    Private Shared Sub DayPlanItemToXML(n As System.Xml.XmlNode, vData As TDayPlanItem)

        xmlio.AddAttribute(n, "EventName", vData.EventName)
        xmlio.AddAttribute(n, "EventType", vData.EventType)
        xmlio.AddAttribute(n, "StartBy", vData.StartBy)
        xmlio.AddAttribute(n, "Counts", vData.Counts)
        xmlio.AddAttribute(n, "Lenght", vData.Lenght)
        xmlio.AddAttribute(n, "InFadeTime", vData.InFadeTime)
        xmlio.AddAttribute(n, "InDelayTime", vData.InDelayTime)
        xmlio.AddAttribute(n, "ContentGUID", vData.ContentGUID)
        ' The color is persisted as an ARGB integer, the same encoding the readers above decode.
        xmlio.AddAttribute(n, "Color", vData.Color.ToArgb)

    End Sub

    Private Shared Sub WeekPlanToXML(n As System.Xml.XmlNode, vData As TWeekplan)

        xmlio.AddAttribute(n, "GUID", vData.GUID)
        xmlio.AddAttribute(n, "Name", vData.Name)

        Dim Alarme As System.Xml.XmlNode = xmlio.AddNode(n, "items")

        For Each iData As TWeekplanItem In vData.Items

            Dim nalarm As System.Xml.XmlNode = xmlio.AddNode(Alarme, "event")

            WeekPlanItemToXML(nalarm, iData)

        Next

    End Sub

    Private Shared Sub WeekPlanItemToXML(n As System.Xml.XmlNode, vData As TWeekplanItem)

        xmlio.AddAttribute(n, "Weekdayname", vData.Weekdayname)
        xmlio.AddAttribute(n, "DayplanName", vData.DayplanName)
        xmlio.AddAttribute(n, "DayplanGUID", vData.DayplanGUID)

    End Sub

    ''' <summary>
    ''' Year plans are identified by Yearnumber instead of a Name attribute.
    ''' </summary>
    Private Shared Sub YearPlanToXML(n As System.Xml.XmlNode, vData As TYearplan)

        xmlio.AddAttribute(n, "GUID", vData.GUID)
        xmlio.AddAttribute(n, "Yearnumber", vData.Yearnumber)

        Dim Alarme As System.Xml.XmlNode = xmlio.AddNode(n, "items")

        For Each iData As TYearPlanItems In vData.Items

            Dim nalarm As System.Xml.XmlNode = xmlio.AddNode(Alarme, "event")

            YearPlanItemToXML(nalarm, iData)

        Next

    End Sub

    ''' <summary>
    ''' Each year entry stores separate day and month numbers plus the event reference, not a full
    ''' date value.
    ''' </summary>
    Private Shared Sub YearPlanItemToXML(n As System.Xml.XmlNode, vData As TYearPlanItems)

        xmlio.AddAttribute(n, "EventGUID", vData.EventGUID)
        xmlio.AddAttribute(n, "EventName", vData.EventName)
        xmlio.AddAttribute(n, "EventIsDayplan", vData.EventIsDayplan)
        xmlio.AddAttribute(n, "Daynumber", vData.Daynumber)
        xmlio.AddAttribute(n, "MonthNumber", vData.MonthNumber)

    End Sub

    ''' <summary>
    ''' Cue lists use different element names from the plans: an Items container with entry
    ''' children, each written by CueListItemToXML.
    ''' </summary>
    Private Shared Sub CueListToXML(n As System.Xml.XmlNode, vData As TCueList)

        xmlio.AddAttribute(n, "GUID", vData.GUID)
        xmlio.AddAttribute(n, "Name", vData.Name)
        xmlio.AddAttribute(n, "Loops", vData.Loops)

        Dim xItems As System.Xml.XmlNode = xmlio.AddNode(n, "Items")

        For Each oItem As tpCueListItem In vData.Items

            Dim xItem As System.Xml.XmlNode = xmlio.AddNode(xItems, "entry")

            CueListItemToXML(xItem, oItem)

        Next

    End Sub

End Class
