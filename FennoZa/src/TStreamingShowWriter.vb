''' <summary>
''' Writes three kinds of binary file for playback outside the editor: a patch file that maps
''' function UIDs to DMX line and address, a show file that renders a sequence frame by frame at a
''' fixed 25 fps, and a byte-for-byte copy of an audio file. WriteShow fills a separate channel list
''' from the project's patch objects and starts the sequence with music suppressed. It then
''' alternates Clock and Transforming for each frame and appends the resulting bytes through
''' AddDataToStream. Progress is reported through the two events, and ShowWriteTime's ByRef flag
''' lets a handler stop rendering early. Integers are written with BitConverter, so their byte order
''' follows the machine.
''' </summary>
Public Class TStreamingShowWriter
    Public Event ShowWriteTime(ByVal T As TimeCode, ByRef IsCancel As Boolean)
    Public Event ShowGauge(ByVal Percent As Integer)

    ''' <summary>
    ''' File layout: five signature bytes, three header bytes, a four-byte body length, then one
    ''' 12-byte record per function: UID (4), DMX line (1), address (2), Master1 to Master4 (1 each)
    ''' and a height byte.
    ''' </summary>
    Public Sub WritePatch(ByVal FromProject As TProject, ByVal File As System.IO.FileInfo)


        If File.Exists Then File.Delete()
        Dim fs As New System.IO.FileStream(File.FullName, IO.FileMode.Create)
        Try
        Dim HeaderBuffer As New List(Of Byte)
        HeaderBuffer.AddRange(New Byte() {83, 78, 45, 80, 65}) 'SN-PA
        Dim info As String = FromProject.PatchFixInfo
        If info <> "" Then
            ' PatchFixInfo is read as hex text, two characters per byte, starting at character 1
            ' because Mid is 1-based; e.g. text starting "0A0D" gives fix(0)=10 and fix(1)=13. fix
            ' holds nine bytes, and a non-hex pair throws out of WritePatch.
            Dim fix(0 To 8) As Byte, zz As Integer = 0

            For ptr As Integer = 1 To info.Length - 2 Step 2
                Dim f As String = Mid(info, ptr, 2)
                Dim tmpInt As Integer = Convert.ToInt16(f, 16)
                fix(zz) = tmpInt
                zz += 1

            Next
            ' The third decoded byte selects the letter: 13 writes 'T', any other value writes
            ' 'R', and the fourth and fifth bytes follow unchanged. Without fix info, three zero
            ' bytes keep the header the same length.
            If fix(2) = 13 Then
                HeaderBuffer.Add(&H54) ' T
            Else
                HeaderBuffer.Add(CByte(AscW("R")))
            End If
            HeaderBuffer.Add(fix(3))
            HeaderBuffer.Add(fix(4))
        Else
            HeaderBuffer.Add(0)
            HeaderBuffer.Add(0)
            HeaderBuffer.Add(0)
        End If
        fs.Write(HeaderBuffer.ToArray, 0, HeaderBuffer.Count)

        Dim BodyPatchBuffer As New List(Of Byte)
        ' A fixture contributes records only if it is patched, is not flagged UnpachedFixture, and
        ' has at least one parameter.
        For Each F As TFixture In FromProject.ChannelList.ListPatchedFixtures
            If F.IsPatched = True And Not F.UnpachedFixture And F.Parameters.Count > 0 Then
                For Each Param As TParameter In F.Parameters
                    For Each Fkt As TFunction In Param.Functions
                        Dim UID As Integer = Fkt.UID
                        Dim DMXLine As Byte = F.DMXLine
                        ' This is the absolute channel, e.g. fixture address 100 and function
                        ' channel 3 give 102; results outside 0 to 65535 throw on the UInt16
                        ' conversion.
                        Dim Address As UInt16 = F.DMXAddress + Fkt.Channel - 1


                        BodyPatchBuffer.AddRange(BitConverter.GetBytes(UID))
                        BodyPatchBuffer.Add(DMXLine)
                        BodyPatchBuffer.AddRange(BitConverter.GetBytes(Address))
                        BodyPatchBuffer.Add(Fkt.Master1)
                        BodyPatchBuffer.Add(Fkt.Master2)
                        BodyPatchBuffer.Add(Fkt.Master3)
                        BodyPatchBuffer.Add(Fkt.Master4)
                        ' The height offset is rounded, scaled to 0-255 and rounded again, e.g.
                        ' 40.4 gives 40 and then 102; offsets above 100 exceed 255 and the Byte
                        ' conversion throws.
                        BodyPatchBuffer.Add(Math.Round(2.55 * Math.Round(Fkt.FountainHeightOffset)))

                    Next
                Next
            End If
        Next

        ' The prefix is the body's byte count, not the record count, so 12 bytes correspond to
        ' each record.
        Dim f1 As Integer = BodyPatchBuffer.Count

        Dim FinalBuffer As New List(Of Byte)
        FinalBuffer.AddRange(BitConverter.GetBytes(f1))

        FinalBuffer.AddRange(BodyPatchBuffer.ToArray)
        fs.Write(FinalBuffer.ToArray, 0, FinalBuffer.Count)

        fs.Close()
        ' Clearing fs stops the Finally from closing it a second time; the Finally closes the
        ' stream only when an exception skipped this path.
        fs = Nothing
        FinalBuffer = Nothing
        BodyPatchBuffer = Nothing
        Finally
            If fs IsNot Nothing Then fs.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True once the file is written, or after a cancel, and False on any exception.
    ''' retAudioFile receives the 30-character padded name exactly as stored. The header holds the
    ''' signature, two version bytes, the frame rate 25, the length in frames, the audio name and
    ''' the music start frame.
    ''' </summary>
    Public Function WriteShow(ByVal mProject As TProject, ByVal Seq As TSequence, ByVal File As System.IO.FileInfo, ByRef retAudioFile As String) As Boolean
        Dim fs As New System.IO.FileStream(File.FullName, IO.FileMode.Create)
        Try
            Dim HeaderBuffer As New List(Of Byte)
            HeaderBuffer.AddRange(New Byte() {83, 78, 45, 83, 69, 81, 85, 69, 78, 67, 69}) 'SN-SEQUENCE
            HeaderBuffer.AddRange(New Byte() {1, 0}) 'version
            HeaderBuffer.Add(25)

            ' The stored value is a frame count at 25 fps, e.g. 12.5 s gives Int(312.5) = 312.
            Dim SeqLengthInMS As Integer = Int(25 * Seq.SequenceLenght)
            HeaderBuffer.AddRange(BitConverter.GetBytes(SeqLengthInMS))

            Dim AudioFileName As String = ""
            Dim MusicStartFrame As Integer = -1
            ' Only the first audio track is used, and its earliest block start becomes the music
            ' start frame, e.g. blocks at 4.0 s and 2.1 s give frames 100 and 52, so 52 is kept.
            For Each Track As TTrack In Seq.Tracks
                If Track.TrackType = TTrackTypes.TT_Audio Then
                    AudioFileName = Track.TrackAudioFile
                    For Each B As TBlock In Track.Blocks
                        Dim STime As Integer = Int(B.StartTime * 25)
                        If MusicStartFrame = -1 Then MusicStartFrame = STime
                        If STime < MusicStartFrame Then MusicStartFrame = STime
                    Next
                    Exit For
                End If
            Next

            ' Without an audio file name the start frame is written as 0 instead of -1. The name
            ' is then cut or space-padded to exactly 30 characters so the header has a fixed
            ' width, and ASCII encoding turns non-ASCII characters into '?'.
            If AudioFileName = "" Then MusicStartFrame = 0
            AudioFileName = Mid(AudioFileName, 1, 30)
            AudioFileName += Space(30 - AudioFileName.Length)

            Dim tmpBuff() As Byte = System.Text.Encoding.ASCII.GetBytes(AudioFileName)
            HeaderBuffer.AddRange(tmpBuff)
            HeaderBuffer.AddRange(BitConverter.GetBytes(MusicStartFrame))

            retAudioFile = AudioFileName

            fs.Write(HeaderBuffer.ToArray, 0, HeaderBuffer.Count)

            Dim tmpChanList As New TChannelList
            Dim tmpFadeMath As New TFadeMath(mProject)
            Dim tmpTransform As New TTransformer
            ' Rendering runs against this separate channel list, which is filled from the
            ' project's patch objects.
            CreateTempHelper(mProject, tmpChanList)
            Dim SongPosition As Double = 0
            Try
            ' Music stays off while the sequence is driven as fast as the loop runs; the inner
            ' Finally stops the sequence and restores the flag even if rendering throws.
            Seq.DontPlayMusic = True
            Seq.PlaySequence(SongPosition, 0, tmpChanList, True)
            Dim Framenumber As Integer
            Dim StreamAppendCount As Integer = 0, HistoryCount As Integer = 0
            ' Each pass renders one frame: Clock advances the sequence to SongPosition,
            ' Transforming computes the output bytes, and the frame is appended with its
            ' zero-based index. The loop ends after the frame whose next position reaches the
            ' sequence length.
            Do While True
                Seq.Clock(SongPosition, tmpFadeMath, tmpChanList)


                Dim mDMXData() As TTransformer.tpByteArray = tmpTransform.Transforming(TTransformer.ComputeModes.Normal, False, SongPosition, mProject, tmpChanList, tmpFadeMath, Framenumber, False, False, False, False)

                AddDataToStream(fs, StreamAppendCount, mDMXData)
                StreamAppendCount += 1

                SongPosition += 1 / 25
                If SongPosition >= Seq.SequenceLenght Then Exit Do

                Dim IsCancel As Boolean = False
                ' The event fires only about once every hundred frames, roughly four seconds at 25
                ' fps, so a cancel can only take effect on those frames.
                If HistoryCount > 100 Then
                    RaiseEvent ShowWriteTime(New TimeCode(SongPosition, 25), IsCancel)
                    HistoryCount = 0
                End If
                If IsCancel = True Then Exit Do
                HistoryCount += 1

            Loop
            Finally
            Call Seq.StopSequence(SongPosition, tmpChanList, tmpFadeMath, False)
            Seq.DontPlayMusic = False
            End Try

            Return True
        Catch ex As Exception
            Return False
        Finally
            fs.Close()
            fs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Frame record: a four-byte frame index, a four-byte payload length, then the SendBytes of
    ''' universes 0 to 127 in order. Each universe's SendBytes is cleared after copying so the next
    ''' frame starts empty; Data must have at least 128 entries.
    ''' </summary>
    Private Sub AddDataToStream(ByVal mFileStream As IO.FileStream, ByVal mFrameNumber As Integer, ByVal Data() As TTransformer.tpByteArray)
        Dim tmpList As New List(Of Byte)
        Dim frameData() As Byte, frameNumber() As Byte

        ' Universes the transformer left unset (Nothing) carry no data.
        For ptr As Integer = 0 To 127
            If Data(ptr) Is Nothing Then Continue For
            tmpList.AddRange(Data(ptr).SendBytes.ToArray)
            Data(ptr).SendBytes.Clear()
        Next
        frameData = BitConverter.GetBytes(tmpList.Count)
        frameNumber = BitConverter.GetBytes(mFrameNumber)
        mFileStream.Write(frameNumber, 0, frameNumber.Length)
        mFileStream.Write(frameData, 0, frameData.Length)
        mFileStream.Write(tmpList.ToArray, 0, tmpList.Count)
    End Sub


    ''' <summary>
    ''' Registers every function of every fixture in the patch list under its UID in the given
    ''' channel list, then restores its address list.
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
        tmpChanList.RestoreAddressList()
    End Sub


    ''' <summary>
    ''' Copies one byte at a time and raises ShowGauge roughly every thousand bytes with the
    ''' percentage already copied, e.g. byte 5000 of 20000 gives Int(100 / 20000 * 5000) = 25. An
    ''' empty source skips the loop, so the division never runs and an empty destination is left.
    ''' </summary>
    Public Sub CopyAudio(ByVal SourceFile As System.IO.FileInfo, ByVal DestFile As System.IO.FileInfo)
        Dim Ptr As Int64
        Dim mFrom As New IO.FileStream(SourceFile.FullName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        Dim mTO As New System.IO.FileStream(DestFile.FullName, IO.FileMode.Create)
        Dim GaugeHist As Integer = 0
        Dim mLength As Int64 = SourceFile.Length
        Dim pWert As Byte
        Dim PercentANzeige As Long
        For Ptr = 0 To mLength - 1
            pWert = mFrom.ReadByte
            mTO.WriteByte(pWert)
            PercentANzeige = Int(100 / mLength * Ptr)
            If GaugeHist > 1000 Then
                RaiseEvent ShowGauge(PercentANzeige)
                GaugeHist = 0
            End If
            GaugeHist += 1
        Next
        mFrom.Close()
        mTO.Close()
        mFrom = Nothing
        mTO = Nothing
    End Sub


End Class
