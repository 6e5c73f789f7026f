''' <summary>Show streams and files (F18-F26) and the dongle (F41): written, then read back.</summary>
Public Class StreamTests

    ' Fixture "A" at line 0, address 10: dimmer UID 5 (channel 1), red UID 6 (channel 2).
    ' Licence info: hex pairs 00 0D 0D 34 12 (the last pair is never read).
    Private Shared Function Rig() As TProject
        Dim p As New TProject With {.PatchFixInfo = "000D0D341200"}
        Dim f = MakeFixture("A", 0, 10, 5, 6)
        p.PatchObjectList.Add(f)
        For Each fn In f.Parameters(0).Functions
            p.ChannelList.SetInfo(fn.UID, f, f.Parameters(0), fn)
        Next
        Return p
    End Function

    ' A 2 s sequence: the dimmer at DMX 200 (51400) in a block from 1 s (output from frame 26), optionally tone2s.mp3 from 0.5 s at volume 80.
    Private Shared Function Show(Optional audio As Boolean = False) As TSequence
        Dim s As New TScene
        s.Items.Add(New TSceneItem(5) With {.Center = 51400})
        Dim sq As New TSequence With {.Name = "Show", .SequenceLenght = 2, .SMPTE_Offset = 3601.2}
        Dim tr As New TTrack With {.TrackType = TTrackTypes.TT_Scene, .objTrackScene = s}
        tr.Blocks.Add(New TBlock With {.StartTime = 1, .Lenght = 1})
        sq.Tracks.Add(tr)
        If audio Then
            Dim a As New TTrack With {.TrackType = TTrackTypes.TT_Audio, .TrackAudioFile = "tone2s.mp3", .AudioVolumen = 80, .objAudio = New BassAudioStream}
            a.objAudio.LoadFromFile(DataFile("tone2s.mp3"), False)
            a.Blocks.Add(New TBlock With {.StartTime = 0.5, .Lenght = 1.5})
            sq.Tracks.Add(a)
        End If
        Return sq
    End Function

    ' Frame records from byte 'start': Int32 time/frame, Int16 or Int32 payload length (lenSize),
    ' then entries of a UInt16 or Int32 id (idSize) and a value byte.
    Private Shared Function Records(b() As Byte, start As Integer, lenSize As Integer, idSize As Integer) As List(Of KeyValuePair(Of Integer, Dictionary(Of Integer, Byte)))
        Dim res As New List(Of KeyValuePair(Of Integer, Dictionary(Of Integer, Byte)))
        Dim i = start
        Do While i < b.Length
            Dim n = If(lenSize = 2, BitConverter.ToInt16(b, i + 4), BitConverter.ToInt32(b, i + 4))
            Dim e As New Dictionary(Of Integer, Byte)
            For k = i + 4 + lenSize To i + 3 + lenSize + n Step idSize + 1
                e(If(idSize = 2, BitConverter.ToUInt16(b, k), BitConverter.ToInt32(b, k))) = b(k + idSize)
            Next
            res.Add(New KeyValuePair(Of Integer, Dictionary(Of Integer, Byte))(BitConverter.ToInt32(b, i), e))
            i += 4 + lenSize + n
        Loop
        Return res
    End Function

    Private Shared Function Export(d As DirectoryInfo, Optional brinerix As Boolean = False) As FileInfo
        Dim wds As New FileInfo(Path.Combine(d.FullName, "show.wds"))
        Assert.True(New TExportStreamWECS().BeginExport(Rig(), Show(True), wds, DataFile("tone2s.mp3").Directory, brinerix))
        Return wds
    End Function

    ' F18: the patch holds the licence bytes and 12-byte records (UID, line, address, masters,
    ' height 40 -> 102); the show has 50 records for 2 s at 25 fps, numbered 0 to 49 in order, the
    ' dimmer's UID = 200 first in frame 26; the audio copy is byte-equal.
    <Fact>
    Public Sub F18_WritePatchShowAndAudio_ReadBack()
        Dim d = TempDir(), p = Rig(), w As New TStreamingShowWriter
        p.ChannelList.PFunction(5).Master1 = CType(3, VirtualMasterDefines)
        p.ChannelList.PFunction(5).FountainHeightOffset = 40
        Dim pat As New FileInfo(Path.Combine(d.FullName, "show.pat"))
        w.WritePatch(p, pat)
        Dim b = File.ReadAllBytes(pat.FullName)
        Assert.Equal(New Byte() {83, 78, 45, 80, 65, 84, &H34, &H12}, b.Take(8).ToArray())
        Assert.Equal(24, BitConverter.ToInt32(b, 8))
        Assert.Equal(New Byte() {5, 0, 0, 0, 0, 10, 0, 3, 0, 0, 0, 102}, b.Skip(12).Take(12).ToArray())
        Assert.Equal(New Byte() {6, 0, 0, 0, 0, 11, 0}, b.Skip(24).Take(7).ToArray())

        Dim sh As New FileInfo(Path.Combine(d.FullName, "show.sns"))
        Dim audio As String = Nothing
        Assert.True(w.WriteShow(p, Show(), sh, audio))
        b = File.ReadAllBytes(sh.FullName)
        Assert.Equal("SN-SEQUENCE", Text.Encoding.ASCII.GetString(b, 0, 11))
        Assert.Equal(25, b(13))
        Assert.Equal(50, BitConverter.ToInt32(b, 14))
        Assert.Equal(Space(30), audio)
        Dim recs = Records(b, 52, 4, 4)
        Assert.Equal(50, recs.Count)
        Assert.Equal(0, recs.First().Key)
        Assert.Equal(49, recs.Last().Key)
        Assert.Equal(Enumerable.Range(0, 50), recs.Select(Function(r) r.Key))
        Assert.Equal(26, recs.First(Function(r) r.Value.ContainsKey(5) AndAlso r.Value(5) = 200).Key)

        Dim mp3 As New FileInfo(Path.Combine(d.FullName, "a.mp3"))
        w.CopyAudio(DataFile("tone2s.mp3"), mp3)
        Assert.Equal(File.ReadAllBytes(DataFile("tone2s.mp3").FullName), File.ReadAllBytes(mp3.FullName))
        d.Delete(True)
    End Sub

    ' F19: without a dongle the player refuses a (test-licence) patch, loads none of it and logs why.
    <Fact>
    Public Sub F19_ReadPatch_RefusedWithoutDongle()
        Dim d = TempDir()
        Dim pat As New FileInfo(Path.Combine(d.FullName, "show.pat"))
        Call New TStreamingShowWriter().WritePatch(Rig(), pat)
        Dim pl As New TStreamingShowPlayer
        Assert.False(pl.ReadPatch(New FileInfo(pat.FullName)))
        Assert.Equal(0, pl.LastUID)
        Assert.Equal(0, pl.GetData(5).DMXChan)
        Assert.Contains("Dongel Error", File.ReadAllText(Path.Combine(d.FullName, "Logfile.log")))
        d.Delete(True)
    End Sub

    ' F41: the stand-in finds no dongle: InitDongle reports Demo and no product is licensed.
    <Fact>
    Public Sub F41_InitDongle_ReportsDemo()
        Assert.False(MTXDongle.InitDongle())
        Assert.Equal(MTXDongle.Dongle_Software.Demo, MTXDongle.SoftwareType)
        Assert.False(MTXDongle.IsDongleOK(MTXDongle.Dongle_Software.ShowPlayer))
    End Sub

    ' F20: after the 17507-byte header the WECS stream has records at 40 ms steps: full frames of
    ' universe 0 at 0 and 1040 ms (every 26 frames; the dimmer's 200 arrives with the second), all
    ' channels off at the end; the audio is copied beside it.
    <Fact>
    Public Sub F20_WecsExport_FramesAt25Fps()
        Dim d = TempDir()
        Dim b = File.ReadAllBytes(Export(d).FullName)
        Dim recs = Records(b, 17507, 2, 2)
        Assert.All(recs, Sub(r) Assert.Equal(0, r.Key Mod 40))
        Assert.Equal({0, 1040, 2000}, recs.Select(Function(r) r.Key).ToArray())
        Assert.Equal(512, recs(0).Value.Count)
        Assert.Equal(CByte(0), recs(0).Value(10))
        Assert.Equal(512, recs(1).Value.Count)
        Assert.Equal(CByte(200), recs(1).Value(10))
        Assert.Equal(1024, recs(2).Value.Count)
        Assert.Equal(CByte(0), recs(2).Value(10))
        Assert.True(File.Exists(Path.Combine(d.FullName, "tone2s.mp3")))
        d.Delete(True)
    End Sub

    ' F21: the Server V4 stream ("SN", version 15) carries UIDs, not addresses: the patched UIDs at
    ' 0 ms, UID 5 = 200 at 1040 ms. A fixture up to the last channel of the last line (127) is exported too.
    <Fact>
    Public Sub F21_ServerV4Export_FramesByUid()
        Dim d = TempDir()
        Dim f As New FileInfo(Path.Combine(d.FullName, "show.sv4"))
        Assert.True(New TExportStreamServerV4().BeginExport(Rig(), Show(), f, d))
        Dim b = File.ReadAllBytes(f.FullName)
        Assert.Equal(New Byte() {83, 78, 15, 0}, b.Take(4).ToArray())
        Dim recs = Records(b, 17507, 2, 2)
        Assert.Equal({0, 1040}, recs.Select(Function(r) r.Key).ToArray())
        Assert.Equal({5, 6}, recs(0).Value.Keys.OrderBy(Function(k) k).ToArray())
        Assert.Equal(CByte(200), recs(1).Value(5))

        Dim p = Rig(), top = MakeFixture("B", 127, 510, 7, 8)
        p.PatchObjectList.Add(top)
        For Each fn In top.Parameters(0).Functions
            p.ChannelList.SetInfo(fn.UID, top, top.Parameters(0), fn)
        Next
        Dim f2 As New FileInfo(Path.Combine(d.FullName, "top.sv4"))
        Assert.True(New TExportStreamServerV4().BeginExport(p, Show(), f2, d))
        Assert.Equal({5, 6, 7, 8}, Records(File.ReadAllBytes(f2.FullName), 17507, 2, 2)(0).Value.Keys.OrderBy(Function(k) k).ToArray())
        d.Delete(True)
    End Sub

    ' F22: the .wds header reads back: version, name, length (+1 s), audio, volume, offset; also
    ' while another stream holds the file open for writing.
    <Fact>
    Public Sub F22_WdsHeader_ReadBack()
        Dim d = TempDir()
        Dim h As New TImportStreamWECS(Export(d, True))
        Assert.Equal(CShort(1), h.Version)
        Assert.Equal("show.wds", h.ShowName)
        Assert.Equal(3.0, h.ShowLenght)
        Assert.True(h.HasAudio)
        Assert.Equal("tone2s.mp3", h.AudioFileTitle)
        Assert.Equal(0.5, h.AudioStartTime)
        Assert.Equal(CByte(80), h.AudioVolumen)
        Assert.Equal(3601.2, h.TimeCodeOffset, 3)
        Using hold As New FileStream(Path.Combine(d.FullName, "show.wds"), FileMode.Open, FileAccess.ReadWrite, FileShare.Read)
            Assert.Equal("show.wds", New TImportStreamWECS(New FileInfo(hold.Name)).ShowName)
        End Using
        d.Delete(True)
    End Sub

    ' F23: a .wds opened as a stream sequence takes its header, and playing it puts the recorded
    ' value on the function (the full frame at 1.04 s); stopping ends playback, and playing again
    ' plays the audio again. The stream player, sent back by more than a second, gives the frame
    ' at the new position (512 channels at 0 ms).
    <Fact>
    Public Sub F23_WdsPlayback_GivesRecordedValues()
        BassAudio.Initialize(IntPtr.Zero) ' as the program does at start; False when already done
        Dim d = TempDir(), p = Rig()
        Dim wds = Export(d)
        Dim sq As New TStreamSequence
        Assert.True(sq.OpenStream(wds))
        Assert.Equal(3.0, sq.SequenceLenght)
        Assert.Equal("show.wds", sq.Name)
        sq.PlaySequence(0, 0, p.ChannelList, False)
        sq.Clock(1.04, p.FadeMath, p.ChannelList)
        Assert.Equal(1.04, sq.SongPosition)
        Assert.Equal(200 * 256, p.FadeMath.GetValue(1.04, p.ChannelList.PFunction(5)).Center)
        sq.StopSequence(2, p.ChannelList, p.FadeMath, False)
        Assert.Equal(TSequencePlayingState.PS_Stop, sq.State)
        sq.Clock(2.1, p.FadeMath, p.ChannelList)
        sq.PlaySequence(3, 0, p.ChannelList, False)
        sq.Clock(4, p.FadeMath, p.ChannelList)
        Threading.Thread.Sleep(200) ' the level is measured over the 20 ms before the playing position
        Dim L, R As Single
        sq.GetAudio_VUPegel(L, R)
        Assert.True(L > 0)
        sq.Dispose()
        Dim pl As New TWDS_StreamPlayer
        Assert.True(pl.OpenStream(wds))
        Assert.True(pl.Play(0))
        Assert.NotNull(pl.Clock(1.5))
        Assert.Equal(512 * 3, pl.Clock(0).Length)
        pl.Dispose()
        d.Delete(True)
    End Sub

    ' F24: a recorded DMX stream (frames 0-9, 521-byte records) is trimmed left at 0.12 s
    ' (renumbered from 0) and right at 0.08 s, and plays back frame by frame, also when play
    ' begins past its end.
    <Fact>
    Public Sub F24_DmxStream_RecordTrimPlay()
        Dim d = TempDir()
        Dim f As New FileInfo(Path.Combine(d.FullName, "track.bin"))
        Dim s As New TDMXStream
        s.BeginRecord(f)
        For fr = 0 To 9
            Dim dmx(512) As Byte
            dmx(1) = CByte(fr * 10) : dmx(512) = CByte(fr + 1)
            s.WriteData(fr, dmx)
        Next
        s.EndRecord()
        Assert.Equal(10 * 521, New FileInfo(f.FullName).Length)

        Assert.True(s.LeftTrimStream(f, 0.12))
        s.BeginPlay(f, 0)
        Assert.Equal(CByte(30), s.GetFrame(0)(1))
        Assert.Equal(CByte(4), s.GetFrame(0)(512))
        Assert.Equal(CByte(50), s.GetFrame(2)(1))
        s.EndPlay()
        Assert.True(s.RightTrimStream(f, 0.08))
        Assert.Equal(3 * 521, New FileInfo(f.FullName).Length)
        s.BeginPlay(f, 1)
        Assert.Equal(CByte(50), s.GetFrame(2)(1))
        s.EndPlay()
        d.Delete(True)
    End Sub

    ' F25: the recorder writes the 100-byte SNDS header and per-frame records of changed slots: the
    ' dimmer's slot 10 = 200 in frame 26 only.
    <Fact>
    Public Sub F25_Recorder_FromSequence_ReadBack()
        Dim d = TempDir()
        Dim f As New FileInfo(Path.Combine(d.FullName, "show.snds"))
        Call New TRealizzerStreamRecorder().CreateFromSequence(f, Show(), Rig(), New TTransformer, 25)
        Dim b = File.ReadAllBytes(f.FullName)
        Assert.Equal(New Byte() {83, 78, 68, 83, 1, 1, 25, 255}, b.Take(8).ToArray())
        Dim frames As New Dictionary(Of Integer, Byte())
        Dim i = 100
        Do While i < b.Length
            Dim size = BitConverter.ToInt32(b, i)
            frames(BitConverter.ToInt32(b, i + 4)) = b.Skip(i + 8).Take(size - 8).ToArray()
            i += size
        Loop
        Assert.Equal(New Byte() {10, 0, 200}, frames(26))
        Assert.Single(frames.Values.Where(Function(x) x.Length > 0))
        Assert.Equal(49, frames.Keys.Max())
        d.Delete(True)
    End Sub

    ' F26: a video show file written from the sequence loads and plays the dimmer's value to its
    ' address from 1.04 s on; at 30 fps its frames are numbered 0, 1, 2, ... in order.
    <Fact>
    Public Sub F26_VideoStream_CreateLoadPlay()
        Dim d = TempDir()
        Dim f As New FileInfo(Path.Combine(d.FullName, "show.vid"))
        Call New TVideoStream().CreateFromSequence(f, Show(), Rig(), New TTransformer, 25)
        Dim v As New TVideoStream
        Assert.True(v.Load(New FileInfo(f.FullName)))
        v.Start()
        Assert.True(v.Clock(1.0))
        Assert.Equal(CByte(0), v.OutputByChannel(10))
        Assert.True(v.Clock(1.04))
        Assert.Equal(CByte(200), v.OutputByChannel(10))
        Assert.False(v.Clock(2.5))
        Call New TVideoStream().CreateFromSequence(f, Show(), Rig(), New TTransformer, 30)
        Dim b = File.ReadAllBytes(f.FullName)
        Dim frames = Records(b, 11 + BitConverter.ToInt32(b, 7), 4, 4).Select(Function(r) r.Key).ToArray()
        Assert.Equal(Enumerable.Range(0, frames.Length), frames)
        d.Delete(True)
    End Sub

    ' Rule (frame lookup): a DMX stream searched from a later start steps back to an earlier frame,
    ' and a frame missing from the stream keeps the last data.
    <Fact>
    Public Sub Rule_DmxStreamLookup_StepsAndKeepsLast()
        Dim d = TempDir()
        Dim f As New FileInfo(Path.Combine(d.FullName, "gap.bin"))
        Dim s As New TDMXStream
        s.BeginRecord(f)
        For Each fr In {0, 1, 2, 4}
            Dim dmx(512) As Byte
            dmx(1) = CByte(fr + 100)
            s.WriteData(fr, dmx)
        Next
        s.EndRecord()
        s.BeginPlay(f, 0.08)
        Assert.Equal(CByte(101), s.GetFrame(1)(1))
        Assert.Equal(CByte(101), s.GetFrame(3)(1))
        Assert.Equal(CByte(104), s.GetFrame(4)(1))
        s.EndPlay()
        d.Delete(True)
    End Sub

End Class
