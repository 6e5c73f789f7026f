Imports FennoZa

Module FixtureLibrary

#Region "FixtureLib"
    Public Class TFixtureTypes
        Public GroupName As String
        Public Path As String
        Public ProtoTypeFixtures As New List(Of FennoZa.TFixture)
    End Class


    ''' <summary>
    ''' Init appends to this list and never clears it.
    ''' </summary>
    Private LibByGroup As New List(Of TFixtureTypes)

    ''' <summary>
    ''' Liste aller Fixtures gruppiert
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LibraryByGroups() As List(Of TFixtureTypes)
        Get
            Return LibByGroup
        End Get
    End Property

    Public Sub Init(ByVal DeviceLibraryPath As String)
        Dim diLib As New IO.DirectoryInfo(DeviceLibraryPath)

        'DeviceLibrary Paths: find first directories with files:
        ScanLib(diLib, LibByGroup, "*.snf")

        'load models and thumbnails
        For Each md As TFixtureTypes In LibByGroup
            Dim path As String = md.Path
            Dim di As New IO.DirectoryInfo(path)
            Dim filist() As IO.FileInfo = di.GetFiles("*.snf")
            For Each fi As IO.FileInfo In filist

                Dim modl As TFixture = FennoZa.FileIO.ImportFixture(fi, 0)

                'Add fixture to model array
                If Not modl Is Nothing Then
                    Dim bmp As Image = modl.TempThumbImage
                    If bmp Is Nothing Then
                        ' Fixtures without a thumbnail get the built-in placeholder image.
                        modl.TempThumbImage = My.Resources.NoThumbnail
                    End If
                    md.ProtoTypeFixtures.Add(modl)
                    ' ExportAggregat relies on this full path lying under LibPath.
                    modl.FullFilename = fi.FullName
                End If
            Next

        Next
        'Temporäre Dateien löschen:
        Dim TempPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "RentelinTempData")
        Dim tmpdir As New IO.DirectoryInfo(TempPath)
        Try
            ' A temp folder that does not exist (a fresh machine) needs no clean-up.
            If tmpdir.Exists Then tmpdir.Delete(True)
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        End Try

    End Sub



    ''' <summary>
    ''' A folder holding at least one matching file becomes one group, named after the folder, and
    ''' its subfolders are not scanned. Folders without matches are descended into, e.g.
    ''' library\Pumps\A.snf gives group "Pumps".
    ''' </summary>
    Private Sub ScanLib(ByVal StartPath As IO.DirectoryInfo, ByVal AreaList As List(Of TFixtureTypes), ByVal Pattern As String)

        Dim flist() As IO.FileInfo = StartPath.GetFiles(Pattern)
        If flist.Length > 0 Then
            'Suchmuster gefunden, ab hier haben wir eine Gerätetype:
            Dim md As New TFixtureTypes
            md.Path = StartPath.FullName
            md.GroupName = StartPath.Name
            AreaList.Add(md)
        Else
            'Enters all Subdirs with recursion:
            Dim dirs() As IO.DirectoryInfo = StartPath.GetDirectories
            For Each di As IO.DirectoryInfo In dirs
                ScanLib(di, AreaList, Pattern)
            Next
        End If

    End Sub

#End Region

End Module
