' Reads the header that TExportStreamWECS writes and exposes its fields as read-only properties;
' no stream records are read. All parsing happens once in the constructor, so the property values
' never change afterwards.
Imports System.IO
Imports System.Drawing.Imaging


Public Class TImportStreamWECS

    Private _Version As Short
    Private _SubVersion As Short
    Private _ShowName As String
    Private _ShowLenght As Double
    Private _HasAudio As Boolean
    Private _AudioStartTime As Double
    Private _AudioFileTitle As String
    Private _AudioVolumen As Byte
    Private _TimeCodeOffset As Double


    ''' <summary>
    ''' Any read error is swallowed. A missing or unreadable file leaves the properties at their
    ''' defaults (zero, False, Nothing for strings), or with only the fields set before the failure.
    ''' </summary>
    Public Sub New(ByVal File As FileInfo)

        ' Call OpenStream-Sub for initialization an open DMXStream-File
        Try
            OpenStream(File)
        Catch ex As Exception
            ' Errors while reading the file are ignored
        End Try

    End Sub


    Private Sub OpenStream(ByVal File As FileInfo)

        ' Initialize FileStream and
        ' Create StreamBuffer
        Dim fs As New FileStream(File.FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        ' 101 bytes cover the fixed part up to offset 98. The count Read returns isn't checked, so
        ' a shorter file leaves the rest zero instead of failing.
        Dim StreamBuffer As Byte() = New Byte(100) {}
        Dim FileIndicator1, FileIndicator2 As Byte
        fs.Read(StreamBuffer, 0, StreamBuffer.Length)
        fs.Close() : fs.Dispose()
        fs = Nothing

        FileIndicator1 = StreamBuffer(0)
        FileIndicator2 = StreamBuffer(1)

        ' Both marker bytes must match what the export writes; otherwise every property keeps its
        ' default.
        If FileIndicator1 <> 79 Then Exit Sub
        If FileIndicator2 <> 65 Then Exit Sub

        _Version = System.BitConverter.ToInt16(StreamBuffer, 2)
        _SubVersion = System.BitConverter.ToInt16(StreamBuffer, 4)

        _ShowName = ""
        ' Zero bytes are skipped anywhere in the field, not only at the end, so the export's
        ' padding disappears.
        For i As Integer = 0 To 39
            If (StreamBuffer(i + 6) <> 0) Then _ShowName += Chr(StreamBuffer(i + 6))
        Next

        Dim ShowLenghtHour As Byte = StreamBuffer(46)
        Dim ShowLenghtMinute As Byte = StreamBuffer(47)
        Dim ShowLenghtSecond As Byte = StreamBuffer(48)
        ' Frame 0 is assumed, and the value includes the extra second the export adds.
        _ShowLenght = TimeCode.ToSeconds(New TimeCode(ShowLenghtHour, ShowLenghtMinute, ShowLenghtSecond, 0, 25))

        Dim HasAudio As Byte = StreamBuffer(49)
        If (HasAudio = 1) Then
            _HasAudio = True
        Else
            _HasAudio = False
        End If

        _AudioFileTitle = ""
        For i As Integer = 50 To 89
            If (StreamBuffer(i) <> 0) Then _AudioFileTitle += Chr(StreamBuffer(i))
        Next

        Dim AudioStartTime As Integer = System.BitConverter.ToInt32(StreamBuffer, 90)
        ' Milliseconds back to seconds: 12345 becomes 12.345.
        _AudioStartTime = AudioStartTime / 1000

        _AudioVolumen = StreamBuffer(94)

        Dim TimecodeOffsetHour As Byte = StreamBuffer(95)
        Dim TimecodeOffsetMinute As Byte = StreamBuffer(96)
        Dim TimecodeOffsetSecond As Byte = StreamBuffer(97)
        Dim TimecodeOffsetFrame As Byte = StreamBuffer(98)
        _TimeCodeOffset = TimeCode.ToSeconds(New TimeCode(TimecodeOffsetHour, TimecodeOffsetMinute, TimecodeOffsetSecond, TimecodeOffsetFrame, 25))

    End Sub


    Public ReadOnly Property Version() As Short
        Get
            Return _Version
        End Get
    End Property
    Public ReadOnly Property SubVersion() As Short
        Get
            Return _SubVersion
        End Get
    End Property
    Public ReadOnly Property ShowName() As String
        Get
            Return _ShowName
        End Get
    End Property
    Public ReadOnly Property ShowLenght() As Double
        Get
            Return _ShowLenght
        End Get
    End Property
    Public ReadOnly Property HasAudio() As Boolean
        Get
            Return _HasAudio
        End Get
    End Property
    Public ReadOnly Property AudioStartTime() As Double
        Get
            Return _AudioStartTime
        End Get
    End Property
    Public ReadOnly Property AudioFileTitle() As String
        Get
            Return _AudioFileTitle
        End Get
    End Property
    Public ReadOnly Property AudioVolumen() As Byte
        Get
            Return _AudioVolumen
        End Get
    End Property
    Public ReadOnly Property TimeCodeOffset() As Double
        Get
            Return _TimeCodeOffset
        End Get
    End Property


End Class
