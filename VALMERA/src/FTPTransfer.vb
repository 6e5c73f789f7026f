''' <summary>
''' Uploads files to the controller by FTP (binary, passive mode, anonymous login unless a user is
''' set).
''' </summary>
Public Class FTPTransfer

    Public Property UserName As String = "anonymous"
    Public Property Password As String = ""
    Public Property TimeoutMs As Integer = 30000

    ''' <summary>
    ''' Uploads one file to the given URL (ftp://host/path/name). Errors are thrown to the caller.
    ''' </summary>
    Public Sub Upload(ByVal Url As String, ByVal File As IO.FileInfo)
        Dim req As Net.FtpWebRequest = DirectCast(Net.WebRequest.Create(Url), Net.FtpWebRequest)
        req.Method = Net.WebRequestMethods.Ftp.UploadFile
        req.Credentials = New Net.NetworkCredential(UserName, Password)
        req.UseBinary = True
        req.UsePassive = True
        req.KeepAlive = False
        req.Timeout = TimeoutMs

        Dim data As Byte() = IO.File.ReadAllBytes(File.FullName)
        req.ContentLength = data.Length
        Using s As IO.Stream = req.GetRequestStream()
            s.Write(data, 0, data.Length)
        End Using

        Using resp As Net.FtpWebResponse = DirectCast(req.GetResponse(), Net.FtpWebResponse)
            Debug.Print("FTP " & File.Name & ": " & resp.StatusDescription)
        End Using
    End Sub

End Class
