Imports FennoZa

Partial Public Class frmProgrammer
    Inherits System.Windows.Forms.Form

#Region "Values"
    ''' <summary>
    ''' Sets one function's programmer value (0..1) at once and takes the slot into the selection,
    ''' so it goes into a recorded scene.
    ''' </summary>
    Private Sub SetFunctionValue(ByVal UID As Integer, ByVal v As Single)
        Dim slot As TSlotValue = Common.ENGINE.CHASER.Programmer_GetSlot(UID)
        If slot Is Nothing Then Exit Sub
        slot.SetProgrammerValue(v)
        slot.Selected = True
        Common.ENGINE.CHASER.Programmer_SetSlot(slot)
    End Sub

    ''' <summary>
    ''' Sets the selected function (its key on every focused group) to v, 0..1.
    ''' </summary>
    Private Sub SetSelectedFunctionValue(ByVal v As Single)
        If AktSelectedFunction Is Nothing Then Exit Sub
        For Each uid As Integer In GetFocusedFunctionUIDs(AktSelectedFunction.FunktionName)
            SetFunctionValue(uid, v)
        Next
        ShowFunctionButtons()
        ShowCurrentValues()
    End Sub

    Private Sub Fader1_ScrollFader(ByVal sender As Object, ByVal NewValue As Single) Handles Fader1.ScrollFader
        SetSelectedFunctionValue(NewValue)
    End Sub

    ''' <summary>
    ''' The exact value typed in the unit shown (DMX 0..255 or percent 0..100), clamped to that range.
    ''' </summary>
    Private Sub FaderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FaderButton.Click
        If AktSelectedFunction Is Nothing Then Exit Sub
        Dim unit As String = If(rbDMX.Checked, "DMX 0-255", "% 0-100")
        Dim s As String = Common.InputBox("Insert value (" & unit & ")", True, "", FaderButton.Text)
        If s = "" Then Exit Sub
        Dim max As Single = If(rbDMX.Checked, 255.0F, 100.0F)
        Dim v As Single = CSng(Val(s.Replace(",", ".")))
        If v < 0 Then v = 0
        If v > max Then v = max
        SetSelectedFunctionValue(v / max)
    End Sub

    Private Sub btnRelease_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRelease.Click
        For Each uid As Integer In GetFocusedUIDs(Nothing)
            Common.ENGINE.CHASER.Programmer_ReleaseSlot(uid)
        Next
        RefreshValues()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Common.ENGINE.CHASER.Programmer_ClearAll()
        UpdateMode = False
        btnRecordScene.Text = "Create Scene"
        RefreshValues()
    End Sub

    Private Sub btnSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSync.Click
        Common.ENGINE.CHASER.Programmer_SyncAll()
    End Sub

    ''' <summary>
    ''' Create Scene hands the programmer to the show library, which names and stores the scene.
    ''' In update mode the scene opened for editing takes the programmer's values.
    ''' </summary>
    Private Sub btnRecordScene_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRecordScene.Click
        If UpdateMode Then
            Common.ENGINE.CHASER.Programmer_UpdateScene()
            Common.ENGINE.Raise_UpdateScene(Me)
        Else
            Common.ENGINE.Raise_CreateScene(Me)
        End If
    End Sub

    Private Sub rbUnit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbDMX.CheckedChanged, rbPercent.CheckedChanged
        ' Also raised inside InitializeComponent, before the buttons are listed.
        If lstChannelButton Is Nothing Then Exit Sub
        ShowFunctionButtons()
        ShowCurrentValues()
    End Sub

    Private Sub RefreshValues()
        ShowFunctionButtons()
        ShowCurrentValues()
        pMovement.Refresh()
    End Sub

    ''' <summary>
    ''' UIDs of the focused groups' functions, of one type or (Nothing) of all.
    ''' </summary>
    Private Function GetFocusedUIDs(ByVal FType As Nullable(Of TFunctionTypes)) As List(Of Integer)
        Dim ret As New List(Of Integer)
        For Each agg As TWPSAggregat In lstEditAggregats
            For Each fix As TFixture In agg.TempListFixtures
                ret.AddRange(GetFixtureUIDs(fix, FType))
            Next
        Next
        Return ret
    End Function

    Private Function GetFixtureUIDs(ByVal fix As TFixture, ByVal FType As Nullable(Of TFunctionTypes)) As List(Of Integer)
        Dim ret As New List(Of Integer)
        For Each para As TParameter In fix.Parameters
            For Each f As TFunction In para.Functions
                If Not FType.HasValue OrElse f.FunctionType = FType.Value Then
                    If ret.IndexOf(f.UID) = -1 Then ret.Add(f.UID)
                End If
            Next
        Next
        Return ret
    End Function
#End Region

#Region "Paging and focus"
    Private Sub btnPageNext_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnPageNext.MouseUp
        If (AktPage + 1) * lstChannelButton.Count < AktFunctionTypes.Count Then AktPage += 1
        ShowFunctionButtons()
    End Sub

    Private Sub btnPagePrev_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnPagePrev.MouseUp
        If AktPage > 0 Then AktPage -= 1
        ShowFunctionButtons()
    End Sub

    Private Sub btnFocus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFocusAll.Click, btnFocusFirst.Click, btnFocusLast.Click, btnFocusNext.Click, btnFocusPrev.Click
        If sender Is btnFocusAll Then AktFocusIndex = 0
        If sender Is btnFocusFirst Then AktFocusIndex = Math.Min(1, SelectedAgg.Count)
        If sender Is btnFocusLast Then AktFocusIndex = SelectedAgg.Count
        If sender Is btnFocusNext AndAlso AktFocusIndex < SelectedAgg.Count Then AktFocusIndex += 1
        If sender Is btnFocusPrev AndAlso AktFocusIndex > 1 Then AktFocusIndex -= 1
        CreateSingleSelection()
    End Sub
#End Region

#Region "Stepper and orientation"
    ''' <summary>
    ''' Stepper order of the selected groups (in their selection order) as SelectedIndex:
    ''' all equal, 1..n, n..1, outside in (1,2,3,2,1) or centre out (3,2,1,2,3).
    ''' </summary>
    Private Sub btnArr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnArrNo.Click, btnSelNull.Click, btnArrLeftToRight.Click, btnArrEndToStart.Click, btnArrOutToMiddle.Click, btnArrMiddleToOut.Click
        Dim n As Integer = SelectedAgg.Count
        For i As Integer = 0 To n - 1
            Dim edge As Integer = Math.Min(i, n - 1 - i)
            Dim idx As Integer = 1
            If sender Is btnArrLeftToRight Then idx = i + 1
            If sender Is btnArrEndToStart Then idx = n - i
            If sender Is btnArrOutToMiddle Then idx = edge + 1
            If sender Is btnArrMiddleToOut Then idx = (n - 1) \ 2 - edge + 1
            SelectedAgg(i).SelectedIndex = idx
        Next
        ApplySelectionOrder()
    End Sub

    ''' <summary>
    ''' Effect orientation N, NE, E, SE, S, SW, W, NW: the selected groups are numbered along that
    ''' direction (groups on one line across it share a number), so the effect runs that way.
    ''' </summary>
    Private Sub bArr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bArr1.Click, bArr2.Click, bArr3.Click, bArr4.Click, bArr5.Click, bArr6.Click, bArr7.Click, bArr8.Click
        Dim dirs As Button() = {bArr1, bArr2, bArr3, bArr4, bArr5, bArr6, bArr7, bArr8}
        Dim angle As Double = Array.IndexOf(dirs, sender) * Math.PI / 4
        ' Screen y grows downwards, so north is -y.
        Dim dx As Double = Math.Sin(angle)
        Dim dy As Double = -Math.Cos(angle)

        Dim pos As New List(Of Double)
        For Each agg As TWPSAggregat In SelectedAgg
            pos.Add(Math.Round(agg.MiddlePoint.X * dx + agg.MiddlePoint.Y * dy, 2))
        Next
        Dim steps As List(Of Double) = pos.Distinct.OrderBy(Function(p) p).ToList
        For i As Integer = 0 To SelectedAgg.Count - 1
            SelectedAgg(i).SelectedIndex = steps.IndexOf(pos(i)) + 1
        Next
        ApplySelectionOrder()
    End Sub

    ''' <summary>
    ''' The programmer's slots take the new order at once (as a recorded scene does), so a running
    ''' effect shows it.
    ''' </summary>
    Private Sub ApplySelectionOrder()
        Dim maxSel As Integer = 1
        For Each agg As TWPSAggregat In SelectedAgg
            If agg.SelectedIndex > maxSel Then maxSel = agg.SelectedIndex
        Next
        For Each agg As TWPSAggregat In SelectedAgg
            For Each fix As TFixture In agg.TempListFixtures
                For Each uid As Integer In GetFixtureUIDs(fix, Nothing)
                    Dim slot As TSlotValue = Common.ENGINE.CHASER.Programmer_GetSlot(uid)
                    If slot IsNot Nothing Then slot.SelectionOrder = 1 / maxSel * agg.SelectedIndex
                Next
            Next
        Next
    End Sub
#End Region

#Region "Effect"
    ''' <summary>
    ''' Selected slots of the focused groups: the effect controls act on these.
    ''' </summary>
    Private Function GetSelectedSlots() As List(Of TSlotValue)
        Dim ret As New List(Of TSlotValue)
        For Each uid As Integer In GetFocusedUIDs(Nothing)
            Dim slot As TSlotValue = Common.ENGINE.CHASER.Programmer_GetSlot(uid)
            If slot IsNot Nothing AndAlso slot.Selected Then ret.Add(slot)
        Next
        Return ret
    End Function

    Private Sub cmbFX_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFX.SelectedIndexChanged
        If LockCombo OrElse cmbFX.SelectedItem Is Nothing Then Exit Sub
        Dim t As TSlotEffect.TSlotEffectType = [Enum].Parse(GetType(TSlotEffect.TSlotEffectType), CStr(cmbFX.SelectedItem))
        For Each slot As TSlotValue In GetSelectedSlots()
            slot.Effect.FXType = t
        Next
    End Sub

    Private Sub tbEffect_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbAmplit.Scroll, tbNumFig.Scroll, tbOffset.Scroll, tbPhase.Scroll, tbRPM.Scroll
        ApplyEffectValue(CType(sender, TrackBar))
    End Sub

    ''' <summary>
    ''' Text box of each effect track bar.
    ''' </summary>
    Private Function EffectTextBox(ByVal tb As TrackBar) As TextBox
        If tb Is tbAmplit Then Return txtAmplit
        If tb Is tbNumFig Then Return txtNumFig
        If tb Is tbOffset Then Return txtOffset
        If tb Is tbPhase Then Return txtPhase
        Return txtRpM
    End Function

    ''' <summary>
    ''' The track bar's value goes to its text box and to the effect of every selected slot
    ''' (amplitude in percent of the full range).
    ''' </summary>
    Private Sub ApplyEffectValue(ByVal tb As TrackBar)
        EffectTextBox(tb).Text = CStr(tb.Value)
        For Each slot As TSlotValue In GetSelectedSlots()
            With slot.Effect
                If tb Is tbAmplit Then .Amplitude = tb.Value / 100.0F
                If tb Is tbNumFig Then .NumWaves = tb.Value
                If tb Is tbOffset Then .Offset = tb.Value
                If tb Is tbPhase Then .Phase = tb.Value
                If tb Is tbRPM Then .RpM = tb.Value
            End With
        Next
    End Sub

    ''' <summary>
    ''' Typed value: parsed, clamped to the track bar's range and applied.
    ''' </summary>
    Private Sub TypeEffectValue(ByVal txt As TextBox)
        Dim tbs As TrackBar() = {tbAmplit, tbNumFig, tbOffset, tbPhase, tbRPM}
        For Each tb As TrackBar In tbs
            If EffectTextBox(tb) Is txt Then
                SetTrackBar(tb, CInt(Math.Round(Val(txt.Text.Replace(",", ".")))))
                ApplyEffectValue(tb)
            End If
        Next
    End Sub

    Private Sub txtEffect_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtAmplit.KeyDown, txtNumFig.KeyDown, txtOffset.KeyDown, txtPhase.KeyDown, txtRpM.KeyDown
        If e.KeyCode <> Keys.Enter Then Exit Sub
        TypeEffectValue(CType(sender, TextBox))
        e.SuppressKeyPress = True
    End Sub

    Private Sub txtEffect_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtAmplit.Validating, txtNumFig.Validating, txtOffset.Validating, txtPhase.Validating, txtRpM.Validating
        TypeEffectValue(CType(sender, TextBox))
    End Sub
#End Region

#Region "Colour"
    Private Sub lc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lc1.Click, lc2.Click, lc3.Click, lc4.Click, lc5.Click, lc6.Click, lc7.Click, lc8.Click, lc9.Click
        SetColor(CType(sender, Label).BackColor)
    End Sub

    ''' <summary>
    ''' Colour under the pointer in the HSB image (drawn stretched over the box) while a button is
    ''' held.
    ''' </summary>
    Private Sub pColorMix_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pColorMix.MouseMove
        If e.Button = Windows.Forms.MouseButtons.None Then Exit Sub
        Dim bmp As Bitmap = TryCast(pColorMix.BackgroundImage, Bitmap)
        If bmp Is Nothing OrElse pColorMix.Width <= 0 OrElse pColorMix.Height <= 0 Then Exit Sub
        Dim x As Integer = Math.Max(0, Math.Min(bmp.Width - 1, e.X * bmp.Width \ pColorMix.Width))
        Dim y As Integer = Math.Max(0, Math.Min(bmp.Height - 1, e.Y * bmp.Height \ pColorMix.Height))
        SetColor(bmp.GetPixel(x, y))
    End Sub

    ''' <summary>
    ''' The colour goes to the Red/Green/Blue functions and, as its complement, to the
    ''' Cyan/Magenta/Yellow functions of the focused groups.
    ''' </summary>
    Private Sub SetColor(ByVal c As Color)
        Dim parts As New Dictionary(Of TFunctionTypes, Integer) From {
            {TFunctionTypes.Red, c.R}, {TFunctionTypes.Green, c.G}, {TFunctionTypes.Blue, c.B},
            {TFunctionTypes.Cyan, 255 - c.R}, {TFunctionTypes.Magenta, 255 - c.G}, {TFunctionTypes.Yellow, 255 - c.B}}
        For Each p As KeyValuePair(Of TFunctionTypes, Integer) In parts
            For Each uid As Integer In GetFocusedUIDs(p.Key)
                SetFunctionValue(uid, p.Value / 255.0F)
            Next
        Next
        lblRed.Text = CStr(c.R)
        lblGreen.Text = CStr(c.G)
        lblBlue.Text = CStr(c.B)
        lblCyan.Text = CStr(255 - c.R)
        lblMagenta.Text = CStr(255 - c.G)
        lblYellow.Text = CStr(255 - c.B)
        ShowFunctionButtons()
        ShowCurrentValues()
    End Sub
#End Region

#Region "Pan / Tilt"
    Private Sub rbMoveMode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAbsolute.CheckedChanged, rbRelative.CheckedChanged
        _AbsoluteValues = rbAbsolute.Checked
    End Sub

    Private Sub chkPad_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkInvX.CheckedChanged, chkInvY.CheckedChanged, chkLockX.CheckedChanged, chkLockY.CheckedChanged, chkSwapXY.CheckedChanged
        _InvPan = chkInvX.Checked
        _InvTilt = chkInvY.Checked
        _LockPan = chkLockX.Checked
        _LockTilt = chkLockY.Checked
        _SwapPT = chkSwapXY.Checked
        pMovement.Refresh()
    End Sub

    Private Sub btnCenter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCenter.Click
        For Each fix As TFixture In FixtureOnPanTilt
            For Each uid As Integer In GetFixtureUIDs(fix, TFunctionTypes.Pan).Concat(GetFixtureUIDs(fix, TFunctionTypes.Tilt))
                SetFunctionValue(uid, 0.5F)
            Next
        Next
        CurX = 0.5F
        CurY = 0.5F
        RefreshValues()
    End Sub

    ''' <summary>
    ''' Left button moves, right button moves fine (a tenth, relative mode).
    ''' </summary>
    Private Sub pMovement_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pMovement.MouseDown
        MemoCursor = e.Location
        _FineMode = (e.Button = Windows.Forms.MouseButtons.Right)
        If _AbsoluteValues Then MovePanTilt(e.Location)
    End Sub

    Private Sub pMovement_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pMovement.MouseMove
        If e.Button = Windows.Forms.MouseButtons.None Then Exit Sub
        MovePanTilt(e.Location)
        MemoCursor = e.Location
    End Sub

    Private Sub pMovement_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pMovement.MouseUp
        _FineMode = False
        RefreshValues()
    End Sub

    ''' <summary>
    ''' Pad point to pan and tilt of every fixture on the pad: absolute puts them all there,
    ''' relative moves each by the pointer's way since the last point. Swap gives X to tilt, invert
    ''' turns an axis round, a locked axis stays.
    ''' </summary>
    Private Sub MovePanTilt(ByVal pt As Point)
        Dim w As Single = Math.Max(1, pMovement.Width)
        Dim h As Single = Math.Max(1, pMovement.Height)
        Dim x As Single, y As Single
        If _AbsoluteValues Then
            x = Math.Max(0, Math.Min(1, pt.X / w))
            y = Math.Max(0, Math.Min(1, pt.Y / h))
            CurX = x
            CurY = y
        Else
            x = (pt.X - MemoCursor.X) / w
            y = (pt.Y - MemoCursor.Y) / h
            If _FineMode Then
                x /= 10
                y /= 10
            End If
        End If

        Dim pan As Single = If(_SwapPT, y, x)
        Dim tilt As Single = If(_SwapPT, x, y)
        If _InvPan Then pan = If(_AbsoluteValues, 1 - pan, -pan)
        If _InvTilt Then tilt = If(_AbsoluteValues, 1 - tilt, -tilt)

        For Each fix As TFixture In FixtureOnPanTilt
            If Not _LockPan Then MoveAxis(fix, TFunctionTypes.Pan, pan)
            If Not _LockTilt Then MoveAxis(fix, TFunctionTypes.Tilt, tilt)
        Next
        pMovement.Refresh()
    End Sub

    Private Sub MoveAxis(ByVal fix As TFixture, ByVal FType As TFunctionTypes, ByVal v As Single)
        For Each uid As Integer In GetFixtureUIDs(fix, FType)
            If _AbsoluteValues Then
                SetFunctionValue(uid, v)
            Else
                Dim slot As TSlotValue = Common.ENGINE.CHASER.Programmer_GetSlot(uid)
                If slot IsNot Nothing Then SetFunctionValue(uid, slot.ValueEnd + v)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A fixture's value of one axis (its first such function), 0.5 when it has none.
    ''' </summary>
    Private Function AxisValue(ByVal fix As TFixture, ByVal FType As TFunctionTypes) As Single
        For Each uid As Integer In GetFixtureUIDs(fix, FType)
            Dim slot As TSlotValue = Common.ENGINE.CHASER.Programmer_GetSlot(uid)
            If slot IsNot Nothing Then Return slot.ValueEnd
        Next
        Return 0.5F
    End Function

    ''' <summary>
    ''' Grid with a centre cross, the absolute pointer and one dot per fixture at its pan/tilt
    ''' (mapped back through invert and swap, so the dot follows the pointer).
    ''' </summary>
    Private Sub pMovement_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pMovement.Paint
        Dim w As Single = pMovement.Width
        Dim h As Single = pMovement.Height
        Dim g As Graphics = e.Graphics
        Using gridPen As New Pen(Color.FromArgb(40, 60, 40))
            For i As Integer = 1 To 9
                g.DrawLine(gridPen, w * i / 10, 0, w * i / 10, h)
                g.DrawLine(gridPen, 0, h * i / 10, w, h * i / 10)
            Next
        End Using
        g.DrawLine(Pens.DarkGreen, w / 2, 0, w / 2, h)
        g.DrawLine(Pens.DarkGreen, 0, h / 2, w, h / 2)

        If _AbsoluteValues Then
            g.DrawEllipse(Pens.Gray, CurX * w - 6, CurY * h - 6, 12, 12)
        End If

        For Each fix As TFixture In FixtureOnPanTilt
            Dim pan As Single = AxisValue(fix, TFunctionTypes.Pan)
            Dim tilt As Single = AxisValue(fix, TFunctionTypes.Tilt)
            If _InvPan Then pan = 1 - pan
            If _InvTilt Then tilt = 1 - tilt
            Dim x As Single = If(_SwapPT, tilt, pan)
            Dim y As Single = If(_SwapPT, pan, tilt)
            g.FillEllipse(Brushes.Yellow, x * w - 3, y * h - 3, 6, 6)
        Next
    End Sub
#End Region

End Class
