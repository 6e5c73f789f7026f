Imports System.Reflection

''' <summary>
''' Live panel (P27), script editor (P30) and Info (P31), driven through the main window's menus,
''' its edit-mode check box and the live panel's mouse events.
''' </summary>
<Collection("Program")>
Public Class LiveScriptHelpTests

    ''' <summary>
    ''' A new project with the Livepage shown in edit mode (the panel rebuilt, empty).
    ''' </summary>
    Private Function NewLiveProject() As String
        Program.Start()
        Dim Name As String = Program.NewName("p27")
        Assert.True(Common.Project_New(Name))
        MainForm.TabControl1.SelectedIndex = 1
        SetEditMode(True)
        Return Name
    End Function

    ''' <summary>
    ''' Sets the opposite state first so that the check box's change event runs even when it already
    ''' holds the wanted state; WinForms raises CheckedChanged only when the value actually changes.
    ''' </summary>
    Private Sub SetEditMode(ByVal EditMode As Boolean)
        MainForm.chkEditMode.Checked = Not EditMode
        MainForm.chkEditMode.Checked = EditMode
    End Sub

    ''' <summary>
    ''' Adds one button through the menu and returns the first entry of the project's live panel
    ''' list. A new object is put at index 0, as the ordering test shows, so this is the button just
    ''' added.
    ''' </summary>
    Private Function AddButton() As TLivePanelButton
        MainForm.AddButtonToolStripMenuItem.PerformClick()
        Return CType(PROJECT.LivePanelControls(0), TLivePanelButton)
    End Function

    ''' <summary>
    ''' Raises the live panel's mouse event as the mouse does; a press also puts the cursor there.
    ''' </summary>
    Private Sub Mouse(ByVal EventName As String, ByVal x As Integer, ByVal y As Integer, Optional ByVal Button As MouseButtons = MouseButtons.Left)
        ' PointToScreen turns the panel-relative press point into screen coordinates before it
        ' becomes the cursor position. Moves and releases leave the cursor where the press put it.
        If EventName = "OnMouseDown" Then Cursor.Position = MainForm.LivePanel.PointToScreen(New Point(x, y))
        ' Control's On... methods are protected, so they are looked up by name among non-public
        ' instance methods and invoked with one click and no wheel delta. An unknown EventName
        ' makes GetMethod return Nothing, and the call then fails.
        GetType(Control).GetMethod(EventName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MainForm.LivePanel, {New MouseEventArgs(Button, 1, x, y, 0)})
    End Sub

    ''' <summary>
    ''' Shows a modal window through Click and hands it to Drive once it is open.
    ''' </summary>
    Private Sub WithDialog(Of T As Form)(ByVal Click As Action, ByVal Drive As Action(Of T))
        ' ShowDialog runs its own message loop, so this WinForms timer keeps ticking while Click
        ' is blocked in the modal window. Every 100 ms it looks for an open, visible form of type
        ' T.
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 Dim f As T = Application.OpenForms.OfType(Of T).FirstOrDefault
                                 If f Is Nothing OrElse Not f.Visible Then Exit Sub
                                 ' Stopping before Drive keeps a later tick from driving the same
                                 ' window a second time while Drive runs or the window closes.
                                 tmr.Stop()
                                 Drive(f)
                             End Sub
        tmr.Start()
        ' Returns only once the dialog has closed, here because Drive presses its close button. If
        ' no form of type T ever becomes visible, Drive is never called.
        Click()
        tmr.Dispose()
    End Sub

    <Fact>
    Public Sub P27_ButtonsAndPicturesAreSavedAndRebuiltOnOpen()
        Dim Name As String = NewLiveProject()
        Dim btn As TLivePanelButton = AddButton()
        btn.Text = "Fountain"
        btn.Left = 120

        ' A 16 x 8 PNG in the project folder; its size is checked after reopening to show that the
        ' picture box loaded this file.
        Dim img As String = Path.Combine(Common.AktProjectPath.FullName, "logo.png")
        Using bmp As New Bitmap(16, 8)
            bmp.Save(img, Imaging.ImageFormat.Png)
        End Using
        ' The picture is added to the project's control list directly rather than through a menu,
        ' so only that list carries it into the saved project.
        PROJECT.LivePanelControls.Add(New TLivePanelPicture With {.Left = 10, .Top = 20, .Width = 64, .Height = 32, .PictureFilename = img})
        Assert.True(Common.Project_Save())

        ' Reopening rebuilds the panel from the saved project. Leaving edit mode then shows the
        ' run-mode controls: a CheckBox for the button and a PictureBox for the picture. Single
        ' fails unless there is exactly one of each.
        Assert.True(Common.Project_Open(Name))
        SetEditMode(False)
        Dim cb As CheckBox = MainForm.LivePanel.Controls.OfType(Of CheckBox).Single
        Assert.Equal("Fountain", cb.Text)
        Assert.Equal(120, cb.Left)
        Dim pb As PictureBox = MainForm.LivePanel.Controls.OfType(Of PictureBox).Single
        Assert.Equal(New Rectangle(10, 20, 64, 32), pb.Bounds)
        Assert.Equal(New Size(16, 8), pb.BackgroundImage.Size)
    End Sub

    <Fact>
    Public Sub P27_RunModePressSendsRunReleaseAbortAndScheduleEnableTimeplaner()
        Controller.Start()
        Dim wecs As WecsController.WecsControllerStandIn = Controller.StandIn
        NewLiveProject()
        Dim seq As New TEffect_Sequence With {.Name = "Evening.xml"}
        PROJECT.Effects.Add(seq)
        Dim btn As TLivePanelButton = AddButton()
        btn.EffectContentGUID = seq.GUID
        SetEditMode(False)

        Dim sw As Stopwatch = Stopwatch.StartNew
        ' Polls every 50 ms, for up to 5 s, until the engine lists at least one found node. The
        ' asserts below fail if none appears in time.
        Do While ENGINE.Network.AllFoundWECS_Nodes.Count = 0 And sw.ElapsedMilliseconds < 5000
            Threading.Thread.Sleep(50)
        Loop
        ' Checking the run-mode box is the press. The expected show is the effect Evening.xml
        ' under the name Evening.wds.
        btn.VisibleObject.Checked = True
        sw.Restart()
        Do While wecs.CurrentShow = "" And sw.ElapsedMilliseconds < 3000
            Threading.Thread.Sleep(50)
        Loop
        Assert.Equal("Evening.wds", wecs.CurrentShow)
        Assert.True(btn.VisibleObject.Checked)

        ' Unchecking is the release, which aborts the show, so the controller's current show goes
        ' back to empty.
        btn.VisibleObject.Checked = False
        sw.Restart()
        Do While wecs.CurrentShow <> "" And sw.ElapsedMilliseconds < 3000
            Threading.Thread.Sleep(50)
        Loop
        Assert.Equal("", wecs.CurrentShow)

        ' "Schedule enable": the check box's new state goes out on MouseUp
        MainForm.chkTimeplanerEnabled.Checked = True
        ' Setting Checked alone is not what sends the schedule state. The mouse-up at 5, 5 inside
        ' the box, invoked through reflection, passes it on.
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MainForm.chkTimeplanerEnabled, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
        sw.Restart()
        Do While Not wecs.TimePlanerEnabled And sw.ElapsedMilliseconds < 3000
            Threading.Thread.Sleep(50)
        Loop
        Assert.True(wecs.TimePlanerEnabled)
    End Sub

    <Fact>
    Public Sub P27_PressWithoutShowIsUncheckedAgain()
        NewLiveProject()
        Dim btn As TLivePanelButton = AddButton()
        ' A GUID that matches no effect in the project, so the press finds no show to start.
        btn.EffectContentGUID = "no such effect"
        SetEditMode(False)
        btn.VisibleObject.Checked = True
        ' The check has already been taken back when the setter returns; no wait is needed.
        Assert.False(btn.VisibleObject.Checked)
    End Sub

    <Fact>
    Public Sub P27_ColourSetWhileCheckedLeavesTheCheckedColourShown()
        ' A bare button, outside any project or panel.
        Dim btn As New TLivePanelButton
        ' Colours set while checked are kept for the unchecked look; the checked ones stay shown.
        btn.VisibleObject.Checked = True
        btn.BackColor = Color.Blue
        btn.ForeColor = Color.Yellow
        ' Comparing both pairs as arrays checks the back and fore colours in one assert.
        Assert.Equal({btn.BackColor_Checked, btn.ForeColor_Checked}, {btn.VisibleObject.BackColor, btn.VisibleObject.ForeColor})
    End Sub

    <Fact>
    Public Sub P30_ScriptEditorSavesWecsScript()
        Program.Start()
        Assert.True(Common.Project_New(Program.NewName("p30")))
        Dim script As String = Path.Combine(Common.AktProjectPath.FullName, "wecs_script.txt")
        File.WriteAllText(script, "WAIT 1")
        Dim shown As String = Nothing
        MainForm.ShowToolStripMenuItem.Enabled = True
        ' Drive records the text loaded from the file before replacing it, then saves and closes,
        ' so the menu click returns.
        WithDialog(Of frmScriptEditor)(Sub() MainForm.ScriptEditToolStripMenuItem.PerformClick(),
                                       Sub(f)
                                           shown = f.txtScript.Text
                                           f.txtScript.Text = "RUN show1.wds"
                                           f.btnSave.PerformClick()
                                           f.btnClose.PerformClick()
                                       End Sub)
        Assert.Equal("WAIT 1", shown)
        Assert.Equal("RUN show1.wds", File.ReadAllText(script))
    End Sub

    <Fact>
    Public Sub P31_InfoShowsVersionAndWorkPath()
        Program.Start()
        Dim shown As String = Nothing
        WithDialog(Of frmSplash)(Sub() MainForm.InfoToolStripMenuItem.PerformClick(),
                                 Sub(f)
                                     ' Joining both labels with a bar lets one equality check the
                                     ' version text and the work path read from the registry.
                                     shown = f.lblVersion.Text & "|" & f.lblWorkPath.Text
                                     f.btnClose.PerformClick()
                                 End Sub)
        Assert.Equal(Common.VERSION & "|" & Tools.GetRegistryPath_WorkPath().FullName, shown)
    End Sub

    <Fact>
    Public Sub P27_HandlesResizeWithTheOppositeEdgeKeptAndTheBodyMoves()
        NewLiveProject()
        Dim btn As TLivePanelButton = AddButton()
        ' The button spans 100..180 across and 60..90 down, so its bottom-right corner is at 180,
        ' 90.
        btn.Left = 100 : btn.Top = 60 : btn.Width = 80 : btn.Height = 30

        ' bottom-right handle (5) just outside the corner
        Mouse("OnMouseDown", 182, 92)
        ' Dragging that handle by +10, +10 changes only the size: 80 x 30 becomes 90 x 40, and the
        ' top-left stays at 100, 60.
        Mouse("OnMouseMove", 192, 102)
        Mouse("OnMouseUp", 192, 102)
        Assert.Equal(New RectangleF(100, 60, 90, 40), New RectangleF(btn.Left, btn.Top, btn.Width, btn.Height))

        ' top-left handle (1): the bottom-right corner stays at 190, 100
        Mouse("OnMouseDown", 98, 58)
        ' The top-left handle moves by -10, -10 to 90, 50. The width becomes 190 - 90 = 100 and
        ' the height 100 - 50 = 50.
        Mouse("OnMouseMove", 88, 48)
        Mouse("OnMouseUp", 88, 48)
        Assert.Equal(New RectangleF(90, 50, 100, 50), New RectangleF(btn.Left, btn.Top, btn.Width, btn.Height))

        ' the body moves the object without resizing it
        Mouse("OnMouseDown", 140, 70)
        ' A press inside at 140, 70 and a move of +10, +5 shift the 100 x 50 body from 90, 50 to
        ' 100, 55.
        Mouse("OnMouseMove", 150, 75)
        Mouse("OnMouseUp", 150, 75)
        Assert.Equal(New RectangleF(100, 55, 100, 50), New RectangleF(btn.Left, btn.Top, btn.Width, btn.Height))
        ' The visible control is checked as well, so the model's position and the on-screen bounds
        ' must agree after the move.
        Assert.Equal(New Rectangle(100, 55, 100, 50), btn.VisibleObject.Bounds)
    End Sub

    <Fact>
    Public Sub P27_ToFrontAndToBackReorderTheSelection()
        NewLiveProject()
        Dim a As TLivePanelButton = AddButton()
        Dim b As TLivePanelButton = AddButton()
        Dim c As TLivePanelButton = AddButton()
        ' each new object went to the front: c, b, a
        Assert.Equal({c, b, a}, PROJECT.LivePanelControls.ToArray)

        ' Two non-adjacent objects are selected: a at the back and c at the front.
        a.Selected = True : c.Selected = True
        MainForm.ToFrontToolStripMenuItem.PerformClick()
        ' ToFront puts both selected objects ahead of b, giving a, c, b. Index 0 of
        ' LivePanel.Controls is the top of the WinForms z-order, so a's control is frontmost.
        Assert.Equal({a, c, b}, PROJECT.LivePanelControls.ToArray)
        Assert.Same(a.VisibleObject, MainForm.LivePanel.Controls(0))

        c.Selected = False
        ' With only a selected, ToBack moves it behind b, which restores c, b, a and moves its
        ' control to the last index, the bottom of the z-order.
        MainForm.ToBackToolStripMenuItem.PerformClick()
        Assert.Equal({c, b, a}, PROJECT.LivePanelControls.ToArray)
        Assert.Same(a.VisibleObject, MainForm.LivePanel.Controls(2))
    End Sub

End Class
