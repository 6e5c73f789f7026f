' Renders a sequence offline into a file of DMX changes, one record per frame. CreateFromSequence
' fills a channel list from the project's fixtures and opens the output with the shared OpenFile.
' It then steps the sequence clock one frame at a time: DMX stream tracks are loaded into the
' transformer, the transformer computes the universes, and AddDataToStream passes every channel to
' WriteSingleValue and closes the frame with StoreBuffer. Only changed channels are recorded,
' because the shared DMXBuffer keeps each address's last value across frames. The stream and
' buffers are Shared, so OpenFile refuses a second open until CloseFile has run.
Imports System.IO

Public Class TRealizzerStreamRecorder

    ''' <summary>
    ''' Shared output stream; Nothing means no file is open, which OpenFile checks before opening
    ''' another.
    ''' </summary>
    Private Shared MyStream As System.IO.FileStream
    ''' <summary>
    ''' Frame rate saved by OpenFile, used by the parameterless StoreBuffer to turn elapsed seconds
    ''' into a frame number.
    ''' </summary>
    Private Shared FPS As Integer


    ''' <summary>
    ''' Its bytes are written raw straight after the header, before the first frame record.
    ''' </summary>
    Public Property Buffer As New List(Of Byte)

    ''' <summary>
    ''' Raised once per rendered frame with that frame's time code; setting IsCancel to True ends
    ''' the render after the frame already written.
    ''' </summary>
    Public Event ShowSequenceTime(ByVal T As TimeCode, ByRef IsCancel As Boolean)

    ''' <summary>
    ''' Renders SEQ from time zero to its length at FramesPerSecond into StreamFile, returning early
    ''' without starting the sequence if the shared stream cannot be opened.
    ''' </summary>
    Public Sub CreateFromSequence(ByVal StreamFile As FileInfo, _
                                  ByVal SEQ As TSequence, _
                                  ByVal mProject As TProject, _
                                  ByVal tmpTransform As TTransformer, _
                                  Optional ByVal FramesPerSecond As Byte = 30)
        'Speedup things
        Dim tmpChanList As New TChannelList
        Dim tmpFadeMath As New TFadeMath(mProject)

        Buffer = New List(Of Byte)

        StreamFile.Refresh()
        If StreamFile.Exists = True Then StreamFile.Delete()
        Buffer.Clear()

        ' The channel list is filled before playback starts, so PlaySequence, Clock and
        ' Transforming all receive a populated list.
        CreateTempHelper(mProject, tmpChanList)
        If OpenFile(StreamFile, FramesPerSecond) = False Then Return
        Dim CurrentTime As Double = 0
        Try

        SEQ.DontPlayMusic = True
        SEQ.PlaySequence(CurrentTime, 0, tmpChanList, True)

        MyStream.Write(Buffer.ToArray, 0, Buffer.Count)
        Do
            Dim LastUniverse As Integer
            ' The time code is taken before CurrentTime advances, so the event reports the frame
            ' that was just written.
            Dim T As New TimeCode(CurrentTime, FramesPerSecond)
            SEQ.Clock(CurrentTime, tmpFadeMath, tmpChanList)
            ' DMX stream frames are placed in the transformer's line buffers before Transforming
            ' runs, so the computed data includes them.
            MixDMXStream(SEQ, tmpTransform)
            Dim NewData() As TTransformer.tpByteArray = tmpTransform.Transforming(TTransformer.ComputeModes.Normal, _
                                                                                  False, _
                                                                                  CurrentTime, _
                                                                                  mProject, _
                                                                                  tmpChanList, _
                                                                                  tmpFadeMath, _
                                                                                  LastUniverse, _
                                                                                  False, False, False, False)

            ' Int truncates, e.g. at 30 fps a time of 0.5 s gives frame 15; if a number equals the
            ' previous one, StoreBuffer writes nothing and the pending changes go into the next
            ' record.
            Dim FrameNumber As Integer = Int(CurrentTime * FramesPerSecond)
            AddDataToStream(FrameNumber, NewData, LastUniverse)
            CurrentTime += (1 / FramesPerSecond)
            ' The length check follows the write, so frame zero is always recorded and the last
            ' frame written is the last one starting before SequenceLenght.
            If CurrentTime >= SEQ.SequenceLenght Then Exit Do
            Dim IsCancel As Boolean = False
            RaiseEvent ShowSequenceTime(T, IsCancel)
            If IsCancel Then Exit Do
        Loop
        Finally
            ' Runs even if rendering throws, releasing the shared stream for the next recording.
            CloseFile()
        End Try
        SEQ.StopSequence(CurrentTime, tmpChanList, tmpFadeMath, False)
        SEQ.DontPlayMusic = False
        tmpFadeMath = Nothing
        tmpChanList = Nothing
        tmpTransform = Nothing

    End Sub

    ''' <summary>
    ''' Registers each function of each fixture parameter in the patch under its UID, skipping
    ''' non-fixture patch objects. ReorgAll and RestoreAddressList run once all entries are set.
    ''' </summary>
    Private Sub CreateTempHelper(ByVal PRJ As TProject, ByVal tmpChanList As TChannelList)
        Dim mObj As Object
        Dim mFX As TFixture
        Dim mParam As TParameter
        Dim mFunction As TFunction

        For Each mObj In PRJ.PatchObjectList
            If TypeOf (mObj) Is TFixture Then
                mFX = mObj
                For Each mParam In mFX.Parameters
                    For Each mFunction In mParam.Functions
                        tmpChanList.SetInfo(mFunction.UID, mFX, mParam, mFunction)
                    Next
                Next

            End If

        Next
        tmpChanList.ReorgAll(PRJ.PatchObjectList)
        tmpChanList.RestoreAddressList()

    End Sub

    ''' <summary>
    ''' Walks universes 0 to LastUniverse and channels 1 to 512 of each, skipping null universes or
    ''' data, then closes the frame with StoreBuffer. When nothing changed, the record holds only
    ''' its size and frame number.
    ''' </summary>
    Private Sub AddDataToStream(ByVal FrameNumber As ULong, ByVal Data() As TTransformer.tpByteArray, ByVal LastUniverse As Integer)
        For i = 0 To LastUniverse
            If Data(i) IsNot Nothing Then
                If Data(i).DMXData IsNot Nothing Then
                    For j = 1 To 512
                        Dim dmxValue As Byte = Data(i).DMXData(j)
                        WriteSingleValue(i, j, dmxValue)
                    Next

                End If
            End If
        Next

        StoreBuffer(FrameNumber)

    End Sub

    Private Sub MixDMXStream(ByVal mSEQ As TSequence, ByVal Transformer As TTransformer)

        Dim PlayPos As Double
        Dim PlayFrame As Long
        Dim tmpDMX() As Byte
        For Each mTrack As TTrack In mSEQ.Tracks
            If mTrack.TrackType = TTrackTypes.TT_DMXStream AndAlso _
                mTrack.Blocks.Count > 0 Then
                PlayPos = mSEQ.SongPosition - mTrack.Blocks(0).StartTime
                PlayFrame = Int(PlayPos * 25)
                If PlayFrame >= 0 Then
                    tmpDMX = mTrack.objDMXStream.GetFrame(PlayFrame)
                    If tmpDMX IsNot Nothing AndAlso tmpDMX.Length > 512 Then
                        If mTrack.StreamingDMXLine = 1 Then Transformer.VideoStreamBuffer_Line1 = tmpDMX
                        If mTrack.StreamingDMXLine = 2 Then Transformer.VideoStreamBuffer_Line2 = tmpDMX
                        If mTrack.StreamingDMXLine = 3 Then Transformer.VideoStreamBuffer_Line3 = tmpDMX
                        If mTrack.StreamingDMXLine = 4 Then Transformer.VideoStreamBuffer_Line4 = tmpDMX
                        If mTrack.StreamingDMXLine = 5 Then Transformer.VideoStreamBuffer_Line5 = tmpDMX
                        If mTrack.StreamingDMXLine = 6 Then Transformer.VideoStreamBuffer_Line6 = tmpDMX
                        If mTrack.StreamingDMXLine = 7 Then Transformer.VideoStreamBuffer_Line7 = tmpDMX
                        If mTrack.StreamingDMXLine = 8 Then Transformer.VideoStreamBuffer_Line8 = tmpDMX

                    End If

                End If

            End If

        Next

    End Sub

#Region "SHARED_VARIABLES"

    ''' <summary>
    ''' Last value written for each absolute address line*512+channel; zeroed by OpenFile, so a
    ''' channel that stays at zero is never written.
    ''' </summary>
    Private Shared DMXBuffer(65535) As Byte
    ''' <summary>
    ''' Frame number of the last record written; -1 means none yet.
    ''' </summary>
    Private Shared LastFrame As Integer = -1
    ''' <summary>
    ''' Pending changes for the current frame, three bytes each: a 2-byte address in BitConverter
    ''' byte order, then the value.
    ''' </summary>
    Private Shared BufferToWrite As New List(Of Byte)
    ''' <summary>
    ''' Wall-clock timer for the parameterless StoreBuffer; reset by OpenFile and started on its
    ''' first call.
    ''' </summary>
    Private Shared Watch As New Stopwatch

#End Region

#Region "SHARED_OPEN_CLOSE"

    ''' <summary>
    ''' Returns False without side effects if a stream is already open. On any other failure the
    ''' stream is closed before False is returned, so a later call can open again.
    ''' </summary>
    Public Shared Function OpenFile(ByVal File As System.IO.FileInfo, _
                                    ByVal FramesPerSecond As Byte) As Boolean

        Try
            If MyStream IsNot Nothing Then Return False
            If File.Exists Then File.Delete()
            FPS = FramesPerSecond

            MyStream = New System.IO.FileStream(File.FullName, System.IO.FileMode.CreateNew, IO.FileAccess.Write)
            ' A fresh zeroed buffer makes every non-zero channel count as a change in the first
            ' frame.
            ReDim DMXBuffer(65535)
            BufferToWrite.Clear()

            If WriteHeader(FramesPerSecond) = False Then
                CloseFile()
                Return False
            End If

            LastFrame = -1
            Watch.Reset()
            Return True
        Catch ex As Exception
            CloseFile()
            Return False
        End Try

    End Function
    ''' <summary>
    ''' The header is 100 bytes: four signature bytes, two version bytes, the frame rate, then 93
    ''' filler bytes (indexes 7 to 99) set to 255.
    ''' </summary>
    Private Shared Function WriteHeader(ByVal FPS As Byte) As Boolean

        Try
            Dim ByteList As New List(Of Byte)
            ByteList.AddRange(New Byte() {83, 78, 68, 83}) 'SNDS
            ByteList.Add(1)                             'VerMajor
            ByteList.Add(1)                             'VerMinor
            ByteList.Add(FPS)                           'FPS
            For i = 7 To 99                               'Reserved for future use
                ByteList.Add(255)
            Next
            MyStream.Write(ByteList.ToArray, 0, ByteList.Count)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Does nothing when no stream is open. Close errors are swallowed, and MyStream is reset in
    ''' every case so OpenFile can run again.
    ''' </summary>
    Public Shared Sub CloseFile()
        If MyStream Is Nothing Then Return
        Watch.Stop()
        Try
            MyStream.Close()
        Catch ex As Exception
        Finally
            MyStream = Nothing
        End Try

    End Sub

#End Region

#Region "WRITE_NEXT"

    Public Shared Sub WriteSingleValue(ByVal dmxLine As Byte, ByVal dmxChan As UShort, ByVal dmxValue As Byte)

        Dim ablos As UShort = (dmxLine * 512) + dmxChan
        If DMXBuffer(ablos) = dmxValue Then Return
        DMXBuffer(ablos) = dmxValue

        Dim bytes() As Byte = System.BitConverter.GetBytes(ablos)
        BufferToWrite.AddRange(bytes)
        BufferToWrite.Add(dmxValue)

    End Sub

    ''' <summary>
    ''' Derives the frame from elapsed wall-clock seconds times FPS, e.g. 1.5 s at 30 fps gives
    ''' frame 45, and writes a record only when that number differs from the last one.
    ''' </summary>
    Public Shared Function StoreBuffer() As Integer

        If MyStream Is Nothing Then Return -1
        If Watch.IsRunning = False Then Watch.Start()
        Dim Timer As Double
        Timer = Watch.ElapsedMilliseconds / 1000

        Dim FrameNumber As UInteger = Int(Timer * FPS)
        If FrameNumber = LastFrame Then Return FrameNumber

        Return StoreBuffer(FrameNumber)

    End Function
    ''' <summary>
    ''' Writes one record: a 4-byte size equal to the change bytes plus 8, the 4-byte frame number,
    ''' then the pending changes; e.g. three changes give 9 bytes and a size of 17. BufferToWrite is
    ''' then emptied. Returns the frame number, or -1 with no open stream.
    ''' </summary>
    Public Shared Function StoreBuffer(ByVal FrameNumber As UInteger) As Integer
        If MyStream Is Nothing Then Return -1
        Dim Timer As Double
        Timer = Watch.ElapsedMilliseconds / 1000
        If FrameNumber = LastFrame Then Return FrameNumber

        LastFrame = FrameNumber
        Dim BufferSize As UInteger = BufferToWrite.Count + 8
        Dim SizeBytes() As Byte = System.BitConverter.GetBytes(BufferSize)
        Dim FrameBytes() As Byte = System.BitConverter.GetBytes(FrameNumber)

        Dim tmpList As New List(Of Byte)
        tmpList.AddRange(SizeBytes)
        tmpList.AddRange(FrameBytes)
        tmpList.AddRange(BufferToWrite)
        MyStream.Write(tmpList.ToArray, 0, tmpList.Count)
        tmpList = Nothing
        BufferToWrite.Clear()
        Return FrameNumber

    End Function

#End Region


End Class
