' Shows one DMX line as a 32 by 16 grid of 512 channel cells and draws each patched fixture's
' channels on it. It lets the user select fixtures, drag them to new addresses and move them to
' the other line. Selection is kept in step with the engine: clicks set fixture flags,
' SelectAggregats pushes them to aggregates and raises the engine event, and SelectionChanged
' pulls the engine's selection back unless this form raised it. A drag saves the selected
' fixtures' addresses and shifts them by whole cells as the mouse moves; on release it commits or
' restores them according to IsValidMove, which every paint recomputes. Mouse down pauses the
' engine's main thread and mouse up resumes it, so edits happen while it is paused.
Option Explicit On

Imports FennoZa

Public Class frmDMXPatch

    ''' <summary>
    ''' Pointer position at the last mouse press; drag distance and cell offset are always measured
    ''' from here, not from the previous move event.
    ''' </summary>
    Private memX, memY As Single
    ''' <summary>
    ''' True once a left-button drag has passed the 5-pixel threshold; cleared at the end of every
    ''' MouseUp.
    ''' </summary>
    Private MoveInUsed As Boolean = False
    ''' <summary>
    ''' Written only while painting: pDraw_Paint sets it True and the slot painters clear it when a
    ''' selected fixture has a channel off the line or on another function's channel. MouseUp reads
    ''' the value left by the last paint.
    ''' </summary>
    Private IsValidMove As Boolean
    ''' <summary>
    ''' Zero-based line index, taken directly from the combo's selected index.
    ''' </summary>
    Private AktDMXLine As Integer = 0
    ''' <summary>
    ''' 32 columns times 16 rows give 512 cells, one per channel of a line.
    ''' </summary>
    Private NumCellX As Integer = 32
    Private NumCellY As Integer = 16

    ''' <summary>
    ''' Fixtures being dragged; each keeps its pre-drag address in TempMemChannel.
    ''' </summary>
    Private lstTempFixtures As New List(Of TFixture)

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Removed again in ReleaseEngineHooks, so the shared engine keeps no handler pointing at a
        ' disposed form.
        AddHandler Common.ENGINE.AfterSelectAggregats, AddressOf SelectionChanged
        AddHandler MyTimer.Tick, AddressOf Timer_Tick
        AddHandler Me.Disposed, AddressOf ReleaseEngineHooks

        FillComboUniverse()

        ' 50 ms gives about 20 repaints per second, but Timer_Tick repaints only while value mode
        ' is checked.
        MyTimer.Interval = 50
        MyTimer.Enabled = True
    End Sub

    Private MyTimer As New Timer
    Private LastCMS As ContextMenuStrip

    Private Sub ReleaseEngineHooks(ByVal sender As Object, ByVal e As System.EventArgs)
        RemoveHandler Common.ENGINE.AfterSelectAggregats, AddressOf SelectionChanged
        MyTimer.Stop()
        MyTimer.Dispose()
        If LastCMS IsNot Nothing Then LastCMS.Dispose()
    End Sub

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        'DMX Value Show
        If chkShowDMXValues.Checked Then pDraw.Refresh()

    End Sub

    ''' <summary>
    ''' Item order matters: index 0 and 1 become AktDMXLine directly in
    ''' cmbUniverse_SelectedIndexChanged.
    ''' </summary>
    Private Sub FillComboUniverse()
        cmbUniverse.Items.Add("DMX Line 1")
        cmbUniverse.Items.Add("DMX Line 2")

        ' Setting the index raises SelectedIndexChanged, which sets AktDMXLine to 0 and repaints.
        cmbUniverse.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Mirrors the engine's selection: every fixture flag is cleared, then fixtures of each
    ''' selected aggregate are marked.
    ''' </summary>
    Private Sub SelectionChanged(ByVal sender As Object)


        ' SelectAggregats passes Me as sender; skipping those events stops the form re-reading its
        ' own selection.
        If sender Is Me Then Exit Sub


        Debug.Print("Event Raised")

        DeselectAllFixtures()

        For Each A As TWPSAggregat In Common.ENGINE.GetSelectedAggregatsOrderBySelection
            For Each F As TFixture In A.TempListFixtures
                F.Selected = True
            Next
        Next

        pDraw.Refresh()
    End Sub
    ''' <summary>
    ''' Clears fixtures of every aggregate in the project, not only those on the shown line.
    ''' </summary>
    Private Sub DeselectAllFixtures()
        For Each A As TWPSAggregat In Common.PROJECT.Aggregats
            For Each F As TFixture In A.TempListFixtures
                F.Selected = False
            Next
        Next

        pDraw.Refresh()
    End Sub
    ''' <summary>
    ''' Left click without Ctrl: clicking an unselected fixture without Shift replaces the
    ''' selection, Shift adds to it, and empty space without Shift clears it. Clicking an already
    ''' selected fixture keeps the group so it can be dragged.
    ''' </summary>
    Private Sub pDraw_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseDown

        memX = e.X
        memY = e.Y

        ' Every press pauses the engine and the end of MouseUp resumes it, so the two handlers
        ' must stay paired.
        Common.ENGINE.MainThread_Pause(True)

        If e.Button = MouseButtons.Left And My.Computer.Keyboard.CtrlKeyDown = False Then


            Dim F = FindFixture(e.X, e.Y)

            If F IsNot Nothing Then

                If F.Selected = False And My.Computer.Keyboard.ShiftKeyDown = False Then
                    DeselectAllFixtures()
                End If

            End If

            If My.Computer.Keyboard.ShiftKeyDown = False And F Is Nothing Then

                DeselectAllFixtures()

            End If
            'Fixture Auswählen
            If F IsNot Nothing Then
                F.Selected = True
            End If

            SelectAggregats()

        End If

        pDraw.Refresh()

    End Sub
    Private Sub pDraw_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseMove

        If e.Button = MouseButtons.Left Then
            Dim delX As Single = e.X - memX
            Dim delY As Single = e.Y - memY

            ' A drag starts only after moving more than 5 pixels from the press point, so a plain
            ' click never unpatches anything; 3 px right and 4 px down is exactly 5 and does not
            ' start one.
            If Math.Sqrt((delX ^ 2) + (delY ^ 2)) > 5 And MoveInUsed = False Then
                MoveInUsed = True

                'Merken der Scheinwerferadresse 
                Dim selFixtures As List(Of TFixture) = GetSelectedFixtures()
                lstTempFixtures.Clear()
                For Each F As TFixture In selFixtures
                    ' Each fixture saves its address and is marked unpatched; the address list is
                    ' rebuilt once after the loop.
                    F.TempMemChannel = F.DMXAddress
                    lstTempFixtures.Add(F)
                    F.IsPatched = False

                Next

                Common.ENGINE.CHANNELLIST.RestoreAddressList()
            End If

            If MoveInUsed = True Then

                ' Pixels become whole cells on the same scale as FindFixture, with Int flooring.
                ' Example: a 641 by 321 pDraw has 20 by 20 pixel cells, so a drag of 45 px right
                ' and 25 px down gives xDel = Int(2.25) = 2 and yDel = Int(1.25) = 1.
                Dim xDel As Integer = Int(NumCellX / (pDraw.Width - 1) * delX)
                Dim yDel As Integer = Int(NumCellY / (pDraw.Height - 1) * delY)

                ' The offset is linear in channel numbers: the example gives 1*32+2 = 34, and
                ' passing column 31 wraps onto the next row. Fixtures move from their saved
                ' address, so offsets never pile up across move events.
                Dim i As Integer = yDel * NumCellX + xDel

                For Each F As TFixture In lstTempFixtures
                    F.DMXAddress = F.TempMemChannel + i
                Next

                pDraw.Refresh()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Ctrl+left toggles the fixture under the pointer on release; a finished drag is committed or
    ''' rolled back; right click offers the line swap. The tail always resumes the engine and clears
    ''' drag state.
    ''' </summary>
    Private Sub pDraw_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseUp
        'States zurücksetzen
        If e.Button = MouseButtons.Left And My.Computer.Keyboard.CtrlKeyDown Then


            Dim F = FindFixture(e.X, e.Y)
            If F IsNot Nothing Then
                Dim OldSelState As Boolean = F.Selected
                F.Selected = Not F.Selected

                SelectAggregats()
            End If
        End If

        'Fixture verschieben
        If e.Button = MouseButtons.Left And MoveInUsed = True Then

            ' IsValidMove comes from the repaint at the final drag position. Invalid drops return
            ' every fixture to its saved address; both branches re-patch, rebuild the list and
            ' reset DMX output.
            If IsValidMove = False Then
                'Resore Old Channels
                For Each F As TFixture In lstTempFixtures
                    F.DMXAddress = F.TempMemChannel
                    F.IsPatched = True

                Next
                Common.ENGINE.CHANNELLIST.RestoreAddressList()
                Common.ENGINE.FADEMATH.FullDMXReset()
            Else
                For Each F As TFixture In lstTempFixtures
                    F.IsPatched = True
                Next
                Common.ENGINE.CHANNELLIST.RestoreAddressList()
                Common.ENGINE.FADEMATH.FullDMXReset()
            End If

        End If

        'Swap to Other DMX Line
        If e.Button = MouseButtons.Right Then
            Dim AnotherDMXLine As Integer = 1
            If AktDMXLine = 0 Then AnotherDMXLine = 2

            ' Only one popup is kept; the previous one is disposed before being replaced.
            If LastCMS IsNot Nothing Then LastCMS.Dispose()
            Dim CMS As New ContextMenuStrip
            LastCMS = CMS
            CMS.Items.Add("Swap selected components to DMX-Line " & AnotherDMXLine, Nothing, AddressOf SwapLine)
            CMS.Show(Control.MousePosition)



        End If



        MoveInUsed = False
        Common.ENGINE.MainThread_Pause(False)
        lstTempFixtures.Clear()
        pDraw.Refresh()

    End Sub

    ''' <summary>
    ''' Moves each selected patched fixture on the shown line to the other line, keeping its channel
    ''' when that slot is reported free, otherwise moving it to the returned address if the user
    ''' agrees. The engine stays paused for the whole loop.
    ''' </summary>
    Private Sub SwapLine(ByVal sender As Object, ByVal e As EventArgs)
        Common.ENGINE.MainThread_Pause(True)

        Dim AnotherDMXLine As Integer = 0
        If AktDMXLine = 0 Then AnotherDMXLine = 1


        For Each F As TFixture In Common.ENGINE.CHANNELLIST.ListPatchedFixtures

            If F.Selected = True And F.DMXLine = AktDMXLine Then
                Dim NewAddress As DMXAddress = Tools.GetNextFreeAddress(AnotherDMXLine, F.DMXAddress, F.GetRange)
                'check if DMXAddress is free
                If NewAddress.DMXLine = AnotherDMXLine And NewAddress.DMXChannel = F.DMXAddress Then

                    'Ok Free yes
                    'Now Replace all
                    F.DMXLine = AnotherDMXLine
                Else
                    'Nope not free ask user
                    If MsgBox("Channel " & AnotherDMXLine + 1 & "." & F.DMXAddress & " is allready in used. Swap Fixture to the next free Channel on DMX-Line " & AnotherDMXLine + 1, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        F.DMXLine = NewAddress.DMXLine
                        F.DMXAddress = NewAddress.DMXChannel
                        ' Rebuilt right after each relocation, before the next fixture's free
                        ' address is looked up.
                        Common.ENGINE.CHANNELLIST.RestoreAddressList()
                    End If

                End If

            End If

        Next

        Common.ENGINE.CHANNELLIST.RestoreAddressList()
        Common.ENGINE.FADEMATH.FullDMXReset()
        Common.ENGINE.MainThread_Pause(False)

        pDraw.Refresh()

        Common.ENGINE.OUTPUTBUFFER.Reset()
    End Sub

    Private Sub pDraw_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pDraw.Paint
        ' Reset on every paint; any slot drawn below may clear it again.
        IsValidMove = True

        Dim tempAktDMXLine As Integer = AktDMXLine

        ' Always True, so the empty grid is always drawn first.
        Dim ShowEmptyCells As Boolean = True

        If ShowEmptyCells = True Then
            For y = 0 To NumCellY - 1
                For x = 0 To NumCellX - 1
                    PaintCell(e.Graphics, tempAktDMXLine, x, y)
                Next
            Next
        End If

        ' Walked from last to first, so fixtures earlier in the list are drawn later and end up on
        ' top where slots overlap.
        For hh = Common.ENGINE.CHANNELLIST.ListPatchedFixtures.Count - 1 To 0 Step -1
            Dim F = Common.ENGINE.CHANNELLIST.ListPatchedFixtures.Item(hh)
            If F.DMXLine = AktDMXLine Then
                PaintFixture(e.Graphics, F)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Cell (x, y) is channel 1 + x + y*32: top-left is 1, bottom-right 512. Cells are sized from
    ''' Width-1 and Height-1 so the right and bottom borders stay inside the control.
    ''' </summary>
    Private Sub PaintCell(ByVal g As Graphics, ByVal DMXLine As Integer, ByVal x As Integer, ByVal y As Integer)
        Dim W As Single = pDraw.Width - 1
        Dim H As Single = pDraw.Height - 1
        Dim xR As Single = W / NumCellX
        Dim yR As Single = H / NumCellY

        Dim posX As Single = x * xR
        Dim posY As Single = y * yR

        'Get Channel from Address
        Dim R As New RectangleF(posX, posY, xR, yR)

        Dim DMXBuffer As Integer = 1 + x + (y * NumCellX)
        Dim CH_Adr = New DMXAddress(DMXLine, DMXBuffer)

        g.DrawRectangle(New Pen(Brushes.DarkGray), R.Left, R.Top, R.Width, R.Height)

        Dim FontSpace As SizeF = g.MeasureString(CH_Adr.ToString, FontLabel.Font)

        Dim TxtPosX As Single = posX + (xR / 2) - (FontSpace.Width / 2)
        Dim TxtPosY As Single = posY + 2

        g.SetClip(R)


        Dim BGTextColor As Color = Color.FromArgb(120, 120, 120)
        ' Gray label in value mode, white in patch mode.
        If chkShowDMXValues.Checked = False Then BGTextColor = Color.White

        ' Address labels are drawn only on cells with no patched function; occupied cells get
        ' their text from the slot painters.
        If Common.ENGINE.CHANNELLIST.PFunction(CH_Adr) Is Nothing Then
            g.DrawString(CH_Adr.ToString, FontLabel.Font, New SolidBrush(BGTextColor), TxtPosX, TxtPosY)
        End If

        g.ResetClip()
    End Sub

    ''' <summary>
    ''' Channel and ChannelFine are one-based offsets from the start address, and 0 means unused; a
    ''' fixture at 10 with Channel 3 fills channel 12.
    ''' </summary>
    Private Sub PaintFixture(ByVal g As Graphics, ByVal F As TFixture)
        Dim FunctionList As New List(Of TFunction)

        For Each P As TParameter In F.Parameters
            FunctionList.AddRange(P.Functions.ToArray)
        Next
        ' Reversed so functions listed first are painted last.
        FunctionList.Reverse()

        If chkShowDMXValues.Checked = False Then
            For Each FN As TFunction In FunctionList
                If FN.Channel > 0 Then PaintSlot_Patch(g, New DMXAddress(F.DMXLine, F.DMXAddress + FN.Channel - 1), F, FN)
                If FN.ChannelFine > 0 Then PaintSlot_Patch(g, New DMXAddress(F.DMXLine, F.DMXAddress + FN.ChannelFine - 1), F, FN)
            Next
        Else
            For Each FN As TFunction In FunctionList
                If FN.Channel > 0 Then PaintSlot_Viewer(g, New DMXAddress(F.DMXLine, F.DMXAddress + FN.Channel - 1), F, FN)
                If FN.ChannelFine > 0 Then PaintSlot_Viewer(g, New DMXAddress(F.DMXLine, F.DMXAddress + FN.ChannelFine - 1), F, FN)
            Next
        End If


    End Sub

    ''' <summary>
    ''' Engine deselects all, tagged with Me; any aggregate with at least one selected fixture is
    ''' selected; the engine event is then raised with Me.
    ''' </summary>
    Private Sub SelectAggregats()
        Common.ENGINE.DeSelectAll(Me)
        For Each A As TWPSAggregat In Common.PROJECT.Aggregats
            For Each F As TFixture In A.TempListFixtures
                If F.Selected Then
                    A.Selected = True
                End If
            Next
        Next
        Common.ENGINE.Raise_AfterSelect(Me)

    End Sub
    ''' <summary>
    ''' Maps a pixel on pDraw to the fixture patched in that cell of the shown line, or Nothing.
    ''' </summary>
    Private Function FindFixture(ByVal x As Single, ByVal y As Single) As TFixture
        ' The last pixel row or column gives index 16 or 32, past the grid, so it is folded onto
        ' the last cell; the address is still checked before the lookup.
        Dim xI As Integer = Int(NumCellX / (pDraw.Width - 1) * x)
        Dim yI As Integer = Int(NumCellY / (pDraw.Height - 1) * y)
        If xI = NumCellX Then xI = NumCellX - 1
        If yI = NumCellY Then yI = NumCellY - 1
        Dim DMXBuffer As Integer = 1 + xI + (yI * NumCellX)


        Dim CH = New DMXAddress(AktDMXLine, DMXBuffer)
        If CH.IsValid = True Then
            Return Common.ENGINE.CHANNELLIST.Fixture(CH)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Selected fixtures from every aggregate, across both lines, in project order.
    ''' </summary>
    Private Function GetSelectedFixtures() As List(Of TFixture)
        Dim SelF As New List(Of TFixture)
        For Each A As TWPSAggregat In Common.PROJECT.Aggregats
            For Each F As TFixture In A.TempListFixtures
                If F.Selected Then
                    SelF.Add(F)
                End If
            Next
        Next

        Return SelF
    End Function

    ''' <summary>
    ''' Patch mode colors: green normally, yellow when selected, red when the channel list maps this
    ''' address to another function.
    ''' </summary>
    Private Sub PaintSlot_Patch(ByVal g As Graphics, ByVal ADR As DMXAddress, ByVal TF As TFixture, ByVal FN As TFunction)


        ' A selected fixture's channel off the line invalidates the drop; such a slot is not
        ' drawn.
        If ADR.IsValid = False And TF.Selected Then IsValidMove = False
        If ADR.IsValid = False Then Exit Sub

        Const C As String = " " 'leichte verschiebung des Kanales


        Dim TextColor As Color = Color.White
        Dim BGColor As Color = Color.Blue

        ' Channel back to cell: channel 45 gives y = Int(44/32) = 1 and x = 44 - 32 = 12.
        Dim y As Integer = Int((ADR.DMXChannel - 1) / NumCellX)
        Dim x As Integer = (ADR.DMXChannel - 1) - (y * NumCellX)

        Dim xResult As Single = (pDraw.Width - 1) / NumCellX
        Dim yResult As Single = (pDraw.Height - 1) / NumCellY

        Dim posX As Single = (pDraw.Width - 1) / NumCellX * x
        Dim posY As Single = (pDraw.Height - 1) / NumCellY * y


        Dim ChannelName As String = FN.Name
        Dim FontSpace As SizeF = g.MeasureString(ChannelName, FontLabel.Font)


        Dim R As New RectangleF(posX, posY, xResult, yResult)

        'Text einzeichnen
        g.SetClip(R)
        g.DrawString(ChannelName, FontLabel.Font, New SolidBrush(TextColor), posX + (xResult / 2) - (FontSpace.Width / 2), posY + 20)


        Dim linSlot As New Drawing2D.LinearGradientBrush(New PointF(posX, posY), New PointF(posX, posY + yResult), Color.FromArgb(150, 0, 100, 0), Color.FromArgb(150, 0, 10, 0))

        If TF IsNot Nothing Then
            If TF.Selected Then linSlot = New Drawing2D.LinearGradientBrush(New PointF(posX, posY), New PointF(posX, posY + yResult), Color.FromArgb(150, 200, 200, 0), Color.FromArgb(150, 80, 80, 0))
        End If

        ' Red marks a clash with another function's slot; a clash on a selected fixture also
        ' invalidates the drop.
        If Common.ENGINE.CHANNELLIST.PFunction(ADR) IsNot FN And Common.ENGINE.CHANNELLIST.PFunction(ADR) IsNot Nothing Then
            linSlot = New Drawing2D.LinearGradientBrush(New PointF(posX, posY), New PointF(posX, posY + yResult), Color.FromArgb(150, 200, 0, 0), Color.FromArgb(150, 80, 0, 0))
            If TF.Selected Then IsValidMove = False
        End If


        g.FillRectangle(linSlot, R)
        g.ResetClip()

        'hauptkanalmarkierung ---
        If ADR.DMXChannel = TF.DMXAddress Then
            Dim PChannel As New Pen(Brushes.Black, 3)
            g.DrawLine(PChannel, R.Left, R.Top, R.Left, R.Top + R.Height)

            'aggregatsbezeichnung einzeichnen
            If TF IsNot Nothing Then
                Dim R2 As Integer = TF.GetRange

                Dim W2 As Single = R2 * xResult
                Dim R2B As New RectangleF(R.Left, R.Top, W2, R.Height)


                g.SetClip(R2B)
                Dim txt As String = C & TF.Name
                FontSpace = g.MeasureString(txt, Me.Font)
                g.DrawString(txt, Me.Font, Brushes.White, R.Left, R.Top + (R.Height / 2) - (FontSpace.Height / 2))

                g.ResetClip()
            End If


        End If

    End Sub
    ''' <summary>
    ''' Value mode: each slot shows its address, function name and current output level, with the
    ''' same start-channel edge but no fixture name.
    ''' </summary>
    Private Sub PaintSlot_Viewer(ByVal g As Graphics, ByVal ADR As DMXAddress, ByVal F As TFixture, ByVal FN As TFunction)
        If ADR.IsValid = False And F.Selected Then IsValidMove = False
        If ADR.IsValid = False Then Exit Sub

        Dim TextColor As Color = Color.White
        Dim BGColor As Color = Color.Blue

        Dim y As Integer = Int((ADR.DMXChannel - 1) / NumCellX)
        Dim x As Integer = (ADR.DMXChannel - 1) - (y * NumCellX)

        Dim xResult As Single = (pDraw.Width - 1) / NumCellX
        Dim yResult As Single = (pDraw.Height - 1) / NumCellY

        Dim posX As Single = (pDraw.Width - 1) / NumCellX * x
        Dim posY As Single = (pDraw.Height - 1) / NumCellY * y


        Dim ChannelName As String = FN.Name
        Dim FontSpace As SizeF = g.MeasureString(ChannelName, FontLabel.Font)

        Dim R As New RectangleF(posX, posY, xResult, yResult)

        Dim ADRText As String = ""

        ADRText = ADR.ToString
        Dim ADRTextFontSpace As SizeF = g.MeasureString(ADRText, FontLabel.Font)

        ' Output level times 255, truncated, so 0.5 shows 127; drawn red when the programmer has
        ' this function's slot selected.
        Dim DMXValueStr As String = Int(255 * Common.ENGINE.OUTPUTBUFFER.Item(ADR))
        Dim ValueSelected As Boolean = Common.ENGINE.CHASER.Programmer_IsSlotSelected(FN.UID)
        Dim DMXValueStrBrush As New SolidBrush(Color.White)
        If ValueSelected Then DMXValueStrBrush.Color = Color.Red
        Dim DMXValueStrFontSpace As SizeF = g.MeasureString(DMXValueStr, FontLabel.Font)

        'Text einzeichnen
        g.SetClip(R)
        g.DrawString(ADRText, FontLabel.Font, New SolidBrush(TextColor), posX + (xResult / 2) - (ADRTextFontSpace.Width / 2), posY)
        g.DrawString(ChannelName, FontLabel.Font, New SolidBrush(TextColor), posX + (xResult / 2) - (FontSpace.Width / 2), posY + 20)

        Dim linSlot As New Drawing2D.LinearGradientBrush(New PointF(posX, posY), New PointF(posX, posY + yResult), Color.FromArgb(50, 0, 60, 0), Color.FromArgb(50, 0, 150, 0))


        If F.Selected Or F.Selected Then
            linSlot = New Drawing2D.LinearGradientBrush(New PointF(posX, posY), New PointF(posX, posY + yResult), Color.FromArgb(90, 60, 60, 0), Color.FromArgb(90, 150, 150, 0))
        End If

        g.FillRectangle(linSlot, R)

        g.DrawString(DMXValueStr, FontLabel.Font, DMXValueStrBrush, posX + (xResult / 2) - (DMXValueStrFontSpace.Width / 2), posY + (yResult / 2) - (DMXValueStrFontSpace.Height / 2) + 5)
        g.ResetClip()


        If F.DMXAddress = ADR.DMXChannel Then
            Dim PChannel As New Pen(Brushes.Black, 3)
            g.DrawLine(PChannel, R.Left, R.Top, R.Left, R.Top + R.Height)
        End If

    End Sub



    Private Sub chkShowDMXValues_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowDMXValues.CheckedChanged
        pDraw.Refresh()
    End Sub
    Private Sub cmbUniverse_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbUniverse.SelectedIndexChanged
        ' Index -1 is ignored so AktDMXLine always stays 0 or 1.
        If cmbUniverse.SelectedIndex = -1 Then Exit Sub
        AktDMXLine = cmbUniverse.SelectedIndex
        pDraw.Refresh()
    End Sub

    Private Sub ChangeDMXLineToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub pDraw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pDraw.Click

    End Sub

    ''' <summary>
    ''' Checked means blind: the engine stops live output and the label says so.
    ''' </summary>
    Private Sub chkBlind_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkBlind.CheckedChanged

        Common.ENGINE.SetBlindEnabled(chkBlind.Checked)

        If chkBlind.Checked = False Then
            chkBlind.Text = "Live stream enabled"
        Else
            chkBlind.Text = "Live stream disabled"
        End If
    End Sub
End Class
