Imports System.Reflection

''' <summary>
''' Each test drives a control by calling its protected mouse handlers directly, or by painting it
''' into a bitmap, and then checks the events it raised or the state it was left in. Only the
''' Form-based tests and the ones that call Pump run a message loop at all.
''' </summary>
Public Class ControlTests

    ''' <summary>Sends a mouse event the way the form would: through the control's protected OnMouse* method.</summary>
    Private Shared Sub Mouse(c As Control, what As String, x As Integer, y As Integer, Optional b As MouseButtons = MouseButtons.Left)
        ' The suffix in what must be Up, Down or Move, so that the name matches an existing
        ' OnMouseUp, OnMouseDown or OnMouseMove. The arguments carry one click and a wheel delta
        ' of 0. Handlers run synchronously on the test thread, so assertions right after a call
        ' see their effects.
        GetType(Control).GetMethod("OnMouse" & what, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {New MouseEventArgs(b, 1, x, y, 0)})
    End Sub

    ''' <summary>
    ''' The bitmap has the control's current size, so a control with zero width or height would make
    ''' the Bitmap constructor throw before anything is drawn.
    ''' </summary>
    Private Shared Function Paint(c As Control) As Bitmap
        Dim bmp As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(bmp, New Rectangle(0, 0, c.Width, c.Height))
        Return bmp
    End Function

    ''' <summary>
    ''' This waits on the test thread while still processing Windows messages, so anything in the
    ''' controls that depends on the message loop, such as Windows Forms timers, gets to run. The 5
    ''' ms sleep keeps the loop from spinning at full speed.
    ''' </summary>
    Private Shared Sub Pump(ms As Integer)
        Dim sw = Diagnostics.Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            Application.DoEvents() : Threading.Thread.Sleep(5)
        End While
    End Sub

    <Fact>
    Public Sub J1_Button_LeftReleaseRaisesUserMouseClick()
        ' A right-button release must leave n at 0, and the next left-button release must bring it
        ' to exactly 1.
        Dim b As New dradatoButton, n = 0
        AddHandler b.UserMouseClick, Sub() n += 1
        Mouse(b, "Up", 5, 5, MouseButtons.Right)
        Assert.Equal(0, n)
        Mouse(b, "Up", 5, 5)
        Assert.Equal(1, n)
    End Sub

    <Fact>
    Public Sub J2_MetroButton_PressSinksAndReleaseRaisesButtonClick()
        Dim b As New dradatoButtonMetroStyle, n = 0
        AddHandler b.ButtonClick, Sub() n += 1
        ' Pressing alone switches the border to Fixed3D. The click is counted only after the
        ' release has restored BorderStyle.None.
        Mouse(b, "Down", 5, 5)
        Assert.Equal(BorderStyle.Fixed3D, b.BorderStyle)
        Mouse(b, "Up", 5, 5)
        Assert.Equal(BorderStyle.None, b.BorderStyle)
        Assert.Equal(1, n)
    End Sub

    <Fact>
    Public Sub J3_Fader_DragRaisesSliderValueChangeAndReleaseSliderValueChanged()
        ' The vals list records every value passed by SliderValueChange during the drag. The done
        ' counter counts SliderValueChanged and is expected to reach 1 only once the button is
        ' released.
        Dim f As New dradatoFader With {.Size = New Size(155, 357)}, vals As New List(Of Single), done = 0
        AddHandler f.SliderValueChange, Sub(s, v) vals.Add(v)
        AddHandler f.SliderValueChanged, Sub() done += 1
        Mouse(f, "Down", 70, 344)       ' on the thumb at value 0
        Mouse(f, "Move", 70, 311)       ' 33 px up a 332 px track: about 10 %
        Assert.InRange(f.ValuePercent, 9.0F, 11.0F)
        ' The value reported by the event must equal the ValuePercent property. As a worked
        ' number, 33 / 332 ≈ 9.94, which falls inside the 9 to 11 range.
        Assert.Equal(f.ValuePercent, vals.Last())
        Mouse(f, "Move", 70, -1000)     ' far past the top: clamped at 100
        Assert.Equal(100.0F, vals.Last())
        Mouse(f, "Up", 70, -1000)
        Assert.Equal(1, done)
    End Sub

    <Fact>
    Public Sub J4_HorFader_DragMovesValueAndRaisesFaderScroll()
        Dim f As New dradatoHorFader With {.Size = New Size(326, 32)}, n = 0
        AddHandler f.FaderScroll, Sub() n += 1
        Mouse(f, "Down", 10, 5)
        Mouse(f, "Move", 173, 5)        ' half the width of a 0..1 fader
        ' After one press and a single move, exactly one FaderScroll is expected, so the press by
        ' itself raises none.
        Assert.Equal(1, n)
        Assert.Equal(0.5, CDbl(f.Value), 3)
    End Sub

    <Fact>
    Public Sub J5_UpDown_HalvesRaiseValueUpAndValueDown_RepeatingWhileHeld()
        Dim u As New dradatoUpDownControl With {.Size = New Size(114, 27)}, log = ""
        AddHandler u.ValueUp, Sub() log &= "U"
        AddHandler u.ValueDown, Sub() log &= "D"
        ' A press and release at x 100, on the right half of the 114 px control, logs one D. The
        ' later press at x 10 on the left half logs U and keeps repeating during the 400 ms hold,
        ' so the pattern demands one D followed by at least two Us.
        Mouse(u, "Down", 100, 10)
        Mouse(u, "Up", 100, 10)
        Mouse(u, "Down", 10, 10)
        Pump(400)
        Mouse(u, "Up", 10, 10)
        Assert.Matches("^DUU+$", log)
    End Sub

    <Fact>
    Public Sub J6_Gauge_StartedGaugeDrawsRunningDots()
        Dim g As New dradatoGauge With {.Size = New Size(238, 29)}
        g.StartGauge()
        Pump(300)
        g.EndGauge()
        Dim bmp = Paint(g)
        ' The whole of pixel row 4 is scanned for an exact ARGB match with LightSteelBlue in a
        ' paint taken after EndGauge.
        Assert.Contains(Enumerable.Range(0, g.Width), Function(x) bmp.GetPixel(x, 4).ToArgb() = Color.LightSteelBlue.ToArgb())
    End Sub

    <Fact>
    Public Sub J7_OrbMenu_ReleaseOnEntryRaisesItsKey_NotOnSplitterOrTitle()
        Dim m As New dradatoOrbMenu, keys As New List(Of String)
        m.Items.Add(New dradatoOrbMenuEntry("Open", Nothing, "open", dradatoOrbMenuEntry.dradatoOrbMenuEntryTypes.Text))
        m.Items.Add(New dradatoOrbMenuEntry("", Nothing, "split", dradatoOrbMenuEntry.dradatoOrbMenuEntryTypes.Splitter))
        m.Items.Add(New dradatoOrbMenuEntry("Save", Nothing, "save", dradatoOrbMenuEntry.dradatoOrbMenuEntryTypes.Text))
        AddHandler m.MenuEntryClick, Sub(s, k) keys.Add(k)
        m.Unlock()
        Paint(m)                        ' painting sizes the menu to its three rows under a 50 px title
        ' The rows share the height under the 50 px title. For example, a 110 px menu gives rows
        ' of 20 px, so the middle of the splitter row lies at 50 + 20 + 10 = 80.
        Dim row = (m.Height - 50) \ 3
        ' The three points probed are the last row (Save), the middle of the splitter row, and y
        ' 10 inside the title. Each point gets a move before the release, so the release happens
        ' over the hovered spot.
        For Each y In {m.Height - 3, 50 + row + row \ 2, 10}
            Mouse(m, "Move", 20, y)
            Mouse(m, "Up", 20, y)
        Next
        Assert.Equal({"save"}, keys)
    End Sub

    ''' <summary>The menu on a shown form as the example puts it: 200 px high until its first paint sizes it.</summary>
    Private Shared Function ShownOrb(f As Form) As TOrb
        Dim m As New TOrb With {.Bounds = New Rectangle(10, 10, 220, 200)}
        m.Items.Add(New dradatoOrbMenuEntry("Open", Nothing, "open", dradatoOrbMenuEntry.dradatoOrbMenuEntryTypes.Text))
        m.Items.Add(New dradatoOrbMenuEntry("Save", Nothing, "save", dradatoOrbMenuEntry.dradatoOrbMenuEntryTypes.Text))
        m.Unlock()
        f.Controls.Add(m)
        f.Show()
        Pump(300)
        Return m
    End Function

    ' Rule (J7): the paint that sizes the menu is thrown away under Mono, so the menu paints again
    ' at the height it gives itself.
    <Fact>
    Public Sub OrbMenu_PaintsAgainAtTheHeightItGivesItself()
        Using f As New Form
            Dim m = ShownOrb(f)
            ' A height other than 200 shows that painting resized the menu. Finding that height in
            ' PaintedHeights shows a paint began after the resize.
            Assert.NotEqual(200, m.Height)
            Assert.Contains(m.Height, m.PaintedHeights)
        End Using
    End Sub

    ' Rule (J7): a hover repaints every row, the first one just under the 50 px head area too.
    <Fact>
    Public Sub OrbMenu_HoverRepaintsTheFirstRow()
        Using f As New Form
            Dim m = ShownOrb(f)
            Dim rects As New List(Of Rectangle)
            ' Single() requires exactly one invalidation for the hover at y 55, which is 5 px into
            ' the first row. Its top must lie within the head area.
            AddHandler m.Invalidated, Sub(s, e) rects.Add(e.InvalidRect)
            Mouse(m, "Move", 20, 55)
            Assert.InRange(rects.Single().Top, 0, 50)
        End Using
    End Sub

    <Fact>
    Public Sub J8_ShadowBorder_ShadesFromInsideColourToOutsideColour()
        Dim s As New dradatoShadowBorder With {.Size = New Size(200, 100), .ColorInside = Color.Black, .ColorOutside = Color.White}
        Dim bmp = Paint(s)
        ' Pixel (100, 49) near the vertical middle must be dark, because red is at most 60 there.
        ' Pixel (100, 1) at the edge must be nearly white.
        Assert.InRange(CInt(bmp.GetPixel(100, 49).R), 0, 60)
        Assert.InRange(CInt(bmp.GetPixel(100, 1).R), 200, 255)
    End Sub

    <Fact>
    Public Sub J9_TimeLine_DragMovesCueAndUpperClickSetsPlayhead()
        Dim t As New dradatoTimeline With {.Size = New Size(1000, 343)}    ' 10 s: 100 px a second
        t.CueMarker.Add(New dradatoTimeline.dradatoTimeLineMarker(5, "Cue", "g1", True))
        Dim moved As New List(Of Double), song = -1.0
        AddHandler t.CueTimeChange, Sub(id, time) moved.Add(time)
        AddHandler t.ScrollSongposition, Sub(s, p) song = p
        ' CInt(343 × 0.65) is 223, so y is 228.
        Dim y = CInt(343 * 0.65) + 5   ' on the cue's image
        ' The cue at 5 s sits at x 500, so a press at x 490 lands on its image. Dragging 100 px
        ' moves it by 1 s, to 6 s.
        Mouse(t, "Down", 490, y)
        Mouse(t, "Move", 590, y)
        Mouse(t, "Up", 590, y)
        Assert.Equal(6.0, moved.Last(), 3)
        Assert.Equal(6.0, t.CueMarker(0).OnTime, 3)
        ' A click at y 10 in the upper area, at x 260, means 2.6 s. It must both set SongPosition
        ' and be reported through ScrollSongposition.
        Mouse(t, "Down", 260, 10)
        Mouse(t, "Up", 260, 10)
        Assert.Equal(2.6, t.SongPosition, 3)
        Assert.Equal(2.6, song, 3)
    End Sub

    <Fact>
    Public Sub TimeLine_DragOnEmptyLowerAreaScrollsTheView()
        Dim t As New dradatoTimeline With {.Size = New Size(1000, 343), .TimeLeft = 5}
        t.CueMarker.Add(New dradatoTimeline.dradatoTimeLineMarker(6, "Cue", "g1", True))
        Dim y = CInt(343 * 0.65) + 5
        Mouse(t, "Down", 800, y)        ' 13 s: no cue there
        ' Dragging left by 100 px moves the view 1 s later, from TimeLeft 5 to 6, while the cue at
        ' 6 s stays where it is.
        Mouse(t, "Move", 700, y)
        Assert.Equal(6.0, t.TimeLeft, 3)
        Assert.Equal(6.0, t.CueMarker(0).OnTime, 3)
    End Sub

    ' Rule (J9): a cue drag after a scroll keeps the view where it is; the scroll's momentum is not
    ' applied again.
    <Fact>
    Public Sub TimeLine_CueDragAfterAScrollDoesNotScroll()
        Dim t As New dradatoTimeline With {.Size = New Size(1000, 343), .TimeLeft = 5}
        t.CueMarker.Add(New dradatoTimeline.dradatoTimeLineMarker(14, "Cue", "g1", True))
        Dim y = CInt(343 * 0.65) + 5
        ' With the view starting at 5 s, x 300 means 8 s. The drag to x 200 scrolls the view.
        Mouse(t, "Down", 300, y)        ' 8 s: no cue there
        Mouse(t, "Move", 200, y)
        Mouse(t, "Up", 200, y)
        t.TimeLeft = 11                 ' where the momentum ends
        ' With the view now at 11 s, x 300 means 14 s, which is the cue's time. Dragging it 100 px
        ' moves it to 15 s. Pump then gives any leftover movement time to act, and the assertions
        ' require that TimeLeft stays at 11.
        Mouse(t, "Down", 300, y)        ' 14 s: the cue
        Mouse(t, "Move", 400, y)
        Mouse(t, "Up", 400, y)
        Pump(500)
        Assert.Equal(15.0, t.CueMarker(0).OnTime, 3)
        Assert.Equal(11.0, t.TimeLeft, 3)
    End Sub

    ' Rule (J9): a fling toward before time 0 ends at 0.
    <Fact>
    Public Sub TimeLine_FlingPastTheStartEndsAtZero()
        Dim t As New dradatoTimeline With {.Size = New Size(1000, 343), .TimeLeft = 1}
        Dim y = CInt(343 * 0.65) + 5
        Mouse(t, "Down", 300, y)
        Mouse(t, "Move", 400, y)        ' 1 s to the right: the view is at 0
        Mouse(t, "Up", 400, y)
        ' The pump lets the movement continue after the release, and TimeLeft must end at exactly
        ' 0 rather than going below it.
        Pump(300)
        Assert.Equal(0.0, t.TimeLeft, 3)
    End Sub

    <Fact>
    Public Sub J10_HVListBox_ClickRaisesClickOnIconForItemUnderMouse_DragDoesNot()
        Dim l As New HVListBox With {.Size = New Size(425, 385)}
        Dim a = l.AddHorizontalArea("Row", "r")
        For i = 0 To 2
            a.AddItem("I" & i, Nothing, "k" & i)
        Next
        Dim hits As New List(Of String)
        AddHandler l.ClickOnIcon, Sub(s, ar, it) hits.Add(it.Key)
        Mouse(l, "Down", 170, 50)       ' 170 / 80: third item
        Mouse(l, "Up", 170, 50)
        ' The click both selects the third item and reports its key through ClickOnIcon.
        Assert.True(a.Items(2).Selected)
        Mouse(l, "Down", 90, 50)
        Mouse(l, "Move", 120, 50)       ' a 30 px drag scrolls, it is no click
        Mouse(l, "Up", 120, 50)
        ' The drag from x 90 to x 120 must add no hit, so k2 is the only key recorded.
        Assert.Equal({"k2"}, hits)
    End Sub

    ' Rule (J10): the hit test counts from the left margin the items are painted at; a selected item
    ' without an image of its own paints.
    <Fact>
    Public Sub HVListBox_ClickPicksThePaintedItemAndSelectedItemWithoutImagePaints()
        Dim l As New HVListBox With {.Size = New Size(425, 385)}
        Dim a = l.AddHorizontalArea("Row", "r")
        For i = 0 To 2
            a.AddItem("I" & i, Nothing, "k" & i)
        Next
        Dim hits As New List(Of String)
        AddHandler l.ClickOnIcon, Sub(s, ar, it) hits.Add(it.Key)
        ' Dividing 82 by 80 without the 5 px margin would give index 1, the second item. With the
        ' margin it gives 0, so x 82 separates the two ways of counting.
        Mouse(l, "Down", 82, 50)        ' (82 - 5) / 80: first item, painted at 5..85
        Mouse(l, "Up", 82, 50)
        Assert.Equal({"k0"}, hits)
        Assert.True(a.Items(0).Selected)
        ' The first item is now selected and has no image, and this paint must complete without
        ' throwing.
        Paint(l)
    End Sub

    <Fact>
    Public Sub J11_ScalePanel_ScalesChildrenAndLabelFonts()
        Dim p As New ScalePanel With {.Size = New Size(200, 100)}
        Dim b As New Button With {.Bounds = New Rectangle(10, 10, 50, 20)}
        Dim lb As New Label With {.Font = New Font(FontFamily.GenericSansSerif, 10)}
        p.Controls.Add(b)
        p.Controls.Add(lb)
        Using f As New Form
            f.Controls.Add(p)           ' InitLayout takes the snapshot
            ' From the 200×100 snapshot to 400×200 is a factor of 2 on both axes. The button's
            ' bounds double from (10, 10, 50, 20), and the label's 10 pt font becomes 20 pt,
            ' within a tolerance of 1.
            p.Size = New Size(400, 200)
            Assert.Equal(New Rectangle(20, 20, 100, 40), b.Bounds)
            Assert.Equal(20.0, CDbl(lb.Font.Size), 1)
        End Using
    End Sub

    <Fact>
    Public Sub J12_LPButton_RaisesUserMouseDownUpAndCloneKeepsText()
        Dim lp As New LP_Button With {.ButtonText = "Go"}, log = ""
        ' The handler logs "?" unless the sender is the LP_Button itself, even though the mouse
        ' events go to its first child control.
        AddHandler lp.OnUserMouseDown, Sub(s, e) log &= If(s Is lp, "D", "?")
        AddHandler lp.OnUserMouseUp, Sub(s, e) log &= "U"
        Mouse(lp.Controls(0), "Down", 5, 5)
        Mouse(lp.Controls(0), "Up", 5, 5)
        Assert.Equal("DU", log)
        Assert.Equal("Go", CType(lp.Clone(), LP_Button).ButtonText)
        Dim copy = CType(lp.Clone(), LP_Button)
        ' Changing the copy's text must leave the original's ButtonText at "Go".
        copy.ButtonText = "Stop"        ' the copy is a button of its own
        Assert.Equal("Go", lp.ButtonText)
    End Sub

    <Fact>
    Public Sub AllControls_PaintIntoABitmap()
        Dim hv As New HVListBox
        ' The list box gets a selected item with an 8×8 image and an unselected item without an
        ' image, so both paths get painted.
        hv.AddHorizontalArea("R", "r").AddItem("x", New Bitmap(8, 8), "k").Selected = True
        hv.GetHorizontalArea("r").AddItem("y", Nothing, "k2")
        Dim tl As New dradatoTimeline With {.SongPosition = 1}
        tl.CueMarker.Add(New dradatoTimeline.dradatoTimeLineMarker(1, "a", "g", True))
        tl.CueMarker.Add(New dradatoTimeline.dradatoTimeLineMarker(2, "b", "h", True))
        ' The third cue is built with False as its last argument, unlike the other two, so both
        ' forms are painted.
        tl.CueMarker.Add(New dradatoTimeline.dradatoTimeLineMarker(3, "c", "i", False))
        Dim orb As New dradatoOrbMenu
        orb.Items.Add(New dradatoOrbMenuEntry("Open", New Bitmap(8, 8), "open", dradatoOrbMenuEntry.dradatoOrbMenuEntryTypes.Text))
        orb.Unlock()
        Dim off As New dradatoFader
        off.Enabled = False
        ' Each control is painted at its default size, and the test passes as long as no paint
        ' throws.
        For Each c As Control In {New dradatoButton With {.ButtonText = "b"}, New dradatoButtonMetroStyle, New dradatoFader, off,
                                  New dradatoHorFader, New dradatoUpDownControl, New dradatoGauge, orb, New dradatoShadowBorder, tl, hv,
                                  New ScalePanel, New LP_Button, New LP_Fader, New LP_Gauge, New LP_LED, New LP_Label, New LP_Picture}
            Paint(c)
        Next
    End Sub

End Class

' Records the height the menu has when each paint begins.
Friend Class TOrb : Inherits dradatoOrbMenu
    ''' <summary>
    ''' OnPaint adds the height before calling the base paint. So each entry is the height at the
    ''' moment a paint starts, before that paint can resize the menu.
    ''' </summary>
    Friend ReadOnly PaintedHeights As New List(Of Integer)
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        PaintedHeights.Add(Height)
        MyBase.OnPaint(e)
    End Sub
End Class
