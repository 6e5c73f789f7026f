' Loads an audio file into a BASS playback channel and can also build waveform tables. For the
' tables, a second decode-only channel is scanned once, keeping one peak byte (0–255) per 20 ms
' interval for the left and right channel. The tables feed the drawing methods, which render
' either a whole-song bitmap or a time window drawn into a caller's Graphics. Playback calls all
' act on _SongHandle, and _State tracks NotLoaded, Stop, Play and Pause. LoadFromFile has to
' succeed first, because it sets the handle, the length values and the tables.
Imports Un4seen.Bass
Imports Un4seen.BassWasapi
Imports Un4seen.Bass.AddOn.Wma
Public Class BassAudioStream

    ''' <summary>
    ''' One byte per 20 ms interval, holding the scaled peak level; stays Nothing when no scan has
    ''' run on this object.
    ''' </summary>
    Private WaveBufferL As Byte()
    Private WaveBufferR As Byte()
    ''' <summary>
    ''' Interval count taken from the playback channel's length; the image methods use it as their
    ''' loop bound rather than the array length.
    ''' </summary>
    Private AudioBufferLen As Long
    Private _SongLenght As Double 'In Second
    Private _State As SongPlayState = SongPlayState.Song_NotLoaded
    ''' <summary>
    ''' Copy of PlayChannel used by every playback, volume, level and position call.
    ''' </summary>
    Private _SongHandle As Integer
    Private PlayChannel As Integer
    ''' <summary>
    ''' Decode-only channel that exists only during the scan in LoadFromFile.
    ''' </summary>
    Private ScanChan As Integer


    Public Enum SongPlayState As Byte
        Song_NotLoaded = 0
        Song_Stop = 1
        Song_Play = 2
        Song_Pause = 3
    End Enum

    Public Sub Dispose()
        ' An Integer compared with Nothing is compared with 0, the value BASS returns for no
        ' handle. Both free calls are made because the channel may come from either the stream
        ' loader or the music loader.
        If PlayChannel <> Nothing Then
            Un4seen.Bass.Bass.BASS_StreamFree(PlayChannel)
            Un4seen.Bass.Bass.BASS_MusicFree(PlayChannel)
        End If
        If ScanChan <> Nothing Then
            Un4seen.Bass.Bass.BASS_StreamFree(ScanChan)
        End If
    End Sub

    Public Function LoadFromFile(File As System.IO.FileInfo, WithoutScanning As Boolean) As Boolean
        Dim Filename As String
        Dim IntervalLenght As Single = 20.0F '20 Millisekunden sind ein Intervall

        Filename = File.FullName
        'Zuerst einen Stream erstellen
        PlayChannel = Bass.BASS_StreamCreateFile(Filename, 0, 0, BASSFlag.BASS_STREAM_PRESCAN)
        If PlayChannel = Nothing Then
            PlayChannel = Bass.BASS_MusicLoad(File.FullName, 0, 0, (BASSFlag.BASS_MUSIC_PRESCAN Or BASSFlag.BASS_MUSIC_POSRESET Or BASSFlag.BASS_MUSIC_RAMPS), 0)
        End If
        'Jetzt auch Wma versuchen
        If PlayChannel = Nothing Then
            PlayChannel = BassWma.BASS_WMA_StreamCreateFile(Filename, 0, 0, BASSFlag.BASS_STREAM_PRESCAN)
        End If

        If PlayChannel = Nothing Then Return False

        'Sekunden zu Millisekunden und durch das Maß Teilen
        Dim Bufferlen As Integer = Bass.BASS_ChannelBytes2Seconds(PlayChannel, Bass.BASS_ChannelGetLength(PlayChannel, BASSMode.BASS_POS_BYTES)) * 1000.0F / IntervalLenght

        _SongLenght = Bass.BASS_ChannelBytes2Seconds(PlayChannel, Bass.BASS_ChannelGetLength(PlayChannel, BASSMode.BASS_POS_BYTES))
        AudioBufferLen = Bufferlen
        _SongHandle = PlayChannel

        ' Skipping the scan leaves the wave buffers as they were, so on a fresh object
        ' DrawWaveImageOnTime draws nothing.
        If WithoutScanning = False Then
            'Danch Stream zum Scannen erstellen
            ScanChan = Bass.BASS_StreamCreateFile(File.FullName, 0, 0, BASSFlag.BASS_STREAM_DECODE)
            If ScanChan = Nothing Then
                ScanChan = Bass.BASS_MusicLoad(File.FullName, 0, 0, BASSFlag.BASS_MUSIC_DECODE, 0)
            End If
            If ScanChan = Nothing Then
                ScanChan = BassWma.BASS_WMA_StreamCreateFile(File.FullName, 0, 0, BASSFlag.BASS_STREAM_DECODE)
            End If

            If ScanChan <> Nothing Then
                ' Bytes × 1000, then converted to seconds after dividing by 20, gives seconds ×
                ' 50, the interval count. Example: 180 s gives 9000.
                Dim TotalIntervalLen As Long = Bass.BASS_ChannelGetLength(ScanChan, BASSMode.BASS_POS_BYTES) * 1000
                Dim TIntLen As Integer = Bass.BASS_ChannelBytes2Seconds(ScanChan, TotalIntervalLen / IntervalLenght)
                If TIntLen > 0 Then
                    ' ReDim takes an upper bound, so each table gets TIntLen + 1 elements.
                    ReDim WaveBufferL(TIntLen)
                    ReDim WaveBufferR(TIntLen)


                    'Beginner With Scanning
                    Dim CurrentBytesPositon As Long 'Bytes....
                    Dim CurrentIntervallPosition As Long 'Passendes Intervall
                    Dim dscan As Boolean = False
                    Dim level(1) As Integer


                    ' Each pass reads one level, works out which interval the new position falls
                    ' into and stores the peak there. A later read that maps to the same interval
                    ' overwrites the earlier value.
                    While dscan <> True

                        ' The returned value packs the left peak in the low 16 bits and the right
                        ' peak in the high 16 bits, each up to 32768.
                        Dim cLevel As Long = Bass.BASS_ChannelGetLevel(ScanChan)
                        If level(0) < LoWord(cLevel) Then level(0) = LoWord(cLevel)
                        If level(1) < HiWord(cLevel) Then level(1) = HiWord(cLevel)

                        CurrentBytesPositon = Bass.BASS_ChannelGetPosition(ScanChan, BASSMode.BASS_POS_BYTES)
                        'Welches Intervall entspricht jetzt der momentanen Position
                        CurrentIntervallPosition = Bass.BASS_ChannelBytes2Seconds(ScanChan, CurrentBytesPositon) * 1000.0 / IntervalLenght


                        ' The scan ends when the index would run past the table or the decode
                        ' channel is no longer active at the end of the data.
                        If CurrentIntervallPosition >= WaveBufferL.Length Or Not (Bass.BASS_ChannelIsActive(ScanChan) = BASSActive.BASS_ACTIVE_PLAYING) Then
                            dscan = True
                            Exit While
                        Else
                            'speichern und Wiederholen
                            WaveBufferL(CurrentIntervallPosition) = Int(level(0) / 32768 * 255)
                            WaveBufferR(CurrentIntervallPosition) = Int(level(1) / 32768 * 255)
                            level(0) = Nothing : level(1) = Nothing
                        End If
                    End While
                End If

            End If
            ' The decode channel is released straight after scanning; the playback channel stays
            ' open.
            Bass.BASS_StreamFree(ScanChan)
            Bass.BASS_MusicFree(ScanChan)
        End If
        _State = SongPlayState.Song_Stop
        Return True
    End Function


    ''' <summary>
    ''' Get scales the channel's 0–1 volume to 0–100 with truncation (0.755 becomes 75); Set clamps
    ''' to 0–100 before scaling down.
    ''' </summary>
    Public Property AudioVolumen As Integer
        Get
            Dim Vol As Single = Nothing
            Bass.BASS_ChannelGetAttribute(_SongHandle, BASSAttribute.BASS_ATTRIB_VOL, Vol)
            Return Int(100.0 * Vol)
        End Get
        Set(value As Integer)
            If value < 0 Then value = 0
            If value > 100 Then value = 100
            Dim Vol As Single = 0.01 * value
            Bass.BASS_ChannelSetAttribute(_SongHandle, BASSAttribute.BASS_ATTRIB_VOL, Vol)
        End Set
    End Property

    ''' <summary>
    ''' The float overload fills [left, right] with the playback channel's current levels; each
    ''' property makes its own call.
    ''' </summary>
    Public ReadOnly Property VU_Meter_Left As Single
        Get
            Dim SingleArray(1) As Single
            Bass.BASS_ChannelGetLevel(_SongHandle, SingleArray)
            Return SingleArray(0)
        End Get
    End Property
    Public ReadOnly Property VU_Meter_Right As Single
        Get
            Dim SingleArray(1) As Single
            Bass.BASS_ChannelGetLevel(_SongHandle, SingleArray)
            Return SingleArray(1)
        End Get
    End Property


    ''' <summary>
    ''' Holds the interval count from LoadFromFile, which can be one less than the length of the
    ''' scanned tables.
    ''' </summary>
    Public ReadOnly Property AudioBufferLenght As Long
        Get
            Return AudioBufferLen
        End Get
    End Property

    Public ReadOnly Property SongLenght As Double
        Get
            Return _SongLenght
        End Get
    End Property
    ''' <summary>
    ''' Index n covers the song time from n × 20 ms; reading before a scan or past the end raises
    ''' the usual array exceptions.
    ''' </summary>
    Public ReadOnly Property AudioBufferLeft(Position As Long) As Integer
        Get
            Return WaveBufferL(Position)
        End Get
    End Property
    Public ReadOnly Property AudioBufferLeft() As Byte()
        Get
            Return WaveBufferL
        End Get
    End Property

    Public ReadOnly Property AudioBufferRight(Position As Long) As Integer
        Get
            Return WaveBufferR(Position)
        End Get
    End Property
    Public ReadOnly Property AudioBufferRight() As Byte()
        Get
            Return WaveBufferR
        End Get
    End Property

    ''' <summary>
    ''' Draws a 2500 × 100 image with bars mirrored around the centre line. The step keeps the drawn
    ''' samples near 4000: with 9000 intervals, iStep is 2 and x = 2500 / 8999 × i.
    ''' </summary>
    Public Function CreateWaveImages(WaveBuffer As Byte()) As System.Drawing.Bitmap
        Dim g As System.Drawing.Graphics
        Dim B As System.Drawing.Bitmap
        Dim Height As Integer = 100
        Dim Width As Integer = 2500
        B = New System.Drawing.Bitmap(Width, Height)
        g = System.Drawing.Graphics.FromImage(B)

        Dim PenBottom As New Pen(Color.FromArgb(0, 100, 150))
        Dim PenTop As New Pen(Color.FromArgb(0, 150, 200))
        Dim iEnd As Long = AudioBufferLen - 1
        Dim iStep As Integer = Int(AudioBufferLen / 4000)
        If iStep < 1 Then iStep = 1

        ' The loop runs up to AudioBufferLen - 2, so the last interval is not drawn.
        For i As Long = 0 To (iEnd - 1) Step iStep
            Dim Level As Byte = (WaveBuffer(i))
            Dim Pix As Single = (Height / 2 / 255) * Level
            Dim x As Single = Width / iEnd * i
            Dim y As Single = Height / 2
            g.DrawLine(PenBottom, x, y, x, y + Pix)
            g.DrawLine(PenTop, x, y, x, y - Pix)
        Next
        PenBottom.Dispose()
        PenTop.Dispose()
        g.Dispose()

        Return B
    End Function
    ''' <summary>
    ''' Width is half the interval count, capped at 4000, so each column covers about two intervals.
    ''' With 9000 intervals the width is capped at 4000 and iStep is Int(2.25) = 2.
    ''' </summary>
    Public Function CreateWaveImagesMono(Optional ByVal Duration As Integer = 10000) As System.Drawing.Bitmap
        Dim g As System.Drawing.Graphics
        Dim B As System.Drawing.Bitmap
        Dim Height As Integer = 100
        Dim Width As Integer = 2500
        Width = AudioBufferLen / 2
        If Width > 4000 Then Width = 4000
        Dim BufferLeft As Byte() = WaveBufferL
        Dim BufferRight As Byte() = WaveBufferR


        B = New System.Drawing.Bitmap(Width, Height, Imaging.PixelFormat.Format24bppRgb)
        g = System.Drawing.Graphics.FromImage(B)

        Dim PenBottom As New Pen(Color.FromArgb(0, 190, 200))
        Dim PenTop As New Pen(Color.FromArgb(0, 150, 200))
        Dim iEnd As Long = AudioBufferLen - 1
        Dim iStep As Integer = Int(AudioBufferLen / Width)
        If iStep < 1 Then iStep = 1

        For i As Long = 0 To (iEnd - 1) Step iStep
            Dim LevelLeft As Byte = (BufferLeft(i))
            Dim LevelRight As Byte = (BufferRight(i))
            ' Taking the louder of the two channels makes one mono outline.
            Dim Level As Byte = Math.Max(LevelLeft, LevelRight)
            Dim Pix As Single = (Height / 2 / 255) * Level
            Dim x As Single = Width / iEnd * i
            Dim y As Single = Height / 2
            g.DrawLine(PenBottom, x, y, x, y + Pix)
            g.DrawLine(PenTop, x, y, x, y - Pix)
        Next
        PenBottom.Dispose()
        PenTop.Dispose()
        g.Dispose()

        Return B
    End Function
    ''' <summary>
    ''' Draw Audio Image
    ''' </summary>
    Public Sub DrawWaveImageOnTime(g As System.Drawing.Graphics, TimeLeft As Double, TimeWidth As Double, StartTime As Double, ColorTop As System.Drawing.Color, ColorBottom As System.Drawing.Color, Optional ByVal Duration As Integer = 500)
        ' Draws a time window, where StartTime is the view time at which the song begins. Song
        ' time Timex runs from TimeLeft - StartTime across TimeWidth in Duration steps, each step
        ' being one rectangle of Width / Duration pixels. Example: TimeLeft 10, StartTime 4,
        ' TimeWidth 5 draws song seconds 6 to 11 from x = 0.
        If WaveBufferL Is Nothing Then Exit Sub
        Dim Width As Single = g.ClipBounds.Width
        Dim GraphicStep As Double = TimeWidth / Duration


        Dim PixelRange As Single = g.ClipBounds.Width / Duration
        Dim BrushTop As New SolidBrush(ColorTop)
        Dim BrushBottom As New SolidBrush(ColorBottom)
        g.DrawLine(New Pen(ColorTop), 0, g.ClipBounds.Height / 2, g.ClipBounds.Width, g.ClipBounds.Height / 2)

        Dim TimeLeftCielef As Double = TimeLeft - StartTime
        Dim TimeRightCuted As Double = TimeLeftCielef + TimeWidth

        For Timex As Double = TimeLeftCielef To TimeRightCuted Step GraphicStep
            Dim x As Single = TimeToPixel(Timex + StartTime - TimeLeft, TimeWidth, Width)
            ' Song seconds are mapped to a table index in proportion (about Timex × 50); indices
            ' before the song start or after its end are skipped by the check below.
            Dim i As Integer = Int(WaveBufferL.Length / SongLenght * Timex)
            If i <= WaveBufferL.Length - 1 And i >= 0 Then
                Dim LevelLeft As Byte = (WaveBufferL(i))
                Dim LevelRight As Byte = (WaveBufferR(i))
                Dim Level As Byte = Math.Max(LevelLeft, LevelRight)
                Dim Pix As Single = (g.ClipBounds.Height / 2 / 255) * Level
                Dim y As Single = g.ClipBounds.Height / 2
                g.FillRectangle(BrushTop, x, y, PixelRange, Pix)
                g.FillRectangle(BrushBottom, x, y - Pix, PixelRange, Pix)
            End If

        Next
        BrushTop.Dispose()
        BrushBottom.Dispose()
    End Sub
    ''' <summary>
    ''' Linear mapping: with a pixel width of 1000 and a time width of 5, T = 2.5 lands at 500.
    ''' </summary>
    Private Function TimeToPixel(T As Double, TimeWidth As Double, PixelWidth As Single) As Single
        Return (PixelWidth / TimeWidth * T)
    End Function

    Public ReadOnly Property SongState As SongPlayState
        Get
            Return Me._State
        End Get
    End Property
    ''' <summary>
    ''' Repeated calls while playing do nothing. Play is called without restart, so a paused channel
    ''' resumes where it stopped, and the 0–100 volume is applied as 0–1 first.
    ''' </summary>
    Public Sub PlaySong(AudioVolumen As Single)
        If _State = SongPlayState.Song_Play Then Exit Sub
        _State = SongPlayState.Song_Play
        If AudioVolumen > 100 Then AudioVolumen = 100
        If AudioVolumen < 0 Then AudioVolumen = 0
        Bass.BASS_ChannelSetAttribute(_SongHandle, BASSAttribute.BASS_ATTRIB_VOL, 0.01 * AudioVolumen)
        Bass.BASS_ChannelPlay(_SongHandle, False)
    End Sub
    Public Sub PauseSong()
        If _State = SongPlayState.Song_Pause Then Exit Sub
        If _State = SongPlayState.Song_Stop Then Exit Sub

        Bass.BASS_ChannelPause(_SongHandle)
        _State = SongPlayState.Song_Pause

    End Sub
    ''' <summary>
    ''' Rewinding to 0 after stopping makes the next PlaySong start from the beginning.
    ''' </summary>
    Public Sub StopSong()
        If _State = SongPlayState.Song_Stop Then Exit Sub
        Bass.BASS_ChannelStop(_SongHandle)
        _State = SongPlayState.Song_Stop
        SetSongPosition(0)
    End Sub
    Public ReadOnly Property RealSongPositon As Double 'In Sekunden
        Get
            ' Without a mode argument the position is read in bytes, then converted to seconds.
            Dim BytesPosition As Long = Bass.BASS_ChannelGetPosition(_SongHandle)
            Return Bass.BASS_ChannelBytes2Seconds(_SongHandle, BytesPosition)

        End Get
    End Property
    Public Function SetSongPosition(NewPositionInSecond As Double) As Boolean

        ' This overload takes the position in seconds.
        Return Bass.BASS_ChannelSetPosition(_SongHandle, NewPositionInSecond)

    End Function
    ''' <summary>
    ''' Example: for 0x40002000 the bytes are 00 20 00 40, so LoWord gives 8192 and HiWord gives
    ''' 16384.
    ''' </summary>
    Private Function LoWord(v As Long) As Integer
        Dim tmp() As Byte = BitConverter.GetBytes(v)
        Return tmp(0) + tmp(1) * 256
    End Function
    Private Function HiWord(v As Long) As Integer
        Dim tmp() As Byte = BitConverter.GetBytes(v)
        Return tmp(2) + tmp(3) * 256

    End Function

End Class
