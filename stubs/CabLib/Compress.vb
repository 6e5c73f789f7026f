' Replacement (stand-in) for CabLib's Compress class. The archive it writes is a ZIP file
' (System.IO.Compression, deflate), not a Microsoft cabinet; Extract in this library reads it back.
Namespace CabLib

    Public Class Compress

        ''' <summary>
        ''' Packs the files of folder into the archive file archivePath (overwritten if present).
        ''' Entry names are the paths relative to folder, with "/" between folders.
        ''' filter: wildcard pattern for file names ("" or Nothing = all files, e.g. "*.xml").
        ''' topLevelOnly: True packs only the files directly in folder, False includes subfolders.
        ''' fileNamesOnly: True stores every file under its bare name (no folder part).
        ''' splitSize: 0 = one archive; splitting archives is not supported by this replacement.
        ''' </summary>
        Public Sub CompressFolder(folder As String, archivePath As String, filter As String, topLevelOnly As Boolean, fileNamesOnly As Boolean, splitSize As Integer)
            If String.IsNullOrEmpty(folder) Then Throw New ArgumentNullException(NameOf(folder))
            If String.IsNullOrEmpty(archivePath) Then Throw New ArgumentNullException(NameOf(archivePath))
            If splitSize <> 0 Then Throw New NotSupportedException("Split archives are not supported.")
            Dim root As New DirectoryInfo(folder)
            If Not root.Exists Then Throw New DirectoryNotFoundException("Folder not found: " & folder)
            Dim pattern As String = If(String.IsNullOrEmpty(filter), "*", filter)
            Dim searchIn As SearchOption = If(topLevelOnly, SearchOption.TopDirectoryOnly, SearchOption.AllDirectories)
            Dim rootPath As String = root.FullName.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
            Dim archiveFull As String = Path.GetFullPath(archivePath)

            Dim files As New List(Of FileInfo)(root.GetFiles(pattern, searchIn))
            files.Sort(Function(a, b) String.CompareOrdinal(a.FullName, b.FullName))

            Dim dir As String = Path.GetDirectoryName(archiveFull)
            If Not String.IsNullOrEmpty(dir) Then Directory.CreateDirectory(dir)
            ' Written to a temporary file first, so an archive inside the packed folder is not packed into itself.
            Dim tmp As String = archiveFull & ".tmp" & Guid.NewGuid().ToString("N")
            Try
                Using fs As New FileStream(tmp, FileMode.CreateNew, FileAccess.Write)
                    Using zip As New ZipArchive(fs, ZipArchiveMode.Create)
                        Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                        For Each f As FileInfo In files
                            If String.Equals(f.FullName, archiveFull, StringComparison.Ordinal) Then Continue For
                            Dim name As String
                            If fileNamesOnly Then
                                name = f.Name
                            Else
                                name = f.FullName.Substring(rootPath.Length).Replace(Path.DirectorySeparatorChar, "/"c).Replace("\"c, "/"c)
                            End If
                            If Not names.Add(name) Then Throw New IOException("Two files would share the archive name " & name)
                            Dim entry As ZipArchiveEntry = zip.CreateEntry(name, CompressionLevel.Optimal)
                            entry.LastWriteTime = f.LastWriteTime
                            Using src As FileStream = f.OpenRead(), dst As Stream = entry.Open()
                                src.CopyTo(dst)
                            End Using
                        Next
                    End Using
                End Using
                If File.Exists(archiveFull) Then File.Delete(archiveFull)
                File.Move(tmp, archiveFull)
            Finally
                If File.Exists(tmp) Then File.Delete(tmp)
            End Try
        End Sub

    End Class

End Namespace
