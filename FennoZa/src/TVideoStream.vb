''' <summary>
''' Records a sequence into a stream file and plays such a file back as channel values.
''' CreateFromSequence writes a signature, the frame rate and a UID-to-line/address table, then
''' renders each frame, mixing DMX-stream track frames into the transformer first, and appends the
''' transformer's bytes plus camera values. Load reads a file into Buffer, checks the signature,
''' fills UIDToAddress from the table and copies the frame records into PlayBuffer. Start rewinds
''' playback, and each Clock call seeks forward to the frame for a time and writes its values into
''' OutputByChannel at line*512+address. Playback only moves forward; only Start resets
''' PlayBufferOffset.
''' </summary>
Public Class TVideoStream

    Public Property Name As String
    Public Property MediaFileTitle As String
    Public Property Buffer As New List(Of Byte)

    ''' <summary>
    ''' Maps a UID to line*512+address and is filled by CreatePatch. Entries are never cleared, so a
    ''' UID missing from a later file keeps an earlier value or 0.
    ''' </summary>
    Private UIDToAddress(0 To 65535) As Integer
    Private PlayBuffer As New List(Of Byte)
    ''' <summary>
    ''' Overwritten from header byte 6 on load and used to turn a time into a frame index.
    ''' </summary>
    Private FramesPerSec As Byte = 30

    Public OutputByChannel(0 To 65535) As Byte

    Public Event ShowSequenceTime(ByVal T As TimeCode, ByRef IsCancel As Boolean)

    Private mFileStream As System.IO.FileStream
    ''' <summary>
    ''' Counts the bytes written after the header while recording.
    ''' </summary>
    Private BytePointer As Int64

    ''' <summary>
    ''' The header is built in Buffer and written once before the first frame; each loop pass then
    ''' writes one frame straight to the stream. Frames are spaced 1/FramesPerSecond apart.
    ''' </summary>
    Public Sub CreateFromSequence(ByVal StreamFile As System.IO.FileInfo, ByVal SEQ As TSequence, ByVal mProject As TProject, ByVal tmpTransform As TTransformer, Optional ByVal FramesPerSecond As Byte = 30)
        Dim Framenumber As Integer
        Dim tmpChanList As New TChannelList
        Dim tmpFadeMath As New TFadeMath(mProject)
        Buffer = New List(Of Byte)
        ' Refresh makes Exists reflect the disk now rather than when the FileInfo was created.
        StreamFile.Refresh()
        If StreamFile.Exists = True Then StreamFile.Delete()
        mFileStream = New System.IO.FileStream(StreamFile.FullName, IO.FileMode.CreateNew)

        Buffer.Clear()
        CreateTempHelper(mProject, tmpChanList)


        CreateHeader(mProject, FramesPerSecond)

        Dim SongPosition As Double = 0

        SEQ.DontPlayMusic = True
        SEQ.PlaySequence(SongPosition, 0, tmpChanList, True)


        mFileStream.Write(Buffer.ToArray, 0, Buffer.Count)


        BytePointer = 0

        Dim frameCounter As Integer = 0
        Do
            ' The time code is taken before SongPosition advances, so the event reports the frame
            ' just written.
            Dim T As New TimeCode(SongPosition, FramesPerSecond)
            SEQ.Clock(SongPosition, tmpFadeMath, tmpChanList)

            ' Stream-track frames are handed to the transformer before Transforming so they feed
            ' into this frame's output.
            MixDMXStream(SEQ, tmpTransform)

            Dim Data() As TTransformer.tpByteArray = tmpTransform.Transforming(TTransformer.ComputeModes.Normal, False, SongPosition, mProject, tmpChanList, tmpFadeMath, Framenumber, False, False, False, False)

            ' Frame index counted from zero, e.g. 1.02 s at 30 fps is frame 30.
            AddDataToStream(frameCounter, Data, tmpTransform)
            frameCounter += 1

            SongPosition += 1 / FramesPerSecond
            If SongPosition >= SEQ.SequenceLenght Then Exit Do

            Dim IsCancel As Boolean = False

            ' The event fires on every frame, so a handler can cancel at any frame.
            RaiseEvent ShowSequenceTime(T, IsCancel)
            If IsCancel = True Then Exit Do
        Loop

        mFileStream.Close()
        Call SEQ.StopSequence(SongPosition, tmpChanList, tmpFadeMath, False)
        SEQ.DontPlayMusic = False

        tmpFadeMath = Nothing
        tmpChanList = Nothing
        ' This only clears the local parameter; the caller's reference is unaffected.
        tmpTransform = Nothing
    End Sub

    Private Sub MixDMXStream(ByVal mSEQ As TSequence, ByVal Transformer As TTransformer)
        For Each T As TTrack In mSEQ.Tracks
            If T.TrackType = TTrackTypes.TT_DMXStream AndAlso T.Blocks.Count > 0 Then
                Dim RelFrame As Double, RelTime As Int64

                RelFrame = mSEQ.SongPosition - T.Blocks(0).StartTime
                RelTime = Int(RelFrame * 25)

                If RelTime >= 0 Then
                    Dim DMX() As Byte = T.objDMXStream.GetFrame(RelTime)
                    If DMX IsNot Nothing Then
                        If DMX.Length > 512 Then
                            If T.StreamingDMXLine = 1 Then
                                Transformer.VideoStreamBuffer_Line1 = DMX
                            End If
                            If T.StreamingDMXLine = 2 Then
                                Transformer.VideoStreamBuffer_Line2 = DMX
                            End If
                            If T.StreamingDMXLine = 3 Then
                                Transformer.VideoStreamBuffer_Line3 = DMX

                            End If
                            If T.StreamingDMXLine = 4 Then
                                Transformer.VideoStreamBuffer_Line4 = DMX
                            End If
                            If T.StreamingDMXLine = 5 Then
                                Transformer.VideoStreamBuffer_Line5 = DMX
                            End If
                            If T.StreamingDMXLine = 6 Then
                                Transformer.VideoStreamBuffer_Line6 = DMX
                            End If
                            If T.StreamingDMXLine = 7 Then
                                Transformer.VideoStreamBuffer_Line7 = DMX
                            End If
                            If T.StreamingDMXLine = 8 Then
                                Transformer.VideoStreamBuffer_Line8 = DMX
                            End If
                        End If
                    End If
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Header: six signature bytes, the same ones CheckHeader tests, one FPS byte, a four-byte
    ''' table length, then seven-byte entries of UID (4), line (1) and address (2). Every listed
    ''' fixture is included, and a function channel of 0 or less gives address 0.
    ''' </summary>
    Private Sub CreateHeader(ByVal PRJ As TProject, ByVal FPS As Byte)
        Buffer.AddRange(New Byte() {83, 78, 95, 83, 69, 81})
        Buffer.Add(FPS)
        Dim tmpList As New List(Of Byte)

        For Each F As TFixture In PRJ.ChannelList.ListPatchedFixtures
            For Each Param As TParameter In F.Parameters
                For Each Fkt As TFunction In Param.Functions
                    Dim UID As Integer = Fkt.UID
                    Dim DMXLine As Byte = F.DMXLine
                    Dim Address As UInt16 = 0
                    If Fkt.Channel > 0 Then
                        Address = F.DMXAddress + Fkt.Channel - 1
                    Else
                        Address = 0
                    End If

                    tmpList.AddRange(BitConverter.GetBytes(UID))
                    tmpList.Add(DMXLine)
                    tmpList.AddRange(BitConverter.GetBytes(Address))
                Next
            Next

        Next
        Dim tmpCount As Integer = tmpList.Count
        Buffer.AddRange(BitConverter.GetBytes(tmpCount))
        Buffer.AddRange(tmpList.ToArray)
        tmpList = Nothing

    End Sub


    ''' <summary>
    ''' Besides registering each function by UID, this reorganises the channel list from the patch
    ''' objects before restoring its addresses.
    ''' </summary>
    Private Sub CreateTempHelper(ByVal PRJ As TProject, ByVal tmpChanList As TChannelList)

        For Each TMP As Object In PRJ.PatchObjectList
            If TypeOf TMP Is TFixture Then
                Dim objF As TFixture = TMP
                For Each P As TParameter In objF.Parameters
                    For Each FK As TFunction In P.Functions
                        tmpChanList.SetInfo(FK.UID, objF, P, FK)
                    Next
                Next
            End If

        Next
        'PatchList wiederherstellen
        tmpChanList.ReorgAll(PRJ.PatchObjectList)
        tmpChanList.RestoreAddressList()
    End Sub

    ''' <summary>
    ''' Writes the frame index, the payload length, then the universes' SendBytes, followed by 24
    ''' five-byte entries for UIDs 65500 to 65523 with their camera buffer values. That is the
    ''' UID-plus-value layout Clock parses.
    ''' </summary>
    Private Sub AddDataToStream(ByVal mFrameNumber As Integer, ByVal Data() As TTransformer.tpByteArray, ByVal T As TTransformer)
        Dim tmpList As New List(Of Byte)
        Dim frameData() As Byte, frameNumber() As Byte

        For ptr As Integer = 0 To 127
            If Data(ptr) IsNot Nothing Then
                If Data(ptr).SendBytes IsNot Nothing Then
                    tmpList.AddRange(Data(ptr).SendBytes.ToArray)
                    Data(ptr).SendBytes.Clear()
                End If
            End If
        Next

        For ptr As Integer = 65500 To 65523
            tmpList.AddRange(BitConverter.GetBytes(ptr))
            tmpList.Add(T.v3DCameraUIDBuffer(ptr))
        Next


        frameData = BitConverter.GetBytes(tmpList.Count)
        frameNumber = BitConverter.GetBytes(mFrameNumber)
        mFileStream.Write(frameNumber, 0, frameNumber.Length)
        BytePointer += frameNumber.Length
        mFileStream.Write(frameData, 0, frameData.Length)
        BytePointer += frameData.Length

        mFileStream.Write(tmpList.ToArray, 0, tmpList.Count)
        BytePointer += tmpList.Count
    End Sub


    ''' <summary>
    ''' Returns False if the file is missing, fails to parse or throws. The file is opened for
    ''' reading only.
    ''' </summary>
    Public Function Load(ByVal File As System.IO.FileInfo) As Boolean

        If File.Exists = False Then Return False
        Try
            Dim fs As New IO.FileStream(File.FullName, IO.FileMode.Open, IO.FileAccess.Read)
            Dim fLange As Integer = fs.Length
            Dim bb(0 To fLange) As Byte
            fs.Read(bb, 0, fLange)
            fs.Close()
            fs = Nothing

            Dim Back As Boolean = True

            If Reorg(bb) = False Then Back = False

            Return Back

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The steps must run in this order, because CreatePatch and CreateSequenceStream read offsets
    ''' from the header that CheckHeader accepted; the first failure stops the load.
    ''' </summary>
    Private Function Reorg(ByVal bb() As Byte) As Boolean
        Buffer.Clear()
        Buffer.AddRange(bb)
        bb = Nothing

        If CheckHeader() = False Then Return False
        If CreatePatch() = False Then Return False
        If CreateSequenceStream() = False Then Return False

        Return True
    End Function

    Private Function CheckHeader() As Boolean
        ' Compares the six bytes written by CreateHeader; a buffer shorter than six bytes fails.
        If Buffer.Count < 6 Then Return False
        Dim Back As Boolean = True
        If Buffer(0) <> 83 Then Back = False
        If Buffer(1) <> 78 Then Back = False
        If Buffer(2) <> 95 Then Back = False
        If Buffer(3) <> 83 Then Back = False
        If Buffer(4) <> 69 Then Back = False
        If Buffer(5) <> 81 Then Back = False
        Return Back
    End Function

    Private Function CreatePatch() As Boolean
        ' The table length sits after the signature (6) and the FPS byte (1), at offset 7, and the
        ' table starts at 11. A negative length, or one longer than the rest of the buffer,
        ' rejects the file.
        If Buffer.Count < 6 + 1 + 4 Then Return False
        Dim Len As Integer = BitConverter.ToInt32(Buffer.ToArray, 6 + 1)

        Dim StartOffset As Integer = 6 + 1 + 4
        If Len < 0 OrElse Len > Buffer.Count - StartOffset Then Return False
        For Frame As Integer = 0 To Len - 7 Step 7
            Dim Offset As Integer = Frame + StartOffset
            If Offset > Buffer.Count - 7 Then Exit For
            Dim UID As Integer = BitConverter.ToInt32(Buffer.ToArray, Offset)
            If UID < 0 OrElse UID > UIDToAddress.Length - 1 Then Continue For
            Dim DMXLine As Byte = Buffer(Offset + 4)
            Dim Address As UInt16 = BitConverter.ToUInt16(Buffer.ToArray, Offset + 4 + 1)
            UIDToAddress(UID) = DMXLine * 512 + Address

        Next

        Return True

    End Function

    Private Function CreateSequenceStream() As Boolean
        ' Frame records begin right after the table at 11+Len, and PlayBuffer receives everything
        ' from there to the end.
        FramesPerSec = Buffer(6)

        Dim Len As Integer = BitConverter.ToInt32(Buffer.ToArray, 6 + 1)
        Dim StartPos As Integer = 6 + 1 + 4 + Len
        PlayBuffer.Clear()
        PlayBuffer.AddRange(Buffer.GetRange(StartPos, Buffer.Count - StartPos))


        Dim Line As New List(Of Byte)
        Line.AddRange(PlayBuffer.GetRange(0, 100))

        Return True
    End Function

    Private PlayBufferOffset As Integer
    Private IsPlay As Boolean = False

    ''' <summary>
    ''' Clock returns False until this has been called; calling it again replays from the first
    ''' frame.
    ''' </summary>
    Public Sub Start()
        PlayBufferOffset = 0
        IsPlay = True
    End Sub

    ''' <summary>
    ''' Finds the first frame whose index is at or after the given time, copies its payload, and
    ''' writes each five-byte UID/value entry into OutputByChannel through UIDToAddress. Returns
    ''' False when not started, past the end, or when the frame length is out of range.
    ''' </summary>
    Public Function Clock(ByVal SongPosition As Double) As Boolean
        If IsPlay = False Then Return False

        Dim StartFramePos As Integer = GetBufferPosition(SongPosition)
        If StartFramePos = -1 Then Return False
        ' GetBufferPosition returns PlayBufferOffset itself, so these reads describe the frame at
        ' StartFramePos.
        Dim Frame As Integer = BitConverter.ToInt32(PlayBuffer.ToArray, PlayBufferOffset)
        Dim FrameLenght As Integer = BitConverter.ToInt32(PlayBuffer.ToArray, PlayBufferOffset + 4)
        If FrameLenght < 0 OrElse FrameLenght > PlayBuffer.Count - StartFramePos - 8 Then Return False

        Dim tmpOutputBuffer As New List(Of Byte)
        tmpOutputBuffer.AddRange(PlayBuffer.GetRange(StartFramePos + 8, FrameLenght))

        ' Trailing bytes fewer than five are ignored, and entries whose UID or mapped channel is
        ' out of range are skipped.
        For ptr As Integer = 0 To tmpOutputBuffer.Count - 5 Step 5
            Dim OffsetPTR As Integer = ptr
            Dim UID As Integer = BitConverter.ToInt32(tmpOutputBuffer.ToArray, OffsetPTR)
            Dim Value As Byte = tmpOutputBuffer(OffsetPTR + 4)
            If UID < 0 OrElse UID > UIDToAddress.Length - 1 Then Continue For
            Dim tmpUIDToAddress As Integer = UIDToAddress(UID)
            If tmpUIDToAddress < 0 OrElse tmpUIDToAddress > OutputByChannel.Length - 1 Then Continue For
            OutputByChannel(tmpUIDToAddress) = Value
        Next

        tmpOutputBuffer = Nothing
        Return True
    End Function

    ''' <summary>
    ''' The time is converted to a frame index by VB's Double-to-Integer rounding, e.g. 1.02 s at 30
    ''' fps gives 30.6, which rounds to 31. Records are skipped until one's index is at or after
    ''' that frame. The offset stays on that record, so repeated calls for the same time do not
    ''' move. Returns -1 when the next record header does not fit or a length is invalid.
    ''' </summary>
    Private Function GetBufferPosition(ByVal AktTime As Double) As Integer
        Dim ActRecordFrame As Integer = AktTime * FramesPerSec
        Do
            If PlayBufferOffset >= PlayBuffer.Count - 1 Then Return -1
            If PlayBufferOffset > PlayBuffer.Count - 8 Then Return -1

            Dim Frame As Integer = BitConverter.ToInt32(PlayBuffer.ToArray, 0 + PlayBufferOffset)
            Dim FrameLenght As Integer = BitConverter.ToInt32(PlayBuffer.ToArray, PlayBufferOffset + 4)
            If FrameLenght < 0 Then Return -1

            If Frame >= ActRecordFrame Then Return PlayBufferOffset
            If FrameLenght > PlayBuffer.Count - PlayBufferOffset - 8 Then Return -1
            ' Skips the header and payload, e.g. a record with length 125 advances 133 bytes.
            PlayBufferOffset += FrameLenght + 8
            If PlayBufferOffset >= PlayBuffer.Count Then Return -1
        Loop
    End Function


End Class
