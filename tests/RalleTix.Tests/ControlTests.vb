Imports RalleTix

Public Class ControlTests

    ' R1: a drag moves Value with the mouse (up = higher), clamps at Min, the wheel steps by one;
    ' each raises OnScrollFader.
    <Fact>
    Public Sub R1_FaderDragAndWheelMoveValueWithinRange()
        Dim f As New TFader With {.Size = New Size(31, 203), .Value = 100}
        Dim n = 0
        AddHandler f.OnScrollFader, Sub(s) n += 1
        Shot(f) ' paint sets the track: 143 px for 0..255
        f.Down(Mouse(10, 120))
        f.Drag(Mouse(10, 120))
        Dim v0 = f.Value
        f.Drag(Mouse(10, 110)) ' 10 px up = 255 / 143 * 10 = 17.8
        Assert.Equal(v0 + 18, f.Value)
        f.Wheel(Mouse(10, 110, 120))
        Assert.Equal(v0 + 19, f.Value)
        f.Drag(Mouse(10, 5000))
        Assert.Equal(f.Min, f.Value)
        Assert.Equal(4, n)
    End Sub

    ' R2: the master fader reports FaderScroll with the fader value and shows it as 0..100 %.
    <Fact>
    Public Sub R2_MasterFaderReportsScrollAndShowsPercent()
        Dim vm As New VirtualMasterFader With {.Value = 254}
        Dim labels = Function() FindAll(Of Label)(vm).Select(Function(l) l.Text).ToList()
        Assert.Contains("99", labels())
        Dim reported = -1
        AddHandler vm.FaderScroll, Sub(s, v) reported = v
        RaiseProtected(FindAll(Of xFaderVertical)(vm).Single(), "OnMouseWheel", Mouse(5, 5, 120))
        Assert.Equal(255, reported)
        Assert.Equal(255, vm.Value)
        Assert.Contains("100", labels())
    End Sub

    ' R3: dragging the knob to 45 degrees right of the top gives 75 %, the seventh of nine ticks.
    <Fact>
    Public Sub R3_DrehCoderDragSetsSnappedValue()
        Dim d As New TDreh With {.Size = New Size(100, 100)}
        Dim reported As Single = -1
        AddHandler d.ChangedValue, Sub(s, v) reported = v
        d.Drag(Mouse(85, 15))
        Assert.Equal(75.0F, d.Value, 3)
        Assert.Equal(d.Value, reported)
    End Sub

    ' R4: a clockwise turn of about 10 degrees reports +10; a jump of more than 30 degrees is dropped.
    <Fact>
    Public Sub R4_EncoderReportsTurnAndDropsJumps()
        Dim enc As New TEncoder With {.Size = New Size(100, 100)}
        Dim deltas As New List(Of Single)
        AddHandler enc.EncoderChange, Sub(s, d) deltas.Add(d)
        enc.Down(Mouse(100, 50))
        enc.Drag(Mouse(99, 59))
        enc.Drag(Mouse(50, 100))
        Assert.Equal({10.0F}, deltas)
    End Sub

    ' R5: 12 LEDs at 50 % light the bottom six cells; 150 % is clamped and lights all.
    <Fact>
    Public Sub R5_VUMeterLightsLedsForValue()
        Dim vu As New VUMeter With {.Size = New Size(20, 121), .NumberOfLEDs = 12, .ValuePercent = 50}
        Dim lit = Function()
                      Dim b = Shot(vu)
                      Return Enumerable.Range(0, 12).Count(Function(i)
                                                               Dim p = b.GetPixel(10, i * 10 + 5)
                                                               Return Math.Max(p.R, p.G) > 100
                                                           End Function)
                  End Function
        Assert.Equal(6, lit())
        Assert.True(Shot(vu).GetPixel(10, 115).G > 100) ' the lit ones are at the bottom
        vu.ValuePercent = 150
        Assert.Equal(100.0F, vu.ValuePercent)
        Assert.Equal(12, lit())
    End Sub

    ' R6: the bar grows from the bottom to the value's share of Min..Max; Value is clamped to Max.
    <Fact>
    Public Sub R6_VMeterPaintsBarForValue()
        Dim m As New VMeter With {.Size = New Size(26, 216), .Min = -1, .Max = 255, .Value = 127}
        Dim b = Shot(m)
        Assert.True(b.GetPixel(1, 215 - 100).R > 40) ' inside the bar (108 px high)
        Assert.True(b.GetPixel(1, 215 - 116).R < 10) ' above it
        m.Value = 1000
        Assert.Equal(255, m.Value)
    End Sub

    ' R7: the lens shows Color_On when on and Color_Off when off.
    <Fact>
    Public Sub R7_LedShowsOnAndOffColour()
        Dim led As New xLED With {.Size = New Size(40, 40), .Color_On = Color.Lime, .Color_Off = Color.Red, .Led_On = True}
        Dim p = Shot(led).GetPixel(20, 30)
        Assert.True(p.G > 100 AndAlso p.R < 50, p.ToString())
        led.Led_On = False
        p = Shot(led).GetPixel(20, 30)
        Assert.True(p.R > 100 AndAlso p.G < 50, p.ToString())
    End Sub

    ' R8: as a check button a click toggles Checked and raises ButtonClick; as a push button it
    ' is pressed only while held. Paints with ShowMirrorLight and IsRounded.
    <Fact>
    Public Sub R8_ButtonTogglesAndRaisesClick()
        Dim btn As New TButton With {.IsCheckbutton = True, .ShowMirrorLight = True, .IsRounded = True}
        Dim clicks = 0
        AddHandler btn.ButtonClick, Sub(s, e) clicks += 1
        btn.Tap(Mouse(5, 5))
        Assert.True(btn.Checked)
        Shot(btn)
        btn.Tap(Mouse(5, 5))
        Assert.False(btn.Checked)
        btn.IsCheckbutton = False
        btn.Tap(Mouse(5, 5))
        Assert.False(btn.Checked)
        Assert.Equal(3, clicks)
    End Sub

    ' R9: a momentary exButton is Checked while pressed and raises MouseButtonClick on release;
    ' with CheckedEnabled the mouse leaves Checked alone.
    <Fact>
    Public Sub R9_ExButtonPressReleaseAndClick()
        Dim btn As New TExButton
        Dim clicks = 0
        AddHandler btn.MouseButtonClick, Sub(s, e) clicks += 1
        btn.Down(Mouse(5, 5))
        Assert.True(btn.Checked)
        btn.Up(Mouse(5, 5))
        Assert.False(btn.Checked)
        btn.CheckedEnabled = True
        btn.Checked = True
        btn.Down(Mouse(5, 5))
        btn.Up(Mouse(5, 5))
        Assert.True(btn.Checked)
        Assert.Equal(2, clicks)
    End Sub

    ' R10: the top third is painted in the ColorFrom gradient, the rest in the mirror gradient.
    <Fact>
    Public Sub R10_SNPanelPaintsTwoBands()
        Dim p As New SNPanel With {.Size = New Size(60, 90), .ColorFrom = Color.Red, .ColorTo = Color.Red,
                                   .ColorMirrorFrom = Color.Blue, .ColorMirrorTo = Color.Blue}
        Dim b = Shot(p)
        Assert.Equal(Color.Red.ToArgb(), b.GetPixel(30, 15).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), b.GetPixel(30, 60).ToArgb())
    End Sub

    ' R11: the wheel neither scrolls the panel nor reaches MouseWheel handlers.
    <Fact>
    Public Sub R11_ScreenPanelIgnoresWheel()
        Dim f As New Form With {.Size = New Size(200, 200)}
        Dim sp As New TScreen With {.Dock = DockStyle.Fill, .AutoScroll = True}
        sp.Controls.Add(New Label With {.Location = New Point(0, 1000), .Text = "far"})
        f.Controls.Add(sp)
        f.Show()
        Dim wheels = 0
        AddHandler sp.MouseWheel, Sub(s, e) wheels += 1
        sp.Wheel(Mouse(10, 10, -120))
        Assert.Equal(0, wheels)
        Assert.Equal(Point.Empty, sp.AutoScrollPosition)
        f.Close()
    End Sub

    ' Rule (R1): a new Max or Min below or above Value pulls Value into the range.
    <Fact>
    Public Sub Fader_MinAndMaxClampValue()
        Dim f As New xFaderVertical With {.Value = 100}
        f.Max = 50
        Assert.Equal(50, f.Value)
        f.Max = 255
        f.Min = 60
        Assert.Equal(60, f.Value)
    End Sub

    ' Rule (R1): a slow drag, one pixel per move, on a small range still moves Value.
    <Fact>
    Public Sub Fader_SlowDragOnSmallRangeMovesValue()
        Dim f As New TFader With {.Size = New Size(31, 203), .Max = 50, .Value = 25}
        Shot(f) ' 143 px for 0..50: 0.35 a pixel
        f.Down(Mouse(10, 100))
        f.Drag(Mouse(10, 100))
        Dim v0 = f.Value
        For i = 1 To 20
            f.Drag(Mouse(10, 100 - i))
        Next
        Assert.Equal(v0 + 7, f.Value) ' 20 * 50 / 143 = 7.0
    End Sub

    ' Rule (R3): a set tick index reads back as that index; the last index is the last tick.
    <Fact>
    Public Sub DrehCoder_RastIndexReadsBackTheSetIndex()
        Dim d As New xDrehCoder With {.TickCount = 9}
        For Each k In {1, 2, 3, 4, 6, 8}
            d.RastIndex = k
            Assert.Equal(k, d.RastIndex)
        Next
        Assert.Equal(100.0F, d.Value, 3)
    End Sub

    ' Rule (R6): a repaint of the top strip draws no bar there; the bar stands at the bottom.
    <Fact>
    Public Sub VMeter_PartialRepaintDrawsNoSecondBar()
        Dim m As New VMeter With {.Size = New Size(26, 200), .Min = 0, .Max = 100, .Value = 30}
        Dim b As New Bitmap(26, 200)
        Using g = Graphics.FromImage(b)
            Dim strip As New Rectangle(0, 0, 26, 60)
            g.SetClip(strip)
            RaiseProtected(m, "OnPaint", New PaintEventArgs(g, strip))
        End Using
        Assert.True(b.GetPixel(1, 50).R < 10)
        Assert.True(Shot(m).GetPixel(1, 170).R > 40)
    End Sub

    ' Every control paints into a bitmap without throwing, images included.
    <Fact>
    Public Sub AllControlsPaint()
        Dim img As New Bitmap(20, 20)
        Dim all As Control() = {
            New xFaderVertical With {.FaderButton = img, .Value = 50},
            New VirtualMasterFader With {.FaderIsGrandMaster = True, .MasterNumber = 2, .Value = 128},
            New xDrehCoder With {.Value = 30}, New EncoderRad With {.Size = New Size(60, 60)},
            New VUMeter With {.ViewOrientation = Orientation.Horizontal, .ValuePercent = 80, .Size = New Size(120, 20)},
            New VMeter With {.Value = 10}, New xLED With {.Size = New Size(20, 20)},
            New xButton With {.ShowMirrorLight = True}, New exButton With {.Image_NotPressed = img, .Image_Pressed = img, .Enabled = False},
            New SNPanel With {.Size = New Size(50, 50)}, New ScreenPanel With {.Size = New Size(50, 50)}}
        For Each c In all
            Using b = Shot(c)
                Assert.Equal(c.Width, b.Width)
            End Using
        Next
    End Sub

End Class
