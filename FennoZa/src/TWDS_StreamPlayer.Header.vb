Imports System
Imports System.IO
Partial Public Class TWDS_StreamPlayer

    ''' <summary>
    ''' Reads the header written by TExportStreamWECS.CreateHeader (the same offsets
    ''' TImportStreamWECS reads): file indicator "OA", version, sub version, 40-byte show name,
    ''' show length h/m/s, audio flag, 40-byte audio file title, audio start in ms, volume 0-100 and
    ''' the time code offset h/m/s/f at 25 fps. False if the file is shorter than the header or the
    ''' indicator does not match. The stream is left at the first frame record.
    ''' </summary>
    Private Function Read_WDS_Header(ByVal fs As FileStream) As Boolean
        Dim StreamBuffer As Byte() = New Byte(98) {}
        fs.Seek(0, SeekOrigin.Begin)
        If fs.Read(StreamBuffer, 0, StreamBuffer.Length) < StreamBuffer.Length Then Return False
        If StreamBuffer(0) <> 79 Or StreamBuffer(1) <> 65 Then Return False
        If fs.Length < FirstByteInStreamIndex Then Return False

        _Version = BitConverter.ToInt16(StreamBuffer, 2)
        _SubVersion = BitConverter.ToInt16(StreamBuffer, 4)

        _ShowName = ""
        For i As Integer = 0 To 39
            If StreamBuffer(i + 6) <> 0 Then _ShowName += Chr(StreamBuffer(i + 6))
        Next

        _ShowLength = New TimeCode(StreamBuffer(46), StreamBuffer(47), StreamBuffer(48), 0, 25)
        _AudioSupported = (StreamBuffer(49) = 1)

        _AudioFile = ""
        For i As Integer = 50 To 89
            If StreamBuffer(i) <> 0 Then _AudioFile += Chr(StreamBuffer(i))
        Next

        _AudioStartTime = BitConverter.ToInt32(StreamBuffer, 90) / 1000
        _AudioVolume = StreamBuffer(94)
        _TimeCodeOffset = New TimeCode(StreamBuffer(95), StreamBuffer(96), StreamBuffer(97), StreamBuffer(98), 25)

        fs.Seek(FirstByteInStreamIndex, SeekOrigin.Begin)
        Return True
    End Function

End Class
