' Moves fixture definitions and whole show projects between memory and disk. Cabinet archives are
' unpacked into temp folders with CabLib.Extract and built with CabLib.Compress, and
' PresetsToFixture then pulls thumbnail and preset pictures out of an unpacked folder.
' StoreProject writes the main project XML and then the scene, time planner, Modbus, BMI and
' daylight files beside it, and OpenProject reads them back. Both methods first set the shared
' MemProjectPath to the project folder, and the later loaders and writers use that folder.
' Failures are mostly reported by returning False or Nothing rather than by throwing.
Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports FennoZa.xmlio
Imports System.Runtime.InteropServices

Partial Public Class FileIO

#Region "Public Events"

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Attaches images to a fixture and its presets. When an unpacked folder is given, the
    ''' thumbnail is read from the folder root, while the fixture image and preset images come from
    ''' its "images" subfolder. When the folder is Nothing, presets only get their type image. A
    ''' missing file leaves the matching image field as it was.
    ''' </summary>
    Private Shared Sub PresetsToFixture(ByVal F As TFixture, ByVal TempExtractPath As DirectoryInfo)
        If Not TempExtractPath Is Nothing Then
            If F.Thumbnail <> "" Then
                Dim ThumbFile As New FileInfo(Path.Combine(TempExtractPath.FullName, F.Thumbnail))
                If ThumbFile.Exists = True Then
                    F.TempThumbImage = Content.GetImage(ThumbFile.FullName, ThumbFile.Name)
                    ' The bitmap from GetImage is cloned, that clone is cloned again into
                    ' TempThumbImage, and the middle copy is disposed, so the fixture ends up
                    ' holding its own bitmap object.
                    Dim Ico As Bitmap = F.TempThumbImage.Clone
                    F.TempThumbImage = Ico.Clone
                    Ico.Dispose()
                    Ico = Nothing
                End If
                ThumbFile = Nothing
            End If
            ' The images folder is not checked for existence. If it is absent, each
            ' FileInfo.Exists check below is simply False and nothing is loaded.
            Dim images As New DirectoryInfo(Path.Combine(TempExtractPath.FullName, "images"))
            If F.FixtureImage <> "" Then
                Dim FileTmp As New FileInfo(Path.Combine(images.FullName, F.FixtureImage))
                If FileTmp.Exists Then
                    F.TempImage = Content.GetImage(FileTmp.FullName, F.FixtureImage)
                End If
                FileTmp = Nothing
            End If
            For Each P As TParameter In F.Parameters
                For Each Pr As TFunction In P.Functions
                    For Each E As TPreset In Pr.Presets
                        ' Each preset starts with its type image as its content image, so it still
                        ' has a picture when no image file is found or loading is skipped.
                        E.TypeImage = GetPresetTypeImage(E.PresetType)
                        E.ContentImage = E.TypeImage
                        ' Presets under Video functions never load an image file and keep the type
                        ' image as content. Because And is used rather than AndAlso, both
                        ' conditions are evaluated, which is harmless here.
                        If (Not (E.ImageFile = "")) And (Not (Pr.FunctionType = TFunctionTypes.Video)) Then
                            Dim ImageF As New FileInfo(Path.Combine(images.FullName, E.ImageFile))
                            If ImageF.Exists Then
                                E.ContentImage = Content.GetImage(ImageF.FullName, E.ImageFile).Clone
                            End If
                        End If
                        ' This runs after the load attempt. A preset with no image file gets the
                        ' name of its PresetType enum member, and that name is not looked up as a
                        ' file during this call.
                        If E.ImageFile = "" Then
                            E.ImageFile = [Enum].GetName(GetType(TPresetType), E.PresetType)
                        End If
                    Next
                Next
            Next
        Else
            ' With no unpacked folder, only the type images are set and ImageFile is left as it
            ' was.
            For Each P As TParameter In F.Parameters
                For Each Pr As TFunction In P.Functions
                    For Each E As TPreset In Pr.Presets
                        E.TypeImage = GetPresetTypeImage(E.PresetType)
                        E.ContentImage = E.TypeImage
                    Next
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Unpacks the cabinet straight into the given folder and returns True. Any exception from
    ''' CabLib makes it return False. CleanUp is reached only when extraction succeeded.
    ''' </summary>
    Public Shared Function ExtractPathEX(ByVal FixtureFile As FileInfo, ByVal DestPathToExtract As DirectoryInfo) As Boolean
        Dim DestPath As DirectoryInfo = DestPathToExtract
        Dim Tmp As New CabLib.Extract

        Try
            Tmp.ExtractFile(FixtureFile.FullName, DestPath.FullName)
            Tmp.CleanUp()
            Return True
        Catch ex As Exception
            Return False
        Finally
            Tmp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Packs every file of DirectoryToCompress into one cabinet written at the full path of
    ''' DestPathToCompress, which is used as a file path. It returns False if CabLib throws.
    ''' </summary>
    Public Shared Function CompressPath(ByVal DirectoryToCompress As DirectoryInfo, ByVal DestPathToCompress As DirectoryInfo) As Boolean

        Dim MyTempPath As New DirectoryInfo(Path.GetTempPath)
        Dim Tmp As New CabLib.Compress

        Try
            Tmp.CompressFolder(DirectoryToCompress.FullName, DestPathToCompress.FullName, "", False, False, 0)
            Return True
        Catch ex As Exception
            Return False
        Finally
            Tmp = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Extracts File into a new uniquely named folder. The folder sits under RentelinAktProject
    ''' when InProject is set, else under RentelinTempData.
    ''' </summary>
    Private Shared Function ExtractPath(ByVal File As FileInfo, Optional ByVal CreateNew As Boolean = False, Optional ByVal InProject As Boolean = False) As DirectoryInfo
        Dim TempPath As New DirectoryInfo(Path.Combine(Path.GetTempPath, "RentelinTempData"))
        If InProject = True Then
            TempPath = New DirectoryInfo(Path.Combine(Path.GetTempPath, "RentelinAktProject"))
        End If
        If TempPath.Exists = False Then
            TempPath.Create()
        End If
        ' GetTempFileName creates an empty, uniquely named file in the system temp folder. Only
        ' its name is reused for the new folder, and the file itself is deleted so that temp files
        ' do not pile up.
        Dim DirName As String = Path.GetTempFileName

        Dim Name As String = New FileInfo(DirName).Name
        Dim TempFile As New FileInfo(DirName)
        If TempFile.Exists = True Then
            TempFile.Delete()
        End If
        Dim ReturnValue As New DirectoryInfo(Path.Combine(TempPath.FullName, Name))

        ' The borrowed name makes an existing folder unlikely. If one does exist, it is returned
        ' at once without extraction, whatever CreateNew says. Errors while probing or deleting
        ' are ignored.
        Try
            If ReturnValue.Exists = True Then
                Return ReturnValue
            Else
                ReturnValue.Refresh()
                If ReturnValue.Exists = True Then
                    If CreateNew = False Then
                        Return ReturnValue
                    Else
                        ReturnValue.Delete(True)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try


        ' If the cabinet does not exist, the path is returned without extraction, so callers may
        ' receive a folder that was never created. Extraction errors are swallowed, and CleanUp
        ' runs again in Finally either way.
        If File.Exists = True Then
            Dim Tmp As New CabLib.Extract
            Try
                Tmp.ExtractFile(File.FullName, ReturnValue.FullName)
                Tmp.CleanUp()
            Catch ex As Exception
            Finally
                Tmp.CleanUp()
                Tmp = Nothing
            End Try
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Builds a cabinet holding a fixture list and optional patterns. A staging folder called
    ''' NewAggregat is filled with aggregat.agg and each fixture's resource file from the project's
    ''' used_fixtures folder. That folder is then packed into TempAggregat.agg under
    ''' RentelinTempData, and the result is returned as a FileInfo, or Nothing on failure.
    ''' </summary>
    Private Shared Function CreateAggregatCabinet(ByVal lstFixture As List(Of TFixture), ByVal lstPatterns As List(Of TScene), ByVal ProjectPath As DirectoryInfo) As FileInfo
        Dim MyTemTempPath As New DirectoryInfo(Path.Combine(Path.GetTempPath, "RentelinTempData"))
        Dim MyTempPath As New DirectoryInfo(Path.Combine(MyTemTempPath.FullName, "NewAggregat"))
        ' The staging folder is wiped first so that files from an earlier run are not packed into
        ' this cabinet.
        If MyTempPath.Exists = True Then
            MyTempPath.Delete(True)
        End If
        ' DirectoryInfo caches Exists. Without Refresh it would still report True after the
        ' delete, and Create would be skipped.
        MyTempPath.Refresh()
        If MyTempPath.Exists = False Then
            MyTempPath.Create()
        End If
        Dim doc As New XmlDocument
        Dim Root As XmlNode = xmlio.CreateFirstNode(doc, "RentelinAggregatDefined")
        Dim FixtureNode As XmlNode = xmlio.AddNode(Root, "FIXTURES")
        For Each F As TFixture In lstFixture
            ObjectToXML(FixtureNode, F, True)
            Dim FixtureRess As String = F.FixtureRessourceFile
            Dim SrcFile As New FileInfo(Path.Combine(ProjectPath.FullName, "used_fixtures", FixtureRess))
            Dim DestFile As New FileInfo(Path.Combine(MyTempPath.FullName, FixtureRess))
            ' Copy errors are ignored. When a source resource is missing, the XML still lists the
            ' fixture but the cabinet lacks its file.
            Try
                If DestFile.Exists = True Then
                    DestFile.Delete()
                End If
                If SrcFile.Exists = True Then
                    SrcFile.CopyTo(DestFile.FullName, True)
                End If
            Catch ex As Exception

            End Try
        Next

        ' A Nothing pattern list writes no PATTERN node at all, while an empty list writes an
        ' empty one.
        If Not lstPatterns Is Nothing Then
            Dim ParentNode As XmlNode = xmlio.AddNode(Root, "PATTERN")
            For Each F As TScene In lstPatterns
                Dim SceneNode As XmlNode = xmlio.AddNode(ParentNode, "Pattern")
                SceneToXml(SceneNode, F)
            Next
        End If
        ' If saving the XML fails, no cabinet is built and Nothing is returned.
        Try
            doc.AppendChild(Root)
            doc.Save(Path.Combine(MyTempPath.FullName, "aggregat.agg"))
        Catch ex As Exception
            Return Nothing
        Finally
            doc = Nothing
        End Try
        Dim FinalIO As FileInfo = Nothing
        Try
            ' The result is named TempAggregat.agg in the parent RentelinTempData folder, outside
            ' the staging folder being packed, so the cabinet does not include itself.
            FinalIO = New FileInfo(Path.Combine(MyTemTempPath.FullName, "TempAggregat.agg"))
            Dim Tmp As New CabLib.Compress
            Tmp.CompressFolder(MyTempPath.FullName, FinalIO.FullName, "", False, False, 0)
        Catch ex As Exception
            FinalIO = Nothing
        Finally
            ' The staging folder is removed whether or not compression succeeded, so only the
            ' cabinet file remains.
            MyTempPath.Delete(True)
        End Try
        Return FinalIO
    End Function

    ''' <summary>
    ''' Folds secondary (fine) functions into their masters. Take a master on channel 1 and a
    ''' secondary of the same type and object GUID on channel 2: the master ends with ChannelFine =
    ''' 2 and the secondary is removed. Secondaries with no matching master are kept.
    ''' </summary>
    Private Shared Sub Check16BitChannels(ByVal F As TFixture)
        Dim lstDelete As New List(Of TFunction)
        For Each P As TParameter In F.Parameters
            For Each PR As TFunction In P.Functions
                If PR.IsSecondary = True Then
                    Dim TmpMaster As TFunction = GetMasterFunction(F, P, PR.FunctionType, PR.SpecifiedObjectGUID)
                    If Not TmpMaster Is Nothing Then
                        TmpMaster.ChannelFine = PR.Channel
                        lstDelete.Add(PR)
                    End If
                End If
            Next
            ' Removal is deferred to this loop because changing P.Functions inside its own For
            ' Each would raise an exception.
            For Each Del As TFunction In lstDelete
                P.Functions.Remove(Del)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns the first non-secondary function in the parameter that has the same type and object
    ''' GUID, or Nothing. With VB string comparison, a Nothing GUID and an empty GUID count as
    ''' equal.
    ''' </summary>
    Private Shared Function GetMasterFunction(ByVal F As TFixture, ByVal Parameter As TParameter, ByVal Type As TFunctionTypes, ByVal SpecObjectGUID As String) As TFunction
        For Each Pr As TFunction In Parameter.Functions
            If (Pr.IsSecondary = False) And (Pr.FunctionType = Type) And (Pr.SpecifiedObjectGUID = SpecObjectGUID) Then
                Return Pr
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes the main project XML to File and then the satellite files into the same folder. The
    ''' return values of the satellite writers are not checked. Only an exception shows a message
    ''' box with the stack trace and makes the method return False.
    ''' </summary>
    Public Shared Function StoreProject(ByVal File As FileInfo, ByVal vData As TProject) As Boolean
        Dim doc As New XmlDocument
        Try
            If File.Directory.Exists = False Then File.Directory.Create()
            ' MemProjectPath is shared state. It is set here so that the later writers use this
            ' project's folder.
            MemProjectPath = New DirectoryInfo(File.DirectoryName)
            Dim Root As XmlNode = Nothing
            Root = xmlio.CreateFirstNode(doc, "RentelinShowProject")
            ProjectToXml(Root, vData)
            doc.AppendChild(Root)
            If File.Exists = True Then File.Delete()
            doc.Save(File.FullName)
            doc = Nothing
            StoreScenes(vData, File.Directory)
            StoreTimePlaner(New DirectoryInfo(File.DirectoryName), vData)
            StoreModbus(MemProjectPath, vData)
            StoreBMI(MemProjectPath, vData)
            StoreDayLight(MemProjectPath, vData)
            Return True
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace & vbNewLine & ex.Source)
            Return False
        Finally
            doc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes vData.ModbusIO to modbusconfig.xml inside a ModbusConfig/modbus node pair, which is
    ''' the layout LoadModbus expects.
    ''' </summary>
    Public Shared Function StoreModbus(ByVal Projectfolder As DirectoryInfo, ByVal vData As TProject) As Boolean
        Dim doc As New XmlDocument
        Try
            Dim FileObj As New FileInfo(Path.Combine(Projectfolder.FullName, "modbusconfig.xml"))
            Dim Root As XmlNode = Nothing
            Root = xmlio.CreateFirstNode(doc, "ModbusConfig")
            Dim ModRoot As XmlNode = xmlio.AddNode(Root, "modbus")
            ModBusToXML(ModRoot, vData.ModbusIO)
            doc.AppendChild(Root)
            If FileObj.Exists = True Then FileObj.Delete()
            doc.Save(FileObj.FullName)
            Return True
        Catch ex As Exception
            Return False
        Finally
            doc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes one "event" node per input event directly under the BMI_Config root. LoadBMI reads
    ''' every child of that root back, and an empty list gives a root with no children.
    ''' </summary>
    Public Shared Function StoreBMI(ByVal ProjectFolder As DirectoryInfo, ByVal vData As TProject) As Boolean
        Dim doc As New XmlDocument
        Try
            Dim Root As XmlNode = xmlio.CreateFirstNode(doc, "BMI_Config")
            For Each EV As TInputEvent In vData.InputEvents
                Dim NewEvent As XmlNode = xmlio.AddNode(Root, "event")
                InputEventToXML(NewEvent, EV)
            Next
            Dim ConfFile As New FileInfo(Path.Combine(ProjectFolder.FullName, "bmicontrol.xml"))
            If ConfFile.Exists = True Then ConfFile.Delete()
            doc.AppendChild(Root)
            doc.Save(ConfFile.FullName)
            Return True
        Catch ex As Exception
            Return False
        Finally
            doc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the daylight settings into daylightconfig.xml under a Daylight root, which
    ''' LoadDayLight reads back through DayLightFromXML.
    ''' </summary>
    Public Shared Function StoreDayLight(ByVal ProjectFolder As DirectoryInfo, ByVal vData As TProject) As Boolean
        Dim doc As New XmlDocument
        Try
            Dim Root As XmlNode = xmlio.CreateFirstNode(doc, "Daylight")
            DayLightToXML(Root, vData)
            Dim ConfFile As New FileInfo(Path.Combine(ProjectFolder.FullName, "daylightconfig.xml"))
            If ConfFile.Exists = True Then ConfFile.Delete()
            doc.AppendChild(Root)
            doc.Save(ConfFile.FullName)
            Return True
        Catch ex As Exception
            Return False
        Finally
            doc = Nothing
        End Try
    End Function

    Public Shared Function LoadBMI(ByVal ProjectFolder As DirectoryInfo, ByVal vData As TProject) As Boolean
        Dim doc As New XmlDocument
        ' With no resolver, external DTDs and entities in the file are not fetched while loading.
        doc.XmlResolver = Nothing
        Try
            Dim ConfFile As New FileInfo(Path.Combine(ProjectFolder.FullName, "bmicontrol.xml"))
            ' A missing file returns True and leaves InputEvents untouched. A file with a
            ' BMI_Config root replaces the list completely, and entries that InputEventFromXML
            ' returns as Nothing are dropped.
            If ConfFile.Exists = True Then
                doc.Load(ConfFile.FullName)
                Dim Root As XmlNode = xmlio.GetNode(doc, "BMI_Config")
                If Not Root Is Nothing Then
                    vData.InputEvents = New List(Of TInputEvent)
                    For Each EV As XmlNode In Root
                        Dim NewEvent As TInputEvent = InputEventFromXML(EV)
                        If Not NewEvent Is Nothing Then
                            vData.InputEvents.Add(NewEvent)
                        End If
                    Next
                End If
            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            doc = Nothing
        End Try
    End Function

    Public Shared Function LoadDayLight(ByVal ProjectFolder As DirectoryInfo, ByVal vData As TProject) As Boolean
        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing
        Try
            Dim ConfFile As New FileInfo(Path.Combine(ProjectFolder.FullName, "daylightconfig.xml"))
            ' A missing file or root still returns True and leaves vData unchanged, so daylight
            ' settings simply keep their current values.
            If ConfFile.Exists = True Then
                doc.Load(ConfFile.FullName)
                Dim Root As XmlNode = xmlio.GetNode(doc, "Daylight")
                If Not Root Is Nothing Then
                    DayLightFromXML(Root, vData)
                End If
            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            doc = Nothing
        End Try
    End Function


    Public Shared Function LoadModbus(ByVal Projectfolder As DirectoryInfo, ByVal vData As TProject) As Boolean
        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing
        Try
            Dim FileObj As New FileInfo(Path.Combine(Projectfolder.FullName, "modbusconfig.xml"))
            If FileObj.Exists = True Then
                doc.Load(FileObj.FullName)
                Dim Root As XmlNode = xmlio.GetNode(doc, "ModbusConfig")
                ' ModbusIO is replaced only when both the ModbusConfig and modbus nodes are found.
                ' Otherwise it is left as it was and True is still returned.
                If Not Root Is Nothing Then
                    Dim ModRoot As XmlNode = xmlio.GetNode(Root, "modbus")
                    If Not ModRoot Is Nothing Then
                        vData.ModbusIO = ModBusFromXML(ModRoot)
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            doc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the given fixtures under FixturesToSync/fixtures with the same ObjectToXML call used
    ''' for aggregate cabinets. The old file is deleted before the save.
    ''' </summary>
    Public Shared Function StoreSyncWorld(ByVal File As FileInfo, ByVal FixListToSync As List(Of TFixture)) As Boolean
        Dim doc As New XmlDocument
        Try
            Dim Root As XmlNode = xmlio.CreateFirstNode(doc, "FixturesToSync")
            Dim FixtureNode As XmlNode = xmlio.AddNode(Root, "fixtures")
            For Each F As TFixture In FixListToSync
                ObjectToXML(FixtureNode, F, True)
            Next
            doc.AppendChild(Root)
            If File.Exists = True Then File.Delete()
            doc.Save(File.FullName)
            Return True
        Catch ex As Exception
            Return False
        Finally
            doc = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Loads a project after clearing the current content. Loading order is ProjectFromXml, then
    ''' fixture types from the cabinets unless PatchOnly is set, then scenes, time planner,
    ''' daylight, BMI and Modbus. ReorgAfterLoad runs last so that it sees all loaded data. Loader
    ''' methods that return False do not stop the load; only an exception or a missing root returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function OpenProject(ByVal File As FileInfo, Optional ByVal PatchOnly As Boolean = False) As TProject
        ClearContent()
        RaiseEvent ShowMessage("Open Project " & File.Directory.Name)
        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing
        Dim NewProject As TProject
        Try
            ' This is set before anything is read because the scene, time planner and tool loaders
            ' are all given MemProjectPath as the project folder.
            MemProjectPath = New DirectoryInfo(File.DirectoryName)
            ' The project's "content" subfolder is handed to ProjectFromXml as the place to
            ' resolve content files.
            Dim ProjectContentDir As New DirectoryInfo(Path.Combine(File.DirectoryName, "content"))
            doc.Load(File.FullName)
            Dim Root As XmlNode = xmlio.GetNode(doc, "RentelinShowProject")
            If Not (Root Is Nothing) Then
                NewProject = ProjectFromXml(Root, ProjectContentDir)
                RaiseEvent ShowMessage("Load Fixture types.")
                If PatchOnly = False Then
                    GetInformationFromCabinet(File.Directory, NewProject)
                End If
                doc = Nothing
                RaiseEvent ShowMessage("Load Scenes.")
                LoadScenes(NewProject, MemProjectPath)
                RaiseEvent ShowMessage("Load Timeplaner.")
                LoadTimePlaner(MemProjectPath, NewProject)
                RaiseEvent ShowMessage("Load Tools.")
                LoadDayLight(MemProjectPath, NewProject)
                LoadBMI(MemProjectPath, NewProject)
                LoadModbus(MemProjectPath, NewProject)
                RaiseEvent ShowMessage("Reorganize Project.")
                ReorgAfterLoad(NewProject)
                Return NewProject
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            doc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes showdata.xml with six sections: scene groups, scene library, aggregate patterns,
    ''' effect presets, cue lists and selection orders. Each item becomes one child node of its
    ''' section, and sections are written even when their lists are empty.
    ''' </summary>
    Private Shared Function StoreScenes(ByVal vProj As TProject, ByVal ProjFolder As DirectoryInfo) As Boolean
        Dim doc As New XmlDocument
        Dim file As New FileInfo(Path.Combine(ProjFolder.FullName, "showdata.xml"))
        Try
            Dim Root As XmlNode = xmlio.CreateFirstNode(doc, "showdata")
            Dim SceneGroupNode As XmlNode = xmlio.AddNode(Root, "scenegroups")
            Dim SceneLibNode As XmlNode = xmlio.AddNode(Root, "scenelibrary")
            Dim AggPatternNode As XmlNode = xmlio.AddNode(Root, "aggpatterns")
            Dim EffectPresetsNode As XmlNode = xmlio.AddNode(Root, "effectpresets")
            Dim CueListsNode As XmlNode = xmlio.AddNode(Root, "cuelists")
            Dim SelOrdersNode As XmlNode = xmlio.AddNode(Root, "selectionorders")
            For Each l As TLayer In vProj.SceneGroups
                Dim LayerNode As XmlNode = xmlio.AddNode(SceneGroupNode, "scenegroup")
                LayerToXML(LayerNode, l)
            Next
            For Each l As TScene In vProj.ScenesLib
                Dim SceneNode As XmlNode = xmlio.AddNode(SceneLibNode, "scene")
                SceneToXml(SceneNode, l)
            Next
            For Each l As TScene In vProj.Patterns
                Dim SceneNode As XmlNode = xmlio.AddNode(AggPatternNode, "pattern")
                SceneToXml(SceneNode, l)
            Next
            For Each l As DMXEffectValue In vProj.FXPresets
                Dim PresetNode As XmlNode = xmlio.AddNode(EffectPresetsNode, "fxpreset")
                EffectPresetToXML(PresetNode, l)
            Next
            For Each l As TCueList In vProj.CueLists
                Dim CueListNode As XmlNode = xmlio.AddNode(CueListsNode, "cuelist")
                CueListToXML(CueListNode, l)
            Next
            For Each l As TSelectionOrder In vProj.SelectionOrders
                Dim SelOrderNode As XmlNode = xmlio.AddNode(SelOrdersNode, "selorder")
                SelectionOrderToXML(SelOrderNode, l)
            Next
            doc.AppendChild(Root)
            If file.Exists = True Then
                file.Delete()
            End If
            doc.Save(file.FullName)
            Return True
        Catch ex As Exception
            Return False
        Finally
            doc = Nothing
        End Try

    End Function

#End Region
End Class
