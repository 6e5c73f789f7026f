' Replacement (stand-in) for Un4seen Bass.Net: the decoders behind a stream. MP3 (MPEG 1/2
' layer 1-3) is handed on to the NLayer package; RIFF WAVE (PCM 8/16/24/32 bit, 32-bit float)
' is read here. Samples come out as interleaved floats in -1..1.
Namespace Un4seen.Bass

    Friend MustInherit Class SampleSource
        Implements IDisposable

        Protected ReadOnly _rate As Integer
        Protected ReadOnly _channels As Integer
        Protected ReadOnly _frames As Long

        Protected Sub New(rate As Integer, channels As Integer, frames As Long)
            _rate = rate : _channels = channels : _frames = frames
        End Sub

        Public ReadOnly Property SampleRate As Integer
            Get
                Return _rate
            End Get
        End Property
        Public ReadOnly Property Channels As Integer
            Get
                Return _channels
            End Get
        End Property
        ''' <summary>Length in sample frames (one frame holds one sample per channel).</summary>
        Public ReadOnly Property TotalFrames As Long
            Get
                Return _frames
            End Get
        End Property
        Public MustOverride Sub Seek(frame As Long)
        ''' <summary>Reads up to frames frames into buffer (interleaved); returns the frames read.</summary>
        Public MustOverride Function Read(buffer As Single(), frames As Integer) As Integer
        Public MustOverride Sub Dispose() Implements IDisposable.Dispose

        ''' <summary>Opens a decoder for the bytes of stream, or returns Nothing when no decoder takes it.</summary>
        Public Shared Function Open(stream As Stream) As SampleSource
            Dim head(11) As Byte
            stream.Position = 0
            Dim got As Integer = stream.Read(head, 0, head.Length)
            stream.Position = 0
            If got >= 12 AndAlso head(0) = AscW("R"c) AndAlso head(1) = AscW("I"c) AndAlso head(2) = AscW("F"c) AndAlso head(3) = AscW("F"c) AndAlso
               head(8) = AscW("W"c) AndAlso head(9) = AscW("A"c) AndAlso head(10) = AscW("V"c) AndAlso head(11) = AscW("E"c) Then
                Return WaveSource.TryOpen(stream)
            End If
            ' Any stream not marked RIFF WAVE goes to the MPEG decoder, so OGG Vorbis and AIFF
            ' files, which BASS opens itself, fail here.
            Return Mp3Source.TryOpen(stream)
        End Function
    End Class

    ''' <summary>MPEG audio through NLayer.MpegFile.</summary>
    Friend Class Mp3Source
        Inherits SampleSource

        Private ReadOnly _file As NLayer.MpegFile
        Private ReadOnly _stream As Stream

        Private Sub New(stream As Stream, file As NLayer.MpegFile, rate As Integer, channels As Integer, frames As Long)
            MyBase.New(rate, channels, frames)
            _stream = stream : _file = file
        End Sub

        Public Shared Function TryOpen(stream As Stream) As Mp3Source
            Dim f As NLayer.MpegFile = Nothing
            Try
                f = New NLayer.MpegFile(stream)
                Dim rate As Integer = f.SampleRate
                Dim ch As Integer = f.Channels
                If rate <= 0 OrElse ch <= 0 Then f.Dispose() : Return Nothing
                Dim frames As Long = f.Length \ 4 \ ch
                If frames <= 0 Then
                    ' The length is not known up front: decode through once to count the frames.
                    Dim buf(4096 * ch - 1) As Single
                    Dim n As Integer
                    frames = 0
                    Do
                        n = f.ReadSamples(buf, 0, buf.Length)
                        frames += n \ ch
                    Loop While n > 0
                    If frames <= 0 Then f.Dispose() : Return Nothing
                    f.Position = 0
                End If
                Return New Mp3Source(stream, f, rate, ch, frames)
            Catch ex As Exception
                If f IsNot Nothing Then
                    Try : f.Dispose() : Catch : End Try
                End If
                Return Nothing
            End Try
        End Function

        Public Overrides Sub Seek(frame As Long)
            If frame < 0 Then frame = 0
            If frame > _frames Then frame = _frames
            _file.Position = frame * 4L * _channels
        End Sub

        Public Overrides Function Read(buffer As Single(), frames As Integer) As Integer
            Dim wanted As Integer = Math.Min(frames * _channels, buffer.Length - buffer.Length Mod _channels)
            Dim total As Integer = 0
            While total < wanted
                Dim n As Integer = _file.ReadSamples(buffer, total, wanted - total)
                If n <= 0 Then Exit While
                total += n
            End While
            Return total \ _channels
        End Function

        Public Overrides Sub Dispose()
            _file.Dispose()
            _stream.Dispose()
        End Sub
    End Class

    ''' <summary>RIFF WAVE files read directly.</summary>
    Friend Class WaveSource
        Inherits SampleSource

        Private ReadOnly _stream As Stream
        Private ReadOnly _bits As Integer
        Private ReadOnly _isFloat As Boolean
        Private ReadOnly _dataStart As Long
        Private _frame As Long

        Private Sub New(stream As Stream, rate As Integer, channels As Integer, bits As Integer, isFloat As Boolean, dataStart As Long, frames As Long)
            MyBase.New(rate, channels, frames)
            _stream = stream : _bits = bits : _isFloat = isFloat : _dataStart = dataStart
            _stream.Position = dataStart
        End Sub

        Public Shared Function TryOpen(stream As Stream) As WaveSource
            Try
                Dim r As New BinaryReader(stream)
                stream.Position = 12
                Dim fmtTag As Integer = -1, ch As Integer = 0, rate As Integer = 0, bits As Integer = 0
                While stream.Position + 8 <= stream.Length
                    Dim id As String = New String(r.ReadChars(4))
                    Dim size As Long = r.ReadUInt32()
                    Dim body As Long = stream.Position
                    If id = "fmt " Then
                        fmtTag = r.ReadUInt16()
                        ch = r.ReadUInt16()
                        rate = r.ReadInt32()
                        r.ReadInt32() ' bytes per second
                        r.ReadUInt16() ' block align
                        bits = r.ReadUInt16()
                        If fmtTag = &HFFFE AndAlso size >= 40 Then
                            r.ReadUInt16() ' extension size
                            r.ReadUInt16() ' valid bits
                            r.ReadUInt32() ' channel mask
                            fmtTag = r.ReadUInt16() ' first two bytes of the sub-format GUID
                        End If
                    ElseIf id = "data" Then
                        If fmtTag < 0 OrElse ch <= 0 OrElse rate <= 0 Then Return Nothing
                        Dim isFloat As Boolean = (fmtTag = 3)
                        ' Only integer PCM and 32-bit float data are taken; on Windows BASS can
                        ' also play other WAV encodings through installed ACM codecs, which this
                        ' stub never does.
                        If Not ((fmtTag = 1 AndAlso (bits = 8 OrElse bits = 16 OrElse bits = 24 OrElse bits = 32)) OrElse (isFloat AndAlso bits = 32)) Then Return Nothing
                        Dim avail As Long = Math.Min(size, stream.Length - body)
                        Dim frames As Long = avail \ (ch * (bits \ 8))
                        Return New WaveSource(stream, rate, ch, bits, isFloat, body, frames)
                    End If
                    stream.Position = body + size + (size And 1L)
                End While
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

        Public Overrides Sub Seek(frame As Long)
            If frame < 0 Then frame = 0
            If frame > _frames Then frame = _frames
            _frame = frame
            _stream.Position = _dataStart + frame * _channels * (_bits \ 8)
        End Sub

        Public Overrides Function Read(buffer As Single(), frames As Integer) As Integer
            Dim n As Integer = CInt(Math.Min(CLng(Math.Min(frames, buffer.Length \ _channels)), _frames - _frame))
            If n <= 0 Then Return 0
            Dim bps As Integer = _bits \ 8
            Dim raw(n * _channels * bps - 1) As Byte
            Dim got As Integer = 0
            While got < raw.Length
                Dim k As Integer = _stream.Read(raw, got, raw.Length - got)
                If k <= 0 Then Exit While
                got += k
            End While
            n = got \ (_channels * bps)
            For i As Integer = 0 To n * _channels - 1
                Dim o As Integer = i * bps
                Select Case True
                    Case _isFloat
                        buffer(i) = BitConverter.ToSingle(raw, o)
                    Case _bits = 8
                        buffer(i) = (raw(o) - 128) / 128.0F
                    Case _bits = 16
                        buffer(i) = BitConverter.ToInt16(raw, o) / 32768.0F
                    Case _bits = 24
                        Dim v As Integer = (CInt(raw(o)) Or (CInt(raw(o + 1)) << 8) Or (CInt(raw(o + 2)) << 16))
                        If v >= &H800000 Then v -= &H1000000
                        buffer(i) = v / 8388608.0F
                    Case Else
                        buffer(i) = CSng(BitConverter.ToInt32(raw, o) / 2147483648.0)
                End Select
            Next
            _frame += n
            Return n
        End Function

        Public Overrides Sub Dispose()
            _stream.Dispose()
        End Sub
    End Class

End Namespace
