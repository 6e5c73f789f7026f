' Writes a sequence to a binary stream file. The file starts with a fixed header holding the show
' name, length, audio details, timecode offset and a per-address master byte. After the header
' come timed records that carry only the DMX channels whose values changed since the previous 25
' fps frame. BeginExport picks the audio track and the format version, then calls CreateHeader
' (which calls CreateMasters) and CreateStream. CreateStream plays the sequence frame by frame
' through a channel list built by CreateTempHelper, and BeginExport then copies the audio file
' beside the export. The ShowSequenceTime event lets the caller follow progress and cancel the
' frame loop.
Imports System.IO
Imports System.Drawing.Imaging


Public Class TExportStreamWECS


#Region "Declarations and Structures"

    'DMXStream File Version
    Private StreamFileVersion As Byte = 15

    ''' <summary>
    ''' Written as a two-byte value right after the version in every header.
    ''' </summary>
    Const StreamFileSubVersion As Byte = 0

    ''' <summary>
    ''' Raised by CreateStream every 51 frames with the current time at 25 fps. A handler sets
    ''' IsCancel to True to end the frame loop early, and the stream file then holds only the
    ''' records written so far.
    ''' </summary>
    Public Delegate Sub ShowSequenceTimeEventHandler(ByVal T As TimeCode, ByRef IsCancel As Boolean)
    Public Event ShowSequenceTime As ShowSequenceTimeEventHandler

#End Region


#Region "WECS/DMXStream File Export"

    ''' <summary>
    ''' Returns False only when copying the audio file fails. Errors while creating or writing the
    ''' stream file are not caught here and reach the caller, though the file stream is still closed
    ''' first.
    ''' </summary>
    Public Function BeginExport(ByVal mProject As TProject, ByVal mSequence As TSequence, ByVal File As FileInfo, ByVal SourcePathAudio As DirectoryInfo, _
                                ByVal IsBRINERIX As Boolean) As Boolean
        Dim HasAudio As Boolean = False
        Dim AudioStartTime As Double = 0
        Dim AudioFileTitle As String = ""
        Dim AudioVolumen As Byte = 0
        Dim LowFaderLevel As Single
        Dim fs As FileStream

        ' Only the first unmuted track with an audio object is used. Exit For stops there even if
        ' that track has no blocks, in which case start time and volume stay 0 while HasAudio is
        ' still True.
        For Each Track As TTrack In mSequence.Tracks
            If (Track.objAudio IsNot Nothing And Not Track.Mute) Then
                HasAudio = True
                AudioFileTitle = Track.TrackAudioFile
                If (Track.Blocks.Count > 0) Then
                    Dim B As TBlock = Track.Blocks(0)
                    AudioStartTime = B.StartTime
                    LowFaderLevel = Track.AudioVolumen
                    ' Volume is clamped to 0..100 before the byte conversion, which rounds: 57.6
                    ' becomes 58 and 130 becomes 100.
                    If (LowFaderLevel > 100) Then LowFaderLevel = 100.0
                    If (LowFaderLevel < 0) Then LowFaderLevel = 0.0
                    AudioVolumen = CByte(LowFaderLevel)
                End If
                Exit For
            End If
        Next

        ' The field is reassigned on every call, so one export's format choice never carries over
        ' to the next.
        If (IsBRINERIX) Then
            StreamFileVersion = 1
        Else
            StreamFileVersion = 15
        End If

        ' CreateNew throws on an existing file, hence the delete first.
        If File.Exists Then File.Delete()
        fs = New FileStream(File.FullName, FileMode.CreateNew)
        Try

        ' ***************************
        '   Write the File Header
        ' ***************************

        Dim StreamBuffer As New List(Of Byte)

        ' The header goes out in one block before any stream record, so records begin right after
        ' its fixed length of 17507 bytes: 99 field bytes, 1024 master bytes and 16384 filler
        ' bytes.
        StreamBuffer.AddRange(CreateHeader(mProject, StreamFileVersion, StreamFileSubVersion, File.Name, mSequence.SequenceLenght, HasAudio, AudioStartTime, AudioFileTitle, AudioVolumen, mSequence.SMPTE_Offset))
        fs.Write(StreamBuffer.ToArray, 0, StreamBuffer.Count)

        ' ***************************************
        '   Write the Header from Channel-Lists
        ' ***************************************

        mProject.States.ALC_Enabled = True
        ' Frames are produced at 25 per second here, matching the 25 fps used for the header's
        ' timecodes.
        CreateStream(fs, mProject, mSequence, 25, mSequence.SequenceLenght)

        Finally
            ' Closing in Finally releases the file even when header or stream writing throws. The
            ' exception then leaves the method before the audio copy is tried.
            fs.Close()
        End Try
        fs = Nothing

        Try
            If (HasAudio) Then
                ' Audio is looked up by its title under SourcePathAudio and copied next to the
                ' export file, overwriting any copy already there. A missing source is skipped and
                ' still counts as success.
                Dim Source As New FileInfo(Path.Combine(SourcePathAudio.FullName, AudioFileTitle))
                Dim Dest As New FileInfo(Path.Combine(File.DirectoryName, AudioFileTitle))

                ' Check if Source-Audio File exists
                If Source.Exists Then
                    ' Copy Audio File to Destination Directory
                    Source.CopyTo(Dest.FullName, True)
                End If
            End If

            Return True

        Catch ex As Exception
            Return False

        Finally
        End Try

    End Function

    ''' <summary>
    ''' Builds the fixed-size header as a byte list. By offset it holds: 0-1 marker, 2-3 version,
    ''' 4-5 subversion, 6-45 show name, 46-48 length h/m/s, 49 audio flag, 50-89 audio title, 90-93
    ''' audio start in ms, 94 volume, 95-98 timecode offset h/m/s/frame, 99-1122 master bytes, then
    ''' 16384 zero bytes. Multi-byte numbers use BitConverter's machine byte order.
    ''' </summary>
    Private Function CreateHeader(ByVal mProject As TProject, ByVal Version As Short, ByVal SubVersion As Short, _
                                  ByVal ShowName As String, ByVal ShowLengt As Double, ByVal HasAudio As Boolean, _
                                  ByVal AudioStartTime As Double, ByVal AudioFileTitle As String, ByVal AudioVolumen As Byte, ByVal TimecodeOffset As Double) As List(Of Byte)

        Dim Result As New List(Of Byte)

        Dim i, c As Integer

        ' Fixed marker bytes that TImportStreamWECS checks before it reads anything else.
        Result.AddRange(New Byte() {79, 65})                    ' File Indicator

        Result.AddRange(System.BitConverter.GetBytes(Version))
        Result.AddRange(System.BitConverter.GetBytes(SubVersion))

        Dim ShowNameArray(39) As Byte
        ' Names are cut to 40 characters. The unused rest of the 40-byte field stays zero, and the
        ' import side skips those bytes.
        ShowName = Left(ShowName, 40)
        For i = 0 To ShowName.Length - 1
            ShowNameArray(i) = CByte(Asc(Mid(ShowName, i + 1, 1)))
        Next
        Result.AddRange(ShowNameArray)

        ' One second is added before the length is split. Only hours, minutes and seconds are
        ' stored, so any frame part is lost.
        Dim Foo As New TimeCode(ShowLengt + 1, 25)
        Dim ShowLenghtHour As Byte = CByte(Foo.Hour)
        Dim ShowLenghtMinute As Byte = CByte(Foo.Minute)
        Dim ShowLenghtSecond As Byte = CByte(Foo.Second)

        Result.AddRange(New Byte() {ShowLenghtHour, ShowLenghtMinute, ShowLenghtSecond})

        If HasAudio Then
            Result.Add(1)
        Else
            Result.Add(0)
        End If

        Dim AudioFileTitleArray(39) As Byte
        AudioFileTitle = Left(AudioFileTitle, 40)
        For i = 0 To AudioFileTitle.Length - 1
            AudioFileTitleArray(i) = CByte(Asc(Mid(AudioFileTitle, i + 1, 1)))
        Next
        Result.AddRange(AudioFileTitleArray)

        ' Stored as whole milliseconds, truncated: 12.3456 s becomes 12345.
        Dim AudioStartTimeInteger As Integer = CInt(Int(AudioStartTime * 1000))
        Result.AddRange(System.BitConverter.GetBytes(AudioStartTimeInteger))

        Result.Add(AudioVolumen)

        ' The offset keeps its frame byte at 25 fps, unlike the length above.
        Dim Tcode As New TimeCode(TimecodeOffset, 25)

        Result.Add(CByte(Tcode.Hour))
        Result.Add(CByte(Tcode.Minute))
        Result.Add(CByte(Tcode.Second))
        Result.Add(CByte(Tcode.Frame))

        ' Master bytes start at offset 99, one per DMX address.
        Dim MastersArray As Byte() = CreateMasters(mProject)
        Result.AddRange(MastersArray)

        ' Zero filler after the masters; nothing is ever written into it.
        Dim FillerArray As Byte() = New Byte(16383) {}
        Result.AddRange(FillerArray)

        Return Result

    End Function

    ''' <summary>
    ''' Returns one byte per DMX address 1 to 1024, with index 0 for address 1. Each bit stands for
    ''' one virtual master and is set when any of the function's ten master slots names it:
    ''' Grandmaster 1, Windprofile_1 2, Submaster_1 4, Submaster_2 8, Submaster_3 16, Submaster_4
    ''' 32, Windprofile_2 64, Windprofile_3 128. For example, Master1 = Grandmaster and Master3 =
    ''' Submaster_2 gives 1 Or 8 = 9. Addresses with no function stay 0.
    ''' </summary>
    Private Function CreateMasters(ByVal mProject As TProject) As Byte()
        Dim Result As Byte() = New Byte(1023) {}
        For q As Integer = 0 To 1023
            Dim DMXAddress As New DMXAddress(q + 1)
            Dim PF As TFunction = mProject.ChannelList.PFunction(DMXAddress)

            If Not (PF Is Nothing) Then
                Dim MasterByte As Byte = 0

                ' Master 1
                If PF.Master1 = VirtualMasterDefines.vNano_Grandmaster Then MasterByte = MasterByte Or 1
                If PF.Master1 = VirtualMasterDefines.vNano_Windprofile_1 Then MasterByte = MasterByte Or 2
                If PF.Master1 = VirtualMasterDefines.vNano_Submaster_1 Then MasterByte = MasterByte Or 4
                If PF.Master1 = VirtualMasterDefines.vNano_Submaster_2 Then MasterByte = MasterByte Or 8
                If PF.Master1 = VirtualMasterDefines.vNano_Submaster_3 Then MasterByte = MasterByte Or 16
                If PF.Master1 = VirtualMasterDefines.vNano_Submaster_4 Then MasterByte = MasterByte Or 32
                If PF.Master1 = VirtualMasterDefines.vNano_Windprofile_2 Then MasterByte = MasterByte Or 64
                If PF.Master1 = VirtualMasterDefines.vNano_Windprofile_3 Then MasterByte = MasterByte Or 128

                ' Master 2
                If PF.Master2 = VirtualMasterDefines.vNano_Grandmaster Then MasterByte = MasterByte Or 1
                If PF.Master2 = VirtualMasterDefines.vNano_Windprofile_1 Then MasterByte = MasterByte Or 2
                If PF.Master2 = VirtualMasterDefines.vNano_Submaster_1 Then MasterByte = MasterByte Or 4
                If PF.Master2 = VirtualMasterDefines.vNano_Submaster_2 Then MasterByte = MasterByte Or 8
                If PF.Master2 = VirtualMasterDefines.vNano_Submaster_3 Then MasterByte = MasterByte Or 16
                If PF.Master2 = VirtualMasterDefines.vNano_Submaster_4 Then MasterByte = MasterByte Or 32
                If PF.Master2 = VirtualMasterDefines.vNano_Windprofile_2 Then MasterByte = MasterByte Or 64
                If PF.Master2 = VirtualMasterDefines.vNano_Windprofile_3 Then MasterByte = MasterByte Or 128

                ' Master 3
                If PF.Master3 = VirtualMasterDefines.vNano_Grandmaster Then MasterByte = MasterByte Or 1
                If PF.Master3 = VirtualMasterDefines.vNano_Windprofile_1 Then MasterByte = MasterByte Or 2
                If PF.Master3 = VirtualMasterDefines.vNano_Submaster_1 Then MasterByte = MasterByte Or 4
                If PF.Master3 = VirtualMasterDefines.vNano_Submaster_2 Then MasterByte = MasterByte Or 8
                If PF.Master3 = VirtualMasterDefines.vNano_Submaster_3 Then MasterByte = MasterByte Or 16
                If PF.Master3 = VirtualMasterDefines.vNano_Submaster_4 Then MasterByte = MasterByte Or 32
                If PF.Master3 = VirtualMasterDefines.vNano_Windprofile_2 Then MasterByte = MasterByte Or 64
                If PF.Master3 = VirtualMasterDefines.vNano_Windprofile_3 Then MasterByte = MasterByte Or 128

                ' Master 4
                If PF.Master4 = VirtualMasterDefines.vNano_Grandmaster Then MasterByte = MasterByte Or 1
                If PF.Master4 = VirtualMasterDefines.vNano_Windprofile_1 Then MasterByte = MasterByte Or 2
                If PF.Master4 = VirtualMasterDefines.vNano_Submaster_1 Then MasterByte = MasterByte Or 4
                If PF.Master4 = VirtualMasterDefines.vNano_Submaster_2 Then MasterByte = MasterByte Or 8
                If PF.Master4 = VirtualMasterDefines.vNano_Submaster_3 Then MasterByte = MasterByte Or 16
                If PF.Master4 = VirtualMasterDefines.vNano_Submaster_4 Then MasterByte = MasterByte Or 32
                If PF.Master4 = VirtualMasterDefines.vNano_Windprofile_2 Then MasterByte = MasterByte Or 64
                If PF.Master4 = VirtualMasterDefines.vNano_Windprofile_3 Then MasterByte = MasterByte Or 128

                ' Master 5
                If PF.Master5 = VirtualMasterDefines.vNano_Grandmaster Then MasterByte = MasterByte Or 1
                If PF.Master5 = VirtualMasterDefines.vNano_Windprofile_1 Then MasterByte = MasterByte Or 2
                If PF.Master5 = VirtualMasterDefines.vNano_Submaster_1 Then MasterByte = MasterByte Or 4
                If PF.Master5 = VirtualMasterDefines.vNano_Submaster_2 Then MasterByte = MasterByte Or 8
                If PF.Master5 = VirtualMasterDefines.vNano_Submaster_3 Then MasterByte = MasterByte Or 16
                If PF.Master5 = VirtualMasterDefines.vNano_Submaster_4 Then MasterByte = MasterByte Or 32
                If PF.Master5 = VirtualMasterDefines.vNano_Windprofile_2 Then MasterByte = MasterByte Or 64
                If PF.Master5 = VirtualMasterDefines.vNano_Windprofile_3 Then MasterByte = MasterByte Or 128

                ' Master 6
                If PF.Master6 = VirtualMasterDefines.vNano_Grandmaster Then MasterByte = MasterByte Or 1
                If PF.Master6 = VirtualMasterDefines.vNano_Windprofile_1 Then MasterByte = MasterByte Or 2
                If PF.Master6 = VirtualMasterDefines.vNano_Submaster_1 Then MasterByte = MasterByte Or 4
                If PF.Master6 = VirtualMasterDefines.vNano_Submaster_2 Then MasterByte = MasterByte Or 8
                If PF.Master6 = VirtualMasterDefines.vNano_Submaster_3 Then MasterByte = MasterByte Or 16
                If PF.Master6 = VirtualMasterDefines.vNano_Submaster_4 Then MasterByte = MasterByte Or 32
                If PF.Master6 = VirtualMasterDefines.vNano_Windprofile_2 Then MasterByte = MasterByte Or 64
                If PF.Master6 = VirtualMasterDefines.vNano_Windprofile_3 Then MasterByte = MasterByte Or 128

                ' Master 7
                If PF.Master7 = VirtualMasterDefines.vNano_Grandmaster Then MasterByte = MasterByte Or 1
                If PF.Master7 = VirtualMasterDefines.vNano_Windprofile_1 Then MasterByte = MasterByte Or 2
                If PF.Master7 = VirtualMasterDefines.vNano_Submaster_1 Then MasterByte = MasterByte Or 4
                If PF.Master7 = VirtualMasterDefines.vNano_Submaster_2 Then MasterByte = MasterByte Or 8
                If PF.Master7 = VirtualMasterDefines.vNano_Submaster_3 Then MasterByte = MasterByte Or 16
                If PF.Master7 = VirtualMasterDefines.vNano_Submaster_4 Then MasterByte = MasterByte Or 32
                If PF.Master7 = VirtualMasterDefines.vNano_Windprofile_2 Then MasterByte = MasterByte Or 64
                If PF.Master7 = VirtualMasterDefines.vNano_Windprofile_3 Then MasterByte = MasterByte Or 128

                ' Master 8
                If PF.Master8 = VirtualMasterDefines.vNano_Grandmaster Then MasterByte = MasterByte Or 1
                If PF.Master8 = VirtualMasterDefines.vNano_Windprofile_1 Then MasterByte = MasterByte Or 2
                If PF.Master8 = VirtualMasterDefines.vNano_Submaster_1 Then MasterByte = MasterByte Or 4
                If PF.Master8 = VirtualMasterDefines.vNano_Submaster_2 Then MasterByte = MasterByte Or 8
                If PF.Master8 = VirtualMasterDefines.vNano_Submaster_3 Then MasterByte = MasterByte Or 16
                If PF.Master8 = VirtualMasterDefines.vNano_Submaster_4 Then MasterByte = MasterByte Or 32
                If PF.Master8 = VirtualMasterDefines.vNano_Windprofile_2 Then MasterByte = MasterByte Or 64
                If PF.Master8 = VirtualMasterDefines.vNano_Windprofile_3 Then MasterByte = MasterByte Or 128

                ' Master 9
                If PF.Master9 = VirtualMasterDefines.vNano_Grandmaster Then MasterByte = MasterByte Or 1
                If PF.Master9 = VirtualMasterDefines.vNano_Windprofile_1 Then MasterByte = MasterByte Or 2
                If PF.Master9 = VirtualMasterDefines.vNano_Submaster_1 Then MasterByte = MasterByte Or 4
                If PF.Master9 = VirtualMasterDefines.vNano_Submaster_2 Then MasterByte = MasterByte Or 8
                If PF.Master9 = VirtualMasterDefines.vNano_Submaster_3 Then MasterByte = MasterByte Or 16
                If PF.Master9 = VirtualMasterDefines.vNano_Submaster_4 Then MasterByte = MasterByte Or 32
                If PF.Master9 = VirtualMasterDefines.vNano_Windprofile_2 Then MasterByte = MasterByte Or 64
                If PF.Master9 = VirtualMasterDefines.vNano_Windprofile_3 Then MasterByte = MasterByte Or 128

                ' Master 10
                If PF.Master10 = VirtualMasterDefines.vNano_Grandmaster Then MasterByte = MasterByte Or 1
                If PF.Master10 = VirtualMasterDefines.vNano_Windprofile_1 Then MasterByte = MasterByte Or 2
                If PF.Master10 = VirtualMasterDefines.vNano_Submaster_1 Then MasterByte = MasterByte Or 4
                If PF.Master10 = VirtualMasterDefines.vNano_Submaster_2 Then MasterByte = MasterByte Or 8
                If PF.Master10 = VirtualMasterDefines.vNano_Submaster_3 Then MasterByte = MasterByte Or 16
                If PF.Master10 = VirtualMasterDefines.vNano_Submaster_4 Then MasterByte = MasterByte Or 32
                If PF.Master10 = VirtualMasterDefines.vNano_Windprofile_2 Then MasterByte = MasterByte Or 64
                If PF.Master10 = VirtualMasterDefines.vNano_Windprofile_3 Then MasterByte = MasterByte Or 128

                Result(q) = MasterByte
            End If
        Next

        Return Result

    End Function


    ''' <summary>
    ''' Plays the sequence in memory and writes one record per 25 fps frame that has changes. Each
    ''' record is a 4-byte time in ms, a 2-byte payload length in bytes, then 3 bytes per channel: a
    ''' 2-byte channel number and a 1-byte value. Frames without changes write nothing, so a
    ''' channel's value carries over from the last record that named it.
    ''' </summary>
    Private Sub CreateStream(ByVal OpenFileStream As FileStream, ByVal mProject As TProject, ByVal mSeq As TSequence, ByVal FramesPerSecond As Integer, ByVal SeqLenght As Double)

        Dim forceFullFrame As Boolean
        Dim Tcode As New TimeCode(SeqLenght, FramesPerSecond)
        ' The frame count is truncated and the loop below is inclusive, so a 10 s sequence gives
        ' SeqLength 250 and 251 frames, 0 through 250.
        Dim SeqLength As Long = CLng(Int(SeqLenght * FramesPerSecond))
        Dim SituationToForceFullFrame As Double
        Dim IsCanceled As Boolean

        ' Starting forced makes frame 0 write every channel of each universe returned.
        forceFullFrame = True
        SituationToForceFullFrame = 0

        Dim TempHelper As New TChannelList
        Dim fader As New TFadeMath(mProject)

        ' ******************************************************************
        '   Create Temp Helper, Reorg Helper and Parse Sequence for Export
        ' ******************************************************************

        Dim T As New TTransformer
        ' The helper channel list must be filled before PlaySequence and Clock receive it.
        CreateTempHelper(mProject, TempHelper)

        ' The temp folder becomes the parent of the export directory, and music is kept off during
        ' playback. DontPlayMusic is set back to False only after the loop.
        mSeq.TempFolder = New IO.FileInfo(OpenFileStream.Name).Directory.Parent
        mSeq.DontPlayMusic = True
        mSeq.PlaySequence(0, 0, TempHelper, True)

        ' ***********************************
        '   Write the stream to the export
        '            buffer
        ' ***********************************

        Dim AddressBuffer As Byte() = New Byte(65535) {}
        Dim Counter As Integer = 0

        For SeqPosition As Long = 0 To SeqLength

            ' Time is derived from the frame index rather than accumulated, so frame 50 is exactly
            ' 2 s.
            Dim SeqTime As Double = SeqPosition / FramesPerSecond

            ' A full frame is forced once time passes more than one second beyond the last forced
            ' frame. Frame 25 (1.0 s) is not past 0 + 1, so the first forced frame after the start
            ' is frame 26 (1.04 s), then about once a second after that.
            If (SeqTime > SituationToForceFullFrame + 1) Then
                SituationToForceFullFrame = SeqTime
                forceFullFrame = True
            End If

            Counter += 1
            ' Counter passes 50 first on frame 50 and then every 51 frames after. The reported
            ' time is always built at 25 fps.
            If Counter > 50 Then
                Counter = 0

                IsCanceled = False
                RaiseEvent ShowSequenceTime(New TimeCode(SeqTime, 25), IsCanceled)
                If IsCanceled Then Exit For

            End If

            ' Clock advances the sequence to SeqTime; mSeq.SongPosition, read below for stream
            ' tracks, depends on this call.
            mSeq.Clock(SeqTime, fader, TempHelper)

            ' Load all DMXStreams in Tracks for current Sequence Time from File
            For Each tmpTrack As TTrack In mSeq.Tracks
                ' Stream-track frames are indexed at 25 per second from the first block's start.
                ' At song position 10 s with the block starting at 4 s, frame 150 is requested.
                ' Positions before the block start are skipped.
                If tmpTrack.TrackType = TTrackTypes.TT_DMXStream Then
                    If tmpTrack.Blocks.Count > 0 Then

                        ' DMXStream Playing Position
                        Dim _positon As Double = mSeq.SongPosition - tmpTrack.Blocks(0).StartTime
                        ' Calculate StreamBuffer Postition
                        Dim _StreamBufferPositon As Long = CLng(Int(_positon * 25))

                        ' Load DMXStream-Frame For current TimeCode
                        If (_StreamBufferPositon >= 0) Then
                            Dim _tmpFrame As Byte() = tmpTrack.objDMXStream.GetFrame(_StreamBufferPositon)
                            If Not (_tmpFrame Is Nothing) Then
                                If _tmpFrame.Length > 512 Then
                                    If tmpTrack.StreamingDMXLine = 1 Then T.VideoStreamBuffer_Line1 = _tmpFrame
                                    If tmpTrack.StreamingDMXLine = 2 Then T.VideoStreamBuffer_Line2 = _tmpFrame
                                    If tmpTrack.StreamingDMXLine = 3 Then T.VideoStreamBuffer_Line3 = _tmpFrame
                                    If tmpTrack.StreamingDMXLine = 4 Then T.VideoStreamBuffer_Line4 = _tmpFrame
                                    If tmpTrack.StreamingDMXLine = 5 Then T.VideoStreamBuffer_Line5 = _tmpFrame
                                    If tmpTrack.StreamingDMXLine = 6 Then T.VideoStreamBuffer_Line6 = _tmpFrame
                                    If tmpTrack.StreamingDMXLine = 7 Then T.VideoStreamBuffer_Line7 = _tmpFrame
                                    If tmpTrack.StreamingDMXLine = 8 Then T.VideoStreamBuffer_Line8 = _tmpFrame
                                End If
                            End If
                        End If

                    End If
                End If
            Next

            ' Transforming output
            Dim maxUniverse As Integer = 0
            ' maxUniverse is filled in by Transforming and sets the highest universe index scanned
            ' in the returned array.
            Dim result As TTransformer.tpByteArray() = T.Transforming(TTransformer.ComputeModes.Normal, False, SeqTime, mProject, TempHelper, fader, maxUniverse, False, False, False, True)

            Dim SeqPositionInt32 As Integer = CInt(SeqPosition)
            Dim StreamFrame As New List(Of Byte)

            ' Prepare DMX-Stream Block Data
            If (maxUniverse > 127) Then maxUniverse = 127
            For i As Integer = 0 To maxUniverse
                For c As Integer = 1 To 512
                    ' Channel numbers run on across universes at 512 per universe, with c starting
                    ' at 1: universe 0 channel 1 is 1 and universe 1 channel 10 is 522.
                    ' AddressBuffer holds the last written value under that number.
                    Dim AddressBufferByte As Integer = i * 512 + c

                    ' Universes returned as Nothing are skipped, and their AddressBuffer entries
                    ' keep their old values.
                    If result(i) IsNot Nothing Then
                        Dim value As Byte = result(i).DMXData(c)

                        ' Check if value has changed
                        If ((value <> AddressBuffer(AddressBufferByte)) Or (forceFullFrame = True)) Then

                            ' Save channel value to DMXStream-Buffer
                            AddressBuffer(AddressBufferByte) = value

                            ' Add Channel and value to export-Buffer
                            Dim Channel As Short = CShort(AddressBufferByte)
                            StreamFrame.AddRange(System.BitConverter.GetBytes(Channel))
                            StreamFrame.Add(value)
                        End If
                    End If
                Next
            Next

            ' Add AllOff-Event at end of sequence
            If mSeq.Stream_AllChannelsOff_On_Sequence_End And SeqPosition = SeqLength Then
                ' On the last frame, with the all-off option set, the computed changes are
                ' dropped. They are replaced by zero for channels 1 to 1024 (universes 0 and 1
                ' only), a 3072-byte payload.
                StreamFrame.Clear()

                For i As Integer = 0 To 1
                    For c As Integer = 1 To 512
                        Dim AddressBufferByte As Integer = i * 512 + c
                        Dim Channel As Short = CShort(AddressBufferByte)
                        StreamFrame.AddRange(System.BitConverter.GetBytes(Channel))
                        StreamFrame.Add(0)

                    Next
                Next
            End If

            ' Add Sync-Time and Stream-Event to export-Buffer
            Dim SeqTimeInt32 As Integer = CInt(Int((SeqTime * 1000)))
            ' The length counts bytes, three per channel. Two changed channels give 6, and with
            ' the 4-byte time and 2-byte length the record is 12 bytes; at frame 50 its time field
            ' is 2000. Frames with no changes write no record.
            Dim StreamFrameLenght As Int16 = CShort(StreamFrame.Count)
            If (StreamFrameLenght > 0) Then
                Dim ExportBuffer As New List(Of Byte)
                ExportBuffer.AddRange(System.BitConverter.GetBytes(SeqTimeInt32))
                ExportBuffer.AddRange(System.BitConverter.GetBytes(StreamFrameLenght))
                ExportBuffer.AddRange(StreamFrame.ToArray)

                OpenFileStream.Write(ExportBuffer.ToArray, 0, ExportBuffer.Count)
                ExportBuffer.Clear() : ExportBuffer = Nothing
            End If

            ' Reset forceFullFrame
            forceFullFrame = False

            StreamFrame.Clear() : StreamFrame = Nothing

        Next

        ' Reached after a cancelled loop as well, since Exit For only leaves the frame loop.
        mSeq.StopSequence(0, TempHelper, fader, False)
        mSeq.DontPlayMusic = False

    End Sub

    ''' <summary>
    ''' Registers every function of every parameter of each fixture in the patch list under the
    ''' function's UID, skipping patch objects that aren't TFixture. ReorgAll and RestoreAddressList
    ''' run once, after all entries are set.
    ''' </summary>
    Private Sub CreateTempHelper(ByVal PRJ As TProject, ByVal tmpChanList As TChannelList)

        For Each o As Object In PRJ.PatchObjectList
            If TypeOf (o) Is TFixture Then
                Dim Fixture As TFixture = CType(o, TFixture)

                For Each p As TParameter In Fixture.Parameters
                    For Each f As TFunction In p.Functions
                        tmpChanList.SetInfo(f.UID, Fixture, p, f)
                    Next
                Next
            End If
        Next

        tmpChanList.ReorgAll(PRJ.PatchObjectList)
        tmpChanList.RestoreAddressList()

    End Sub

#End Region


End Class
