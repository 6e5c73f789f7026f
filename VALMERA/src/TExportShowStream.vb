Imports System.IO
Imports FennoZa

''' <summary>
''' Renders a sequence to the controller's show stream file (.wds): a 17507-byte header, then one
''' record per frame at 25 frames per second with changed channels (Int32 time in ms, Int16 byte
''' count, then Int16 channel + value byte per channel). The program's own engine computes the
''' frames in its streaming mode (TFadeMath.Clock with ModeCreateStreamData), so nothing is sent
''' while rendering.
''' </summary>
Public Class TExportShowStream

    Private Const FRAMES_PER_SECOND As Integer = 25
    Private Const STREAM_FILE_VERSION As Short = 1
    Private Const STREAM_FILE_SUBVERSION As Short = 0

    Private _Engine As TEngine

    Public Sub New(ByVal Engine As TEngine)
        _Engine = Engine
    End Sub

    ''' <summary>
    ''' Writes File from the sequence. With audio, its file name, start time and volume go into the
    ''' header and the audio file is copied from AudioFolder beside the stream file. Returns False
    ''' when the audio copy fails.
    ''' </summary>
    Public Function BeginExport(ByVal Sequence As TEffect_Sequence, ByVal Audio As BassAudioStream, ByVal File As FileInfo, ByVal AudioFolder As DirectoryInfo) As Boolean
        Dim HasAudio As Boolean = (Sequence.AudioFilename <> "")
        Dim AudioFileTitle As String = ""
        If HasAudio Then AudioFileTitle = Path.GetFileName(Sequence.AudioFilename)
        Dim Volumen As Integer = Sequence.AudioVolumen
        If Volumen < 0 Then Volumen = 0
        If Volumen > 100 Then Volumen = 100

        If File.Exists Then File.Delete()
        Using fs As New FileStream(File.FullName, FileMode.CreateNew)
            Dim header As List(Of Byte) = CreateHeader(File.Name, Sequence.SequenceLenght, HasAudio, Sequence.AudioStartTime, AudioFileTitle, CByte(Volumen))
            fs.Write(header.ToArray, 0, header.Count)

            CreateStream(fs, Sequence)
        End Using

        Try
            If HasAudio And AudioFolder IsNot Nothing Then
                Dim Source As New FileInfo(Path.Combine(AudioFolder.FullName, AudioFileTitle))
                Dim Dest As New FileInfo(Path.Combine(File.DirectoryName, AudioFileTitle))
                If Source.Exists And Source.FullName <> Dest.FullName Then
                    Source.CopyTo(Dest.FullName, True)
                End If
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Byte offsets: 0-1 indicator "OA", 2-3 version, 4-5 sub version, 6-45 show name, 46-48
    ''' length h/m/s (length + 1 s), 49 audio flag, 50-89 audio file title, 90-93 audio start in ms,
    ''' 94 volume, 95-98 timecode offset h/m/s/f, 99-1122 master table, then 16384 zero bytes.
    ''' </summary>
    Public Function CreateHeader(ByVal ShowName As String, ByVal ShowLenght As Double, ByVal HasAudio As Boolean, _
                                 ByVal AudioStartTime As Double, ByVal AudioFileTitle As String, ByVal AudioVolumen As Byte) As List(Of Byte)
        Dim Result As New List(Of Byte)

        Result.AddRange(New Byte() {79, 65})
        Result.AddRange(BitConverter.GetBytes(STREAM_FILE_VERSION))
        Result.AddRange(BitConverter.GetBytes(STREAM_FILE_SUBVERSION))

        Result.AddRange(TextField(ShowName, 40))

        Dim L As New TimeCode(ShowLenght + 1, FRAMES_PER_SECOND)
        Result.Add(CByte(L.Hour))
        Result.Add(CByte(L.Minute))
        Result.Add(CByte(L.Second))

        Result.Add(If(HasAudio, CByte(1), CByte(0)))
        Result.AddRange(TextField(AudioFileTitle, 40))
        Result.AddRange(BitConverter.GetBytes(CInt(Int(AudioStartTime * 1000))))
        Result.Add(AudioVolumen)

        ' Timecode offset: none.
        Result.AddRange(New Byte() {0, 0, 0, 0})

        Result.AddRange(CreateMasters())
        Result.AddRange(New Byte(16383) {})

        Return Result
    End Function

    Private Function TextField(ByVal Text As String, ByVal Size As Integer) As Byte()
        Dim b(Size - 1) As Byte
        If Text Is Nothing Then Return b
        Text = Strings.Left(Text, Size)
        For i As Integer = 0 To Text.Length - 1
            Dim c As Integer = AscW(Text(i))
            If c > 255 Then c = AscW("_"c)
            b(i) = CByte(c)
        Next
        Return b
    End Function

    ''' <summary>
    ''' One byte per DMX address 1..1024: bit 1 grand master, 2 wind profile 1, 4..32 submasters
    ''' 1..4, 64 wind profile 2, 128 wind profile 3, from the functions' Master1..Master10.
    ''' </summary>
    Private Function CreateMasters() As Byte()
        Dim Result(1023) As Byte
        For q As Integer = 0 To 1023
            Dim PF As TFunction = _Engine.CHANNELLIST.PFunction(New DMXAddress(q + 1))
            If PF Is Nothing Then Continue For
            Dim MasterByte As Integer = 0
            For Each M As VirtualMasterDefines In New VirtualMasterDefines() {PF.Master1, PF.Master2, PF.Master3, PF.Master4, PF.Master5, PF.Master6, PF.Master7, PF.Master8, PF.Master9, PF.Master10}
                Select Case M
                    Case VirtualMasterDefines.vNano_Grandmaster : MasterByte = MasterByte Or 1
                    Case VirtualMasterDefines.vNano_Windprofile_1 : MasterByte = MasterByte Or 2
                    Case VirtualMasterDefines.vNano_Submaster_1 : MasterByte = MasterByte Or 4
                    Case VirtualMasterDefines.vNano_Submaster_2 : MasterByte = MasterByte Or 8
                    Case VirtualMasterDefines.vNano_Submaster_3 : MasterByte = MasterByte Or 16
                    Case VirtualMasterDefines.vNano_Submaster_4 : MasterByte = MasterByte Or 32
                    Case VirtualMasterDefines.vNano_Windprofile_2 : MasterByte = MasterByte Or 64
                    Case VirtualMasterDefines.vNano_Windprofile_3 : MasterByte = MasterByte Or 128
                End Select
            Next
            Result(q) = CByte(MasterByte)
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Plays the sequence frame by frame on the engine (its main thread paused meanwhile): all
    ''' functions start at home at time 0, each frame fires the blocks due and clocks the fade
    ''' math in streaming mode. Afterwards the live output goes back to home.
    ''' </summary>
    Private Sub CreateStream(ByVal fs As FileStream, ByVal Sequence As TEffect_Sequence)
        Dim SeqLength As Long = CLng(Int(Sequence.SequenceLenght * FRAMES_PER_SECOND))

        _Engine.MainThread_Pause(True)
        Try
            ' Every function at home from time 0 on.
            For Each F As TFixture In _Engine.CHANNELLIST.ListPatchedFixtures
                For Each P As TParameter In F.Parameters
                    For Each FN As TFunction In P.Functions
                        Dim s As New TSlotValue(FN.UID)
                        s.SetProgrammerValue(CSng(1.0F / 255 * FN.Home))
                        _Engine.CHASER.FadeTo(FN.UID, s, 0, 0)
                    Next
                Next
            Next
            _Engine.OUTPUTBUFFER.Reset()

            Dim LastPos As Double = -0.000001
            For Frame As Long = 0 To SeqLength
                Dim T As Double = Frame / FRAMES_PER_SECOND

                Sequence.ExecuteBlocks(LastPos, T, T)
                LastPos = T

                _Engine.FADEMATH.Clock(T, True)
                Dim data As List(Of Byte) = _Engine.FADEMATH.GetWECSBuffer

                If data.Count > 0 Then
                    Dim rec As New List(Of Byte)
                    rec.AddRange(BitConverter.GetBytes(CInt(Int(T * 1000))))
                    rec.AddRange(BitConverter.GetBytes(CShort(data.Count)))
                    rec.AddRange(data)
                    fs.Write(rec.ToArray, 0, rec.Count)
                End If
            Next
        Finally
            ' Back to live output: everything home at the engine's time, all channels sent again.
            _Engine.OUTPUTBUFFER.Reset()
            Tools.HomeAll()
            _Engine.MainThread_Pause(False)
        End Try
    End Sub

End Class
