Imports System.Drawing
Imports System.Reflection
Imports System.Xml
Imports FennoZa.LivePanel

''' <summary>FennoZa configuration and data jobs (F29, F32, F33, F35, F36, F38, F39) and the rules they rest on.</summary>
Public Class ConfigTests

    ' F29: the project's daylight settings are stored and loaded back.
    <Fact>
    Public Sub F29_DayLight_RoundTrips()
        Dim d = TempDir()
        Dim p As New TProject With {.DayLight_Latitude = 47.25, .DayLight_Longitude = -3.5, .DayLight_VirtualMasterID = 4,
            .DayLight_UseSummertime = False, .DayLight_SunriseOffset = -0.75, .DayLight_Enabled = True}
        Assert.True(FileIO.StoreDayLight(d, p))
        Dim p2 As New TProject
        Assert.True(FileIO.LoadDayLight(d, p2))
        Assert.Equal({47.25!, -3.5!}, {p2.DayLight_Latitude, p2.DayLight_Longitude})
        Assert.Equal(4, p2.DayLight_VirtualMasterID)
        Assert.False(p2.DayLight_UseSummertime)
        Assert.Equal(-0.75, p2.DayLight_SunriseOffset)
        Assert.True(p2.DayLight_Enabled)
        d.Delete(True)
    End Sub

    ' F32: a WECS node config with one configured trigger is saved and loaded with all eight inputs.
    <Fact>
    Public Sub F32_WecsNodeConfig_RoundTrips()
        Dim d = TempDir()
        Dim f As New FileInfo(Path.Combine(d.FullName, "wecs_config.xml"))
        Dim c As New TWecsNodeConfig
        With c.DigitalInputs(3).Actions(1) : .Cmd = "StartShow" : .Param1 = "Evening" : .Hint = "gate" : End With
        Assert.True(c.Save(f))
        Dim c2 As New TWecsNodeConfig
        Assert.True(c2.Load(New FileInfo(f.FullName))) ' a fresh FileInfo: Exists is cached per instance
        Assert.Equal(8, c2.DigitalInputs.Count)
        Dim a = c2.DigitalInputs(3).Actions
        Assert.Equal("3", c2.DigitalInputs(3).Name)
        Assert.Equal({"pos", "neg"}, a.Select(Function(x) x.Trigger).ToArray())
        Assert.Equal({"NoAction", "StartShow"}, a.Select(Function(x) x.Cmd).ToArray())
        Assert.Equal("Evening", a(1).Param1)
        Assert.Equal("gate", a(1).Hint)
        d.Delete(True)
    End Sub

    ' F33: a DMX routing item with its Art-Net and WECS targets goes through its XML calls; an output
    ' routing file sets the connectors it names and leaves the others at their defaults; network
    ' receivers are kept in the project file.
    <Fact>
    Public Sub F33_RoutingAndNetworkConfig_RoundTrip()
        Dim item As New TDMXRoutingItem With {.ConfigName = "Out A", .PrePatch = False, .SrcInternUniv = 2, .SrcInternEnabled = True,
            .DestArtNetEnabled = True, .DestArtNetUniv = 5, .DestWECSUniv = 1, .RDM_Enabled = True}
        item.DestArtNetIP.AddRange({"127.0.0.2", "127.0.0.3"})
        item.DestWECSIP.Add("127.0.0.4")
        Dim doc As New XmlDocument
        Dim root = xmlio.CreateFirstNode(doc, "route")
        doc.AppendChild(root)
        FileIO.DMXOutputRouteItemToXML(root, item)
        Dim doc2 As New XmlDocument ' read back from text, as the files are
        doc2.LoadXml(doc.OuterXml)
        Dim back = FileIO.DMXOutputRouteItemFromXML(doc2.DocumentElement)
        Assert.Equal("Out A", back.ConfigName)
        Assert.False(back.PrePatch)
        Assert.Equal({2, 5, 1}, {back.SrcInternUniv, back.DestArtNetUniv, back.DestWECSUniv})
        Assert.True(back.SrcInternEnabled And back.DestArtNetEnabled And back.RDM_Enabled)
        Assert.Equal({"127.0.0.2", "127.0.0.3"}, back.DestArtNetIP.ToArray())
        Assert.Equal({"127.0.0.4"}, back.DestWECSIP.ToArray())

        Dim d = TempDir()
        Dim f As New FileInfo(Path.Combine(d.FullName, "routing.xml"))
        File.WriteAllText(f.FullName, "<Rentelin_OutputRouting_V1.0 OutputConnector1OnDMXLine=""3"" ConnectorIsInput2=""True"" MergeToConnetor4=""0"" />")
        Dim r = FileIO.LoadOutputConfig(f)
        Assert.Equal({3, 1, 2, 3}, Enumerable.Range(0, 4).Select(Function(i) r(i)).ToArray())
        Assert.Equal({False, True, False, False}, Enumerable.Range(0, 4).Select(Function(i) r.ConnectorIsInput(i)).ToArray())
        Assert.Equal({-1, -1, -1, 0}, Enumerable.Range(0, 4).Select(Function(i) r.MergeToConnetor(i)).ToArray())

        Dim prj As New TProject
        prj.NetReceiver.Add(New TNetReceiverConfig With {.Universe = 2, .IPAddress = "127.0.0.0", .Used = False})
        Dim pf As New FileInfo(Path.Combine(d.FullName, "project.weps"))
        Assert.True(FileIO.StoreProject(pf, prj))
        Dim nr = FileIO.OpenProject(pf).NetReceiver.Single()
        Assert.Equal(2, nr.Universe)
        Assert.Equal("127.0.0.0", nr.IPAddress)
        Assert.False(nr.Used)
        d.Delete(True)
    End Sub

    ' F35: a light-colour library is stored and loaded in order; a loaded colour gives its preview colour.
    <Fact>
    Public Sub F35_LightColorLibrary_RoundTrips()
        Dim d = TempDir()
        Dim f As New FileInfo(Path.Combine(d.FullName, "colors.xml"))
        Dim lib1 As New List(Of TLightColorDefined) From {
            New TLightColorDefined(255, 0, 0, 255, 0, 255) With {.CellX = 2, .CellY = 3}, New TLightColorDefined(1, 2, 3, 4, 5, 6)}
        Assert.True(FileIO.StoreLightColorLibrary(f, lib1))
        Dim back = FileIO.LoadLightColorLibrary(f)
        Assert.Equal({1, 2, 3, 4, 5, 6}, New Integer() {back(1).red, back(1).green, back(1).blue, back(1).white, back(1).amber, back(1).intensity})
        Assert.Equal({2, 3}, {back(0).CellX, back(0).CellY})
        Assert.Equal(Color.FromArgb(255, 127, 127), TLightColorDefined.CalculatePrevColor(back(0)))
        d.Delete(True)
    End Sub

    ' F36: opening missing program options writes the current values; stored options open again.
    <Fact>
    Public Sub F36_ProgramOptions_RoundTrip()
        Dim d = TempDir()
        Dim f = Function() New FileInfo(Path.Combine(d.FullName, "options.xml")) ' fresh each time: Exists is cached per instance
        Assert.True(FileIO.OpenProgramOptions(f(), New TProgramOptions With {.FXPresetResolution = 50}))
        Dim o As New TProgramOptions
        Assert.True(FileIO.OpenProgramOptions(f(), o))
        Assert.Equal(50, o.FXPresetResolution)
        o.AutoStoreEnabled = True : o.AutoStoreIntervallMinute = 2.5 : o.DefaultInFadeTime = 1.5 : o.DefaultOutFadeTime = 3 : o.ExportVServerStreams = True
        Assert.True(FileIO.StoreProgramOptions(f(), o))
        Dim o2 As New TProgramOptions
        Assert.True(FileIO.OpenProgramOptions(f(), o2))
        Assert.True(o2.AutoStoreEnabled And o2.ExportVServerStreams)
        Assert.Equal({2.5, 1.5, 3.0}, {o2.AutoStoreIntervallMinute, o2.DefaultInFadeTime, o2.DefaultOutFadeTime})
        Assert.Equal(50, o2.FXPresetResolution)
        d.Delete(True)
    End Sub

    ' F38: a control of each painted type draws into a bitmap in its state's colour and with its value.
    ' (Masterfader and Volumenfader are left out: their paint routine, PaintAsFader, is empty.)
    <Fact>
    Public Sub F38_LivePanelControls_Paint()
        Dim mk = Function(t As TLivePanelControlType) New TLivePanelControl(Nothing) With {.ControlType = t, .Left = 0, .Top = 0,
            .Width = 100, .Height = 100, .BackColor_Unchecked = Color.Red, .BackColor_Checked = Color.Blue, .Text = ""}
        Dim redAt = Function(b As Bitmap, x As Integer, y As Integer) b.GetPixel(x, y).R > b.GetPixel(x, y).B + 30
        Dim blueAt = Function(b As Bitmap, x As Integer, y As Integer) b.GetPixel(x, y).B > b.GetPixel(x, y).R + 30
        For Each t In {TLivePanelControlType.SceneButton, TLivePanelControlType.SequenceButton, TLivePanelControlType.CommandButton,
                       TLivePanelControlType.CuelistButton, TLivePanelControlType.AllReset}
            Dim c = mk(t)
            Assert.True(redAt(Draw(c), 180, 185), t.ToString())
            c.Checked = True
            Assert.True(blueAt(Draw(c), 180, 185), t.ToString())
        Next
        Dim led = mk(TLivePanelControlType.LED)
        Assert.True(redAt(Draw(led), 100, 150))
        led.LED_STATE = True
        Assert.True(blueAt(Draw(led), 100, 150))

        Dim hg = mk(TLivePanelControlType.GaugeHorizontal), vg = mk(TLivePanelControlType.GaugeVertical)
        hg.DMX_Value = 51 : vg.DMX_Value = 51 ' 20 %: 40 of 200 px filled
        Dim b1 = Draw(hg), b2 = Draw(vg)
        Assert.True(blueAt(b1, 35, 150) And redAt(b1, 45, 150))
        Assert.True(blueAt(b2, 100, 165) And redAt(b2, 100, 155))

        Dim pic = mk(TLivePanelControlType.Picturebox)
        Dim green As New Bitmap(4, 4)
        Using g = Graphics.FromImage(green) : g.Clear(Color.Lime) : End Using
        pic.Tag = green
        Assert.Equal(Color.Lime.ToArgb, Draw(pic).GetPixel(100, 100).ToArgb)

        ' A label showing its value draws the same as one with the mapped value as text.
        Dim lbl = mk(TLivePanelControlType.Label), lbl2 = mk(TLivePanelControlType.Label)
        lbl.ForeColor_Unchecked = Color.Yellow : lbl2.ForeColor_Unchecked = Color.Yellow
        lbl.ShowValue = True : lbl.DMX_Value = 128
        lbl2.Text = Format(50.196, "0.00") & " %"
        Dim lb = Draw(lbl)
        Assert.Equal(Pixels(Draw(lbl2)), Pixels(lb))
        Assert.Contains(Color.Yellow.ToArgb, Pixels(lb))

        Dim area = mk(TLivePanelControlType.InteractiveArea)
        area.InteractiveAreaPointList.AddRange({New PointF(10, 10), New PointF(90, 10), New PointF(50, 90)})
        Assert.Equal(Color.Green.ToArgb, Draw(area, True).GetPixel(20, 20).ToArgb) ' handle of the first point
        Assert.True(Pixels(Draw(area)).All(Function(p) p = 0))                    ' not drawn outside edit mode
    End Sub

    ' F39: input events are stored and loaded back; with no file, the project's list is kept.
    <Fact>
    Public Sub F39_InputEvents_RoundTrip()
        Dim d = TempDir()
        Dim p As New TProject
        Dim kept As New TInputEvent With {.Text = "kept"}
        p.InputEvents.Add(kept)
        Assert.True(FileIO.LoadBMI(d, p))
        Assert.Same(kept, p.InputEvents.Single())
        p.InputEvents.Add(New TInputEvent With {.Text = "Gate", .EventType = TInputEvent.TInputEventTypes.SendNetMessage, .Treshold = 200,
            .InputDMXLine = 1, .InputChannel = 7, .InvertInput = True, .MinInputSignalTime = 0.5, .NetMessage_IPAddress = "127.0.0.1", .NetMessage_Text = "go"})
        Assert.True(FileIO.StoreBMI(d, p))
        Dim p2 As New TProject
        Assert.True(FileIO.LoadBMI(d, p2))
        Assert.Equal({"kept", "Gate"}, p2.InputEvents.Select(Function(x) x.Text).ToArray())
        Dim e = p2.InputEvents(1)
        Assert.Equal(TInputEvent.TInputEventTypes.SendNetMessage, e.EventType)
        Assert.Equal({200, 1, 7}, {CInt(e.Treshold), e.InputDMXLine, e.InputChannel})
        Assert.True(e.InvertInput)
        Assert.Equal(0.5, e.MinInputSignalTime)
        Assert.Equal({"127.0.0.1", "go"}, {e.NetMessage_IPAddress, e.NetMessage_Text})
        d.Delete(True)
    End Sub

    ' Rule (F38, FileIO.LivePanelXml.vb:84): a live-panel page keeps its own colours, and its controls keep
    ' their four colours, through the project file.
    <Fact>
    Public Sub LivePanelPageAndControlColours_SurviveProjectFile()
        Dim d = TempDir()
        Dim prj As New TProject
        Dim page As New TLivePanelPage With {.Backcolor = Color.FromArgb(200, 10, 20, 30), .Forecolor = Color.FromArgb(40, 50, 60)}
        page.Controls.Add(New TLivePanelControl(d) With {.BackColor_Unchecked = Color.FromArgb(1, 2, 3), .BackColor_Checked = Color.FromArgb(4, 5, 6),
            .ForeColor_Unchecked = Color.FromArgb(7, 8, 9), .ForeColor_Checked = Color.FromArgb(128, 10, 11, 12)})
        prj.LivePanels.Add(page)
        Dim f As New FileInfo(Path.Combine(d.FullName, "project.weps"))
        Assert.True(FileIO.StoreProject(f, prj))
        Dim p2 = FileIO.OpenProject(f).LivePanels.Single()
        Assert.Equal({page.Backcolor.ToArgb, page.Forecolor.ToArgb}, {p2.Backcolor.ToArgb, p2.Forecolor.ToArgb})
        Dim c = page.Controls(0), c2 = p2.Controls.Single()
        Assert.Equal({c.BackColor_Unchecked.ToArgb, c.BackColor_Checked.ToArgb, c.ForeColor_Unchecked.ToArgb, c.ForeColor_Checked.ToArgb},
                     {c2.BackColor_Unchecked.ToArgb, c2.BackColor_Checked.ToArgb, c2.ForeColor_Unchecked.ToArgb, c2.ForeColor_Checked.ToArgb})
        d.Delete(True)
    End Sub

    ' Rule (F35): the preview colour scales the channel sums so the largest is 255 only when a sum
    ' exceeds 255 (amber counts 1 to red, 0.49 to green), then scales by the intensity.
    <Fact>
    Public Sub PreviewColour_ScalesSumsAndIntensity()
        Assert.Equal(Color.FromArgb(255, 124, 0), TLightColorDefined.CalculatePrevColor(0, 0, 0, 0, 255, 255))
        Assert.Equal(Color.FromArgb(102, 0, 20), TLightColorDefined.CalculatePrevColor(255, 0, 51, 0, 0, 102))
        Assert.Equal(Color.Black, TLightColorDefined.CalculatePrevColor(Nothing))
    End Sub

    ''' <summary>Paints a control on a 200 x 200 px panel through its (Friend) Paint routine.</summary>
    Private Shared Function Draw(c As TLivePanelControl, Optional editMode As Boolean = False) As Bitmap
        Dim b As New Bitmap(200, 200)
        Using g = Graphics.FromImage(b)
            GetType(TLivePanelControl).GetMethod("Paint", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {g, 200.0F, 200.0F, editMode})
        End Using
        Return b
    End Function

    Private Shared Function Pixels(b As Bitmap) As Integer()
        Return (From y In Enumerable.Range(0, b.Height) From x In Enumerable.Range(0, b.Width) Select b.GetPixel(x, y).ToArgb).ToArray()
    End Function
End Class
