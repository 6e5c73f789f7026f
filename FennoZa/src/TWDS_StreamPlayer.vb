' Reads a file of timed frames and, for a given song position, returns the frame payload due then.
' OpenStream opens the file and checks its header. Play and Clock then locate records through
' FindPointInStream, which walks forward from the shared cursor StartID. Each record is a 6-byte
' prefix (Int32 time in milliseconds, Int16 payload length) followed by its payload. Clock is
' meant to be called repeatedly with the advancing position.
Imports System
Imports System.IO
Partial Public Class TWDS_StreamPlayer

    Const FirstByteInStreamIndex As Long = 17507

    Dim FileStream As FileStream

    ''' <summary>
    ''' Scan cursor kept between calls so that forward playback only walks onward; -1 marks that the
    ''' scan ran past the file end.
    ''' </summary>
    Dim StartID As Long

    Dim CurrentIndexInStream As Long
    Dim CurrentTimeInStream As Double

    ''' <summary>
    ''' Compared with each new position so that a jump of more than one second restarts the scan.
    ''' </summary>
    Dim LastSongPosition As Double

    Dim XTimeInStream As Double

    Public ReadOnly Property Version As Short
    Public ReadOnly Property SubVersion As Short
    Public ReadOnly Property ShowName As String
    Public ReadOnly Property AudioSupported As Boolean
    Public ReadOnly Property AudioFile As String
    Public ReadOnly Property AudioStartTime As Double
    Public ReadOnly Property TimeCodeOffset As TimeCode
    Public ReadOnly Property ShowLength As TimeCode
    Public ReadOnly Property AudioVolume As Single

    Dim _AudioDistanceMeter As Single

    Public Property AudioDistanceMeter() As Single
        Get
            Return _AudioDistanceMeter
        End Get
        Set(ByVal value As Single)
            _AudioDistanceMeter = value
        End Set
    End Property

    '##########################################################################

    Public Sub Dispose()
        Me.CloseStream()
    End Sub

    Public Function OpenStream(ByVal File As FileInfo) As Boolean

        ' Releases any earlier file first, so only one handle is held.
        Me.CloseStream()

        Me.FileStream = New System.IO.FileStream(File.FullName, FileMode.Open, FileAccess.Read)

        If Me.FileStream Is Nothing Then Return False

        ' A failed header check closes the file again, leaving FileStream as Nothing.
        If Read_WDS_Header(Me.FileStream) = False Then
            Me.CloseStream()
            Return False
        End If

        Return True

    End Function
    Private Sub CloseStream()
        If Me.FileStream IsNot Nothing Then
            Me.FileStream.Dispose()
            Me.FileStream.Close()
        End If
        Me.FileStream = Nothing
    End Sub

    ''' <summary>
    ''' Restarts the scan at the first record and returns False when no record is stamped at or
    ''' after Songposition.
    ''' </summary>
    Public Function Play(ByVal Songposition As Double) As Boolean

        StartID = FirstByteInStreamIndex
        LastSongPosition = Songposition


        Dim StreamIndex As Long = Me.FindPointInStream(Songposition)

        If StreamIndex = -1 Then Return False

        Me.CurrentIndexInStream = StreamIndex
        Me.CurrentTimeInStream = Songposition
        Return True

    End Function
    Public Sub [Stop]()

    End Sub
    Public Sub Pause()

    End Sub


    Public Function Clock(ByVal SongPosition As Double) As Byte()

        ' A small backward step returns no frame instead of rescanning; e.g. last served 10.0 and
        ' requested 9.4 gives Nothing.
        If SongPosition < Me.CurrentTimeInStream AndAlso Me.CurrentTimeInStream - SongPosition <= 1.0R Then
            'We never should have higher rates as 25Hz = 40ms.
            Return Nothing
        End If

        ' Frames are taken earlier by the sound's travel time, and positions that fall below zero
        ' after the shift give no frame.
        Dim AudioLatency As Double = _AudioDistanceMeter / 343.0R '343m/s is the speed of sound.
        SongPosition -= AudioLatency '-> 2m = 5ms ; 20m = 58ms ; 50m = 145ms
        If SongPosition < 0 Then Return Nothing

        ' A jump of more than one second either way resets the cursor to the first record; smaller
        ' forward moves continue from it.
        If Math.Abs(SongPosition - LastSongPosition) > 1.0R Then
            Me.StartID = FirstByteInStreamIndex
            Me.FindPointInStream(SongPosition)

        End If

        Me.LastSongPosition = SongPosition


        ' The cursor stays on the found record, so repeated calls near the same time scan only a
        ' few records.
        Dim StreamIndex As Long = Me.FindPointInStream(SongPosition)

        If StreamIndex = -1 Then Return Nothing

        Me.CurrentIndexInStream = StreamIndex
        Me.CurrentTimeInStream = SongPosition
        Dim d() As Byte = Me.ReadFrame(Me.CurrentIndexInStream)

        If d Is Nothing Then Return Nothing


        If Math.Abs(SongPosition - Me.XTimeInStream) > 1.0R Then
            Debug.Print(Math.Abs(SongPosition - Me.XTimeInStream))
            Me.XTimeInStream = SongPosition
        End If

        Return d

    End Function

    'Return the Byte index in stream where time is >songposition
    Private Function FindPointInStream(ByVal SongPosition As Double) As Long
        ' Steps the cursor by payload length plus 6; e.g. a record at 17507 with length 100 leads
        ' to the next at 17613.
        Dim t As Double


        t = 0

        Dim streamLength As Integer
        Dim streamCount As Long
        Dim streamTime As Double
        Dim streamLen As Short

        streamTime = 0
        streamLen = 0

        Do

            streamCount = 0

            streamLen = 0

            ' Past the end the cursor becomes -1 and stays so until Play or a jump resets it.
            If Me.StartID > Me.FileStream.Length - 1 Then
                Me.StartID = -1
                Exit Do
            ElseIf Me.StartID = -1 Then
                Exit Do
            End If

            Me.FileStream.Position = Me.StartID

            Dim lenbytes(5) As Byte

            Me.FileStream.Read(lenbytes, 0, 6)

            streamLength = BitConverter.ToInt32(lenbytes, 0)
            streamLen = BitConverter.ToInt16(lenbytes, 4)

            'Divide by 1000 to get seconds
            streamTime = streamLength / 1000.0R

            t = streamTime
            streamCount = streamLen

            If streamTime >= SongPosition Then
                Exit Do
            Else
                Me.StartID += streamLen + 6
            End If

        Loop

        Return Me.StartID

    End Function

    'Return A complete frame of the datastream at givven Byte index in Stream
    Private Function ReadFrame(ByVal StartByIndexInStream As Long) As Byte()
        ' The end-of-file marker from the scan yields no frame.
        If StartByIndexInStream = -1 Then Return Nothing

        Me.FileStream.Position = StartByIndexInStream

        Dim lenbytes(5) As Byte

        Me.FileStream.Read(lenbytes, 0, 6)

        Dim streamLength As Integer = BitConverter.ToInt32(lenbytes, 0)
        Dim streamLen As Short = BitConverter.ToInt16(lenbytes, 4)

        ' The buffer is sized from the length field, so a length of 0 gives an empty array.
        Dim WDSFrame(streamLen - 1) As Byte

        Me.FileStream.Read(WDSFrame, 0, streamLen)

        Return WDSFrame

    End Function

End Class
