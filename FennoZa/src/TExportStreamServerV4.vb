''' <summary>
''' Exports a sequence as a binary stream file. BeginExport takes the audio data from the first
''' track that has audio, then writes a header built by CreateHeader, which includes CreateMasters'
''' master-fader bitmask for each channel. CreateStream then plays the sequence offline into a
''' temporary channel list, which CreateTempHelper must fill first, and appends each frame's changed
''' DMX values. Once the file is closed, the audio file is copied next to it. ShowSequenceTime is
''' raised once per frame and lets a handler cancel the frame loop.
''' </summary>
Public Class TExportStreamServerV4

    ''' <summary>
    ''' These are passed to CreateHeader as Int16, so each one takes two bytes in the machine byte
    ''' order.
    ''' </summary>
    Private Const StreamFileVersion As Byte = 15
    Private Const StreamFileSubVersion As Byte = 0

    Public Event ShowSequenceTime(ByVal T As TimeCode, ByRef IsCancel As Boolean)

    Public Function BeginExport(ByVal mProject As TProject, ByVal mSequence As TSequence, ByVal File As IO.FileInfo, ByVal SourcePathAudio As IO.DirectoryInfo) As Boolean
        Dim lHasAudio As Boolean = False
        Dim lAudioStartTime As Double = 0
        Dim lAudioFileName As String = ""
        Dim lVolumen As Byte = 0

        ' The first track with an audio object is used and the loop stops there; if that track has
        ' no blocks, the start time and volume stay 0.
        For Each t As TTrack In mSequence.Tracks
            If t.objAudio IsNot Nothing Then
                lHasAudio = True
                lAudioFileName = t.TrackAudioFile
                If t.Blocks.Count > 0 Then
                    Dim k As TBlock = t.Blocks(0)
                    lAudioStartTime = k.StartTime
                    Dim lVol As Single = t.AudioVolumen
                    ' Clamping to 0..100 keeps CByte within range, so a volume of 130 is stored as
                    ' 100.
                    If lVol > 100 Then lVol = 100
                    If lVol < 0 Then lVol = 0
                    lVolumen = CByte(lVol)
                End If
                Exit For
            End If
        Next

        ' The export is opened with FileMode.CreateNew, which fails on an existing file, so any
        ' old file is deleted first.
        If File.Exists Then
            File.Delete()
        End If

        ' File schreiben ab Ausgabe von SNStream
        Dim oWriter As New System.IO.FileStream(File.FullName, IO.FileMode.CreateNew)
        ' Finally closes the file even if header or frame generation throws; such an exception
        ' leaves BeginExport, because only the audio copy below is guarded.
        Try

            Dim lHead As New List(Of Byte)
            lHead.AddRange(CreateHeader(mProject, StreamFileVersion, StreamFileSubVersion, File.Name, mSequence.SequenceLenght, lHasAudio, lAudioStartTime, lAudioFileName, lVolumen, mSequence.SMPTE_Offset))
            oWriter.Write(lHead.ToArray, 0, lHead.Count)

            ' The frame rate is fixed at 25, the same rate CreateHeader uses for its time codes.
            CreateStream(oWriter, mProject, mSequence, 25, mSequence.SequenceLenght)

        Finally
            oWriter.Close()
        End Try
        oWriter = Nothing

        Dim success As Boolean
        ' Only the audio copy can turn the result False; a missing source audio file is skipped
        ' and the export still returns True.
        Try

            ' Copy Audiofile
            If lHasAudio Then
                Dim AudiofileFrom As New IO.FileInfo(IO.Path.Combine(SourcePathAudio.FullName, lAudioFileName))
                ' The copy goes into the export file's folder and overwrites any existing file.
                Dim AudiofileTo As New IO.FileInfo(IO.Path.Combine(File.DirectoryName, lAudioFileName))
                If AudiofileFrom.Exists Then
                    AudiofileFrom.CopyTo(AudiofileTo.FullName, True)
                End If
            End If

            success = True
        Catch ex As Exception
            success = False
        End Try
        Return success
    End Function

    ''' <summary>
    ''' The header layout is "SN", version (2), subversion (2), name (40), length h/m/s (3), audio
    ''' flag (1), audio title (40), audio start ms (4), volume (1), offset h/m/s/f (4), masters
    ''' (1024) and 16384 reserved bytes, which makes 17507 bytes.
    ''' </summary>
    Private Function CreateHeader(ByVal mProject As TProject, _
                                  ByVal Version As Int16, ByVal SubVersion As Int16, _
                                  ByVal ShowName As String, ByVal ShowLengt As Double, _
                                  ByVal HasAudio As Boolean, ByVal AudioStartTime As Double, ByVal AudioFileTitle As String, _
                                  ByVal AudioVolumen As Byte, _
                                  ByVal TimecodeOffset As Double) As List(Of Byte)
        Dim lH As New List(Of Byte)

        ' Identifier "SN"
        lH.AddRange(New Byte() {83, 78})

        ' Version
        lH.AddRange(BitConverter.GetBytes(Version))

        ' Sub-Version
        lH.AddRange(BitConverter.GetBytes(SubVersion))

        ' Projectname
        Dim b(40 - 1) As Byte
        ' Names are cut to 40 characters, and shorter ones stay zero-padded because the array
        ' starts as zeros; Asc gives each character's ANSI code.
        ShowName = Left(ShowName, 40)
        For i As Integer = 0 To ShowName.Length - 1
            b(i) = Asc(Mid(ShowName, (i + 1), 1))
        Next
        lH.AddRange(b)

        ' Length of Stream
        Dim Tmax As New TimeCode(ShowLengt + 1, 25)
        ' One second is added to the length before conversion, and only hour, minute and second
        ' are kept, so frames are dropped.
        Dim lHour As Byte = Tmax.Hour
        Dim lMinute As Byte = Tmax.Minute
        Dim lSecond As Byte = Tmax.Second
        lH.AddRange(New Byte() {lHour, lMinute, lSecond})

        ' Has Audio
        If HasAudio Then
            lH.Add(1)
        Else
            lH.Add(0)
        End If

        ' AudioFileTitle
        Dim bAudio(40 - 1) As Byte
        AudioFileTitle = Left(AudioFileTitle, 40)
        For i As Integer = 0 To AudioFileTitle.Length - 1
            bAudio(i) = Asc(Mid(AudioFileTitle, (i + 1), 1))
        Next
        lH.AddRange(bAudio)

        ' AudioStartTime
        Dim iAudioStartMS As Int32 = Int(AudioStartTime * 1000)
        ' Int floors the value, so 12.3456 s is stored as 12345 ms in four bytes.
        lH.AddRange(BitConverter.GetBytes(iAudioStartMS))

        ' AudioVolumen
        lH.Add(AudioVolumen)

        ' Timecode Offset
        Dim TC As New TimeCode(TimecodeOffset, 25)
        lH.Add(TC.Hour)
        lH.Add(TC.Minute)
        lH.Add(TC.Second)
        ' Unlike the length, the offset keeps its frame part, at 25 fps.
        lH.Add(TC.Frame)


        ' Masterarray
        Dim bMaster() As Byte = CreateMasters(mProject)
        lH.AddRange(bMaster)

        ' autem
        Dim bAutem(16384 - 1) As Byte
        ' These 16384 reserved bytes are all written as zero.
        lH.AddRange(bAutem)

        Return lH
    End Function


    ''' <summary>
    ''' Returns one byte for each of DMX addresses 1..1024, with bit n-1 set when Master n is above
    ''' 0; for example, Master1 and Master3 give 1 Or 4 = 5. Addresses without a function stay 0.
    ''' </summary>
    Private Function CreateMasters(ByVal mProject As TProject) As Byte()
        Dim oB(1024 - 1) As Byte
        Dim t As TFunction
        For i As Integer = 0 To 1024 - 1
            Dim D As New DMXAddress(i + 1)
            t = mProject.ChannelList.PFunction(D)
            If t IsNot Nothing Then
                Dim w As Byte = 0
                ' get the 8 Master Faders
                If t.Master1 > 0 Then w = CByte(w Or 1)
                If t.Master2 > 0 Then w = CByte(w Or 2)
                If t.Master3 > 0 Then w = CByte(w Or 4)
                If t.Master4 > 0 Then w = CByte(w Or 8)
                If t.Master5 > 0 Then w = CByte(w Or 16)
                If t.Master6 > 0 Then w = CByte(w Or 32)
                If t.Master7 > 0 Then w = CByte(w Or 64)
                If t.Master8 > 0 Then w = CByte(w Or 128)

                ' set info in the array
                oB(i) = w
            End If
        Next
        Return oB
    End Function

    Private Sub CreateStream(ByVal OpenFileStream As IO.FileStream, ByVal mProject As TProject, ByVal mSeq As TSequence, ByVal FramesPerSecond As Integer, ByVal SeqLenght As Double)
        Dim TMax As New TimeCode(SeqLenght, FramesPerSecond)
        ' The loop below runs from frame 0 to FramesMax inclusive, so a 10.5 s sequence gives
        ' Int(262.5) = 262 and 263 frames.
        Dim FramesMax As Long = Int(SeqLenght * FramesPerSecond)
        ' Starts True so that the first frame writes every value.
        Dim ForceRefreshAll As Boolean = True
        Dim LastStreamTimer As Double = 0

        ' ****** Import Sequence
        ' Info: Um die Szene in Echtzeit zu generieren, muss die Sequence abgefahren werden
        '       dies geschied mit der Pre-Output_Buffer-Funktion des Ausgabeobjektes
        '       die Szene laeuft im Temp-Channellist "tmpChanList" und wird nur im Speicher abgelegt "UsePreBuffer=True"
        ' ****** 


        '*** Create a temp Channellist and Sequence

        ' Temp - Channelist
        Dim tmpChanList As New TChannelList
        Dim FadeMaths As New TFadeMath(mProject)

        ' Temp Object for Transform
        Dim Transformer As New TTransformer

        ' Define the Temp ChannelList
        CreateTempHelper(mProject, tmpChanList)

        ' Play Sequence from Begin, use Helpers as Group (show all used FIxtures), StopSequence will free all temp Helpers
        mSeq.DontPlayMusic = True
        ' Playback goes into the temporary channel list so that output stays in memory; music is
        ' switched off first and switched back on after StopSequence.
        mSeq.PlaySequence(0, 0, tmpChanList, True)

        ' Holds the last written value at each position m*512+ch, starting at zero. The highest
        ' position is 127*512+512 = 65536, which is why there are 65537 elements.
        Dim StreamArray(65536) As Byte
        For frame As Long = 0 To FramesMax
            Dim LastT As Double = (frame / FramesPerSecond)

            ' Neue Laufzeit gefragt? (sekuendlich oder bei refresh all)
            If LastT > LastStreamTimer + 1 Then
                LastStreamTimer = LastT
                ForceRefreshAll = True
            End If


            ' Handle Show Execution Time Steps
            Dim IsCancel As Boolean = False
            ' The reported time code always uses 25, whatever FramesPerSecond is.
            RaiseEvent ShowSequenceTime(New TimeCode(LastT, 25), IsCancel)
            If IsCancel = True Then
                Exit For
            End If

            ' Clock at intervalls thru Sequence
            mSeq.Clock(LastT, FadeMaths, tmpChanList)

            ' trigger the Transformer
            Dim iNumBytes As Integer = 0
            Dim TransformerData() As TTransformer.tpByteArray = Transformer.Transforming(TTransformer.ComputeModes.Normal, False, LastT, mProject, tmpChanList, FadeMaths, iNumBytes, False, False, False, False)
            Dim iFrame As Integer = CInt(frame)

            ' add to Framestream ------------------------------------------------------------------------------------
            Dim oWord As New List(Of Byte)
            ' The loop treats iNumBytes as the highest index into TransformerData; the cap at 127
            ' keeps positions inside StreamArray.
            If iNumBytes > 127 Then iNumBytes = 127
            For m As Integer = 0 To iNumBytes
                ' walk thru all dmxdata
                For ch As Integer = 1 To 512
                    ' check if the Byte has changed from last Frame...if yes set to block
                    Dim iBytePos As Integer = (m * 512) + ch
                    ' Universes the transformer left empty are skipped and their stored values
                    ' stay as they were.
                    If TransformerData(m) IsNot Nothing Then
                        ' is data avaiable
                        Dim lByte As Byte = TransformerData(m).DMXData(ch)
                        ' A value is written when it changed since it was last written, or on a
                        ' forced refresh.
                        If (lByte <> StreamArray(iBytePos)) Or (ForceRefreshAll) Then
                            ' Byte neu setzen
                            StreamArray(iBytePos) = lByte
                            ' put in Buffer
                            Dim iPos As Integer = iBytePos
                            ' The byte position is turned back into a DMX address; only addresses
                            ' with a function in the project produce an entry of 2-byte UID plus
                            ' value byte, although StreamArray is updated either way.
                            Dim lDMX As New DMXAddress(iPos)
                            Dim [oF] As TFunction = mProject.ChannelList.PFunction(lDMX)
                            If [oF] IsNot Nothing Then
                                Dim lUID As UShort = [oF].UID
                                oWord.AddRange(BitConverter.GetBytes(lUID))
                                oWord.Add(lByte)
                            End If
                        End If
                    End If
                Next
            Next
            ' Time is floored to milliseconds, so frame 3 at 25 fps gives 0.12 s, which is 120.
            Dim TimePos As Integer = Int(LastT * 1000)

            ' write into file
            Dim lLen As Short = oWord.Count
            ' Each record is a 4-byte time, a 2-byte byte count and then the entries; frames with
            ' no entries write nothing.
            If lLen > 0 Then
                Dim lData As New List(Of Byte)
                lData.AddRange(BitConverter.GetBytes(TimePos))
                lData.AddRange(BitConverter.GetBytes(lLen))
                lData.AddRange(oWord.ToArray)
                OpenFileStream.Write(lData.ToArray, 0, lData.Count)
                lData.Clear()
                lData = Nothing
            End If

            ' new update call
            ForceRefreshAll = False
            ' The list is made again on every frame, so clearing it here is not needed for
            ' correctness.
            oWord.Clear()
            oWord = Nothing
        Next

        ' Sequence beenden
        mSeq.StopSequence(0, tmpChanList, FadeMaths, False)
        ' This restores the music flag that was cleared before PlaySequence.
        mSeq.DontPlayMusic = False

        Return
    End Sub


    ' Helferroutine, um ein Temp. Fixtureobjekt anzulegen
    Private Sub CreateTempHelper(ByVal PRJ As TProject, ByVal tmpChanList As TChannelList)
        Dim tmpDev As TFixture
        Dim tmpPar As TParameter
        Dim tmpFu As TFunction

        ' Every function of every fixture is registered by UID in the temporary list, and other
        ' patch objects are ignored; ReorgAll and RestoreAddressList then run on the filled list,
        ' in that order.
        For Each k As Object In PRJ.PatchObjectList
            If TypeOf k Is TFixture Then
                tmpDev = k
                For Each tmpPar In tmpDev.Parameters
                    For Each tmpFu In tmpPar.Functions
                        tmpChanList.SetInfo(tmpFu.UID, tmpDev, tmpPar, tmpFu)
                    Next
                Next
            End If
        Next

        ' ReArrange Transformerschaltung
        tmpChanList.ReorgAll(PRJ.PatchObjectList)

        ' Restore Addresses to FU
        tmpChanList.RestoreAddressList()

        Return
    End Sub

End Class
