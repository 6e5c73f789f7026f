''' <summary>
''' Caches images in memory by string key, in a private list of structures. GetImage returns the
''' cached image for a key; on a miss it loads the file from disk, keeps only a 64 by 64 thumbnail
''' and caches it under the key. The public AddImage stores a caller's image as given. Reset
''' disposes the cached images and starts an empty list.
''' </summary>
Public Class TConntentMemory
    Private Structure tpImageList
        Dim FileName As String
        Dim objImage As Drawing.Image
        Dim Name As String
    End Structure
    Private lstImage As New List(Of tpImageList)
    Public Sub New()
    End Sub
    Public Sub Reset()
        Dim tmp As TConntentMemory.tpImageList
        For Each tmp In lstImage
            ' Each structure is copied per iteration, but objImage still refers to the cached
            ' image, so this disposes the image itself.
            If tmp.objImage IsNot Nothing Then tmp.objImage.Dispose()
            tmp.objImage = Nothing
        Next
        lstImage.Clear()
        lstImage = Nothing
        lstImage = New List(Of tpImageList)
    End Sub
    Public Sub AddImage(ByVal Key As String, ByVal Image As System.Drawing.Image)
        Dim tmp As TConntentMemory.tpImageList
        Dim Found As Boolean = False
        For Each tmp In lstImage
            If tmp.Name = Key Then
                Found = True
                Exit For
            End If
        Next
        ' For an existing key the earlier entry stays, and the ignored image is never disposed by
        ' Reset.
        If Found = False Then
            tmp = New TConntentMemory.tpImageList
            tmp.FileName = Key
            tmp.Name = Key
            tmp.objImage = Image
            lstImage.Add(tmp)
        End If
    End Sub
    Public Function GetImage(ByVal FullFileName As String, ByVal Key As String) As System.Drawing.Image
        Dim tmp As TConntentMemory.tpImageList
        For Each tmp In lstImage
            If tmp.Name = Key Then
                Return tmp.objImage
            End If
        Next
        ' A missing or unreadable file returns Nothing and caches nothing, so later calls with
        ' that key try the disk again.
        Return AddImage(New System.IO.FileInfo(FullFileName), Key)
    End Function
    Private Function AddImage(ByVal File As System.IO.FileInfo, ByVal Key As String) As System.Drawing.Image
        If Not File.Exists Then
            Return Nothing
        End If
        Try
            Dim IMG As System.Drawing.Image = System.Drawing.Image.FromFile(File.FullName, True)
            Dim iThumb As System.Drawing.Image = IMG.GetThumbnailImage(64, 64, Nothing, Nothing)
            ' Disposing the full image at once also releases the file that FromFile keeps open.
            IMG.Dispose()
            IMG = Nothing
            If iThumb Is Nothing = False Then
                Dim tmp As New TConntentMemory.tpImageList
                tmp.FileName = File.FullName
                tmp.objImage = iThumb
                tmp.Name = Key
                lstImage.Add(tmp)
            End If
            Return iThumb
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
