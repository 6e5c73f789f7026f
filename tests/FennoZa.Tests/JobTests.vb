Imports System.Xml
Imports FennoZa.LivePanel
Imports FennoZa.Modbus

''' <summary>One short test per FennoZa job, through the library's public calls.</summary>
Public Class JobTests

    ' F1: a project with fixtures, layers, a live-panel page, a Modbus unit with channels and a
    ' virtual master name is stored and opened again with the same content and channel patch.
    <Fact>
    Public Sub F1_StoreAndOpenProject_RoundTrips()
        Dim d = TempDir()
        Dim prj As New TProject
        prj.PatchObjectList.Add(MakeFixture("Spot", 0, 10, 1, 2))
        prj.PatchObjectList.Add(MakeFixture("Wash", 1, 1, 3, 4))
        prj.Layers.Add(New TLayer("Water"))
        Dim page As New TLivePanelPage With {.Name = "Page 1"}
        page.Controls.Add(New TLivePanelControl(d) With {.Text = "Go"})
        prj.LivePanels.Add(page)
        prj.ModbusIO.Units.Add(New TModbusUnit With {.UnitID = 2, .Name = "PLC", .IP = "127.0.0.2", .OutEnd = 9})
        prj.ModbusIO.Outputs.Add(New TModbusOutputChannel With {.UnitID = 2, .UID = 3, .OP = TModbusOutputOperators.QW, .Word = 4})
        prj.ModbusIO.Inputs.Add(New TModbusInputChannel With {.Text = "Level", .UnitID = 2, .DestDMXLine = 1, .DestDMXChan = 5})
        prj.ChannelList.VirtualMasterName(9) = "Fountain"

        Dim file As New FileInfo(Path.Combine(d.FullName, "project.weps"))
        Assert.True(FileIO.StoreProject(file, prj))
        Dim p2 = FileIO.OpenProject(file)

        Assert.NotNull(p2)
        Assert.Equal({"Spot", "Wash"}, p2.PatchObjectList.Cast(Of TFixture).Select(Function(x) x.Name).ToArray())
        Assert.Equal({"Terrain", "Water"}, p2.Layers.Select(Function(x) x.Name).ToArray())
        Assert.Equal("Page 1", p2.LivePanels.Single().Name)
        Assert.Equal("Go", p2.LivePanels.Single().Controls.Single().Text)
        Assert.Equal("127.0.0.2", p2.ModbusIO.Units.Single().IP)
        Assert.Equal(TModbusOutputOperators.QW, p2.ModbusIO.Outputs.Single().OP)
        Assert.Equal("Level", p2.ModbusIO.Inputs.Single().Text)
        Assert.Equal("Fountain", p2.ChannelList.VirtualMasterName(9))
        Dim wash = CType(p2.PatchObjectList(1), TFixture)
        Assert.Same(wash, p2.ChannelList.Fixture(3))
        Assert.Equal(TFunctionTypes.Red, p2.ChannelList.PFunction(New DMXAddress(1, 3)).FunctionType)
        d.Delete(True)
    End Sub

    ' F2: a fixture exported to .snf imports back with its functions and their profile values; an
    ' aggregate of two fixtures imports back as two fixtures; a missing aggregate gives False.
    <Fact>
    Public Sub F2_FixtureSnfAndAggregate_ImportBack()
        Dim d = TempDir()
        Dim src = d.CreateSubdirectory("fix")
        Dim par = MakeFixture("RGB Par", 0, 1, 1, 2)
        par.Parameters(0).Functions(0).PreProfile.SetValue(10, 99)
        Assert.True(FileIO.ExportFixtureXML(New FileInfo(Path.Combine(src.FullName, "fixtureinfo.xml")), par))
        Dim snf As New FileInfo(Path.Combine(d.FullName, "rgbpar.snf"))
        Assert.True(FileIO.CompressPath(src, New DirectoryInfo(snf.FullName)))
        Dim f = FileIO.ImportFixture(snf)
        Assert.Equal("RGB Par", f.Name)
        Assert.Equal("rgbpar.snf", f.FixtureRessourceFile)
        Assert.Equal({"Dimmer", "Red"}, f.Parameters(0).Functions.Select(Function(x) x.Name).ToArray())
        Assert.Equal(3, f.Parameters(0).Functions(1).ChannelFine)
        Assert.Equal(99, f.Parameters(0).Functions(0).PreProfile.GetValue(10))
        ' A copy of the fixture, as the patch makes, has profiles of its own.
        CType(f.Clone, TFixture).Parameters(0).Functions(0).PreProfile.SetValue(10, 1)
        Assert.Equal(99, f.Parameters(0).Functions(0).PreProfile.GetValue(10))

        Dim agg As New FileInfo(Path.Combine(d.FullName, "two.agg"))
        Dim fixes As New List(Of TFixture) From {MakeFixture("A", 0, 1, 1, 2), MakeFixture("B", 0, 4, 3, 4)}
        Assert.True(FileIO.ExportAggregat(agg, fixes, New List(Of TScene), d))
        Dim back As New List(Of TFixture), pat As New List(Of TScene)
        Assert.True(FileIO.ImportAggregat(agg, d, back, pat))
        Assert.Equal({"A", "B"}, back.Select(Function(x) x.Name).ToArray())
        Assert.False(FileIO.ImportAggregat(New FileInfo(Path.Combine(d.FullName, "missing.agg")), d, New List(Of TFixture), New List(Of TScene)))
        d.Delete(True)
    End Sub

    ' F3: ObjectToXML / ObjectFromXML round trip (through XML text) of a fixture with its functions and dependencies.
    <Fact>
    Public Sub F3_ObjectXmlRoundTrip()
        Dim f = MakeFixture("Nozzle", 2, 33, 7, 8)
        f.Dependencies.Add(New TDependencies With {.DependencieType = TFunctionTypes.Valve, .UID = 7, .Index = 1, .InvertDependencieValue = True})
        Dim doc As New XmlDocument
        Dim root = xmlio.CreateFirstNode(doc, "root")
        doc.AppendChild(root)
        FileIO.ObjectToXML(root, f, True)
        Dim doc2 As New XmlDocument ' read back from text, as the files are
        doc2.LoadXml(doc.OuterXml)
        Dim o = CType(FileIO.ObjectFromXML(doc2.DocumentElement.FirstChild), TFixture)
        Assert.Equal("Nozzle", o.Name)
        Assert.Equal(33, o.DMXAddress)
        Assert.Equal(8, o.Parameters(0).Functions(1).UID)
        Dim dep = o.GetDependencie(TFunctionTypes.Valve)
        Assert.Equal(7, dep.UID)
        Assert.True(dep.InvertDependencieValue)
    End Sub

    ' F14: seconds to time code string (rounded to a frame) and back.
    <Fact>
    Public Sub F14_TimecodeConversions()
        Assert.Equal("01:01:01:13", New TimeCode(3661.52, 25).ToTimeCodeString())
        Assert.Equal(3723.48, TimeCode.ToSeconds("01:02:03:12", 25), 2)
    End Sub

    ' F16: a short mp3 loads with its length, plays (position advances), pauses, seeks and stops.
    <Fact>
    Public Sub F16_Mp3LoadPlayPositionStop()
        BassAudio.Initialize(IntPtr.Zero)
        Dim s As New BassAudioStream
        Assert.True(s.LoadFromFile(DataFile("tone2s.mp3"), False))
        Assert.InRange(s.SongLenght, 1.9, 2.2)
        s.PlaySong(80)
        Threading.Thread.Sleep(300)
        s.PauseSong()
        Dim p = s.RealSongPositon
        Assert.InRange(p, 0.15, 1.5)
        Threading.Thread.Sleep(200)
        Assert.Equal(p, s.RealSongPositon)
        s.SetSongPosition(1.0)
        Assert.Equal(1.0, s.RealSongPositon, 2)
        s.StopSong()
        Assert.Equal(0.0, s.RealSongPositon, 2)
        s.Dispose()
    End Sub

    ' F31: rotating a fixture module by 90° about Z turns its children about the module position and
    ' adds the angle to each child's own rotation.
    <Fact>
    Public Sub F31_ModuleRotationMovesChildren()
        Dim m As New TFixtureModul(5, 0, 0)
        Dim c As New TFixture With {.X = 15, .Y = 0, .Z = 0}
        m.FixturesInModul.Add(c)
        Dim c2 As New TFixture With {.X = 5, .Y = -10, .Z = 0, .RotZ = 30}
        m.FixturesInModul.Add(c2)
        m.RotZ = 90
        Assert.Equal(5.0, c.X, 3)
        Assert.Equal(10.0, c.Y, 3)
        Assert.Equal(90.0, c.RotZ, 3)
        Assert.Equal(90.0, m.RotZ, 3)
        Assert.Equal(15.0, c2.X, 3)
        Assert.Equal(0.0, c2.Y, 3)
        Assert.Equal(120.0, c2.RotZ, 3)
    End Sub

    ' Rule: GetNozzles finds a fountain's nozzles at any depth below objects that are not nozzles.
    <Fact>
    Public Sub Fountain_GetNozzlesFindsDeepNozzle()
        Dim f As New TFountainObject
        Dim a As New TNullObject, b As New TNullObject, n As New TNozzle
        b.Childs.Add(n)
        a.Childs.Add(b)
        f.Childs.Add(a)
        Assert.Same(n, Assert.Single(f.GetNozzles()))
    End Sub
End Class
