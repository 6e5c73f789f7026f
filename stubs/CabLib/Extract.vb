' Replacement (stand-in) for CabLib's Extract class. It unpacks the ZIP archives that Compress
' in this library writes (System.IO.Compression). Microsoft cabinet (.cab, "MSCF") archives are
' recognised and refused with a NotSupportedException.
Namespace CabLib

    Public Class Extract

        Private _archive As ZipArchive
        Private _stream As FileStream

        ''' <summary>
        ''' Unpacks every entry of archivePath into destFolder (created if missing), keeping the
        ''' folder structure and overwriting files that exist. Entries that would land outside
        ''' destFolder are refused.
        ''' </summary>
        Public Sub ExtractFile(archivePath As String, destFolder As String)
            If String.IsNullOrEmpty(archivePath) Then Throw New ArgumentNullException(NameOf(archivePath))
            If String.IsNullOrEmpty(destFolder) Then Throw New ArgumentNullException(NameOf(destFolder))
            CleanUp()
            _stream = New FileStream(archivePath, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim sig(3) As Byte
            Dim n As Integer = _stream.Read(sig, 0, 4)
            _stream.Position = 0
            If n = 4 AndAlso sig(0) = &H4D AndAlso sig(1) = &H53 AndAlso sig(2) = &H43 AndAlso sig(3) = &H46 Then
                CleanUp()
                Throw New NotSupportedException("Microsoft cabinet archives are not supported; this CabLib replacement reads ZIP archives: " & archivePath)
            End If
            _archive = New ZipArchive(_stream, ZipArchiveMode.Read)

            Dim root As String = Directory.CreateDirectory(destFolder).FullName
            root = root.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
            For Each entry As ZipArchiveEntry In _archive.Entries
                Dim parts As String() = entry.FullName.Split(New Char() {"/"c, "\"c}, StringSplitOptions.RemoveEmptyEntries)
                If parts.Length = 0 Then Continue For
                Dim target As String = Path.GetFullPath(Path.Combine(root, String.Join(Path.DirectorySeparatorChar.ToString(), parts)))
                If Not target.StartsWith(root, StringComparison.Ordinal) Then
                    Throw New IOException("Archive entry points outside the destination: " & entry.FullName)
                End If
                If entry.FullName.EndsWith("/") OrElse entry.FullName.EndsWith("\") Then
                    Directory.CreateDirectory(target)
                    Continue For
                End If
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                Using src As Stream = entry.Open(), dst As New FileStream(target, FileMode.Create, FileAccess.Write)
                    src.CopyTo(dst)
                End Using
                Try
                    File.SetLastWriteTime(target, entry.LastWriteTime.DateTime)
                Catch ex As Exception
                End Try
            Next
        End Sub

        ''' <summary>Closes the archive opened by the last ExtractFile. Safe to call more than once.</summary>
        Public Sub CleanUp()
            If _archive IsNot Nothing Then
                _archive.Dispose()
                _archive = Nothing
            End If
            If _stream IsNot Nothing Then
                _stream.Dispose()
                _stream = Nothing
            End If
        End Sub

    End Class

End Namespace
