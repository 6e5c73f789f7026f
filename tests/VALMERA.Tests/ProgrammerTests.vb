Imports System.Reflection

''' <summary>
''' P14: the programmer screen (frmProgrammer) driven through its own controls' events.
''' </summary>
<Collection("Program")>
Public Class ProgrammerTests

    Private Shared ReadOnly Types As TFunctionTypes() = {TFunctionTypes.Dimmer, TFunctionTypes.Pan, TFunctionTypes.Tilt, TFunctionTypes.Red, TFunctionTypes.Green, TFunctionTypes.Blue}

    ''' <summary>
    ''' A new project with one group per position, each holding one patched fixture with the
    ''' functions in Types (channels 1..6), selected in this order; returns the programmer screen.
    ''' </summary>
    Private Shared Function Setup(ByVal Groups As List(Of TWPSAggregat), ParamArray Positions As Point()) As frmProgrammer
        ' Each test starts from the program's single shared state (the "Program" collection), so
        ' the project created on the next line replaces whatever an earlier test left behind.
        Program.Start()
        Assert.True(Common.Project_New(Program.NewName("p14")))
        ' Screen_Programmer is a non-public Shared field of Screens, so it is read by reflection;
        ' GetValue(Nothing) works only because the field is static.
        Dim prog As frmProgrammer = CType(GetType(Screens).GetField("Screen_Programmer", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), frmProgrammer)
        ' Button1 is the same button the last test uses to clear the programmer ("Create Scene",
        ' nothing selected), so every test begins with no slot selected and no scene being edited.
        Fire(prog.Button1, "OnClick", EventArgs.Empty)

        ' The engine's main thread is held while fixtures are patched and groups added, and
        ' released only at 41, so its clock first runs over a channel list in which every fixture
        ' and group is already complete.
        ENGINE.MainThread_Pause(True)
        For i As Integer = 0 To Positions.Length - 1
            ' Fixture i starts at DMX address 1 + 10·i (1, 11, 21, …); ten addresses per fixture
            ' leave room for its six channels, so no two fixtures overlap.
            Dim fix As New TFixture With {.DMXLine = 0, .DMXAddress = 1 + i * 10}
            Dim para As New TParameter
            fix.Parameters.Add(para)
            For c As Integer = 0 To Types.Length - 1
                ' The channel is c + 1, so the order of Types fixes the channels: Dimmer 1, Pan 2,
                ' Tilt 3, Red 4, Green 5, Blue 6.
                Dim f As New TFunction(c + 1, Types(c), 0) With {.Name = Types(c).ToString}
                para.Functions.Add(f)
                ' Every function gets its own UID and is registered with its fixture and
                ' parameter; UIDOf and Slot later find the programmer slot by that UID alone.
                f.UID = ENGINE.CHANNELLIST.CreateUID
                ENGINE.CHANNELLIST.SetInfo(f.UID, fix, para, f)
            Next
            ENGINE.CHANNELLIST.ListPatchedFixtures.Add(fix)
            ' SelectedIndex i + 1 makes the selection order follow the order of Positions, and
            ' Left/Top come from the same point, which is what the stepper and orientation buttons
            ' sort on.
            Dim agg As New TWPSAggregat With {.Name = "G" & i, .Left = Positions(i).X, .Top = Positions(i).Y, .LayerGUID = ENGINE.AktLayer.GUID, .Selected = True, .SelectedIndex = i + 1}
            ' The fixture is put both in TempListFixtures, which UIDOf reads, and in FixtureGUIDs.
            agg.TempListFixtures.Add(fix)
            agg.FixtureGUIDs.Add(fix.FixGUID)
            PROJECT.Aggregats.Add(agg)
            Groups.Add(agg)
        Next
        ' The address list is restored once, after all fixtures are in ListPatchedFixtures.
        ENGINE.CHANNELLIST.RestoreAddressList()
        ENGINE.MainThread_Pause(False)
        ' The engine's clock keeps a slot for every patched function from its first pass on.
        Dim uid As Integer = UIDOf(Groups(0), TFunctionTypes.Dimmer)
        ' The condition compares two lookups of the first group's dimmer slot by identity and
        ' holds once both return the same object.
        Wait(Function() ENGINE.CHASER.Programmer_GetSlot(uid) Is ENGINE.CHASER.Programmer_GetSlot(uid))
        ' Announcing a selection makes the programmer screen show the groups just selected; the
        ' first test checks the label this produces.
        ENGINE.Raise_AfterSelect(Nothing)
        Return prog
    End Function

    Private Shared Function UIDOf(ByVal agg As TWPSAggregat, ByVal t As TFunctionTypes) As Integer
        ' Only the first fixture and its first parameter are searched; First throws if the type is
        ' missing, and each type occurs once per fixture, so the match is unique.
        Return agg.TempListFixtures(0).Parameters(0).Functions.First(Function(f) f.FunctionType = t).UID
    End Function

    Private Shared Function Slot(ByVal agg As TWPSAggregat, ByVal t As TFunctionTypes) As TSlotValue
        Return ENGINE.CHASER.Programmer_GetSlot(UIDOf(agg, t))
    End Function

    ''' <summary>
    ''' Raises a control's event as the control itself does (its protected On... method).
    ''' </summary>
    Private Shared Sub Fire(ByVal c As Control, ByVal OnMethod As String, ByVal e As EventArgs)
        ' The lookup needs the exact runtime type of e, so the args must match the On… method's
        ' parameter (MouseEventArgs for OnMouseUp, KeyEventArgs for OnKeyDown); if no method
        ' matches, GetMethod returns Nothing and the call fails.
        c.GetType.GetMethod(OnMethod, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType}, Nothing).Invoke(c, {e})
    End Sub

    Private Shared Sub Mouse(ByVal c As Control, ByVal OnMethod As String, ByVal x As Integer, ByVal y As Integer, Optional ByVal b As MouseButtons = MouseButtons.Left)
        ' One click, mouse wheel delta 0.
        Fire(c, OnMethod, New MouseEventArgs(b, 1, x, y, 0))
    End Sub

    Private Shared Sub Wait(ByVal Done As Func(Of Boolean))
        Dim sw As Stopwatch = Stopwatch.StartNew
        ' Polls for up to 3 s, pumping messages so UI-thread work queued by the engine can run;
        ' the final Assert makes a timeout fail rather than pass silently.
        Do Until Done() OrElse sw.ElapsedMilliseconds > 3000
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Assert.True(Done())
    End Sub

    ''' <summary>
    ''' Answers Common.InputBox (frmInputBox) with a text, on this test's thread.
    ''' </summary>
    Private Shared Sub WithInput(ByVal Text As String, ByVal Action As Action)
        ' A WinForms Timer ticks on this thread's message loop, which the modal input box keeps
        ' pumping, so the tick answers the box while Action is still blocked showing it; only
        ' modal boxes are answered, and setting DialogResult closes them.
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each f As frmInputBox In Application.OpenForms.OfType(Of frmInputBox).ToList
                                       If f.Modal Then
                                           f.Textbox1.Text = Text
                                           f.DialogResult = DialogResult.OK
                                       End If
                                   Next
                               End Sub
            t.Start()
            Action()
        End Using
    End Sub

    <Fact>
    Public Sub P14_SetValuesOnSelectedGroupsAndRecordScene()
        Dim g As New List(Of TWPSAggregat)
        ' Two groups side by side, selected as 1 and 2.
        Dim prog As frmProgrammer = Setup(g, New Point(0, 0), New Point(40, 0))
        Assert.Equal("Dimmer0", prog.P1.Text1)

        ' The slot is selected by clicking on the first group's label, yet the assertion is made
        ' on the second group, so one click selects the dimmer of every selected group.
        Mouse(prog.P1, "OnMouseUp", 5, 5)
        Assert.True(Slot(g(1), TFunctionTypes.Dimmer).Selected)
        ' Drag the fader knob up by half its track.
        Mouse(prog.Fader1, "OnMouseDown", 30, 0)
        ' The pointer moves to half of eleven twelfths of the fader height (110 for a height of
        ' 240); the range check below accepts any value between 0.4 and 0.6, not one exact value.
        Mouse(prog.Fader1, "OnMouseMove", 30, CInt(prog.Fader1.Height * 11 / 12 / 2))
        Dim v As Single = prog.Fader1.Value
        Assert.InRange(v, 0.4F, 0.6F)
        ' Only the dimmer slot is selected, yet the loop below expects Red 255, Green 128 and Pan
        ' 0.5 on every group from these two clicks.
        Fire(prog.lc5, "OnClick", EventArgs.Empty)
        Fire(prog.btnCenter, "OnClick", EventArgs.Empty)

        For Each agg As TWPSAggregat In g
            Assert.Equal(v, Slot(agg, TFunctionTypes.Dimmer).ValueEnd)
            Assert.Equal(255, Slot(agg, TFunctionTypes.Red).ToDMX)
            Assert.Equal(128, Slot(agg, TFunctionTypes.Green).ToDMX)
            Assert.Equal(0.5F, Slot(agg, TFunctionTypes.Pan).ValueEnd)
        Next
        ' The output buffer is filled by the engine's clock rather than by the click, so the test
        ' waits for the value to arrive.
        Wait(Function() ENGINE.OUTPUTBUFFER.ValueByUID(UIDOf(g(0), TFunctionTypes.Dimmer)) = v)

        Dim n As String = Program.NewName("scene")
        WithInput(n, Sub() Fire(prog.btnRecordScene, "OnClick", EventArgs.Empty))
        Dim scene As TEffect_Scene = PROJECT.Effects.OfType(Of TEffect_Scene).Single(Function(s) s.Name = n)
        ' Two groups times six functions: the scene is expected to hold every function of the
        ' selected groups, not only the selected dimmer slot.
        Assert.Equal(2 * 6, scene.Values.Count)
        Assert.Equal(v, scene.Values.First(Function(s) s.UID = UIDOf(g(0), TFunctionTypes.Dimmer)).ValueEnd)
    End Sub

    <Fact>
    Public Sub P14_TypedValueInDmxOrPercentIsClamped()
        Dim g As New List(Of TWPSAggregat)
        Dim prog As frmProgrammer = Setup(g, New Point(0, 0))
        Mouse(prog.P1, "OnMouseUp", 5, 5)

        prog.rbDMX.Checked = True
        ' In DMX mode the typed text is a 0–255 value, and 300 below is expected to come out as
        ' 255.
        WithInput("128", Sub() Fire(prog.FaderButton, "OnClick", EventArgs.Empty))
        Assert.Equal(128, Slot(g(0), TFunctionTypes.Dimmer).ToDMX)
        Assert.Equal("128", prog.FaderButton.Text)
        WithInput("300", Sub() Fire(prog.FaderButton, "OnClick", EventArgs.Empty))
        Assert.Equal(255, Slot(g(0), TFunctionTypes.Dimmer).ToDMX)

        prog.rbPercent.Checked = True
        ' Switching to percent reformats the current value (255 → 100.0); Format with "0.0"
        ' follows the current culture, so the expected text is built the same way.
        Assert.Equal(Format(100.0F, "0.0"), prog.FaderButton.Text)
        WithInput("25", Sub() Fire(prog.FaderButton, "OnClick", EventArgs.Empty))
        Assert.Equal(25.0F, Slot(g(0), TFunctionTypes.Dimmer).ToPercent, 3)
        ' 25 % of 255 is 63.75, which is expected to come out as 64; -5 below is expected to come
        ' out as 0.
        Assert.Equal(64, Slot(g(0), TFunctionTypes.Dimmer).ToDMX)
        WithInput("-5", Sub() Fire(prog.FaderButton, "OnClick", EventArgs.Empty))
        Assert.Equal(0, Slot(g(0), TFunctionTypes.Dimmer).ToDMX)
    End Sub

    <Fact>
    Public Sub P14_EffectValuesTypedAreClampedToTheTrackBar()
        Dim g As New List(Of TWPSAggregat)
        Dim prog As frmProgrammer = Setup(g, New Point(0, 0))
        Mouse(prog.P1, "OnMouseUp", 5, 5)
        ' The effect object is taken once; every later assertion is made on this same object, so
        ' the combo box and the text boxes are expected to change it in place.
        Dim fx As TSlotEffect = Slot(g(0), TFunctionTypes.Dimmer).Effect

        prog.cmbFX.SelectedItem = "Sin"
        Assert.Equal(TSlotEffect.TSlotEffectType.Sin, fx.FXType)

        prog.txtAmplit.Text = "500"
        ' 500 is expected to be cut to the track bar's 100, the text rewritten to "100", and the
        ' amplitude stored as 1.0, i.e. track value / 100.
        Fire(prog.txtAmplit, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Assert.Equal(100, prog.tbAmplit.Value)
        Assert.Equal("100", prog.txtAmplit.Text)
        Assert.Equal(1.0F, fx.Amplitude)

        prog.txtPhase.Text = "-999"
        ' The phase is applied on validation; -999 is expected to be cut to -360.
        Fire(prog.txtPhase, "OnValidating", New System.ComponentModel.CancelEventArgs)
        Assert.Equal(-360.0F, fx.Phase)

        prog.tbRPM.Value = 30
        ' Setting a TrackBar's Value from code does not raise Scroll, so the Scroll handler is
        ' called by hand to apply 30 RPM and update the text box.
        Fire(prog.tbRPM, "OnScroll", EventArgs.Empty)
        Assert.Equal(30.0F, fx.RpM)
        Assert.Equal("30", prog.txtRpM.Text)

        ' An unselected slot keeps its effect.
        Mouse(prog.P1, "OnMouseUp", 5, 5)
        prog.cmbFX.SelectedItem = "Saw"
        Assert.Equal(TSlotEffect.TSlotEffectType.Sin, fx.FXType)
    End Sub

    <Fact>
    Public Sub P14_StepperAndOrientationOrderTheSelectedGroups()
        Dim g As New List(Of TWPSAggregat)
        ' Three groups on the top row at x 0, 40, 80 and two below at x 0, 40; the expected
        ' strings list SelectedIndex in this order.
        Dim prog As frmProgrammer = Setup(g, New Point(0, 0), New Point(40, 0), New Point(80, 0), New Point(0, 40), New Point(40, 40))
        Dim order As Func(Of String) = Function() String.Join(",", g.Select(Function(a) a.SelectedIndex))

        ' bArr3/bArr7 number the groups by column (1,2,3 and 1,2), bArr5/bArr1 by row, and
        ' bArr4/bArr8 add the row to the column, so (40,40) gets 2 + 1 = 3.
        Dim expect As New Dictionary(Of Button, String) From {
            {prog.btnArrLeftToRight, "1,2,3,4,5"}, {prog.btnArrEndToStart, "5,4,3,2,1"},
            {prog.btnArrOutToMiddle, "1,2,3,2,1"}, {prog.btnArrMiddleToOut, "3,2,1,2,3"},
            {prog.btnArrNo, "1,1,1,1,1"},
            {prog.bArr3, "1,2,3,1,2"}, {prog.bArr7, "3,2,1,3,2"}, {prog.bArr5, "1,1,1,2,2"},
            {prog.bArr1, "2,2,2,1,1"}, {prog.bArr4, "1,2,3,2,3"}, {prog.bArr8, "3,2,1,2,1"}}
        For Each p As KeyValuePair(Of Button, String) In expect
            Fire(p.Key, "OnClick", EventArgs.Empty)
            Assert.Equal(p.Value, order())
        Next

        ' The recorded scene carries the order, 0..1.
        Fire(prog.btnArrLeftToRight, "OnClick", EventArgs.Empty)
        Mouse(prog.P1, "OnMouseUp", 5, 5)
        Dim scene As TEffect_Scene = ENGINE.CHASER.Programmer_CreateScene
        ' After left-to-right the third of five groups has index 3, and 3/5 gives the expected
        ' 0.6.
        Assert.Equal(0.6F, scene.Values.First(Function(s) s.UID = UIDOf(g(2), TFunctionTypes.Dimmer)).SelectionOrder, 4)
    End Sub

    <Fact>
    Public Sub P14_FocusLimitsTheFaderToOneGroup()
        Dim g As New List(Of TWPSAggregat)
        Dim prog As frmProgrammer = Setup(g, New Point(0, 0), New Point(40, 0))
        ' Last then previous leaves focus on the first of the two groups.
        Fire(prog.btnFocusLast, "OnClick", EventArgs.Empty)
        Fire(prog.btnFocusPrev, "OnClick", EventArgs.Empty)
        Assert.True(g(0).HasFocus)
        Assert.False(g(1).HasFocus)

        Mouse(prog.P1, "OnMouseUp", 5, 5)
        prog.rbDMX.Checked = True
        WithInput("200", Sub() Fire(prog.FaderButton, "OnClick", EventArgs.Empty))
        Assert.Equal(200, Slot(g(0), TFunctionTypes.Dimmer).ToDMX)
        ' With focus on the first group only, the typed 200 is expected to reach its dimmer and
        ' leave the second group's dimmer at 0.
        Assert.Equal(0, Slot(g(1), TFunctionTypes.Dimmer).ToDMX)

        Fire(prog.btnFocusAll, "OnClick", EventArgs.Empty)
        Assert.True(g(1).HasFocus)
        ' Release is expected to undo the programmer value and the slot selection, not only the
        ' focus.
        Fire(prog.btnRelease, "OnClick", EventArgs.Empty)
        Assert.Equal(0, Slot(g(0), TFunctionTypes.Dimmer).ToDMX)
        Assert.False(Slot(g(0), TFunctionTypes.Dimmer).Selected)
    End Sub

    <Fact>
    Public Sub P14_PanTiltPadAbsoluteRelativeSwapAndLock()
        Dim g As New List(Of TWPSAggregat)
        Dim prog As frmProgrammer = Setup(g, New Point(0, 0))
        Dim w As Integer = prog.pMovement.Width, h As Integer = prog.pMovement.Height
        Dim pan As Func(Of Single) = Function() Slot(g(0), TFunctionTypes.Pan).ValueEnd
        Dim tilt As Func(Of Single) = Function() Slot(g(0), TFunctionTypes.Tilt).ValueEnd

        prog.rbAbsolute.Checked = True
        ' In absolute mode a point maps to x/width and y/height: (w/2, h/4) gives pan 0.5 and tilt
        ' 0.25.
        Mouse(prog.pMovement, "OnMouseDown", w \ 2, h \ 4)
        Assert.Equal(New Single() {0.5F, 0.25F}, {pan(), tilt()}, New SingleNear)

        prog.chkSwapXY.Checked = True
        prog.chkInvY.Checked = True
        ' With X and Y swapped, pan comes from y (h/2 → 0.5) and tilt from x (w/4 → 0.25), which
        ' InvY turns into 0.75.
        Mouse(prog.pMovement, "OnMouseMove", w \ 4, h \ 2)
        Assert.Equal(New Single() {0.5F, 0.75F}, {pan(), tilt()}, New SingleNear)

        prog.chkSwapXY.Checked = False
        prog.chkInvY.Checked = False
        prog.chkLockX.Checked = True
        prog.rbRelative.Checked = True
        Mouse(prog.pMovement, "OnMouseDown", 10, 10)
        ' In relative mode the drag adds its offset to the current values: X is locked so pan
        ' stays 0.5, and h/10 adds 0.1 to tilt (0.75 → 0.85).
        Mouse(prog.pMovement, "OnMouseMove", 10 + w \ 2, 10 + h \ 10)
        Mouse(prog.pMovement, "OnMouseUp", 10 + w \ 2, 10 + h \ 10)
        Assert.Equal(New Single() {0.5F, 0.85F}, {pan(), tilt()}, New SingleNear)
        ' Moving tilt on the pad is expected to select its slot.
        Assert.True(Slot(g(0), TFunctionTypes.Tilt).Selected)
    End Sub

    <Fact>
    Public Sub P14_SlotSelectedBeforeItExistsStaysSelected()
        Dim g As New List(Of TWPSAggregat)
        Setup(g, New Point(0, 0))
        ' A chaser whose clock has not run yet holds no slots.
        Dim ch As New TWPSChaser(ENGINE)
        Dim uid As Integer = UIDOf(g(0), TFunctionTypes.Dimmer)
        ch.Programmer_SelectSlot(uid, True)
        Assert.True(ch.Programmer_IsSlotSelected(uid))
        Dim scene As TEffect_Scene = ch.Programmer_CreateScene
        ' The remembered selection alone is expected to produce exactly one scene value, for that
        ' UID.
        Assert.Equal(uid, Assert.Single(scene.Values).UID)
    End Sub

    ''' <summary>
    ''' Integer division of the pad size makes pixel positions inexact, so pan and tilt are compared
    ''' within 0.02.
    ''' </summary>
    Private Class SingleNear
        Implements IEqualityComparer(Of Single)
        Public Function Equals1(x As Single, y As Single) As Boolean Implements IEqualityComparer(Of Single).Equals
            Return Math.Abs(x - y) < 0.02
        End Function
        Public Function GetHashCode1(obj As Single) As Integer Implements IEqualityComparer(Of Single).GetHashCode
            ' A constant hash code sends every pair to Equals; per-value hashes would split near
            ' values that Equals calls equal.
            Return 0
        End Function
    End Class

    <Fact>
    Public Sub P14_EditedSceneIsUpdatedThenReleaseAndClearCreatesAgain()
        Dim g As New List(Of TWPSAggregat)
        Dim prog As frmProgrammer = Setup(g, New Point(0, 0))
        Dim scene As New TEffect_Scene With {.Name = "s"}
        Dim sv As New TSlotValue(UIDOf(g(0), TFunctionTypes.Dimmer))
        sv.SetProgrammerValue(0.2F)
        scene.Values.Add(sv)
        PROJECT.Effects.Add(scene)
        Dim count As Integer = PROJECT.Effects.Count

        ' The edit scene is set straight on the chaser; raising AfterSelect makes the screen show
        ' its "Update Scene" mode.
        ENGINE.CHASER.Programmer_SetEditSceneToEdit(scene)
        ENGINE.Raise_AfterSelect(Nothing)
        Assert.Equal("Update Scene", prog.btnRecordScene.Text)
        ' A right click on the label is expected to select the slot too, since the typed 255 below
        ' lands in the scene.
        Mouse(prog.P1, "OnMouseUp", 5, 5, MouseButtons.Right)
        prog.rbDMX.Checked = True
        WithInput("255", Sub() Fire(prog.FaderButton, "OnClick", EventArgs.Empty))
        ' No input box is answered here: updating an edited scene asks no name, keeps the effect
        ' count, and writes 255 as 1.0 into the existing value.
        Fire(prog.btnRecordScene, "OnClick", EventArgs.Empty)
        Assert.Equal(count, PROJECT.Effects.Count)
        Assert.Equal(1.0F, scene.Values.Single.ValueEnd)

        Fire(prog.Button1, "OnClick", EventArgs.Empty)
        Assert.Equal("Create Scene", prog.btnRecordScene.Text)
        Assert.False(Slot(g(0), TFunctionTypes.Dimmer).Selected)
        ' Nothing selected: the library stores no scene.
        Fire(prog.btnRecordScene, "OnClick", EventArgs.Empty)
        Assert.Equal(count, PROJECT.Effects.Count)
    End Sub

End Class
