' Replacement (stand-in) for Un4seen Bass.Net: the Bass class with the calls the callers make.
' There is no sound device here. Streams are decoded for real (see SampleSources.vb); a playing
' channel's position advances with a Stopwatch, and pause, stop and set position act on that clock.
' A DECODE channel hands out the file's samples as they are read (levels, position).
' Positions and lengths in bytes count 16-bit samples, as the real library does by default.
' Handles are integers from a table; 0 means failure.
Namespace Un4seen.Bass

    Friend Class BassChannel
        Public Source As SampleSource
        Public IsDecode As Boolean
        Public IsMusic As Boolean
        Public Volume As Single = 1.0F
        Public State As BASSActive = BASSActive.BASS_ACTIVE_STOPPED
        ''' <summary>Frame position when the clock last started or stopped (or the decode position).</summary>
        Public BaseFrame As Long
        Public ReadOnly Clock As New Stopwatch()

        Public ReadOnly Property BytesPerFrame As Integer
            Get
                Return Source.Channels * 2
            End Get
        End Property

        ''' <summary>Current frame; a playing channel that ran past the end becomes stopped at the end.</summary>
        Public Function CurrentFrame() As Long
            If State = BASSActive.BASS_ACTIVE_PLAYING AndAlso Not IsDecode Then
                Dim f As Long = BaseFrame + CLng(Math.Floor(Clock.Elapsed.TotalSeconds * Source.SampleRate))
                If f >= Source.TotalFrames Then
                    Clock.Reset()
                    BaseFrame = Source.TotalFrames
                    State = BASSActive.BASS_ACTIVE_STOPPED
                    Return BaseFrame
                End If
                Return f
            End If
            Return BaseFrame
        End Function

        ''' <summary>Freezes the clock at the current position.</summary>
        Public Sub Halt(newState As BASSActive)
            BaseFrame = CurrentFrame()
            Clock.Reset()
            State = newState
        End Sub
    End Class

    Public NotInheritable Class Bass

        Private Sub New()
        End Sub

        Private Shared ReadOnly Sync As New Object()
        Private Shared ReadOnly Channels As New Dictionary(Of Integer, BassChannel)()
        Private Shared _nextHandle As Integer = &H10000
        Private Shared _initialized As Boolean
        Private Shared _masterVolume As Single = 1.0F

        ''' <summary>Length of one level reading (20 ms), as in the real library.</summary>
        Private Const LevelWindowSeconds As Double = 0.02

#Region "Device"
        ''' <summary>
        ''' Opens the (clock-driven) output. Device -1 (default), 0 (no sound) and 1 are accepted.
        ''' Fails when already initialised or for another device number.
        ''' </summary>
        Public Shared Function BASS_Init(device As Integer, freq As Integer, flags As BASSInit, win As IntPtr) As Boolean
            SyncLock Sync
                If _initialized Then Return False
                If device < -1 OrElse device > 1 Then Return False
                If freq <= 0 Then Return False
                _initialized = True
                Return True
            End SyncLock
        End Function

        ''' <summary>Frees every channel and closes the output.</summary>
        Public Shared Function BASS_Free() As Boolean
            SyncLock Sync
                If Not _initialized Then Return False
                For Each c As BassChannel In Channels.Values
                    c.Source.Dispose()
                Next
                Channels.Clear()
                _initialized = False
                Return True
            End SyncLock
        End Function

        ''' <summary>Master volume 0..1.</summary>
        Public Shared Function BASS_SetVolume(volume As Single) As Boolean
            SyncLock Sync
                If Not _initialized Then Return False
                If volume < 0.0F OrElse volume > 1.0F Then Return False
                _masterVolume = volume
                Return True
            End SyncLock
        End Function

        ''' <summary>Master volume 0..1, or -1 when not initialised.</summary>
        Public Shared Function BASS_GetVolume() As Single
            SyncLock Sync
                If Not _initialized Then Return -1.0F
                Return _masterVolume
            End SyncLock
        End Function
#End Region

#Region "Creating and freeing"
        ''' <summary>
        ''' Opens a file stream (MP3/MP2/MP1 or WAV). offset/length select a part of the file
        ''' (length 0 = to the end). Returns the handle, or 0 when not initialised or the file
        ''' cannot be opened or decoded.
        ''' </summary>
        Public Shared Function BASS_StreamCreateFile(file As String, offset As Long, length As Long, flags As BASSFlag) As Integer
            Return CreateFileChannel(file, offset, length, flags, False)
        End Function

        ''' <summary>
        ''' Tracker modules (MOD/XM/IT/S3M/MTM) have no decoder in this replacement: returns 0
        ''' (failure), as the real call does for a file that is not a module.
        ''' </summary>
        Public Shared Function BASS_MusicLoad(file As String, offset As Long, length As Integer, flags As BASSFlag, freq As Integer) As Integer
            Return 0
        End Function

        Public Shared Function BASS_StreamFree(handle As Integer) As Boolean
            Return FreeChannel(handle, False)
        End Function

        Public Shared Function BASS_MusicFree(handle As Integer) As Boolean
            Return FreeChannel(handle, True)
        End Function

        Friend Shared Function CreateFileChannel(file As String, offset As Long, length As Long, flags As BASSFlag, music As Boolean) As Integer
            SyncLock Sync
                If Not _initialized Then Return 0
            End SyncLock
            If String.IsNullOrEmpty(file) OrElse Not IO.File.Exists(file) Then Return 0
            Dim data As Stream
            Try
                Dim fs As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                If (offset > 0 OrElse length > 0) AndAlso (offset < 0 OrElse offset >= fs.Length) Then fs.Dispose() : Return 0
                ' The part asked for (offset and length 0: the whole file) is read into memory, so
                ' the channel keeps no handle on the file.
                Dim len As Long = If(length > 0, Math.Min(length, fs.Length - offset), fs.Length - offset)
                Dim part(CInt(len) - 1) As Byte
                fs.Position = offset
                Dim got As Integer = 0
                While got < part.Length
                    Dim n As Integer = fs.Read(part, got, part.Length - got)
                    If n <= 0 Then Exit While
                    got += n
                End While
                fs.Dispose()
                data = New MemoryStream(part, 0, got, False)
            Catch ex As Exception
                Return 0
            End Try
            Dim src As SampleSource = SampleSource.Open(data)
            If src Is Nothing Then
                data.Dispose()
                Return 0
            End If
            Dim c As New BassChannel With {
                .Source = src,
                .IsDecode = (flags And BASSFlag.BASS_STREAM_DECODE) <> 0,
                .IsMusic = music}
            If c.IsDecode Then c.State = BASSActive.BASS_ACTIVE_PLAYING
            SyncLock Sync
                Dim h As Integer = _nextHandle
                _nextHandle += 1
                Channels.Add(h, c)
                Return h
            End SyncLock
        End Function

        Private Shared Function FreeChannel(handle As Integer, music As Boolean) As Boolean
            SyncLock Sync
                Dim c As BassChannel = Nothing
                If Not Channels.TryGetValue(handle, c) OrElse c.IsMusic <> music Then Return False
                Channels.Remove(handle)
                c.Source.Dispose()
                Return True
            End SyncLock
        End Function

        Private Shared Function GetChannel(handle As Integer) As BassChannel
            Dim c As BassChannel = Nothing
            If Channels.TryGetValue(handle, c) Then Return c
            Return Nothing
        End Function
#End Region

#Region "Length and position"
        ''' <summary>Converts a byte position of the channel to seconds; -1 for an unknown handle.</summary>
        Public Shared Function BASS_ChannelBytes2Seconds(handle As Integer, pos As Long) As Double
            SyncLock Sync
                Dim c As BassChannel = GetChannel(handle)
                If c Is Nothing OrElse pos < 0 Then Return -1.0
                Return pos / CDbl(c.BytesPerFrame) / c.Source.SampleRate
            End SyncLock
        End Function

        ''' <summary>Length in bytes; -1 for an unknown handle or mode.</summary>
        Public Shared Function BASS_ChannelGetLength(handle As Integer, mode As BASSMode) As Long
            SyncLock Sync
                Dim c As BassChannel = GetChannel(handle)
                If c Is Nothing OrElse mode <> BASSMode.BASS_POS_BYTES Then Return -1
                Return c.Source.TotalFrames * c.BytesPerFrame
            End SyncLock
        End Function

        ''' <summary>Position in bytes; -1 for an unknown handle.</summary>
        Public Shared Function BASS_ChannelGetPosition(handle As Integer) As Long
            Return BASS_ChannelGetPosition(handle, BASSMode.BASS_POS_BYTES)
        End Function

        Public Shared Function BASS_ChannelGetPosition(handle As Integer, mode As BASSMode) As Long
            SyncLock Sync
                Dim c As BassChannel = GetChannel(handle)
                If c Is Nothing OrElse mode <> BASSMode.BASS_POS_BYTES Then Return -1
                Return c.CurrentFrame() * c.BytesPerFrame
            End SyncLock
        End Function

        ''' <summary>Sets the position in seconds. False past the end or for an unknown handle.</summary>
        Public Shared Function BASS_ChannelSetPosition(handle As Integer, seconds As Double) As Boolean
            SyncLock Sync
                Dim c As BassChannel = GetChannel(handle)
                If c Is Nothing OrElse seconds < 0 OrElse Double.IsNaN(seconds) Then Return False
                Dim frame As Long = CLng(Math.Floor(seconds * c.Source.SampleRate))
                If frame > c.Source.TotalFrames Then Return False
                c.BaseFrame = frame
                If c.IsDecode Then
                    c.Source.Seek(frame)
                    c.State = If(frame < c.Source.TotalFrames, BASSActive.BASS_ACTIVE_PLAYING, BASSActive.BASS_ACTIVE_STOPPED)
                ElseIf c.State = BASSActive.BASS_ACTIVE_PLAYING Then
                    c.Clock.Restart()
                End If
                Return True
            End SyncLock
        End Function
#End Region

#Region "Levels"
        ''' <summary>
        ''' Peak level of 20 ms: left in the low word, right in the high word (0..32768 each).
        ''' A DECODE channel reads (and so consumes) the next 20 ms of the file; a playing channel
        ''' measures the 20 ms before its position. -1 when not playing, at the end or unknown.
        ''' </summary>
        Public Shared Function BASS_ChannelGetLevel(handle As Integer) As Integer
            Dim peaks As Single() = Nothing
            SyncLock Sync
                peaks = MeasurePeaks(GetChannel(handle))
            End SyncLock
            If peaks Is Nothing Then Return -1
            Dim l As Integer = CInt(Math.Round(Math.Min(1.0F, peaks(0)) * 32768))
            Dim r As Integer = CInt(Math.Round(Math.Min(1.0F, peaks(1)) * 32768))
            Return l Or (r << 16)
        End Function

        ''' <summary>Peak levels 0..1 per channel into levels; False when nothing could be measured.</summary>
        Public Shared Function BASS_ChannelGetLevel(handle As Integer, levels As Single()) As Boolean
            If levels Is Nothing Then Return False
            Dim peaks As Single() = Nothing
            SyncLock Sync
                peaks = MeasurePeaks(GetChannel(handle))
            End SyncLock
            If peaks Is Nothing Then Return False
            For i As Integer = 0 To levels.Length - 1
                levels(i) = peaks(Math.Min(i, peaks.Length - 1))
            Next
            Return True
        End Function

        ''' <summary>Peaks per source channel (at least two entries; a mono source gives both the same).</summary>
        Private Shared Function MeasurePeaks(c As BassChannel) As Single()
            If c Is Nothing Then Return Nothing
            Dim src As SampleSource = c.Source
            Dim window As Integer = Math.Max(1, CInt(Math.Round(src.SampleRate * LevelWindowSeconds)))
            Dim buf(window * src.Channels - 1) As Single
            Dim n As Integer
            If c.IsDecode Then
                If c.BaseFrame >= src.TotalFrames Then
                    c.State = BASSActive.BASS_ACTIVE_STOPPED
                    Return Nothing
                End If
                n = src.Read(buf, window)
                c.BaseFrame += n
                If n <= 0 OrElse c.BaseFrame >= src.TotalFrames Then
                    c.BaseFrame = Math.Min(c.BaseFrame, src.TotalFrames)
                    If n <= 0 Then c.BaseFrame = src.TotalFrames
                    c.State = BASSActive.BASS_ACTIVE_STOPPED
                    If n <= 0 Then Return Nothing
                End If
            Else
                Dim pos As Long = c.CurrentFrame()
                If c.State <> BASSActive.BASS_ACTIVE_PLAYING Then Return Nothing
                Dim start As Long = Math.Max(0L, pos - window)
                src.Seek(start)
                n = src.Read(buf, CInt(pos - start))
                If n <= 0 Then Return New Single() {0.0F, 0.0F}
            End If
            Dim ch As Integer = src.Channels
            Dim peaks(Math.Max(2, ch) - 1) As Single
            For f As Integer = 0 To n - 1
                For k As Integer = 0 To ch - 1
                    Dim v As Single = Math.Abs(buf(f * ch + k))
                    If v > peaks(k) Then peaks(k) = v
                Next
            Next
            If ch = 1 Then peaks(1) = peaks(0)
            Return peaks
        End Function
#End Region

#Region "State, attributes, playing"
        ''' <summary>
        ''' Playing, paused or stopped. A DECODE channel is "playing" while data remains and
        ''' stopped at the end; a playing channel becomes stopped when its clock passes the end.
        ''' </summary>
        Public Shared Function BASS_ChannelIsActive(handle As Integer) As BASSActive
            SyncLock Sync
                Dim c As BassChannel = GetChannel(handle)
                If c Is Nothing Then Return BASSActive.BASS_ACTIVE_STOPPED
                If c.IsDecode Then
                    Return If(c.BaseFrame < c.Source.TotalFrames, BASSActive.BASS_ACTIVE_PLAYING, BASSActive.BASS_ACTIVE_STOPPED)
                End If
                c.CurrentFrame()
                Return c.State
            End SyncLock
        End Function

        Public Shared Function BASS_ChannelGetAttribute(handle As Integer, attrib As BASSAttribute, ByRef value As Single) As Boolean
            SyncLock Sync
                Dim c As BassChannel = GetChannel(handle)
                If c Is Nothing OrElse attrib <> BASSAttribute.BASS_ATTRIB_VOL Then Return False
                value = c.Volume
                Return True
            End SyncLock
        End Function

        ''' <summary>Volume attribute (0 = silent, 1 = full); negative values are refused.</summary>
        Public Shared Function BASS_ChannelSetAttribute(handle As Integer, attrib As BASSAttribute, value As Single) As Boolean
            SyncLock Sync
                Dim c As BassChannel = GetChannel(handle)
                If c Is Nothing OrElse attrib <> BASSAttribute.BASS_ATTRIB_VOL Then Return False
                If value < 0.0F OrElse Single.IsNaN(value) Then Return False
                c.Volume = value
                Return True
            End SyncLock
        End Function

        ''' <summary>
        ''' Starts the clock (restart = from the beginning; a channel that ran to its end starts
        ''' over). Not possible for a DECODE channel.
        ''' </summary>
        Public Shared Function BASS_ChannelPlay(handle As Integer, restart As Boolean) As Boolean
            SyncLock Sync
                Dim c As BassChannel = GetChannel(handle)
                If c Is Nothing OrElse c.IsDecode OrElse Not _initialized Then Return False
                If c.State = BASSActive.BASS_ACTIVE_PLAYING Then
                    If Not restart Then Return True
                    c.Halt(BASSActive.BASS_ACTIVE_STOPPED)
                End If
                If restart OrElse c.BaseFrame >= c.Source.TotalFrames Then c.BaseFrame = 0
                c.State = BASSActive.BASS_ACTIVE_PLAYING
                c.Clock.Restart()
                Return True
            End SyncLock
        End Function

        ''' <summary>Pauses a playing channel; False when it is not playing.</summary>
        Public Shared Function BASS_ChannelPause(handle As Integer) As Boolean
            SyncLock Sync
                Dim c As BassChannel = GetChannel(handle)
                If c Is Nothing OrElse c.IsDecode Then Return False
                c.CurrentFrame()
                If c.State <> BASSActive.BASS_ACTIVE_PLAYING Then Return False
                c.Halt(BASSActive.BASS_ACTIVE_PAUSED)
                Return True
            End SyncLock
        End Function

        ''' <summary>Stops the channel; the position stays where it was.</summary>
        Public Shared Function BASS_ChannelStop(handle As Integer) As Boolean
            SyncLock Sync
                Dim c As BassChannel = GetChannel(handle)
                If c Is Nothing Then Return False
                If c.IsDecode Then
                    c.BaseFrame = c.Source.TotalFrames
                    c.State = BASSActive.BASS_ACTIVE_STOPPED
                Else
                    c.Halt(BASSActive.BASS_ACTIVE_STOPPED)
                End If
                Return True
            End SyncLock
        End Function
#End Region

    End Class

End Namespace
