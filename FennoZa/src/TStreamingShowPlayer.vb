' Plays back a prerecorded show stream by mapping song time to frame records and loading their
' per-UID values into a patch table. ReadPatch fills mData with each UID's DMX line, channel,
' master bytes and fountain offset, after checking licence data against the dongle. OpenShowStream
' checks the show header, reads the frame count and audio details, loads optional message cues and
' opens the audio. ComputeData then takes each song position: it seeks the matching frame record,
' starts the audio once its start frame is reached while playing, stores the record's values in
' mData and fires due message cues. PlayShow, PauseShow and StopShow set the playing state and
' drive the audio.
Imports System.IO

Public Class TStreamingShowPlayer

    ''' <summary>
    ''' Open show file; Nothing when no show is loaded, in which case FindBytePosition returns -1.
    ''' </summary>
    Private mShowStream As FileStream
    ''' <summary>
    ''' Byte offset of the most recently found frame record; forward searches continue from here.
    ''' </summary>
    Private _AktBytePosition As Long = 0
    ''' <summary>
    ''' Offset of the first frame record, after the 52-byte header (18 fixed bytes, a 30-byte audio
    ''' name and a 4-byte audio start frame).
    ''' </summary>
    Private _ShowStartBytePosition As Long = 0
    Private _LastUID As Integer = 0
    Private _StartTime As Double = 0
    ''' <summary>
    ''' Indexed directly by UID (0 to 65535); ReadPatch fills the addressing and ComputeData the
    ''' values.
    ''' </summary>
    Private mData(65535) As tpPatchDMXDataByUID
    Private _FileVersion As String = ""
    ''' <summary>
    ''' Frame rate used to convert the audio start frame into seconds; OpenShowStream keeps it at
    ''' 25.
    ''' </summary>
    Private _Duration As Byte = 25
    ''' <summary>
    ''' Song position of the previous ComputeData call; -1 lets the first call search, and a smaller
    ''' new position makes the search restart from the first record.
    ''' </summary>
    Private _OldSongTime As Double = -1
    Private _IsPlaying As Boolean = False
    Private _AktFrameNumber As Long = 0

    ''' <summary>
    ''' Frame at which the audio begins; divided by _Duration to get seconds, e.g. frame 50 is 2.0
    ''' s.
    ''' </summary>
    Private StartAudioByFrame As Integer = 0
    Public Audio As BassAudioStream

    ''' <summary>
    ''' True while ComputeData finds frame records; set by PlayShow, cleared by StopShow and when
    ''' the stream runs out.
    ''' </summary>
    Public StreamRunning As Boolean = False
    Private _NumFrames As Integer = 0
    Private _Name As String = ""

    Public Event SetVirtualMaster(ByVal MasterID As Integer, ByVal value As Byte)
    Public Event SetTextMessage(ByVal msg As String)
    ''' <summary>
    ''' Cues from the show's .msg file sorted by StartAt, or Nothing when no such file exists.
    ''' </summary>
    Dim lstMsgCues As List(Of TMsgCue)
    ''' <summary>
    ''' Index of the next cue to fire in lstMsgCues.
    ''' </summary>
    Private PointerMsgCue As Integer = 0
    Public Property TimeCodeOffset As New TimeCode(0, 25)

    ''' <summary>
    ''' Patch entry for one UID: the address and master bytes from the patch file plus the value
    ''' from the latest frame record.
    ''' </summary>
    Public Structure tpPatchDMXDataByUID

        Dim DMXLine As Byte
        Dim DMXChan As Integer
        Dim DMXValue As Byte
        Dim Master1 As Byte
        Dim Master2 As Byte
        Dim Master3 As Byte
        Dim Master4 As Byte
        Dim FountainOffset As Byte

    End Structure

    ''' <summary>
    ''' UID must lie in 0 to 65535; UIDs never patched return a structure of zeros.
    ''' </summary>
    Public Function GetData(ByVal UID As Integer) As tpPatchDMXDataByUID
        Return mData(UID)
    End Function
    Public ReadOnly Property ShowFileVersion() As String
        Get
            Return _FileVersion

        End Get
    End Property
    Public ReadOnly Property ShowDuration() As Integer
        Get
            Return 25
        End Get
    End Property

    ''' <summary>
    ''' Highest UID seen by the last ReadPatch; 0 before a successful read.
    ''' </summary>
    Public ReadOnly Property LastUID() As Integer
        Get
            Return _LastUID

        End Get
    End Property
    Public ReadOnly Property NumFrames() As Integer
        Get
            Return _NumFrames

        End Get
    End Property
   
    ''' <summary>
    ''' Appends Message as a line to Logfile.log in Path; any error is swallowed, so logging does
    ''' not interrupt the caller.
    ''' </summary>
    Public Sub AddMessageToLog(ByVal Path As DirectoryInfo, ByVal Message As String)
        Try
            Dim tmpFile As New FileInfo(System.IO.Path.Combine(Path.FullName, "Logfile.log"))

            Dim fnr As Integer = FreeFile() '' Get unused file number.
            FileOpen(fnr, tmpFile.FullName, OpenMode.Append) ' Connect to the file.
            PrintLine(fnr, Message)
            ' Without a file number, FileClose closes every file opened through FileOpen.
            FileClose() ' Disconnect.
            Return

        Catch ex As Exception
        End Try

    End Sub

#Region "READ_PATCH"

    ''' <summary>
    ''' Returns False for a missing file, a wrong signature, a failed dongle check, a length outside
    ''' the remaining file bytes, or a UID beyond mData. The stream is closed in every case. Entries
    ''' are overwritten only for UIDs present in the file.
    ''' </summary>
    Public Function ReadPatch(ByVal File As FileInfo) As Boolean

        Dim Path As DirectoryInfo
        _LastUID = 0

        If File Is Nothing Then Return False
        If File.Exists = False Then Return False
        Path = File.Directory

        Dim FS As FileStream = New FileStream(File.FullName, FileMode.Open, FileAccess.Read)
        Try
            Dim ByteList As Byte()
            ReDim ByteList(11)
            ' The 12-byte header holds five signature bytes, the licence type at 5, a 16-bit
            ' customer number at 6 and 7 (low byte first) and the 32-bit data length at 8.
            FS.Read(ByteList, 0, 12)
            Dim FileIsValid As Boolean = True
            If ByteList(0) <> 83 Then FileIsValid = False
            If ByteList(1) <> 78 Then FileIsValid = False
            If ByteList(2) <> 45 Then FileIsValid = False
            If ByteList(3) <> 80 Then FileIsValid = False
            If ByteList(4) <> 65 Then FileIsValid = False
            If FileIsValid = False Then Return False

            'Byte 5 is: T for Test, R for Rental, S for Sale

            Dim Rental As Boolean = False
            ' A value of 84 or 0 counts as non-rental; any other value marks the patch as rental.
            If ByteList(5) = 84 Then
                Rental = False
            Else
                Rental = True
            End If
            If ByteList(5) = 0 Then
                Rental = False
            End If
            Dim Customer As Integer = 0

            ' E.g. bytes 52 and 18 give 52 + 18*256 = 4660.
            Customer = ByteList(6) + (ByteList(7) * 256)
            Dim DongleCustomer As Integer = 0

            Dim DongleData() As Integer = MTXDongle.GetDongleData

            Dim DongleOK As Boolean = True

            If DongleData IsNot Nothing Then

                DongleCustomer = DongleData(3) + (DongleData(4) * 256)
                ' A dongle customer of 0 accepts any patch customer; otherwise the two numbers
                ' must match.
                If (Customer <> DongleCustomer) And (DongleCustomer > 0) Then
                    DongleOK = False
                    AddMessageToLog(Path, "Server and Patch different Customer")
                End If

                ' A rental patch also needs dongle byte 2 to equal 23.
                If (Rental) And (DongleData(2) <> 23) Then
                    DongleOK = False
                    AddMessageToLog(Path, "Patch is Rental, Server is Sale")
                End If
            Else
                AddMessageToLog(Path, "Dongel Error")
                DongleOK = False
            End If

            If DongleOK = False Then Return False

            Dim LenData As Integer = System.BitConverter.ToInt32(ByteList, 8)
            If LenData < 0 OrElse LenData > FS.Length - FS.Position Then Return False

            ' ReDim allocates LenData+1 bytes; the loop reads whole 12-byte records, e.g. LenData
            ' 24 gives records at 0 and 12.
            ReDim ByteList(LenData)
            FS.Read(ByteList, 0, LenData)

            Dim UID As Integer
            Dim DMXLine As Integer
            Dim DMXChan As Integer
            ' Each record: 4-byte UID, 1-byte line, 2-byte channel, four master bytes and the
            ' fountain offset.
            For i = 0 To ByteList.Length - 12 Step 12
                UID = System.BitConverter.ToInt32(ByteList, i + 0)
                DMXLine = ByteList(i + 4)
                DMXChan = System.BitConverter.ToInt16(ByteList, i + 5)
                ' An out-of-range UID aborts the read, but entries set by earlier records stay in
                ' mData.
                If UID < 0 OrElse UID > mData.Length - 1 Then Return False

                mData(UID).DMXLine = DMXLine
                mData(UID).DMXChan = DMXChan
                mData(UID).DMXValue = 0

                mData(UID).Master1 = ByteList(i + 7)
                mData(UID).Master2 = ByteList(i + 8)
                mData(UID).Master3 = ByteList(i + 9)
                mData(UID).Master4 = ByteList(i + 10)
                mData(UID).FountainOffset = ByteList(i + 11)

                If UID > _LastUID Then _LastUID = UID
            Next

            Return True
        Catch ex As Exception
            Return False
        Finally
            FS.Close()
            FS = Nothing
        End Try

    End Function

#End Region

    Public ReadOnly Property ShowName As String
        Get
            Return _Name

        End Get
    End Property
#Region "OPEN_AND_PLAY_SHOW"

    ''' <summary>
    ''' Sorting by StartAt lets CheckMessageCues advance a single pointer through the list.
    ''' </summary>
    Private Function LoadMsgCues(ByVal File As FileInfo) As Boolean
        lstMsgCues = Nothing
        Dim tmpFile As New FileInfo(System.IO.Path.ChangeExtension(File.FullName, ".msg"))
        If tmpFile.Exists Then
            Dim aList As List(Of TMsgCue)
            aList = FileIO.LoadListMessageCues(tmpFile)
            Dim SorterList As IOrderedEnumerable(Of TMsgCue) = From TMsgCue In aList Select TMsgCue Order By TMsgCue.StartAt Ascending
            lstMsgCues = New List(Of TMsgCue)
            lstMsgCues.AddRange(SorterList)
            Return True
        End If

        Return False
        
    End Function

    ''' <summary>
    ''' Returns False for a missing file or a wrong signature, and closes the stream on a read
    ''' error. _OldSongTime is -1 and the position is set to the first record, so the first
    ''' ComputeData searches from the start.
    ''' </summary>
    Public Function OpenShowStream(ByVal File As FileInfo) As Boolean


        If File Is Nothing Then Return False
        If File.Exists = False Then Return False
        LoadMsgCues(File)
        PointerMsgCue = 0
        mShowStream = New FileStream(File.FullName, FileMode.Open, FileAccess.Read)
        _OldSongTime = -1
        _AktFrameNumber = 0
        _Name = File.Name

        Try
            ' The first 18 bytes hold eleven signature bytes, the major and minor version at 11
            ' and 12, and the 32-bit frame count at 14; byte 13 is not read.
            Dim ByteList(17) As Byte
            mShowStream.Read(ByteList, 0, 18)
            Dim FileIsValid As Boolean = True
            If ByteList(0) <> 83 Then FileIsValid = False
            If ByteList(1) <> 78 Then FileIsValid = False
            If ByteList(2) <> 45 Then FileIsValid = False
            If ByteList(3) <> 83 Then FileIsValid = False
            If ByteList(4) <> 69 Then FileIsValid = False
            If ByteList(5) <> 81 Then FileIsValid = False
            If ByteList(6) <> 85 Then FileIsValid = False
            If ByteList(7) <> 69 Then FileIsValid = False
            If ByteList(8) <> 78 Then FileIsValid = False
            If ByteList(9) <> 67 Then FileIsValid = False
            If ByteList(10) <> 69 Then FileIsValid = False
            If FileIsValid = False Then
                mShowStream.Close()
                mShowStream = Nothing
                Return False
            End If

            ' E.g. bytes 1 and 2 give "1.2".
            _FileVersion = ByteList(11) & "." & ByteList(12)
            _Duration = 25
            _NumFrames = System.BitConverter.ToInt32(ByteList, 14)

            Dim AudioName As String = ""
            Dim ByteAudio(29) As Byte
            mShowStream.Read(ByteAudio, 0, 30)

            Dim ByteAudioOffset(3) As Byte
            mShowStream.Read(ByteAudioOffset, 0, 4)

            AudioName = ""
            ' Each byte of the fixed 30-byte field becomes one character; if nothing is left after
            ' Trim, no audio is loaded.
            For i = 0 To 29
                AudioName = AudioName & Chr(ByteAudio(i))
            Next
            AudioName = Trim(AudioName)
            StartAudioByFrame = System.BitConverter.ToInt32(ByteAudioOffset, 0)
            If AudioName <> "" Then
                ' The audio file is looked up in the show file's folder.
                Dim tmpAudioFile As String = IO.Path.Combine(File.DirectoryName, AudioName)
                OpenAudio(tmpAudioFile)

            End If

            _ShowStartBytePosition = 52
            _AktBytePosition = 52

            Return True

        Catch ex As Exception
            mShowStream.Close()
            mShowStream = Nothing
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Audio is stopped and released only when a show stream was open.
    ''' </summary>
    Public Sub CloseShowStream()
        If mShowStream Is Nothing Then Return

        mShowStream.Close()
        mShowStream = Nothing

        If Audio IsNot Nothing Then
            Audio.StopSong()
            Audio = Nothing

        End If

    End Sub
    Private Function OpenAudio(ByVal Filename As String) As Boolean
        Audio = New BassAudioStream
        Dim result As Boolean = Audio.LoadFromFile(New FileInfo(Filename), True)
        Return result

    End Function
    ''' <summary>
    ''' Walks records from _AktBytePosition, or from the first record when BeginFirst is True, until
    ''' one has a frame at or above Time*25, e.g. frame 50 for 2.0 s. Each record begins with a
    ''' 4-byte frame number and a 4-byte payload length, so the next starts at Start + length + 8.
    ''' Returns -1 past the end or on a negative length.
    ''' </summary>
    Private Function FindBytePosition(ByVal Time As Double, ByVal BeginFirst As Boolean) As Long
        If mShowStream Is Nothing Then Return -1
        Dim Frame As Long = Int(Time * 25)
        Dim Start As Long = _AktBytePosition
        If BeginFirst = True Then Start = _ShowStartBytePosition

Again:
        If Start > (mShowStream.Length - 8) Then Return -1

        mShowStream.Position = Start
        Dim ByteList(7) As Byte
        mShowStream.Read(ByteList, 0, 8)

        Dim foundFrame As Integer = System.BitConverter.ToInt32(ByteList, 0)
        Dim offset As Integer = System.BitConverter.ToInt32(ByteList, 4)

        If offset < 0 Then Return -1

        If foundFrame >= Frame Then
            _AktBytePosition = Start
            _AktFrameNumber = foundFrame
            Return Start
        End If

        Start = Start + (offset + 8)
        GoTo Again

    End Function
    Public Sub ComputeData(ByVal SongPosition As Double)

        ' Repeating a position returns at once, so calls with an unchanged time cause no reads.
        If SongPosition = _OldSongTime Then Return
        If SongPosition < 0 Then Return
        Dim BytePos As Long
        ' Forward moves continue from the last record; a backward jump rescans from the first.
        If SongPosition >= _OldSongTime Then
            BytePos = FindBytePosition(SongPosition, False)
        Else
            BytePos = FindBytePosition(SongPosition, True)
        End If

        _OldSongTime = SongPosition
        ' With no record at or after this time, mData keeps its last values.
        If BytePos = -1 Then
            StreamRunning = False
            Return
        End If
        StreamRunning = True
        ' While playing, audio that is not running starts once the song reaches the audio start,
        ' positioned at the time past it; e.g. start frame 50 and song position 3.0 s play from
        ' 1.0 s.
        If (Audio IsNot Nothing) And _IsPlaying Then
            If Audio.SongState <> BassAudioStream.SongPlayState.Song_Play Then
                Dim ms As Double = StartAudioByFrame / _Duration
                If SongPosition >= ms Then
                    Dim jetzt As Double = SongPosition - ms
                    Audio.SetSongPosition(jetzt)
                    Audio.PlaySong(100)
                End If
            End If
        End If

        mShowStream.Position = BytePos
        Dim ByteList(7) As Byte
        mShowStream.Read(ByteList, 0, 8)
        Dim foundFrame As Integer = System.BitConverter.ToInt32(ByteList, 0)
        Dim offset As Integer = System.BitConverter.ToInt32(ByteList, 4)
        'Read Block
        For i = 0 To offset - 5 Step 5
            Dim ByteList1(4) As Byte
            mShowStream.Position = BytePos + i + 8
            mShowStream.Read(ByteList1, 0, 5)

            Dim UID As Integer = System.BitConverter.ToInt32(ByteList1, 0)
            Dim Value As Byte = ByteList1(4)

            If UID >= 0 AndAlso UID < mData.Length Then
                mData(UID).DMXValue = Value
            End If
        Next

        ' Cues are checked only when a record was found for this position.
        CheckMessageCues(SongPosition)

        Return

    End Sub

#End Region

    ''' <summary>
    ''' Moves the pointer past every cue starting before the given position, so a show started
    ''' midway skips earlier cues; this relies on the sorted list.
    ''' </summary>
    Private Sub SetStartPointerMsgCues(ByVal StartSongPosition As Double)
        If lstMsgCues Is Nothing Then Return
        For i = 0 To lstMsgCues.Count - 1
            If lstMsgCues.Item(i).StartAt < StartSongPosition Then
                PointerMsgCue = i + 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fires at most one cue per call, the next whose StartAt has been reached, so cues sharing a
    ''' time go out on successive calls.
    ''' </summary>
    Private Sub CheckMessageCues(ByVal SongPosition As Double)
        If lstMsgCues Is Nothing Then Return
        If PointerMsgCue > lstMsgCues.Count - 1 Then Return
        If lstMsgCues.Item(PointerMsgCue).StartAt > SongPosition Then Return
        StartMsgCue(lstMsgCues.Item(PointerMsgCue))
        PointerMsgCue = PointerMsgCue + 1

    End Sub

    ''' <summary>
    ''' Info-text and virtual-master cues are passed on to listeners through events.
    ''' </summary>
    Private Sub StartMsgCue(ByVal C As TMsgCue)
        If C Is Nothing Then Return
        Select Case C.CueType

            Case TMsgCueTypes.SendTcpIPMessage

            Case TMsgCueTypes.MidiMessage

            Case TMsgCueTypes.SendRS232Message

            Case TMsgCueTypes.SetInfoText
                RaiseEvent SetTextMessage(C.Message)

            Case TMsgCueTypes.SetVirtualMaster
                RaiseEvent SetVirtualMaster(C.VirtualMasterID, C.VirtualMasterValue)

        End Select

    End Sub
    ''' <summary>
    ''' _StartTime is the external clock value at which song time zero falls, e.g. clock 100 s and
    ''' position 30 s give 70. Earlier cues are skipped. The audio plays from the time past its
    ''' start frame, or is stopped and rewound when the position comes before it; ComputeData starts
    ''' it later.
    ''' </summary>
    Public Sub PlayShow(ByVal MFCTime As Double, ByVal SongPosition As Double)
        _StartTime = MFCTime - SongPosition
        _IsPlaying = True
        StreamRunning = True
        PointerMsgCue = 0
        SetStartPointerMsgCues(SongPosition)

        Dim AudioSongPos As Double = StartAudioByFrame / _Duration
        Dim Now As Double = SongPosition - AudioSongPos
        If Audio IsNot Nothing Then
            If Now >= 0 Then
                Audio.SetSongPosition(Now)
                Audio.PlaySong(100)
            Else
                Audio.StopSong()
                Audio.SetSongPosition(0)

            End If

        End If

        Return


    End Sub
    ''' <summary>
    ''' Unlike PauseShow, also clears StreamRunning.
    ''' </summary>
    Public Sub StopShow()
        _IsPlaying = False
        StreamRunning = False

        If Audio IsNot Nothing Then
            If Audio.SongState = BassAudioStream.SongPlayState.Song_Play Then
                Audio.StopSong()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Leaves StreamRunning and the read position as they are.
    ''' </summary>
    Public Sub PauseShow()
        _IsPlaying = False
        If Audio IsNot Nothing Then
            If Audio.SongState = BassAudioStream.SongPlayState.Song_Play Then
                Audio.StopSong()
            End If
        End If

    End Sub

    Public ReadOnly Property StartTime_Internal() As Double
        Get
            Return _StartTime
        End Get
    End Property
    Public ReadOnly Property IsPlaying() As Boolean
        Get
            Return _IsPlaying
        End Get
    End Property
    Public ReadOnly Property CurrentFrameNumber() As Long
        Get
            Return _AktFrameNumber
        End Get
    End Property
    Public ReadOnly Property CurrentBytePosition() As Long
        Get
            Return _AktBytePosition
        End Get
    End Property


  
End Class
