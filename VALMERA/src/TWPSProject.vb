' Holds a project's layers, aggregats, effect groups, effects, RDM devices and live-panel
' controls, along with the background image placement, and round-trips them through an XmlNode.
' ToXML writes the scalar values as attributes and each collection under its own child container.
' FromXml reads the same attribute and container names back and rebuilds the lists. Effects and
' live-panel controls are polymorphic, so each element is named after the runtime class, and
' loading chooses the class to create by comparing that name.
Imports System.Xml
Imports FennoZa

Public Class TWPSProject
    Public Property CreateDate As System.DateTime = Now
    Public Property LastUpdate As System.DateTime = Now
    ''' <summary>
    ''' FromXml adds to these lists without clearing them, so loading into an instance that already
    ''' holds items appends to them; only Layer and, when present, EffectGroups are cleared first.
    ''' </summary>
    Public Property Aggregats As New List(Of TWPSAggregat)
    Public Property Layer As New List(Of TWPSLayer)
    Public Property RDMDevices As New List(Of FennoZa.RDMDevice)
    Public Property Effects As New List(Of TBaseEffect)
    Public Property EffectGroups As New List(Of TWPSEffectGroups)
    Public Property LivePanelControls As New List(Of TLivePanelBaseControl)

    'layout Variables
    Public Property Backgroundimage_Filename As String = ""
    ''' <summary>
    ''' Only the filename and the four placement values are written to XML; the Image object itself
    ''' is not, so it stays Nothing after FromXml unless set elsewhere.
    ''' </summary>
    Public Property BackgroundImage As Image = Nothing
    Public Property BackgroundImageLeft As Single
    Public Property BackgroundImageTop As Single
    Public Property BackgroundImageWidth As Single
    Public Property BackgroundImageHeight As Single

    Public Sub New()
        ' A new project starts with one default effect group. FromXml replaces it only when the
        ' XML has an "effectgroups" node, so a file without that node keeps this default.
        EffectGroups.Add(New TWPSEffectGroups)
    End Sub

    Public Sub Dispose()
    End Sub

    Public Sub ToXML(ByVal n As XmlNode)
        ' Saving stamps LastUpdate on this object as well as in the output, so the in-memory value
        ' changes on every ToXML call.
        LastUpdate = Now
        xmlio.AddAttribute(n, "CreateDate", CStr(CreateDate))
        xmlio.AddAttribute(n, "LastUpdate", CStr(LastUpdate))
        xmlio.AddAttribute(n, "Backgroundimage_Filename", Backgroundimage_Filename)
        xmlio.AddAttribute(n, "BackgroundImageLeft", CStr(BackgroundImageLeft))
        xmlio.AddAttribute(n, "BackgroundImageTop", CStr(BackgroundImageTop))
        xmlio.AddAttribute(n, "BackgroundImageHeight", CStr(BackgroundImageHeight))
        xmlio.AddAttribute(n, "BackgroundImageWidth", CStr(BackgroundImageWidth))

        ' Each container is created even when its list is empty, so FromXml finds all six nodes in
        ' any file this method wrote.
        Dim lay As XmlNode = xmlio.AddNode(n, "layer")
        Dim agg As XmlNode = xmlio.AddNode(n, "aggregats")
        Dim e As XmlNode = xmlio.AddNode(n, "effectgroups")
        Dim efx As XmlNode = xmlio.AddNode(n, "effects")
        Dim rdm As XmlNode = xmlio.AddNode(n, "rdm")
        Dim livepan As XmlNode = xmlio.AddNode(n, "livepanel")

        For Each l As TWPSLayer In Layer
            Dim x As XmlNode = xmlio.AddNode(lay, "entry")
            l.ToXML(x)
        Next

        For Each l As TWPSAggregat In Aggregats
            Dim x As XmlNode = xmlio.AddNode(agg, "entry")
            l.ToXML(x)
        Next

        For Each l As TWPSEffectGroups In EffectGroups
            Dim x As XmlNode = xmlio.AddNode(e, "entry")
            l.ToXML(x)
        Next

        For Each effect As TBaseEffect In Effects
            ' The element name is the runtime type name, for example TEffect_Scene. FromXml
            ' recognises only the seven effect names it checks and skips any other element.
            Dim nodename As String = effect.GetType.Name
            Dim x As XmlNode = xmlio.AddNode(efx, nodename)
            effect.ToXML(x)
        Next

        For Each r As RDMDevice In Me.RDMDevices
            Dim x As XmlNode = xmlio.AddNode(rdm, "entry")
            r.ToXML(x)
        Next

        For Each l As TLivePanelBaseControl In LivePanelControls
            ' As with effects, the class name becomes the element name, and FromXml rebuilds only
            ' TLivePanelButton and TLivePanelPicture.
            Dim nodename As String = l.GetType.Name
            Dim x As XmlNode = xmlio.AddNode(livepan, nodename)
            l.ToXML(x)
        Next
    End Sub

    Public Sub FromXml(ByVal n As XmlNode)
        Layer.Clear()
        xmlio.GetAttribute(n, "CreateDate", CreateDate)
        xmlio.GetAttribute(n, "LastUpdate", LastUpdate)
        xmlio.GetAttribute(n, "Backgroundimage_Filename", Backgroundimage_Filename)
        xmlio.GetAttribute(n, "BackgroundImageLeft", BackgroundImageLeft)
        xmlio.GetAttribute(n, "BackgroundImageTop", BackgroundImageTop)
        xmlio.GetAttribute(n, "BackgroundImageHeight", BackgroundImageHeight)
        xmlio.GetAttribute(n, "BackgroundImageWidth", BackgroundImageWidth)


        Dim lay As XmlNode = xmlio.GetNode(n, "layer")
        Dim agg As XmlNode = xmlio.GetNode(n, "aggregats")
        Dim e As XmlNode = xmlio.GetNode(n, "effectgroups")
        Dim efx As XmlNode = xmlio.GetNode(n, "effects")
        Dim rdm As XmlNode = xmlio.GetNode(n, "rdm")
        Dim livepan As XmlNode = xmlio.GetNode(n, "livepanel")

        If lay IsNot Nothing Then
            ' Every child of the container becomes one item, whatever its element name, because
            ' ToXML writes all of them as "entry".
            For Each x As XmlNode In lay
                Dim l As New TWPSLayer
                l.FromXml(x)
                Layer.Add(l)
            Next
        End If

        If agg IsNot Nothing Then
            For Each x As XmlNode In agg
                Dim l As New TWPSAggregat
                l.FromXml(x)
                Aggregats.Add(l)
            Next
        End If

        If e IsNot Nothing Then
            ' The constructor's default group is dropped only here, once saved groups are known to
            ' exist, so each group comes from the file.
            EffectGroups.Clear()
            For Each x As XmlNode In e
                Dim l As New TWPSEffectGroups
                l.FromXML(x)
                EffectGroups.Add(l)
            Next
        End If

        If efx IsNot Nothing Then
            For Each x As XmlNode In efx
                Dim nodename As String = x.Name
                If nodename = GetType(TEffect_Scene).Name Then
                    Dim effect As New TEffect_Scene
                    effect.FromXML(x)
                    Effects.Add(effect)
                ElseIf nodename = GetType(TEffect_Sequence).Name Then
                    Dim effect As New TEffect_Sequence
                    effect.FromXML(x)
                    Effects.Add(effect)
                ElseIf nodename = GetType(TEffect_Audio).Name Then
                    Dim effect As New TEffect_Audio
                    effect.FromXML(x)
                    Effects.Add(effect)
                ElseIf nodename = GetType(TEffect_WDSFile).Name Then
                    Dim effect As New TEffect_WDSFile
                    effect.FromXML(x)
                    Effects.Add(effect)
                ElseIf nodename = GetType(TDayplan).Name Then
                    Dim effect As New TDayplan
                    effect.FromXML(x)
                    Effects.Add(effect)
                ElseIf nodename = GetType(TWeekplan).Name Then
                    Dim effect As New TWeekplan
                    effect.FromXML(x)
                    Effects.Add(effect)
                ElseIf nodename = GetType(TYearplan).Name Then
                    Dim effect As New TYearplan
                    effect.FromXML(x)
                    Effects.Add(effect)
                End If
            Next
        End If

        If rdm IsNot Nothing Then
            For Each x As XmlNode In rdm
                ' The device is built with placeholder constructor arguments, and FromXML then
                ' fills in its state from the entry.
                Dim r As New RDMDevice("", 0)
                r.FromXML(x)
                Me.RDMDevices.Add(r)
            Next
        End If

        If livepan IsNot Nothing Then
            For Each x As XmlNode In livepan
                Dim nodename As String = x.Name
                ' The match is exact and case-sensitive, so an element written under a different
                ' class name is ignored and not added.
                If nodename = GetType(TLivePanelButton).Name Then
                    Dim btn As New TLivePanelButton
                    btn.FromXML(x)
                    LivePanelControls.Add(btn)
                ElseIf nodename = GetType(TLivePanelPicture).Name Then
                    Dim btn As New TLivePanelPicture
                    btn.FromXML(x)
                    LivePanelControls.Add(btn)
                End If
            Next
        End If
    End Sub
End Class
