' Reads and writes the XML side files of a project folder (show data, RDM devices, time planner),
' plus program options, output routing, project properties and sequences. Every XML load builds an
' XmlDocument with its resolver switched off, looks for a fixed root element, passes its child
' nodes to the *FromXML converters and either fills a TProject or returns a new object. Each store
' builds a root with xmlio.CreateFirstNode, fills it with a *ToXML helper or attributes, appends
' it and saves it; the root name written must match the name the paired load looks for. The XML
' functions catch every exception and return False or Nothing. ReorgAfterLoad and
' GetInformationFromCabinet relink references and fixture resources after loading, and
' LoadSequence resets shared recursion state before LoadSequenceEX chooses between a .wds stream
' and the XML loader.
Partial Public Class FileIO

#Region "Code to Load and store Shows/Projects"


 
#Region "Load and Store ShowFiles"

   
    Public Shared Function LoadScenes(ByVal vProj As TProject, ByVal ProjFolder As System.IO.DirectoryInfo) As Boolean
        Dim xmlDoc As New Xml.XmlDocument
        ' With no resolver, Load does not fetch DTDs or external entities that the file refers to.
        xmlDoc.XmlResolver = Nothing
        Dim FileName As New System.IO.FileInfo(System.IO.Path.Combine(ProjFolder.FullName, "showdata.xml"))

        Try

            ' A project without showdata.xml counts as loaded, so the call returns True and vProj
            ' stays unchanged.
            If FileName.Exists = False Then
                xmlDoc = Nothing
                Return True
            End If

            xmlDoc.Load(FileName.FullName)
            Dim MainNode As Xml.XmlNode = xmlio.GetNode(xmlDoc, "showdata")
            ' A file whose root is not "showdata" yields False, but an existing file with none of
            ' the six sections still yields True.
            If MainNode IsNot Nothing Then
                Dim SceneGrpNode As Xml.XmlNode = xmlio.GetNode(MainNode, "scenegroups")
                Dim SceneLibNode As Xml.XmlNode = xmlio.GetNode(MainNode, "scenelibrary")
                Dim PatternLibNode As Xml.XmlNode = xmlio.GetNode(MainNode, "aggpatterns")
                Dim FXPresetsNode As Xml.XmlNode = xmlio.GetNode(MainNode, "effectpresets")
                Dim CueListNode As Xml.XmlNode = xmlio.GetNode(MainNode, "cuelists")
                Dim ORderListNode As Xml.XmlNode = xmlio.GetNode(MainNode, "selectionorders")

                If SceneGrpNode IsNot Nothing Then

                    ' Each section that is present replaces its collection; a missing section
                    ' leaves the existing content in vProj untouched.
                    vProj.SceneGroups.Clear()
                    For Each tNode As Xml.XmlNode In SceneGrpNode
                        Dim Layer As New TLayer
                        LayerFromXML(tNode, Layer)
                        vProj.SceneGroups.Add(Layer)
                    Next
                End If

                If SceneLibNode IsNot Nothing Then
                    vProj.ScenesLib.Clear()
                    For Each tNode As Xml.XmlNode In SceneLibNode
                        Dim Scene As TScene = SceneFromXML(tNode)
                        vProj.ScenesLib.Add(Scene)
                    Next

                End If

                If PatternLibNode IsNot Nothing Then
                    ' Patterns use the same scene parser as the scene library, so both are stored
                    ' as TScene.
                    vProj.Patterns.Clear()
                    For Each tNode As Xml.XmlNode In PatternLibNode
                        Dim Pattern As TScene = SceneFromXML(tNode)
                        vProj.Patterns.Add(Pattern)
                    Next
                End If

                If FXPresetsNode IsNot Nothing Then
                    vProj.FXPresets.Clear()
                    For Each tNode As Xml.XmlNode In FXPresetsNode
                        Dim FX As DMXEffectValue = EffectPresetFromXML(tNode)
                        vProj.FXPresets.Add(FX)
                    Next
                End If

                If CueListNode IsNot Nothing Then
                    ' Cue lists and selection orders are appended without clearing, unlike the
                    ' four sections above, so loading into a project that already has entries adds
                    ' to them.
                    For Each tNode As Xml.XmlNode In CueListNode
                        vProj.CueLists.Add(CueListFromXML(tNode))
                    Next
                End If

                If ORderListNode IsNot Nothing Then

                    For Each tNode As Xml.XmlNode In ORderListNode
                        vProj.SelectionOrders.Add(SelectionOrderFromXML(tNode))
                    Next

                End If
            Else
                Return False
            End If

            Return True

        Catch ex As Exception
            ' An exception part way through leaves the sections that were already processed in
            ' vProj, and the call returns False.
            Return False
        Finally

            xmlDoc = Nothing

        End Try

    End Function


    Public Shared Function StoreProgramOptions(ByVal File As System.IO.FileInfo, ByVal vData As TProgramOptions) As Boolean

        Dim xmlDoc As New Xml.XmlDocument
        Try

            ' The root element name and attribute names must stay the same as those read in
            ' OpenProgramOptions.
            Dim noderoot As Xml.XmlNode = xmlio.CreateFirstNode(xmlDoc, "PAD_SETTINGS")

            xmlio.AddAttribute(noderoot, "AutoStoreEnabled", vData.AutoStoreEnabled)
            xmlio.AddAttribute(noderoot, "AutoStoreIntervallMinute", vData.AutoStoreIntervallMinute)
            xmlio.AddAttribute(noderoot, "DefaultInFadeTime", vData.DefaultInFadeTime)
            xmlio.AddAttribute(noderoot, "DefaultOutFadeTime", vData.DefaultOutFadeTime)
            xmlio.AddAttribute(noderoot, "FXPresetResolution", vData.FXPresetResolution)
            xmlio.AddAttribute(noderoot, "ExportVServerStreams", vData.ExportVServerStreams)

            xmlDoc.AppendChild(noderoot)

            If File.Exists Then
                ' The old options file is removed before Save writes the new document to the same
                ' path.
                File.Delete()
            End If

            xmlDoc.Save(File.FullName)
            Return True
        Catch ex As Exception
            Return False
        Finally
            xmlDoc = Nothing
        End Try
    End Function

    Public Shared Function OpenProgramOptions(ByVal File As System.IO.FileInfo, ByVal vData As TProgramOptions) As Boolean
        ' On first run the current values in vData are written out, so the Load below finds a
        ' file. The result of that store is ignored, and a failed write surfaces as an exception
        ' in Load, which returns False.
        If File.Exists = False Then StoreProgramOptions(File, vData)

        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.XmlResolver = Nothing
        Try
            xmlDoc.Load(File.FullName)

            Dim noderoot As Xml.XmlNode = xmlio.GetNode(xmlDoc, "PAD_SETTINGS")
            ' Each vData member is passed to xmlio.GetAttribute as the target for the attribute of
            ' the same name. If the root is missing, vData keeps its values and the call still
            ' returns True.
            If noderoot IsNot Nothing Then
                xmlio.GetAttribute(noderoot, "AutoStoreEnabled", vData.AutoStoreEnabled)
                xmlio.GetAttribute(noderoot, "AutoStoreIntervallMinute", vData.AutoStoreIntervallMinute)
                xmlio.GetAttribute(noderoot, "DefaultInFadeTime", vData.DefaultInFadeTime)
                xmlio.GetAttribute(noderoot, "DefaultOutFadeTime", vData.DefaultOutFadeTime)
                xmlio.GetAttribute(noderoot, "FXPresetResolution", vData.FXPresetResolution)
                xmlio.GetAttribute(noderoot, "ExportVServerStreams", vData.ExportVServerStreams)
            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            xmlDoc = Nothing
        End Try
    End Function

    Public Shared Function StoreRDMDevices(ByVal vProj As TProject, ByVal ProjFolder As System.IO.DirectoryInfo) As Boolean
        Dim xmlDOc As New System.Xml.XmlDocument
        Dim FileName As New System.IO.FileInfo(System.IO.Path.Combine(ProjFolder.FullName, "rdmdata.xml"))

        Try

            ' The root name carries the format tag that LoadRDMDevices requires, and each device
            ' becomes one "rdmdevice" child filled by RDMDeviceToXML.
            Dim xNode As Xml.XmlNode = xmlio.CreateFirstNode(xmlDOc, "rdmdevicedata_1.0")
            For Each rDevice As RDMDevice In vProj.AllRDMDevices
                Dim cNode As Xml.XmlNode = xmlio.AddNode(xNode, "rdmdevice")
                RDMDeviceToXML(cNode, rDevice)
            Next
            xmlDOc.AppendChild(xNode)

            If FileName.Exists Then FileName.Delete()
            xmlDOc.Save(FileName.FullName)

            Return True
        Catch ex As Exception
            Return False
        Finally
            xmlDOc = Nothing
        End Try

    End Function

    Public Shared Function LoadRDMDevices(ByVal vProj As TProject, ByVal ProjFolder As System.IO.DirectoryInfo) As Boolean
        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.XmlResolver = Nothing
        Dim FileName As New System.IO.FileInfo(System.IO.Path.Combine(ProjFolder.FullName, "rdmdata.xml"))
        ' Unlike LoadScenes, a missing rdmdata.xml is reported as False.
        If FileName.Exists = False Then Return False

        Try


            xmlDoc.Load(FileName.FullName)
            Dim RDMNode As Xml.XmlNode = xmlio.GetNode(xmlDoc, "rdmdevicedata_1.0")

            If RDMNode IsNot Nothing Then

                ' Every child of the root is treated as a device. Devices are appended to
                ' AllRDMDevices without clearing, so calling this twice duplicates them.
                For Each tNode As Xml.XmlNode In RDMNode
                    Dim rdmd As RDMDevice = RDMDeviceFromXML(tNode)
                    vProj.AllRDMDevices.Add(rdmd)
                Next

            End If

            Return True
        Catch ex As Exception
            Return False
        Finally

            xmlDoc = Nothing

        End Try

    End Function

    Public Shared Function StoreTimePlaner(ByVal ProjectFolder As System.IO.DirectoryInfo, ByVal vData As TProject) As Boolean
        Dim xmlDOc As New System.Xml.XmlDocument
        Try
            ' This root name must equal the one LoadTimePlaner checks, or the saved planner will
            ' not be read back.
            Dim mainNode As System.Xml.XmlNode = xmlio.CreateFirstNode(xmlDOc, "Rentelin_Timeplanerfile_V1.0")
            TimePlanerToXML(mainNode, vData.TimePlaner)
            xmlDOc.AppendChild(mainNode)

            Dim aFile As New System.IO.FileInfo(System.IO.Path.Combine(ProjectFolder.FullName, "TimePlaner.xml"))
            If aFile.Exists Then aFile.Delete()
            xmlDOc.Save(aFile.FullName)

            Return True

        Catch ex As Exception
            Return False
        Finally
            xmlDOc = Nothing
        End Try
    End Function

    Public Shared Function LoadTimePlaner(ByVal ProjectPath As System.IO.DirectoryInfo, ByVal vData As TProject) As Boolean
        Dim xmlDOc As New System.Xml.XmlDocument
        xmlDOc.XmlResolver = Nothing
        Try

            Dim aFile As New System.IO.FileInfo(System.IO.Path.Combine(ProjectPath.FullName, "TimePlaner.xml"))
            ' A missing file or a wrong root leaves vData.TimePlaner as it was and still returns
            ' True; only exceptions give False.
            If aFile.Exists Then
                xmlDOc.Load(aFile.FullName)
                Dim mainNode As System.Xml.XmlNode = xmlio.GetNode(xmlDOc, "Rentelin_Timeplanerfile_V1.0")
                If mainNode IsNot Nothing Then
                    vData.TimePlaner = TimePlanerFromXML(mainNode)
                End If
            End If

            Return True
        Catch ex As Exception
            Return False
        Finally
            xmlDOc = Nothing
        End Try
    End Function

    Public Shared Function LoadOutputConfig(ByVal File As System.IO.FileInfo) As TOutputRouting
        ' Nothing is returned for a missing file, a wrong root or a parse error, so callers cannot
        ' tell these cases apart.
        If File.Exists = False Then Return Nothing
        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.XmlResolver = Nothing

        Try
            xmlDoc.Load(File.FullName)

            Dim mainNode As Xml.XmlNode = xmlio.GetNode(xmlDoc, "Rentelin_OutputRouting_V1.0")
            If mainNode IsNot Nothing Then
                Return OutputRouteFromXML(mainNode)
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        Finally

            xmlDoc = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Restores object links that the XML holds only as GUID strings, so it must run after scenes,
    ''' patterns, presets, user effects and live panels are all loaded.
    ''' </summary>
    Private Shared Sub ReorgAfterLoad(vProj As TProject)

        'map audioeffects
        For Each tScene As TScene In vProj.ScenesLib
            For Each sItem As TSceneItem In tScene.Items
                For Each Effect As TUserEffect In vProj.UserEffects
                    ' The first effect whose GUID matches wins, and the search stops there.
                    If sItem.EffectGUID = Effect.GUID Then
                        sItem.Effect = Effect
                        Exit For
                    End If

                    ' A name match has no Exit For. Because EffectGUID is rewritten to the GUID,
                    ' later effects in the loop no longer match by name. Example: an item with
                    ' EffectGUID "n" and effects [A(Name "n", GUID "g1"), B(Name "n", GUID "g2")]
                    ' ends with Effect = A and EffectGUID = "g1".
                    If sItem.EffectGUID = Effect.Name Then
                        sItem.Effect = Effect
                        sItem.EffectGUID = Effect.GUID
                        'Effect FxLib has no GUID, so only effectname
                        'exist, change to guid, because efectname
                        'can be the same in difffent lib categories
                    End If
                Next
            Next
        Next

        ' Patterns are linked by GUID only; a pattern item that still holds an effect name stays
        ' without an Effect.
        For Each Scene As TScene In vProj.Patterns
            For Each sItem As TSceneItem In Scene.Items
                For Each Effect As TUserEffect In vProj.UserEffects
                    If sItem.EffectGUID = Effect.GUID Then
                        sItem.Effect = Effect
                        Exit For
                    End If
                Next
            Next
        Next

        ' A preset whose GUID matches no user effect keeps whatever Effect it had before.
        For Each Fx As DMXEffectValue In vProj.FXPresets
            Dim FxGUID As String = Fx.EffectGUID

            For Each Effect As TUserEffect In vProj.UserEffects
                If Effect.GUID = FxGUID Then
                    Fx.Effect = Effect
                    Exit For
                End If
            Next
        Next


        For Each aPage As FennoZa.LivePanel.TLivePanelPage In vProj.LivePanels
            For Each aControl As FennoZa.LivePanel.TLivePanelControl In aPage.Controls

                ' Only scene buttons are relinked; the scene whose GUID equals ContentGUID is
                ' stored in Tag, and when no scene matches, Tag is left unchanged.
                If aControl.ControlType = LivePanel.TLivePanelControlType.SceneButton Then
                    'only for loading old projectfiles
                    For Each scene As TScene In vProj.ScenesLib
                        If aControl.ContentGUID = scene.GUID Then
                            aControl.Tag = scene
                            Exit For
                        End If
                    Next
                End If
            Next
        Next

    End Sub

    Private Shared Sub GetInformationFromCabinet(ByVal ProjectPath As IO.DirectoryInfo, mProject As TProject)

        'Get Informations from Cabinet
        'to complete the project file
        Dim cUFXList As New List(Of TFixture)
        ' Only TFixture entries of the patch list carry library resources; other patch objects are
        ' skipped.
        For Each BaseObj As TNullObject In mProject.PatchObjectList
            If TypeOf BaseObj Is TFixture Then
                Dim tmpFixture As TFixture = CType(BaseObj, TFixture)
                cUFXList.Add(tmpFixture)
            End If
        Next

        ' Sorting by LibGUID makes fixtures from the same library adjacent, so each fixture
        ' resource archive is extracted once per group instead of once per fixture.
        Dim FxLinq = From Item As TFixture In cUFXList Order By Item.LibGUID

        Dim tList As New List(Of TFixture)
        tList.AddRange(FxLinq)
        Dim LastGuid As String = ""

        Dim LastFolder As System.IO.DirectoryInfo = Nothing

        For Each uFX As TFixture In tList
            ' A new group starts whenever LibGUID changes. Example: LibGUIDs B, A, B sort to A, B,
            ' B; A's archive is extracted and used for A, then deleted when B starts, and B's
            ' archive is extracted once and used for both B fixtures.
            If uFX.LibGUID <> LastGuid Then

                LastGuid = uFX.LibGUID
                Dim cFx_File As String = uFX.FixtureRessourceFile
                If LastFolder IsNot Nothing Then
                    ' Refresh updates the cached Exists state before the extracted folder of the
                    ' previous group is deleted with its contents.
                    LastFolder.Refresh()
                    If LastFolder.Exists Then LastFolder.Delete(True)
                End If

                If cFx_File <> "" Then
                    ' Resource archives are looked up under "used_fixtures" in the project folder,
                    ' and ExtractPath returns the folder they were unpacked to.
                    Dim tDir As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(System.IO.Path.Combine(ProjectPath.FullName, "used_fixtures"))
                    Dim cFile As New System.IO.FileInfo(System.IO.Path.Combine(tDir.FullName, cFx_File))
                    LastFolder = FileIO.ExtractPath(cFile, False, True)
                Else
                    PresetsToFixture(uFX, Nothing)
                    LastFolder = Nothing
                End If
            End If
            ' Every fixture, including the first of its group, gets the presets from the group's
            ' extracted folder, or Nothing when its library has no resource file.
            PresetsToFixture(uFX, LastFolder)
        Next

        ' The loop deletes a folder only when the next group starts, so the last group's extracted
        ' folder is removed here.
        If LastFolder IsNot Nothing Then
            LastFolder.Refresh()
            If LastFolder.Exists Then LastFolder.Delete(True)
        End If

    End Sub

    Public Shared Sub ResetAll()


        ' ClearContent runs outside the Try, so only failures while deleting the two temp folders
        ' are swallowed.
        ClearContent()

        Dim aktPath As System.IO.DirectoryInfo = New IO.DirectoryInfo(System.IO.Path.Combine(System.IO.Path.GetTempPath, "RentelinAktProject"))
        Dim tempPath As System.IO.DirectoryInfo = New IO.DirectoryInfo(System.IO.Path.Combine(System.IO.Path.GetTempPath, "RentelinTempData"))
        Try
            If aktPath.Exists Then aktPath.Delete(True)
            If tempPath.Exists Then tempPath.Delete(True)
        Catch ex As Exception

        End Try

    End Sub

    Public Shared Function GetProjectProperties(ByVal File As System.IO.FileInfo) As FennoZa.TProjectProperties
        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.XmlResolver = Nothing

        Try
            ' There is no Exists check; a missing or unreadable file throws in Load and ends up as
            ' Nothing.
            xmlDoc.Load(File.FullName)

            Dim nodeRoot As Xml.XmlNode = xmlio.GetNode(xmlDoc, "RentelinShowProject")
            ' Only a "RentelinShowProject" root yields properties; any other root returns Nothing.
            If nodeRoot IsNot Nothing Then
                Dim tProps As New TProjectProperties
                xmlio.GetAttribute(nodeRoot, "ProjectName", tProps.ProjectName)
                xmlio.GetAttribute(nodeRoot, "Builder", tProps.Builder)
                xmlio.GetAttribute(nodeRoot, "CreateDate", tProps.CreateDate)
                xmlio.GetAttribute(nodeRoot, "LastUpdate", tProps.LastUpdate)
                xmlio.GetAttribute(nodeRoot, "Version", tProps.Version)
                xmlio.GetAttribute(nodeRoot, "Revision", tProps.Revision)
                xmlio.GetAttribute(nodeRoot, "Director", tProps.Director)
                xmlio.GetAttribute(nodeRoot, "Producer", tProps.Producer)
                xmlio.GetAttribute(nodeRoot, "Project_Country", tProps.Project_Country)
                xmlio.GetAttribute(nodeRoot, "Project_OpeningDate", tProps.Project_OpeningDate)
                xmlio.GetAttribute(nodeRoot, "Project_Manufacturer", tProps.Project_Manufacturer)
                xmlio.GetAttribute(nodeRoot, "Project_Town", tProps.Project_Town)
                xmlio.GetAttribute(nodeRoot, "Regie", tProps.Regie)
                xmlio.GetAttribute(nodeRoot, "Designer3D", tProps.Designer3D)

                Return tProps
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        Finally

            xmlDoc = Nothing

        End Try
    End Function

    Public Shared Function StoreSequence(ByVal File As System.IO.FileInfo, ByVal vData As TSequence, ByVal ChannelInfo As TChannelList) As Boolean
        Dim xmlDOc As New System.Xml.XmlDocument

        Try

            Dim RootNode As Xml.XmlNode = xmlio.CreateFirstNode(xmlDOc, "Rentelin_ShowSequence_V1.0")
            SequenceToXML(RootNode, vData)
            xmlDOc.AppendChild(RootNode)

            ' XmlDocument.Save overwrites an existing file, so this store has no Delete step.
            xmlDOc.Save(File.FullName)

            Return True

        Catch ex As Exception
            Return False
        Finally
            xmlDOc = Nothing
        End Try
    End Function

    Public Shared Function LoadSequence(ByVal File As System.IO.FileInfo, ByVal CreateVisibleAudioImages As Boolean, ByRef RetMessage As String, ByVal AllowOpenAsStream As Boolean) As TBaseSequence
        ' The shared recursion counter and flag are reset before each top-level load, so a result
        ' from an earlier load cannot trigger the message below.
        RecursiveCounter = 0
        RecursionDetected = False

        Dim tSeq As TBaseSequence = LoadSequenceEX(File, CreateVisibleAudioImages, RetMessage, AllowOpenAsStream)
        ' The message only warns the user; the sequence is returned whether or not recursion was
        ' flagged.
        If RecursionDetected Then MsgBox("Recursive Sequence detected ?")

        Return tSeq
    End Function

    Private Shared Function LoadSequenceEX(ByVal File As System.IO.FileInfo, ByVal CreateVisibleAudioImages As Boolean, ByRef retMessage As String, ByVal AllowOpenAsStream As Boolean) As TBaseSequence
        ' The stream file sits in the sequence folder and is named after that folder. Example: for
        ' folder\seq1\data.xml this gives folder\seq1\seq1.wds.
        Dim sFile As New System.IO.FileInfo(System.IO.Path.Combine(File.DirectoryName, File.Directory.Name) + ".wds")

        ' The .wds stream is used only when it exists and the caller allows it; otherwise the XML
        ' file itself is parsed. CreateVisibleAudioImages is passed only to the XML loader.
        If sFile.Exists And AllowOpenAsStream Then
            Return LoadSequence_WDS_Type(sFile, retMessage)
        Else
            Return LoadSequence_XML_Type(File, CreateVisibleAudioImages, retMessage)
        End If

    End Function

#End Region
#End Region

End Class
