' Reads and writes the program's XML files and fixture archives: virtual master values and their
' bridge IDs, the light color table, single fixtures, fixture lists, modules and aggregates, plus
' the preset type images. Each XML store routine builds an XmlDocument under a fixed root name,
' fills it through helper converters and saves it. Each load routine disables the XmlResolver,
' finds the same root and converts the child nodes back. Archive imports first unpack the cabinet
' with ExtractPath and read the XML inside, then run each fixture through SetFunctionNames,
' PresetsToFixture and Check16BitChannels. Shared state includes the Content image memory, which
' ClearContent resets at the start of every ImportFixture, and the FileInLibrary flag, which is
' raised only while a fixture is converted.
Imports System.Xml
Imports System.IO
Imports CabLib
Imports System.Runtime.InteropServices

Partial Public Class FileIO

    Private Shared RecursiveCounter As Integer
    ''' <summary>
    ''' Raised only while a fixture is converted to or from XML in the library-file paths;
    ''' ExportFixtureXML and ImportFixture also clear it in Finally, so an exception there cannot
    ''' leave it set.
    ''' </summary>
    Private Shared FileInLibrary As Boolean = False
    ''' <summary>
    ''' Shared image memory that ImportFixture uses to fetch the preview image; ClearContent
    ''' replaces it with a fresh instance.
    ''' </summary>
    Public Shared Content As New TConntentMemory
    Private Shared RecursionDetected As Boolean = False
#Region "Event"
    'MsgBox Event
    Public Shared Event ShowMessage As ShowMessageEventHandler
#End Region
#Region "GrandMaster Functions"
#Region "VirtualMaster Bridge MasterID"

    ''' <summary>
    ''' Writes the project's bridged virtual master IDs as one colon-joined attribute, so IDs 3, 7
    ''' and 12 become "3:7:12" once the trailing colon added by the loop is trimmed. With no IDs,
    ''' only the empty root is written. Any failure returns False instead of throwing.
    ''' </summary>
    Public Shared Function StoreVirtualMasterBridge(ByVal File As IO.FileInfo, ByVal Project As TProject) As Boolean
        Dim XMLDocument As New XmlDocument
        Try
            Dim MainNode As XmlNode = xmlio.CreateFirstNode(XMLDocument, "VirtualMasterBridge")

            Dim Ids As String = ""
            For Each ID As Integer In Project.BridgedVirtualMasterIDs
                Ids = Ids & CStr(ID) & ":"
            Next
            If Ids.Length > 0 Then
                Ids = Strings.Left(Ids, Ids.Length - 1)
                Dim SubNode As XmlNode = xmlio.AddNode(MainNode, "BridgedVirtualMasterIDs")
                xmlio.AddAttribute(SubNode, "BridgedVM", Ids)
            End If


            XMLDocument.AppendChild(MainNode)
            ' The existing file is removed first so the new document fully replaces it.
            If File.Exists Then File.Delete()
            XMLDocument.Save(File.FullName)
            Return True
        Catch ex As Exception
            Return False
        Finally
            XMLDocument = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads back the colon-joined attribute written by StoreVirtualMasterBridge and replaces the
    ''' project's ID list, converting each part with Val, so "3:7:12" gives 3, 7 and 12. A missing
    ''' file or root returns False; a root without the subnode returns True and leaves the list
    ''' untouched.
    ''' </summary>
    Public Shared Function LoadVirtualMasterBridge(ByVal File As IO.FileInfo, ByVal Project As TProject) As Boolean
        Dim XMLDocument As New XmlDocument
        ' Without a resolver, the loader does not fetch external entities or DTDs that the file
        ' references.
        XMLDocument.XmlResolver = Nothing
        Try
            If File.Exists Then XMLDocument.Load(File.FullName) Else Return False

            Dim MainNode As XmlNode = xmlio.GetNode(XMLDocument, "VirtualMasterBridge")

            If MainNode IsNot Nothing Then

                Dim SubNode As XmlNode = xmlio.GetNode(MainNode, "BridgedVirtualMasterIDs")
                If SubNode IsNot Nothing Then
                    Dim Ids As String = ""
                    xmlio.GetAttribute(SubNode, "BridgedVM", Ids)
                    Dim IdList() As String = Split(Ids, ":")
                    Project.BridgedVirtualMasterIDs.Clear()
                    For Each strID As String In IdList
                        Project.BridgedVirtualMasterIDs.Add(Val(strID))
                    Next
                End If
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        Finally
            XMLDocument = Nothing
        End Try
    End Function

#End Region
#Region "VirtualMaster Storing"
    ''' <summary>
    ''' Serialises each virtual master as an "entry" child in list order, which LoadVirtualMaster
    ''' relies on to match entries back by position.
    ''' </summary>
    Public Shared Function StoreVirtualMaster(ByVal File As IO.FileInfo, ByVal vData As List(Of TVirtualMaster)) As Boolean
        Dim XMLDocument As New XmlDocument
        Try
            Dim MainNode As XmlNode = xmlio.CreateFirstNode(XMLDocument, "VirtualMasterConfig")
            For Each v As TVirtualMaster In vData
                Dim SubNode As XmlNode = xmlio.AddNode(MainNode, "entry")
                VirtualMasterToXML(SubNode, v)
            Next

            XMLDocument.AppendChild(MainNode)
            If File.Exists Then File.Delete()
            XMLDocument.Save(File.FullName)
            Return True
        Catch ex As Exception
            Return False
        Finally
            XMLDocument = Nothing
        End Try
    End Function

    ''' <summary>
    ''' If the file is missing, it is first written from the current list, so the load that follows
    ''' reads those same values back. Entries are matched by position, not by name: the nth entry
    ''' updates vData(n). vData must hold at least as many items as the file has entries, or the
    ''' index throws and the method returns False.
    ''' </summary>
    Public Shared Function LoadVirtualMaster(ByVal File As IO.FileInfo, ByVal vData As List(Of TVirtualMaster)) As Boolean
        Dim XMLDocument As New XmlDocument
        XMLDocument.XmlResolver = Nothing
        Try
            If Not File.Exists Then
                StoreVirtualMaster(File, vData)
            End If
            XMLDocument.Load(File.FullName)
            Dim MainNode As XmlNode = xmlio.GetNode(XMLDocument, "VirtualMasterConfig")
            If MainNode IsNot Nothing Then
                Dim Index As Integer = 0
                ' Each node becomes a temporary TVirtualMaster, and only Name, OnGrandMasterID and
                ' Value are copied, so the objects already in vData keep their identity and their
                ' other members.
                For Each n As XmlNode In MainNode
                    Dim vr As TVirtualMaster = VirtualMasterFromXML(n)
                    vData(Index).Name = vr.Name
                    vData(Index).OnGrandMasterID = vr.OnGrandMasterID
                    vData(Index).Value = vr.Value

                    Index += 1
                Next
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        Finally
            XMLDocument = Nothing
        End Try
    End Function
#End Region
#End Region
#Region "LightColor Library"
    ''' <summary>
    ''' Writes one "colordef" node per color definition under LightColorTable; Save overwrites any
    ''' existing file.
    ''' </summary>
    Public Shared Function StoreLightColorLibrary(ByVal File As IO.FileInfo, ByVal vData As List(Of TLightColorDefined)) As Boolean
        Dim XMLDocument As New XmlDocument
        Try
            Dim MainNode As XmlNode = xmlio.CreateFirstNode(XMLDocument, "LightColorTable")
            For Each c As TLightColorDefined In vData
                Dim SubNode As XmlNode = xmlio.AddNode(MainNode, "colordef")
                LightColorToXML(SubNode, c)
            Next

            XMLDocument.AppendChild(MainNode)
            XMLDocument.Save(File.FullName)
            Return True
        Catch ex As Exception
            Return False
        Finally
            XMLDocument = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty list when the file is missing. Any failure while reading, including a
    ''' missing LightColorTable root, discards the partly built list and returns a new empty one, so
    ''' this method never returns Nothing.
    ''' </summary>
    Public Shared Function LoadLightColorLibrary(ByVal File As IO.FileInfo) As List(Of TLightColorDefined)
        Dim drv As New List(Of TLightColorDefined)

        If Not File.Exists Then Return drv

        Dim XMLDocument As New XmlDocument
        XMLDocument.XmlResolver = Nothing
        Try
            XMLDocument.Load(File.FullName)
            Dim MainNode As XmlNode = xmlio.GetNode(XMLDocument, "LightColorTable")
            For Each n As XmlNode In MainNode
                Dim LC As TLightColorDefined
                LC = LightColorFromXML(n)
                drv.Add(LC)
            Next
            Return drv
        Catch ex As Exception
            Return New List(Of TLightColorDefined)
        Finally
            XMLDocument = Nothing
        End Try
    End Function
#End Region
#Region "Preset Images"
    ''' <summary>
    ''' Filled by LoadPresetImages and searched in order by GetPresetTypeImage; entries are only
    ''' appended, so loading twice adds duplicates and lookups return the first match.
    ''' </summary>
    Private Shared ListOfPresetImages As New List(Of tpPresetTypeImages)
    ''' <summary>
    ''' For every name in TPresetType, looks for images/presets/&lt;name&gt;.png under the
    ''' application folder. Types without a file get no entry, and an image that fails to load is
    ''' stored as Nothing because LoadImage swallows the error.
    ''' </summary>
    Public Shared Sub LoadPresetImages(ByVal ApplicationPath As DirectoryInfo)
        Dim SourcePath As String = Path.Combine(ApplicationPath.FullName, "images", "presets")
        Dim List() As String = System.Enum.GetNames(GetType(TPresetType))
        For Each item As String In List
            Dim F As New IO.FileInfo(Path.Combine(SourcePath, item & ".png"))
            If F.Exists Then
                Dim img As New tpPresetTypeImages
                img.Image = LoadImage(F.FullName)
                img.Type = System.Enum.Parse(GetType(TPresetType), item)
                ListOfPresetImages.Add(img)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing when no image was loaded for the type.
    ''' </summary>
    Public Shared Function GetPresetTypeImage(ByVal tType As TPresetType) As Image
        For Each tpimg As tpPresetTypeImages In ListOfPresetImages
            If tpimg.Type = tType Then Return tpimg.Image
        Next
        Return Nothing
    End Function

    <DllImport("gdi32.dll")>
    Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Copies the loaded bitmap through a GDI handle into a new Image, so the Bitmap from
    ''' Image.FromFile can be disposed at once and its lock on the file released. FromHbitmap keeps
    ''' its own copy, so the handle can be freed right after. Any failure returns Nothing.
    ''' </summary>
    Public Shared Function LoadImage(ByVal File As String) As Image
        Try
            Dim bmp As Bitmap = Image.FromFile(File)
            Dim hBmp As IntPtr = bmp.GetHbitmap()
            Dim img As Image = Image.FromHbitmap(hBmp)
            ' Mono maps gdi32 to libgdiplus, which has no DeleteObject.
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then DeleteObject(hBmp)
            bmp.Dispose()
            bmp = Nothing
            Return img
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region
    Private Shared MemProjectPath As DirectoryInfo = Nothing
    ''' <summary>
    ''' Resets the current memory and swaps in a new TConntentMemory, so images cached by an earlier
    ''' import are not reused.
    ''' </summary>
    Public Shared Sub ClearContent()
        If Content IsNot Nothing Then Content.Reset()
        Content = Nothing
        Content = New TConntentMemory
    End Sub

#Region "import/export fixture"
    ''' <summary>
    ''' Writes a single fixture under the RentelinFixtureDefined root, with FileInLibrary raised
    ''' during conversion; the Finally clears the flag again if FixtureToXML throws.
    ''' </summary>
    Public Shared Function ExportFixtureXML(ByVal File As IO.FileInfo, ByVal vData As TFixture) As Boolean
        Dim XMLDocument As New XmlDocument
        Try
            Dim MainNode As XmlNode = xmlio.CreateFirstNode(XMLDocument, "RentelinFixtureDefined")
            FileInLibrary = True
            FixtureToXML(MainNode, vData)
            FileInLibrary = False

            XMLDocument.AppendChild(MainNode)
            XMLDocument.Save(File.FullName)
            Return True
        Catch ex As Exception
            Return False
        Finally
            FileInLibrary = False
            XMLDocument = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when the archive is missing, cannot be extracted, has no
    ''' RentelinFixtureDefined root, or fails while reading. The extracted folder is removed in every
    ''' case.
    ''' </summary>
    Public Shared Function ImportFixture(ByVal CabinetFile As IO.FileInfo, Optional ByVal ModeID As Integer = 0) As TFixture
        Dim XMLDocument As New XmlDocument
        XMLDocument.XmlResolver = Nothing
        ' Declared before the Try so that the Finally can remove the extracted folder.
        Dim DirectoryOfExportedFixture As DirectoryInfo = Nothing
        ClearContent()


        ' A missing archive is reported through a message box, not through the ShowMessage event.
        If Not CabinetFile.Exists Then
            MsgBox("The Fixture file " & CabinetFile.FullName & " not exist.", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly)
            Return Nothing
        End If

        DirectoryOfExportedFixture = FileIO.ExtractPath(CabinetFile, True, False)
        Try
            If DirectoryOfExportedFixture Is Nothing Then Return Nothing

            Dim sFixtureFile As String = Path.Combine(DirectoryOfExportedFixture.FullName, "fixtureinfo.xml")

            XMLDocument.Load(sFixtureFile)
            Dim MainNode As XmlNode = xmlio.GetNode(XMLDocument, "RentelinFixtureDefined")
            If MainNode IsNot Nothing Then
                FileInLibrary = True
                ' The assignment to TFixture below relies on implicit conversion, so a root that
                ' does not describe a fixture makes the cast throw and the method return Nothing.
                Dim oFix As TNullObject = ObjectFromXML(MainNode, ModeID)
                FileInLibrary = False
                Dim Fixture As TFixture = oFix
                ' Only the archive's file name goes into FixtureRessourceFile; ImportModule and
                ' ImportAggregat later strip any directory from that field again with
                ' Path.GetFileName.
                Fixture.FixtureRessourceFile = CabinetFile.Name
                Fixture.FullFilename = CabinetFile.FullName
#Region "Check Imagepresent"
                ' The preview is taken from Images/<FixtureImage> inside the extracted folder, and
                ' only when that file exists; otherwise TempPreviewImage stays as ObjectFromXML
                ' left it.
                Dim img As New IO.FileInfo(Path.Combine(DirectoryOfExportedFixture.FullName, "Images", Fixture.FixtureImage))
                If img.Exists Then
                    Fixture.TempPreviewImage = Content.GetImage(img.FullName, Fixture.FixtureImage)
                End If
#End Region
                ' These steps must run before Return, because the Finally deletes the extracted
                ' folder that PresetsToFixture is given.
                SetFunctionNames(Fixture)
                PresetsToFixture(Fixture, DirectoryOfExportedFixture)
                Check16BitChannels(Fixture)
                Return Fixture
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            FileInLibrary = False
            XMLDocument = Nothing
            ' The inner Try ignores any failure to delete, including when extraction returned
            ' Nothing, so cleanup never replaces the method's result.
            Try
                DirectoryOfExportedFixture.Delete(True)
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Reads a bare fixture XML file rather than an archive, so no preview image or presets are
    ''' attached; only function naming and Check16BitChannels are applied. A missing root or any
    ''' error returns Nothing.
    ''' </summary>
    Public Shared Function ImportFixtureXMLDescription(ByVal File As IO.FileInfo) As TFixture
        Dim XMLDocument As New XmlDocument
        XMLDocument.XmlResolver = Nothing
        Try
            XMLDocument.Load(File.FullName)
            Dim MainNode As XmlNode = xmlio.GetNode(XMLDocument, "RentelinFixtureDefined")
            If MainNode IsNot Nothing Then
                FileInLibrary = True
                Dim oFix As TNullObject = ObjectFromXML(MainNode, 0)
                FileInLibrary = False
                Dim f As TFixture = Nothing
                f = oFix
                SetFunctionNames(f)
                Check16BitChannels(f)
                Return f
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            XMLDocument = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes one fixture through ObjectToXML with False as the third argument, whereas
    ''' StoreFixtureList passes True for every fixture it writes under its shared root.
    ''' </summary>
    Public Shared Function ExportFixtureXMLDescription(ByVal File As IO.FileInfo, ByVal F As TFixture) As Boolean
        Dim XMLDocument As New XmlDocument
        Try
            Dim MainNode As XmlNode = xmlio.CreateFirstNode(XMLDocument, "RentelinFixtureDefined")
            ObjectToXML(MainNode, F, False)


            XMLDocument.AppendChild(MainNode)
            XMLDocument.Save(File.FullName)
            Return True
        Catch ex As Exception
            Return False
        Finally
            XMLDocument = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds each fixture's XML under one Fixturelist root. Errors are swallowed and nothing is
    ''' returned, so a caller cannot tell whether the file was written.
    ''' </summary>
    Public Shared Sub StoreFixtureList(ByVal File As IO.FileInfo, ByVal FixList As List(Of TFixture))
        Dim XMLDocument As New XmlDocument
        Dim MainNode As XmlNode
        Try
            MainNode = xmlio.CreateFirstNode(XMLDocument, "Fixturelist")
            For Each lf As TFixture In FixList
                ObjectToXML(MainNode, lf, True)
            Next
            XMLDocument.AppendChild(MainNode)
            XMLDocument.Save(File.FullName)

        Catch ex As Exception

        Finally
            XMLDocument = Nothing
        End Try
    End Sub
#End Region
#Region "import/export module"
    ''' <summary>
    ''' Builds a temporary cabinet from the fixtures alone, passing Nothing for the patterns, then
    ''' copies it over the target, overwriting any existing file, and deletes the temporary pack.
    ''' Returns False on any failure.
    ''' </summary>
    Public Shared Function ExportModule(ByVal lstFixture As List(Of TFixture), ByVal File As IO.FileInfo, ByVal ProjectPath As DirectoryInfo) As Boolean
        Try
            Dim PackFile As IO.FileInfo = CreateAggregatCabinet(lstFixture, Nothing, ProjectPath)
            PackFile.CopyTo(File.FullName, True)
            PackFile.Delete()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unpacks a module archive, reads its aggregat.agg descriptor and returns the fixtures, with
    ''' the first TFixtureModul linked to all the others. The nested .snf archives are copied into
    ''' the project's used_fixtures folder. Each fixture that names a resource file takes its image
    ''' fields from an ImportFixture of that cabinet. Any failure while reading returns Nothing.
    ''' </summary>
    Public Shared Function ImportModule(ByVal File As IO.FileInfo, ByVal ProjectPath As DirectoryInfo) As List(Of TFixture)
        Dim DirectoryOfExportedFixture As DirectoryInfo = FileIO.ExtractPath(File, False, False)
        If Not IO.Directory.Exists(DirectoryOfExportedFixture.FullName) Then Return Nothing
        Dim XMLAggregatFile As New IO.FileInfo(Path.Combine(DirectoryOfExportedFixture.FullName, "aggregat.agg"))
        ' Each embedded .snf archive is also passed through ExtractPath with the same flags.
        For Each f As IO.FileInfo In DirectoryOfExportedFixture.GetFiles("*.snf")
            Dim d As DirectoryInfo = FileIO.ExtractPath(f, False, False)

        Next

        Dim lstFix As New List(Of TFixture)

        Dim XMLDocument As New XmlDocument
        XMLDocument.XmlResolver = Nothing
        Try
            XMLDocument.Load(XMLAggregatFile.FullName)
            Dim MainNode As XmlNode = xmlio.GetNode(XMLDocument, "RentelinAggregatDefined")
            Dim subnodeFix As XmlNode = xmlio.GetNode(MainNode, "FIXTURES")
            Dim subnodePattern As XmlNode = xmlio.GetNode(MainNode, "PATTERN")
#Region "Import Fixture"
            ' Children of FIXTURES that convert to Nothing are skipped.
            For Each n As XmlNode In subnodeFix
                Dim f As TFixture = ObjectFromXML(n, 0)
                If f IsNot Nothing Then lstFix.Add(f)
            Next
#End Region
            'copy Fixturefiles to projectsource
            Dim ProjectUsedFixturePath As New DirectoryInfo(Path.Combine(ProjectPath.FullName, "used_fixtures"))
            If Not ProjectUsedFixturePath.Exists Then ProjectUsedFixturePath.Create()
            ' CopyTo with True overwrites fixture archives already in the project folder.
            For Each snfFile As IO.FileInfo In XMLAggregatFile.Directory.GetFiles("*.snf")
                snfFile.CopyTo(Path.Combine(ProjectUsedFixturePath.FullName, snfFile.Name), True)
            Next
            Dim FixtureTempPath As New DirectoryInfo(Path.Combine(Path.GetTempPath, "RentelinTempData"))
            For Each f As TFixture In lstFix
                SetFunctionNames(f)
                ' Only the file-name part of FixtureRessourceFile is used, so the cabinet is
                ' looked up directly inside the extracted module folder, whatever path was stored.
                If f.FixtureRessourceFile <> "" Then
                    Dim CabinetFile As New IO.FileInfo(Path.Combine(DirectoryOfExportedFixture.FullName, Path.GetFileName(f.FixtureRessourceFile)))
                    ' Each call clears the shared Content and removes its own extraction folder;
                    ' here it is used only to obtain the image fields.
                    Dim fd As TFixture = ImportFixture(CabinetFile)
                    Check16BitChannels(f)
                    f.FixtureImage = fd.FixtureImage
                    f.TempPreviewImage = fd.TempPreviewImage
                    f.TempThumbImage = fd.TempThumbImage
                End If
                ' Aggregate fixtures are marked with the Danger resource image.
                If f.IsAggregat Then f.TempImage = My.Resources.Danger
            Next

            'restore the moduldata and link it
            For Each m As TFixture In lstFix
                ' Only the first module found is linked: every other fixture in the list is added
                ' to its FixturesInModul, then Exit For stops the scan. For a list [A, M, B] where
                ' M is a module, M.FixturesInModul gains A and B.
                If TypeOf (m) Is TFixtureModul Then
                    Dim fm As TFixtureModul = m
                    'source
                    For Each s As TFixture In lstFix
                        If s IsNot m Then fm.FixturesInModul.Add(s)
                    Next
                    Exit For
                End If
            Next
            ' Refresh updates the cached Exists state before the folder is removed.
            DirectoryOfExportedFixture.Refresh()
            If DirectoryOfExportedFixture.Exists Then DirectoryOfExportedFixture.Delete(True)
            Return lstFix
        Catch ex As Exception
            Return Nothing
        Finally
            XMLDocument = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Makes function names within each parameter non-empty and distinct. An unnamed function takes
    ''' its FunctionType enum name. Non-secondary functions that share both type and name are
    ''' numbered from 1, so two named "Pan" become "Pan1" and "Pan2", while a lone one keeps "Pan".
    ''' Secondary functions get "µ" put in front of their name.
    ''' </summary>
    Private Shared Sub SetFunctionNames(ByVal F As TFixture)
        For Each P As TParameter In F.Parameters
            For Each fc As TFunction In P.Functions
                Dim fl As New List(Of TFunction)
                Dim ct As String = fc.Name
                If fc.Name = "" Then ct = [Enum].GetName(GetType(TFunctionTypes), fc.FunctionType)

                If fc.IsSecondary = False Then
                    Dim cnt As Integer = 0

                    ' The match list includes fc itself, so a count above one means a real clash.
                    ' Because it compares against fc's current name, members of a group renamed
                    ' earlier match only themselves later and keep their numbered names.
                    For Each lf As TFunction In P.Functions
                        If lf.FunctionType = fc.FunctionType And lf.IsSecondary = False Then
                            If lf.Name = fc.Name Then fl.Add(lf)
                        End If
                    Next

                    If fl.Count > 1 Then
                        For cnt = 0 To fl.Count - 1
                            fl(cnt).Name = ct & CStr(cnt + 1)
                        Next
                    Else
                        fc.Name = ct
                    End If
                Else
                    fc.Name = "µ" & ct
                End If
            Next
        Next
    End Sub
#End Region
#Region "Aggregat"
    ''' <summary>
    ''' Packs the same way as ExportModule, but also includes the given scenes as patterns.
    ''' </summary>
    Public Shared Function ExportAggregat(ByVal File As IO.FileInfo, ByVal lstFix As List(Of TFixture), ByVal lstPattern As List(Of TScene), ByVal ProjectPath As DirectoryInfo) As Boolean
        Try
            Dim PackFile As IO.FileInfo = CreateAggregatCabinet(lstFix, lstPattern, ProjectPath)

            PackFile.CopyTo(File.FullName, True)
            PackFile.Delete()
            Return True
        Catch ex As Exception
            Return False
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Unpacks an aggregate archive and appends its fixtures and patterns to retFixtures and
    ''' retPattern; both lists must already exist, and neither is cleared. Returns True after both
    ''' sections are read, and False on any failure while reading.
    ''' </summary>
    Public Shared Function ImportAggregat(ByVal File As IO.FileInfo, ByVal ProjectPath As DirectoryInfo, ByRef retFixtures As List(Of TFixture), ByRef retPattern As List(Of TScene)) As Boolean

        Dim DirectoryOfExportedFixture As DirectoryInfo = FileIO.ExtractPath(File, False, False)
        ' Returns False without touching either list when no extracted folder exists.
        If Not IO.Directory.Exists(DirectoryOfExportedFixture.FullName) Then Return False
        Dim XMLAggregatFile As New IO.FileInfo(Path.Combine(DirectoryOfExportedFixture.FullName, "aggregat.agg"))

        For Each f As IO.FileInfo In DirectoryOfExportedFixture.GetFiles("*.snf")
            Dim d As DirectoryInfo = FileIO.ExtractPath(f, False, False)
        Next
        Dim XMLDocument As New XmlDocument
        XMLDocument.XmlResolver = Nothing
        Try
            XMLDocument.Load(XMLAggregatFile.FullName)
            Dim MainNode As XmlNode = xmlio.GetNode(XMLDocument, "RentelinAggregatDefined")
            Dim subnodeFix As XmlNode = xmlio.GetNode(MainNode, "FIXTURES")
            Dim subnodePattern As XmlNode = xmlio.GetNode(MainNode, "PATTERN")
#Region "Import Fixture"
            For Each n As XmlNode In subnodeFix
                Dim f As TFixture = ObjectFromXML(n, 0)
                If f IsNot Nothing Then retFixtures.Add(f)
            Next
#End Region
            'copy Fixturefiles to projectsource
            Dim ProjectUsedFixturePath As New DirectoryInfo(Path.Combine(ProjectPath.FullName, "used_fixtures"))
            If Not ProjectUsedFixturePath.Exists Then ProjectUsedFixturePath.Create()
            For Each snfFile As IO.FileInfo In XMLAggregatFile.Directory.GetFiles("*.snf")
                snfFile.CopyTo(Path.Combine(ProjectUsedFixturePath.FullName, snfFile.Name), True)
            Next

            Dim FixtureTempPath As New DirectoryInfo(Path.Combine(Path.GetTempPath, "RentelinTempData"))
            For Each f As TFixture In retFixtures
                SetFunctionNames(f)
                ' Presets are read from a folder named after the fixture's resource file under
                ' RentelinTempData in the temp path.
                PresetsToFixture(f, New DirectoryInfo(Path.Combine(FixtureTempPath.FullName, Path.GetFileName(f.FixtureRessourceFile))))
                Check16BitChannels(f)
                If f.IsAggregat Then f.TempImage = My.Resources.Danger
            Next

            ' Patterns come from the PATTERN children through SceneFromXML; nodes that give
            ' Nothing are skipped.
            For Each n As XmlNode In subnodePattern
                Dim sc As TScene = SceneFromXML(n)
                If sc IsNot Nothing Then retPattern.Add(sc)
            Next
            Return True
        Catch ex As Exception
            Return False
        Finally
            XMLDocument = Nothing
        End Try
    End Function
#End Region
End Class
