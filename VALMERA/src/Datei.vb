' Reads and writes project folders and fixture-aggregate files as XML through the xmlio helpers.
' Project_Save writes the engine's digital-input settings to wecs_config.xml, and writes
' project.weps with a WEPS_PROJECT_2.0 root holding a project node the engine fills. Project_Load
' reverses this: it sets Common.PROJECT, then the engine's project path, then runs ReorgAfterLoad.
' The aggregate export and import store fixture files as paths relative to the library folder in
' My.Settings. As a result, both sides must use the same library layout. Errors inside the Try
' blocks are shown in a message box rather than thrown.
Imports FennoZa

Module Datei


    Public Sub Project_Save(ByVal Folder As IO.DirectoryInfo, ByVal _Engine As TEngine)
        Dim filei = New IO.FileInfo(IO.Path.Combine(Folder.FullName, "wecs_config.xml"))
        ' This call sits outside the Try, so its exceptions reach the caller instead of the
        ' message box.
        _Engine.DigitalInputs.Save(filei)


        Dim XmlD As New Xml.XmlDocument
        Try
            Dim FirstNode As Xml.XmlNode = xmlio.CreateFirstNode(XmlD, "WEPS_PROJECT_2.0")
            Dim projectNode As Xml.XmlNode = xmlio.AddNode(FirstNode, "project")
            _Engine.Project_Save(projectNode)

            XmlD.AppendChild(FirstNode)
            ' project.weps is only touched after the engine has filled the whole tree, so an
            ' exception during _Engine.Project_Save leaves the previous file in place.
            Dim fi = New IO.FileInfo(IO.Path.Combine(Folder.FullName, "project.weps"))
            If fi.Exists Then fi.Delete()
            XmlD.Save(fi.FullName)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            XmlD = Nothing
        End Try
    End Sub

    Public Sub Project_Load(ByVal Folder As IO.DirectoryInfo, ByVal _Engine As TEngine)
        Dim filei = New IO.FileInfo(IO.Path.Combine(Folder.FullName, "wecs_config.xml"))
        If filei.Exists Then _Engine.DigitalInputs.Load(filei)

        Cursor.Current = Cursors.WaitCursor

        Dim XmlD As New Xml.XmlDocument
        ' Without a resolver, loading does not fetch external resources such as a referenced DTD.
        XmlD.XmlResolver = Nothing
        Try


            Dim fi = New IO.FileInfo(IO.Path.Combine(Folder.FullName, "project.weps"))
            ' Every early exit leaves Common.PROJECT unchanged, and the Finally block still
            ' restores the cursor.
            If Not fi.Exists Then Exit Sub

            XmlD.Load(fi.FullName)

            Dim FirstNode As Xml.XmlNode = xmlio.GetNode(XmlD, "WEPS_PROJECT_2.0")
            If FirstNode Is Nothing Then Exit Sub

            Dim projectNode As Xml.XmlNode = xmlio.GetNode(FirstNode, "project")
            If projectNode Is Nothing Then Exit Sub

            Common.PROJECT = _Engine.Project_Load(projectNode)
            If Common.PROJECT Is Nothing Then Exit Sub
            _Engine.CurrentProjectPath = Folder
            ' CurrentProjectPath is set before ReorgAfterLoad, which receives the same folder.
            _Engine.ReorgAfterLoad(Folder)

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            XmlD = Nothing
            Cursor.Current = Cursors.Default
        End Try
    End Sub


    Public Sub ExportAggregat(ByVal AGG As TWPSAggregat, ByVal File As IO.FileInfo)

        Dim xmlD As New Xml.XmlDocument
        Try
            Dim FirstNode As Xml.XmlNode = xmlio.CreateFirstNode(xmlD, "WEPS_Aggregat")

            Dim flist As Xml.XmlNode = xmlio.AddNode(FirstNode, "Fixtures")
            xmlio.AddAttribute(flist, "AggName", AGG.Name)
            For Each f As FennoZa.TFixture In AGG.TempListFixtures
                Dim fxnode As Xml.XmlNode = xmlio.AddNode(flist, "entry")
                ' Strips the library prefix by its length, keeping the leading separator: with
                ' LibPath L, the file L\Movers\a.snf becomes \Movers\a.snf. ImportAggregat
                ' rebuilds the full path by plain concatenation, and this assumes every fixture
                ' lies under LibPath.
                Dim fxpath As String = Right(f.FullFilename, f.FullFilename.Length - My.Settings.LibPath.Length)
                xmlio.AddAttribute(fxnode, "File", fxpath)
            Next


            xmlD.AppendChild(FirstNode)
            xmlD.Save(File.FullName)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            xmlD = Nothing
        End Try
    End Sub
    Public Function ImportAggregat(ByVal File As IO.FileInfo) As TWPSAggregat
        Dim FixtureFilesList As New List(Of String)
        Dim AggName As String = ""

        Dim xmlD As New Xml.XmlDocument
        xmlD.XmlResolver = Nothing
        Try
            xmlD.Load(File.FullName)
            Dim FirstNode As Xml.XmlNode = xmlio.GetNode(xmlD, "WEPS_Aggregat")
            If FirstNode Is Nothing Then Return Nothing

            Dim FxList As Xml.XmlNode = xmlio.GetNode(FirstNode, "Fixtures")
            xmlio.GetAttribute(FxList, "AggName", AggName)
            If Not FxList Is Nothing Then
                ' Every child node of Fixtures is read as an entry with a File attribute.
                For Each node As Xml.XmlNode In FxList
                    Dim FxFile As String = ""
                    xmlio.GetAttribute(node, "File", FxFile)
                    Dim filename As String = My.Settings.LibPath & FxFile
                    FixtureFilesList.Add(filename)
                Next
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        Finally
            xmlD = Nothing

        End Try

        ' Fixtures are imported only after the XML is released, and imports that return Nothing
        ' are skipped. The aggregate can therefore hold fewer fixtures than entries, or none at
        ' all.
        Dim aggregat_filled As New TWPSAggregat
        aggregat_filled.Name = AggName
        For Each filename As String In FixtureFilesList
            Dim fi As New IO.FileInfo(filename)
            Dim fx As FennoZa.TFixture = FennoZa.FileIO.ImportFixture(fi, 0)
            If Not fx Is Nothing Then
                aggregat_filled.TempListFixtures.Add(fx)
            End If
        Next
        Return aggregat_filled
    End Function

End Module
