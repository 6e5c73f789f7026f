Imports System.Reflection
Imports System.Xml

''' <summary>
''' P20-P22: the day, week and year planners (frmDayplan, frmWeekPlan, frmYearPlan) driven through
''' their own handlers: library items dropped on the grid, mouse and context menus.
''' </summary>
<Collection("Program")>
Public Class PlannerTests

    ''' <summary>
    ''' A new project with the planner screen shown as the View menu shows it; the culture is the
    ''' one the program sets at start (the year planner checks dates with it).
    ''' </summary>
    Private Shared Function Setup(Of T As Form)(ByVal Screen As String, ByVal MenuHandler As String) As T
        Program.Start()
        ' de-DE is set on this thread after Program.Start, so the planners' date checks use it.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Assert.True(Common.Project_New(Program.NewName("p20")))
        ' Opens the screen through its View menu handler, then reads the form from the private
        ' static field of Screens with the given name. CType fails if that field holds another
        ' form type.
        Run(Program.MainForm, MenuHandler)
        Return CType(GetType(Screens).GetField(Screen, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), T)
    End Function

    Private Shared Function Member(ByVal o As Object, ByVal Name As String) As Object
        ' Reads a non-public instance property; the forms' controls pDraw and CM1 are fetched this
        ' way.
        Return o.GetType.GetProperty(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o)
    End Function

    ''' <summary>
    ''' Runs a menu item's or screen's handler as its Click does.
    ''' </summary>
    Private Shared Sub Run(ByVal o As Object, ByVal Handler As String)
        ' The handler gets Nothing as sender and EventArgs.Empty.
        o.GetType.GetMethod(Handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(o, {Nothing, EventArgs.Empty})
    End Sub

    Private Shared Function Draw(ByVal f As Form) As PictureBox
        Return CType(Member(f, "pDraw"), PictureBox)
    End Function

    Private Shared Sub Fire(ByVal c As Control, ByVal OnMethod As String, ByVal e As EventArgs)
        ' The parameter type list picks the On... overload that takes exactly this event args
        ' type, so mouse args reach OnMouseDown and drag args reach OnDragDrop.
        c.GetType.GetMethod(OnMethod, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType}, Nothing).Invoke(c, {e})
    End Sub

    Private Shared Sub Mouse(ByVal f As Form, ByVal OnMethod As String, ByVal p As Point, Optional ByVal b As MouseButtons = MouseButtons.Left)
        Fire(Draw(f), OnMethod, New MouseEventArgs(b, 1, p.X, p.Y, 0))
    End Sub

    ''' <summary>
    ''' Drops a show library item (a ListViewItem whose Tag is the effect) at a point of the grid.
    ''' </summary>
    Private Shared Sub Drop(ByVal f As Form, ByVal Effect As TBaseEffect, ByVal p As Point)
        ' DragEventArgs carries screen coordinates, so the grid point is converted first.
        Dim s As Point = Draw(f).PointToScreen(p)
        ' The data is a ListViewItem named after the effect, with the effect itself in its Tag, as
        ' the show library drags it.
        Dim e As New DragEventArgs(New DataObject(New ListViewItem(Effect.Name) With {.Tag = Effect}), 0, s.X, s.Y, DragDropEffects.All, DragDropEffects.None)
        Fire(Draw(f), "OnDragDrop", e)
    End Sub

    ''' <summary>
    ''' Day grid at zoom 1, not panned: a row an hour, 60 minutes across. The point lies less than
    ''' one pixel (under 5 s) after the time, so the 5 s snap gives the time back.
    ''' </summary>
    Private Shared Function At(ByVal f As Form, ByVal Sek As Integer) As Point
        Dim d As PictureBox = Draw(f)
        ' For 36900 s (10:15) on a 953 px grid, 900 / 3600 * 953 = 238.25, floored to 238, plus
        ' one gives x 239. Y is the middle of row 10: 10.5 * Height / 24.
        Return New Point(CInt(Math.Floor((Sek Mod 3600) / 3600 * d.Width)) + 1, CInt((Sek \ 3600 + 0.5) * d.Height / 24))
    End Function

    Private Shared Function Plan(ByVal ParamArray Items As TDayplanItem()) As TDayplan
        ' A day plan named day, holding the given items in order; with no items it is an empty
        ' plan.
        Dim d As New TDayplan With {.Name = "day"}
        d.Items.AddRange(Items)
        Return d
    End Function

    Private Shared Function Starts(ByVal d As TDayplan) As String()
        ' Start times in list order, which the tests compare as whole arrays.
        Return d.Items.Select(Function(i) i.StartBy).ToArray
    End Function

    <Fact>
    Public Sub P20_DayplanEditedOnTheGrid()
        Dim f As frmDayplan = Setup(Of frmDayplan)("Screen_Dayplan", "DayplanerToolStripMenuItem_Click")
        Dim dp As TDayplan = Plan()
        Dim seq As New TEffect_Sequence With {.Name = "show", .SequenceLenght = 600}
        ' Dropped before any day plan is shown, this show goes nowhere, as the single item
        ' asserted below proves.
        Drop(f, seq, At(f, 36000))
        ' Dropping the day plan itself puts it on the grid.
        Drop(f, dp, New Point(5, 5))
        Drop(f, seq, At(f, 36900))
        Dim it As TDayplanItem = Assert.Single(dp.Items)
        ' The item starts at the drop time, 10:15. It takes its 600 s length from the sequence,
        ' links the sequence GUID and is selected.
        Assert.Equal({"10:15:00", "600", seq.GUID, "True"}, {it.StartBy, CStr(it.Lenght), it.ContentGUID, CStr(it.Selected)})

        ' Break show sets the count to endless; normal show sets it back to 1.
        Run(f, "SetAsBreakShow_Click")
        Assert.Equal("endless", it.Counts)
        Run(f, "SetAsNormalShowToolStripMenuItem_Click")
        Assert.Equal("1", it.Counts)
        ' The copy starts 30 s after the original, at 10:15:30, and the original is deselected.
        Run(f, "DuplicateToolStripMenuItem_Click")
        Assert.Equal({"10:15:00", "10:15:30"}, Starts(dp))
        Assert.False(it.Selected)
        Program.Answers("MessageBoxForm") = DialogResult.Yes
        Try
            ' On a Yes answer the selected copy is deleted and the original is left.
            Run(f, "DeleteToolStripMenuItem_Click")
        Finally
            Program.Answers("MessageBoxForm") = DialogResult.No
        End Try
        Assert.Same(it, Assert.Single(dp.Items))

        ' Add all off event where the right button was pressed (12:00).
        Mouse(f, "OnMouseDown", New Point(0, At(f, 43200).Y), MouseButtons.Right)
        ' The all off event takes the row of the right-button press, 12:00, pressed at x 0, the
        ' row's start. It becomes 12:00:00, 60 s long.
        Run(f, "AddAllOffEventToolStripMenuItem_Click")
        Dim off As TDayplanItem = dp.Items(1)
        Assert.Equal({"12:00:00", "60", "all off", CStr(EventTypes.of)}, {off.StartBy, CStr(off.Lenght), off.EventName, CStr(off.EventType)})

        ' A right drag pans the grid a quarter (15 minutes) left: 10:20 is then at 10:05's place.
        Dim p As Point = At(f, 37200)
        ' q lies a quarter of the width left of p, which is 15 minutes earlier on the grid.
        Dim q As New Point(p.X - Draw(f).Width \ 4, p.Y)
        Mouse(f, "OnMouseDown", p, MouseButtons.Right)
        Mouse(f, "OnMouseMove", q, MouseButtons.Right)
        ' After the right drag, a left press at q hits the show now drawn there (10:20 lies inside
        ' 10:15 to 10:25), so that show is selected and the 12:00 event is not.
        Mouse(f, "OnMouseDown", q)
        Assert.True(it.Selected)
        Assert.False(off.Selected)
    End Sub

    <Fact>
    Public Sub P20_MovedShowSnapsToFiveSeconds()
        Dim f As frmDayplan = Setup(Of frmDayplan)("Screen_Dayplan", "DayplanerToolStripMenuItem_Click")
        Dim dp As TDayplan = Plan(New TDayplanItem With {.StartBy = "10:00:00", .Lenght = 60})
        Drop(f, dp, New Point(5, 5))
        ' Pressing at 10:00:10 grabs the 60 s show that starts at 10:00.
        Mouse(f, "OnMouseDown", At(f, 36010))
        ' 7 px right (about 26 s at 953 px) and one hour row down.
        Mouse(f, "OnMouseMove", New Point(At(f, 36010).X + 7, At(f, 36010).Y + CInt(Math.Ceiling(Draw(f).Height / 24))))
        Mouse(f, "OnMouseUp", At(f, 36010))
        ' The start moves by one hour plus 7 * 3600 / Width s and is cut down to a multiple of 5.
        ' At 953 px, 39600 + 26.4 gives 39626, then 39625, which is 11:00:25 at 25 frames a
        ' second.
        Assert.Equal(New TimeCode(Int(Int(39600 + 7 * 3600 / Draw(f).Width) / 5) * 5, 25).ToString, dp.Items(0).StartBy)
        ' A start with frames (25 a second) snaps down too.
        dp.Items(0).StartBy = "20:00:04:20"
        ' A release alone, with no press or move, snaps the start that has frames down to a whole
        ' 5 s.
        Mouse(f, "OnMouseUp", At(f, 36010))
        Assert.Equal("20:00:00", dp.Items(0).StartBy)
    End Sub

    <Fact>
    Public Sub P20_OverlapPushesShowBehindTheOther()
        Dim f As frmDayplan = Setup(Of frmDayplan)("Screen_Dayplan", "DayplanerToolStripMenuItem_Click")
        Dim a As New TDayplanItem With {.StartBy = "10:00:00", .Lenght = 600}
        Dim b As New TDayplanItem With {.StartBy = "10:20:00", .Lenght = 60}
        Dim dp As TDayplan = Plan(a, b)
        Drop(f, dp, New Point(5, 5))
        ' a runs from 10:00:00 to 10:10:00. b is pressed at 10:20:10, 10 s after its start, and
        ' dragged 15 minutes earlier to 10:05:10, so its start, 10:05:00, lands inside a.
        Mouse(f, "OnMouseDown", At(f, 36000 + 1210))
        Mouse(f, "OnMouseMove", At(f, 36000 + 310))
        Mouse(f, "OnMouseUp", At(f, 36000 + 310))
        ' The overlap pushes b to one second after a ends: 10:10:01.
        Assert.Equal({"10:00:00", "10:10:01"}, Starts(dp))
    End Sub

    <Fact>
    Public Sub P20_OverlapNearMidnightPushesOnlyWhatFits()
        Dim f As frmDayplan = Setup(Of frmDayplan)("Screen_Dayplan", "DayplanerToolStripMenuItem_Click")
        ' Inside a show ending at 23:53:20, a short show fits behind it; a 1000 s one would end
        ' after midnight and stays.
        Dim dp As TDayplan = Plan(New TDayplanItem With {.StartBy = "23:00:00", .Lenght = 60},
                                   New TDayplanItem With {.StartBy = "22:13:20", .Lenght = 6000},
                                   New TDayplanItem With {.StartBy = "23:36:40", .Lenght = 1000})
        ' Only a release follows, so the plan as dropped is checked for overlaps.
        Drop(f, dp, New Point(5, 5))
        Mouse(f, "OnMouseUp", At(f, 3600))
        ' The 23:00 show is pushed to 23:53:21 and ends at 23:54:21. Pushed there, the 1000 s show
        ' would end at 00:10:01, after midnight, so it keeps its start, as does the long show.
        Assert.Equal({"23:53:21", "22:13:20", "23:36:40"}, Starts(dp))
    End Sub

    <Fact>
    Public Sub P21_DayplansOnWeekdayRows()
        Dim f As frmWeekPlan = Setup(Of frmWeekPlan)("Screen_Weekplan", "WeekplanerToolStripMenuItem_Click")
        Dim wp As New TWeekplan With {.Name = "week"}
        Dim dp As TDayplan = Plan()
        ' Row j is at the middle x and y = (Height - 50) / 7 * j + 55; with Height 400, row 2 is
        ' at 350 / 7 * 2 + 55 = 155.
        Dim Row As Func(Of Integer, Point) = Function(j) New Point(Draw(f).Width \ 2, CInt((Draw(f).Height - 50) / 7 * j + 55))
        ' Dropped before a week plan is shown, so it is ignored.
        Drop(f, dp, Row(1))
        Drop(f, wp, New Point(5, 5))
        ' Row 2 sets the weekday item Items(2).
        Drop(f, dp, Row(2))
        ' At x 20 on row 4 the drop changes nothing, as the empty fifth entry in the assert shows.
        Drop(f, dp, New Point(20, Row(4).Y))
        Assert.Equal({"", "", dp.GUID, "", "", "", ""}, wp.Items.Select(Function(i) i.DayplanGUID).ToArray)
        Assert.Equal(dp.Name, wp.Items(2).DayplanName)

        ' A right release on row 2 opens the context menu CM1, which is closed again at once
        ' before Remove's handler runs.
        Mouse(f, "OnMouseUp", Row(2), MouseButtons.Right)
        CType(Member(f, "CM1"), ContextMenuStrip).Close()
        Run(f, "RemoveToolStripMenuItem_Click")
        ' Remove clears the day plan of the row under the right release, leaving all seven entries
        ' empty.
        Assert.All(wp.Items, Sub(i) Assert.Equal("", i.DayplanGUID))
    End Sub

    <Fact>
    Public Sub P22_WeekAndDayplansOnDaysOfTheYear()
        Dim f As frmYearPlan = Setup(Of frmYearPlan)("Screen_Yearplan", "YearplanerToolStripMenuItem_Click")
        Dim yp As New TYearplan With {.Name = "2030", .Yearnumber = 2030}
        Dim wp As New TWeekplan With {.Name = "week"}
        Dim dp As TDayplan = Plan()
        ' Cell(d, m) is the middle of day d in month m on a 31 x 12 grid.
        Dim Cell As Func(Of Integer, Integer, Point) = Function(d, m) New Point(CInt((d - 0.5) * Draw(f).Width / 31), CInt((m - 0.5) * Draw(f).Height / 12))
        Drop(f, wp, Cell(1, 1))
        Drop(f, yp, Cell(1, 1))
        Drop(f, wp, Cell(14, 5))
        Drop(f, dp, Cell(17, 9))
        ' 31 February does not exist in 2030, so this drop adds nothing; only two items are listed
        ' below.
        Drop(f, dp, Cell(31, 2))
        ' Each entry reads day.month.isDayplan.GUID: the week plan on 14 May and the day plan on
        ' 17 September.
        Assert.Equal({"14.5.False." & wp.GUID, "17.9.True." & dp.GUID}, yp.Items.Select(Function(i) i.Daynumber & "." & i.MonthNumber & "." & i.EventIsDayplan & "." & i.EventGUID).ToArray)

        Dim w As TYearPlanItem = yp.Items(0)
        Mouse(f, "OnMouseDown", Cell(14, 5))
        Mouse(f, "OnMouseMove", Cell(30, 6))
        Mouse(f, "OnMouseMove", Cell(31, 6))
        ' Dragged from 14 May through 30 June to 31 June, a day that does not exist, the item
        ' stays on 30 June.
        Mouse(f, "OnMouseUp", Cell(31, 6))
        Assert.Equal({30, 6}, {w.Daynumber, w.MonthNumber})
        ' Remove deletes the selected week item and leaves the day plan entry.
        Run(f, "RemoveToolStripMenuItem_Click")
        Assert.Equal("day", Assert.Single(yp.Items).EventName)

        ' Panned right and down, a click left of and above the grid hits no day.
        Drop(f, wp, Cell(1, 1))
        Dim first As TYearPlanItem = yp.Items(1)
        Mouse(f, "OnMouseDown", New Point(0, 0), MouseButtons.Right)
        Mouse(f, "OnMouseMove", New Point(100, 100), MouseButtons.Right)
        ' The right drag by 100, 100 has panned the grid, so this left press at 20, 20 lies left
        ' of and above day 1 and selects nothing.
        Mouse(f, "OnMouseDown", New Point(20, 20))
        Assert.False(first.Selected)
    End Sub

    <Fact>
    Public Sub P22_OneYearplanAYearFrom2000To2100()
        Program.Start()
        Assert.True(Common.Project_New(Program.NewName("p22")))
        ' Of 2030 twice, 1999 and 2100, only the first 2030 and 2100 become year plans: a second
        ' plan for the same year and the year 1999 are refused.
        For Each y As String In {"2030", "2030", "1999", "2100"}
            ' Every 50 ms the timer fills each open modal input box with the year and closes it
            ' with OK, since the create handler waits while the box is modal.
            Using t As New Timer With {.Interval = 50}
                AddHandler t.Tick, Sub()
                                       For Each b As frmInputBox In Application.OpenForms.OfType(Of frmInputBox).Where(Function(x) x.Modal).ToList
                                           b.Textbox1.Text = y
                                           b.DialogResult = DialogResult.OK
                                       Next
                                   End Sub
                t.Start()
                ' Using disposes the timer after each year, so no earlier timer fills the next box
                ' with an old year.
                Run(Screens.Screen_ShowLib, "CreateYearplanToolStripMenuItem_Click")
            End Using
        Next
        Assert.Equal({2030, 2100}, PROJECT.Effects.OfType(Of TYearplan).Select(Function(p) p.Yearnumber).ToArray)
    End Sub

    <Fact>
    Public Sub PlansKeptInProjectAndBackOnOpen()
        Program.Start()
        Dim Name As String = Program.NewName("p20")
        Assert.True(Common.Project_New(Name))
        ' The two items carry the fields the round trip must keep, such as counts, content GUID,
        ' event name and event type.
        Dim dp As TDayplan = Plan(New TDayplanItem With {.EventName = "show", .StartBy = "10:15:00", .Lenght = 600, .Counts = "endless", .ContentGUID = "c1"},
                                   New TDayplanItem With {.EventName = "all off", .StartBy = "12:00:00", .Lenght = 60, .EventType = EventTypes.of})
        Dim wp As New TWeekplan With {.Name = "week"}
        ' Weekday item 2 of the week plan points to the day plan.
        wp.Items(2).DayplanGUID = dp.GUID
        Dim yp As New TYearplan With {.Name = "2031", .Yearnumber = 2031}
        yp.Items.Add(New TYearPlanItem With {.EventGUID = wp.GUID, .EventName = "week", .Daynumber = 14, .MonthNumber = 5})
        yp.Items.Add(New TYearPlanItem With {.EventGUID = dp.GUID, .EventName = "day", .EventIsDayplan = True, .Daynumber = 17, .MonthNumber = 9})
        For Each p As TBaseEffect In {dp, wp, yp}
            ' Each plan is placed under the project's first effect group.
            p.ParentGUID = PROJECT.EffectGroups(0).GUID
        Next
        ' The XML is taken before saving, so after reopening it is compared with what was in
        ' memory.
        Dim Saved As String() = {XmlOf(dp), XmlOf(wp), XmlOf(yp)}
        PROJECT.Effects.AddRange({dp, wp, yp})
        Assert.True(Common.Project_Save())

        Assert.True(Common.Project_Open(Name))
        ' Each plan type must come back exactly once with identical XML.
        Assert.Equal(Saved, {XmlOf(PROJECT.Effects.OfType(Of TDayplan).Single), XmlOf(PROJECT.Effects.OfType(Of TWeekplan).Single), XmlOf(PROJECT.Effects.OfType(Of TYearplan).Single)})
    End Sub

    Private Shared Function XmlOf(ByVal e As TBaseEffect) As String
        ' Serializes the effect into a fresh element named e and returns its outer XML, so two
        ' effects can be compared as text.
        Dim d As New XmlDocument
        Dim n As XmlNode = d.AppendChild(d.CreateElement("e"))
        e.ToXML(n)
        Return n.OuterXml
    End Function

End Class
