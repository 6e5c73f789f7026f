' Shows the current layer's aggregates on a panned, zoomable top-view sketch in centimetre
' coordinates, and lets the user select, drag, duplicate, delete and create them, manage layers,
' set a background image and attach dropped RDM devices to fixtures. A 30 ms timer repaints the
' panel, and the paint pass draws the background image, grid, aggregates, selection frame and
' ruler in that order. All mouse handling converts panel pixels to world centimetres through
' PixelToCenti plus ViewLeft/ViewTop, and painting goes the other way through CentiToPixel.
' Selection state lives on the aggregates themselves. The order in which items were selected is
' numbered from AktSelectionIndex, and the engine is told through Raise_AfterSelect.
Imports FennoZa

Public Class frmTopView

    ''' <summary>
    ''' View width in centimetres at Zoom 1. The visible width is always this times Zoom, so 800 cm
    ''' at 1.0 and 8000 cm at the 10.0 limit.
    ''' </summary>
    Private Const NormalViewWidth As Single = 800.0F

    ''' <summary>
    ''' World position, in centimetres, of the panel's top-left pixel. Panning and cursor-anchored
    ''' zooming change it.
    ''' </summary>
    Private ViewLeft As Single = 0.0F
    Private ViewTop As Single = 0.0F
    ''' <summary>
    ''' Centimetres shown across the full panel width. It sets the scale on both axes, because
    ''' PixelToCenti and CentiToPixel only use the width ratio.
    ''' </summary>
    Private ViewWidth As Single = NormalViewWidth
    ''' <summary>
    ''' Derived from the panel height at every paint. The mouse wheel also sets it, so the grid and
    ''' ruler loops know how far down to draw.
    ''' </summary>
    Private ViewHeight As Single = 0.0F
    ''' <summary>
    ''' Multiplier on NormalViewWidth, kept between 0.2 and 10 by the wheel handler. A larger value
    ''' shows more world and smaller aggregates.
    ''' </summary>
    Private Zoom As Single = 1.0F

    ''' <summary>
    ''' World position of the mouse, updated on every move over the panel. DrawRule uses it to place
    ''' the red cursor marks on both rulers.
    ''' </summary>
    Private CursorCMX As Single
    Private CursorCMY As Single

    ''' <summary>
    ''' Counter for the order of selection. Each newly selected aggregate gets the next number as
    ''' its SelectedIndex, and clearing the whole selection resets it to 0.
    ''' </summary>
    Private AktSelectionIndex As Integer = 0

    Private WithEvents MyTimer As New Timer

    ''' <summary>
    ''' True while the mouse is over the panel. It gates wheel zooming and the Delete key, so those
    ''' act only on the view under the pointer.
    ''' </summary>
    Private HasFocus As Boolean = False

    ''' <summary>
    ''' Pixel position of the last processed drag point. Right-button panning and left-button moving
    ''' both measure their next delta from here.
    ''' </summary>
    Private memX As Single
    Private memY As Single

    ''' <summary>
    ''' Pixel position where the button went down. MouseUp compares against it to tell a right
    ''' click, which opens a menu, from a right-button pan.
    ''' </summary>
    Private CurX As Single
    Private CurY As Single

    ''' <summary>
    ''' Last drag step converted to centimetres, then handed to MovePlane or MoveAggregats.
    ''' </summary>
    Private DeltaMove As PointF
    ''' <summary>
    ''' A left press on an aggregate sets 1. It only becomes 2 once the pointer has travelled more
    ''' than 5 pixels from the press point, so a plain click never nudges the selection.
    ''' </summary>
    Private CanMoveState As Integer = 0 '0 = no Move, 1 = Willing to move, but no move yet, 2 = Move true

    ''' <summary>
    ''' Rubber-band rectangle in world centimetres. Nothing gives an empty rectangle, which
    ''' DrawSelectionFrame and MouseUp treat as no frame.
    ''' </summary>
    Private SelectionFrame As RectangleF = Nothing

    ''' <summary>
    ''' World position of the last press, then of the last release. Context-menu actions that create
    ''' items use it as their placement point, which is where the right click that opened the menu
    ''' ended.
    ''' </summary>
    Private memCMX As Single
    Private memCMY As Single

    ''' <summary>
    ''' Set while the layer combo is being rebound, so its SelectedIndexChanged handler doesn't
    ''' overwrite the engine's current layer with whatever item binding selects first.
    ''' </summary>
    Private LockCombo As Boolean = False

    Public Sub New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        AddHandler Me.MyTimer.Tick, AddressOf Me.RenderView
        ' About 33 repaints per second, so values from the engine's output buffer show up in the
        ' sketch without other triggers.
        MyTimer.Interval = 30
        MyTimer.Enabled = True

        Me.pDraw.AllowDrop = True

        Me.AllowTransparency = False

        ' Lets the engine trigger duplication and the Delete key from outside this form. Both end
        ' up in this form's menu handlers.
        AddHandler Common.ENGINE.AggregatsDuplicate, AddressOf Me.EXT_Duplicate
        AddHandler Common.ENGINE.UserKeyDown, AddressOf Me.UserKeyDown

        ' Binds the layer combo and picks a current layer before the first paint. Painting does
        ' nothing beyond the background while AktLayer is Nothing.
        Me.ShowLayers()

    End Sub

    ''' <summary>
    ''' Engine-wide key handler. Delete only acts while the mouse is over this panel, so other
    ''' views' Delete keys don't remove aggregates here.
    ''' </summary>
    Private Sub UserKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If Me.HasFocus Then
            If e.KeyCode = Keys.Delete Then
                Me.DeleteToolStripMenuItem_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Accepts only dragged RDMDevice objects. The real drop target check happens in DragOver, per
    ''' pointer position.
    ''' </summary>
    Private Sub pDraw_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pDraw.DragEnter
        If e.Data.GetDataPresent(GetType(FennoZa.RDMDevice)) Then
            If Not (e.AllowedEffect = 0) Then
                e.Effect = DragDropEffects.Move
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the move cursor only while the pointer is over an aggregate on the current layer.
    ''' Elsewhere it shows None, so a drop can't land on empty space.
    ''' </summary>
    Private Sub pDraw_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pDraw.DragOver
        If e.Data.GetDataPresent(GetType(FennoZa.RDMDevice)) Then
            ' e.X and e.Y are screen coordinates. They must be made panel-relative before the
            ' pixel-to-centimetre conversion.
            Dim RetPoint As Point = Me.pDraw.PointToClient(New Point(e.X, e.Y))
            Dim cmX As Single = Me.PixelToCenti(RetPoint.X) + Me.ViewLeft
            Dim cmY As Single = Me.PixelToCenti(RetPoint.Y) + Me.ViewTop

            Dim Agg As TWPSAggregat = Me.FindAggregat(Common.ENGINE.AktLayer, New PointF(cmX, cmY))

            If (Not (Agg Is Nothing)) And (Not (e.AllowedEffect = 0)) Then
                e.Effect = DragDropEffects.Move
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attaches the dropped RDM device to one fixture of the aggregate under the pointer. The user
    ''' picks the fixture from a list dialog, and an existing link on that fixture is replaced only
    ''' after confirmation.
    ''' </summary>
    Private Sub pDraw_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pDraw.DragDrop
        If e.Data.GetDataPresent(GetType(FennoZa.RDMDevice)) Then
            Dim RetPoint As Point = Me.pDraw.PointToClient(New Point(e.X, e.Y))
            Dim cmX As Single = Me.PixelToCenti(RetPoint.X) + Me.ViewLeft
            Dim cmY As Single = Me.PixelToCenti(RetPoint.Y) + Me.ViewTop

            Dim Agg As TWPSAggregat = Me.FindAggregat(Common.ENGINE.AktLayer, New PointF(cmX, cmY))

            If (Not (Agg Is Nothing)) And (Not (e.AllowedEffect = 0)) Then
                Dim Dev As FennoZa.RDMDevice = DirectCast(e.Data.GetData(GetType(FennoZa.RDMDevice)), FennoZa.RDMDevice)
                If Dev Is Nothing Then Exit Sub

                Dim List As New frmGetFromList
                List.ListBox1.DataSource = Nothing
                ' DataSource is cleared first so the list rebinds even if the same list object was
                ' bound before.
                List.ListBox1.DataSource = Agg.TempListFixtures

                If List.ShowDialog(Common.MainForm) = Windows.Forms.DialogResult.OK Then
                    Dim Fix As FennoZa.TFixture = DirectCast(List.ListBox1.SelectedItem, FennoZa.TFixture)
                    If Fix Is Nothing Then Exit Sub

                    ' Only the first linked device is named in the prompt. Confirming clears all
                    ' of the fixture's devices and blanks every project device whose
                    ' ConnectedFixtureGUID pointed at this fixture, so neither side keeps a stale
                    ' link.
                    If Fix.RDM_Devices.Count > 0 Then
                        If MsgBox("This Fixture is allready connected with " & Fix.RDM_Devices(0).UniqueID & vbCrLf & "Disconnect ?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
                        Fix.RDM_Devices.Clear()

                        For Each Dev2 As RDMDevice In Common.PROJECT.RDMDevices
                            If Dev2.ConnectedFixtureGUID = Fix.FixGUID Then Dev2.ConnectedFixtureGUID = ""
                        Next
                    End If

                    ' Removes the dropped device from every fixture of every aggregate before
                    ' adding it. After the drop it appears in just this one fixture's list among
                    ' the aggregates' fixtures.
                    For Each OldAgg As TWPSAggregat In Common.PROJECT.Aggregats
                        For Each OldFix As FennoZa.TFixture In OldAgg.TempListFixtures
                            OldFix.RDM_Devices.Remove(Dev)
                        Next
                    Next

                    Fix.RDM_Devices.Add(Dev)
                    Dev.ConnectedFixtureGUID = Fix.FixGUID

                    ' Lets other views and the engine react to the new device-to-fixture link.
                    Common.ENGINE.Raise_AfterDropRdmDevice(Me, Dev)
                End If
            End If
        End If
    End Sub

    Private Sub RenderView(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.pDraw.Refresh()
    End Sub

    Private Sub frmTopView_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' The drawing panel was moved out of this form and is not disposed with it: the redraw
        ' timer stops here, or every closed project keeps redrawing its sketch.
        MyTimer.Stop()
    End Sub

    ''' <summary>
    ''' Records the press in both pixels and world centimetres. A left press without Ctrl then
    ''' either selects or arms a move when it lands on an aggregate, or starts a rubber-band frame
    ''' on empty space. Ctrl+left is handled on release instead.
    ''' </summary>
    Private Sub pDraw_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseDown

        memX = e.X
        memY = e.Y
        CurX = e.X
        CurY = e.Y

        Me.memCMX = Me.PixelToCenti(e.X) + ViewLeft
        Me.memCMY = Me.PixelToCenti(e.Y) + Me.ViewTop

        If (e.Button = Windows.Forms.MouseButtons.Right) Then
            pDraw.Cursor = Cursors.NoMove2D
        Else
            pDraw.Cursor = Cursors.Default
        End If

        If (e.Button = Windows.Forms.MouseButtons.Left) And (Not My.Computer.Keyboard.CtrlKeyDown) Then
            Dim Agg As TWPSAggregat = Me.FindAggregat(Common.ENGINE.AktLayer, New PointF(Me.memCMX, Me.memCMY))

            ' Without Shift, the old selection is dropped unless the press lands on an already
            ' selected aggregate. That lets the user drag a whole multi-selection by grabbing any
            ' of its members.
            If Not (My.Computer.Keyboard.ShiftKeyDown) Then
                'Unselect all
                Dim ClearAll As Boolean = True
                If Not (Agg Is Nothing) Then
                    If Agg.Selected Then ClearAll = False
                End If

                If ClearAll Then
                    Common.ENGINE.DeSelectAll(Me)
                    AktSelectionIndex = 0
                End If
            End If

            If Not (Agg Is Nothing) Then
                If Not (Agg.Selected) Then
                    Agg.Selected = True
                    ' Numbers the aggregate after the ones already selected. With two selected and
                    ' the counter at 2, this one shows index 3.
                    Agg.SelectedIndex = AktSelectionIndex + 1
                    AktSelectionIndex += 1
                    Common.ENGINE.Raise_AfterSelect(Me)
                End If

                Me.CanMoveState = 1
            Else
                ' A zero-size frame at the press point. MouseMove grows it, and if it stays
                ' zero-size, MouseUp skips frame selection because RectangleF.IsEmpty is true.
                Me.SelectionFrame = New RectangleF(Me.memCMX, Me.memCMY, 0, 0)
            End If
        End If
    End Sub

    Private Sub pDraw_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseMove
        ' Takes keyboard focus on every move, so MouseWheel events reach this panel without a
        ' click first.
        Me.pDraw.Focus()

        CursorCMX = Me.PixelToCenti(e.X) + ViewLeft
        CursorCMY = Me.PixelToCenti(e.Y) + Me.ViewTop

        ' Right-button drag pans by the centimetre distance since the last move. memX/memY advance
        ' each time, so each step is incremental.
        If (e.Button) = Windows.Forms.MouseButtons.Right Then
            DeltaMove = New PointF(Me.PixelToCenti(e.X - memX), Me.PixelToCenti(e.Y - memY))

            memX = e.X
            memY = e.Y

            MovePlane(DeltaMove)
        End If

        ' Moving starts only after more than 5 pixels from the press point, because memX/memY stay
        ' at the press point until then. Pressing at (100,100) and moving to (103,104) gives a
        ' distance of 5, which is not enough. At (104,104) the distance is about 5.66, and the
        ' first step then carries the whole 4-pixel offset.
        If (e.Button = Windows.Forms.MouseButtons.Left) And Me.CanMoveState > 0 Then
            Dim dX As Single = e.X - memX
            Dim dY As Single = e.Y - memY

            Dim GesDelta As Single = Math.Sqrt((dX ^ 2) + (dY ^ 2))

            If GesDelta > 5 Then Me.CanMoveState = 2

            If Me.CanMoveState = 2 Then
                DeltaMove = New PointF(Me.PixelToCenti(e.X - memX), Me.PixelToCenti(e.Y - memY))

                memX = e.X
                memY = e.Y

                Me.MoveAggregats(Common.ENGINE.AktLayer, DeltaMove)
                Me.pDraw.Refresh()
            End If
        End If

        ' Normalises the frame so width and height stay positive when dragging up or left.
        ' Pressing at (200,300) cm and moving to (150,350) gives left 150, top 300, width 50,
        ' height 50.
        If (e.Button = Windows.Forms.MouseButtons.Left) And Me.CanMoveState = 0 Then
            Dim SL As Single = Me.memCMX
            Dim ST As Single = Me.memCMY
            Dim SW As Single = CursorCMX - SL
            Dim SH As Single = CursorCMY - ST

            If Me.CursorCMX < SL Then
                SL = Me.CursorCMX
                SW = Me.memCMX - Me.CursorCMX
            End If

            If Me.CursorCMY < ST Then
                ST = Me.CursorCMY
                SH = Me.memCMY - Me.CursorCMY
            End If

            Me.SelectionFrame = New RectangleF(SL, ST, SW, SH)
        End If
    End Sub

    ''' <summary>
    ''' Finishes the gesture. A near-stationary right click opens a context menu, Ctrl+left toggles
    ''' the aggregate under the pointer, and a non-empty frame selects by frame. The move and frame
    ''' state is always cleared at the end.
    ''' </summary>
    Private Sub pDraw_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseUp
        Dim cmX As Single = Me.PixelToCenti(e.X) + ViewLeft
        Dim cmY As Single = Me.PixelToCenti(e.Y) + Me.ViewTop

        ' Overwrites the press position with the release position. Menu actions opened by this
        ' right click then place new items where the click ended.
        Me.memCMX = cmX
        Me.memCMY = cmY

        pDraw.Cursor = Cursors.Default

        If (e.Button = Windows.Forms.MouseButtons.Right) Then
            Dim dX As Single = e.X - CurX
            Dim dY As Single = e.Y - CurY

            Dim GesDelta As Single = Math.Sqrt((dX ^ 2) + (dY ^ 2))
            ' Under 5 pixels between press and release counts as a click, not a pan. CM1 is for an
            ' aggregate under the pointer and CM2 for empty space.
            If GesDelta < 5 Then
                Dim Agg As TWPSAggregat = Me.FindAggregat(Common.ENGINE.AktLayer, New PointF(cmX, cmY))

                If Not (Agg Is Nothing) Then
                    CM1.Show(Control.MousePosition)
                Else
                    CM2.Show(Control.MousePosition)
                End If
            End If
        End If

        If (e.Button = Windows.Forms.MouseButtons.Left) And My.Computer.Keyboard.CtrlKeyDown Then
            Dim Agg As TWPSAggregat = Me.FindAggregat(Common.ENGINE.AktLayer, New PointF(cmX, cmY))

            If Not (Agg Is Nothing) Then
                ' Toggling off leaves SelectedIndex and the counter unchanged. Toggling on takes
                ' the next number.
                Agg.Selected = Not (Agg.Selected)

                If Agg.Selected Then
                    Agg.SelectedIndex = AktSelectionIndex + 1
                    AktSelectionIndex += 1
                End If

                Common.ENGINE.Raise_AfterSelect(Me)
            End If
        End If

        If (e.Button = Windows.Forms.MouseButtons.Left) And Not My.Computer.Keyboard.CtrlKeyDown And (Not Me.SelectionFrame.IsEmpty) Then
            Me.SelectFromFrame(Common.ENGINE.AktLayer, Me.SelectionFrame)
        End If

        Me.CanMoveState = 0
        Me.SelectionFrame = Nothing
    End Sub

    ''' <summary>
    ''' Each wheel notch changes Zoom by 0.1 whatever the delta size. Scrolling toward the user
    ''' shows more world, and scrolling away shows less. The world point under the pointer stays
    ''' fixed.
    ''' </summary>
    Private Sub pDraw_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseWheel
        If Not (Me.HasFocus) Then Exit Sub

        If e.Delta < 0.0F Then
            Me.Zoom += 0.1F
            If Me.Zoom > 10.0F Then Me.Zoom = 10.0F
        ElseIf e.Delta > 0.0F Then
            Me.Zoom -= 0.1
            If Me.Zoom < 0.2F Then Me.Zoom = 0.2F
        End If

        ' Pointer position as a fraction of the panel: 0 at the left or top edge, 1 at the right
        ' or bottom edge.
        Dim xOfs As Single = (1.0F / Me.pDraw.Width) * e.X
        Dim yOfs As Single = (1.0F / Me.pDraw.Height) * e.Y

        Dim prL As Single = 1.0F - xOfs
        Dim prR As Single = 1.0F - prL
        Dim prT As Single = 1.0F - yOfs
        Dim prB As Single = 1.0F - prT

        ' World size after the zoom change. The height keeps the panel's aspect ratio.
        Dim newWidth As Single = Me.NormalViewWidth * Me.Zoom
        Dim newHeight As Single = (newWidth / Me.pDraw.Width) * Me.pDraw.Height

        Dim dX As Single = newWidth - Me.ViewWidth
        Dim dY As Single = newHeight - Me.ViewHeight

        ' Shifts the origin by the pointer's share of the size change. With a 400 px panel, the
        ' pointer at x=100 (fraction 0.25) and the width going from 800 to 880, ViewLeft drops by
        ' 20. The point under the pointer stays at ViewLeft+200 cm both before and after.
        Me.ViewLeft -= dX * prR
        Me.ViewWidth = newWidth
        Me.ViewTop -= dY * prB
        Me.ViewHeight = newHeight

        Me.pDraw.Refresh()
    End Sub

    Private Sub pDraw_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pDraw.MouseEnter
        Me.HasFocus = True
    End Sub

    Private Sub pDraw_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pDraw.MouseLeave
        Me.HasFocus = False
    End Sub

    ''' <summary>
    ''' Repaints the whole view. The gradient background is drawn and ViewHeight refreshed even when
    ''' there is no engine or layer yet.
    ''' </summary>
    Private Sub pDraw_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pDraw.Paint
        Dim Back As New System.Drawing.Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(0, Me.pDraw.Height), Color.FromArgb(0, 35, 51), Color.FromArgb(0, 5, 0))
        e.Graphics.FillRectangle(Back, Me.pDraw.ClientRectangle)
        Back.Dispose()

        Me.ViewHeight = Me.PixelToCenti(Me.pDraw.Height)

        If Common.ENGINE Is Nothing Then Exit Sub
        If Common.ENGINE.AktLayer Is Nothing Then Exit Sub

        ' Half the form font, shrunk as Zoom grows, so labels scale with the aggregates. At Zoom 2
        ' an 8 pt form font gives 2 pt.
        Dim ScaleFont As New Font(Me.Font.FontFamily, (Me.Font.Size * 0.5F) / Me.Zoom)

        If Not Common.PROJECT.BackgroundImage Is Nothing Then
            PaintBackgroundImage(e.Graphics)
        End If

        'Draw grid
        Me.DrawGrid(e.Graphics)

        ' Aggregates are drawn in list order, so later ones cover earlier ones. FindAggregat
        ' searches in reverse to match, so hit tests find the topmost one.
        For Each Agg As TWPSAggregat In Common.PROJECT.Aggregats
            If Agg.LayerGUID = Common.ENGINE.AktLayer.GUID Then
                Me.PaintAggregat(e.Graphics, Agg, ScaleFont)
            End If
        Next

        Me.DrawSelectionFrame(e.Graphics)

        ' The ruler is drawn last so it stays on top of the grid and aggregates.
        Me.DrawRule(e.Graphics)

        ScaleFont.Dispose()
        ScaleFont = Nothing
    End Sub

    ''' <summary>
    ''' Maps the image's world rectangle to pixels, so it pans and zooms with the grid.
    ''' </summary>
    Private Sub PaintBackgroundImage(ByVal g As Graphics)
        Dim sL As Single = Me.CentiToPixel(Common.PROJECT.BackgroundImageLeft - Me.ViewLeft)
        Dim sT As Single = Me.CentiToPixel(Common.PROJECT.BackgroundImageTop - Me.ViewTop)
        Dim sW As Single = Me.CentiToPixel(Common.PROJECT.BackgroundImageWidth)
        Dim sH As Single = Me.CentiToPixel(Common.PROJECT.BackgroundImageHeight)

        g.DrawImage(Common.PROJECT.BackgroundImage, sL, sT, sW, sH)
    End Sub

    ''' <summary>
    ''' Subtracting the drag delta makes the world follow the pointer. Dragging right by 10 cm
    ''' lowers ViewLeft by 10.
    ''' </summary>
    Private Sub MovePlane(ByVal cmDelta As PointF)
        Me.ViewLeft -= cmDelta.X
        Me.ViewTop -= cmDelta.Y

        Me.pDraw.Refresh()
    End Sub

    ''' <summary>
    ''' Draws one aggregate as a box filled with its light colour. Bars for pump on/off and speed, a
    ''' horizontal valve bar and a pan/tilt cross show live output values. A selection outline with
    ''' its order number, the shortened name and an "rdm" mark are added on top.
    ''' </summary>
    Private Sub PaintAggregat(ByVal g As Graphics, ByVal Agg As TWPSAggregat, ByVal ScaleFont As Font)
        Dim sL As Single = Me.CentiToPixel(Agg.Left - Me.ViewLeft)
        Dim sT As Single = Me.CentiToPixel(Agg.Top - Me.ViewTop)
        Dim sW As Single = Me.CentiToPixel(Agg.Width)
        Dim sH As Single = Me.CentiToPixel(Agg.Height)

        Dim BackColor As Color
        Dim nPumpOnOff As Single
        Dim nPumpSpeed As Single
        Dim nValve As Single
        Dim nPan As Single
        Dim nTilt As Single

        Me.GetAgg_ParameterValues(Agg, BackColor, nPumpOnOff, nPumpSpeed, nValve, nPan, nTilt)

        ' The two vertical bars span 60% of the box height, starting 10% down. Each fills from the
        ' bottom in proportion to its value. With sH=100 and a value of 0.5, H1 is 30 and T1 is
        ' sT+40, so the lower half of the bar is filled.
        Dim BarH As Single = (sH * 0.6)

        Dim H1 As Single = BarH * nPumpOnOff
        Dim H2 As Single = BarH * nPumpSpeed
        Dim H3 As Single = (sH * 0.2) * nValve

        Dim T1 As Single = sT + (sH * 0.1F) + BarH - H1
        Dim T2 As Single = sT + (sH * 0.1F) + BarH - H2
        ' The valve band sits at 75% of the box height and is 20% tall. It also fills upward from
        ' its bottom edge.
        Dim T3 As Single = (sT + (sH * 0.75F)) + (sH * 0.2F) - H3

        Dim FramePen As New Pen(Color.FromArgb(80, 90, 100))

        If Agg.ShowLightColor Then
            'Paint Background
            Dim BackBrush As New SolidBrush(BackColor)
            g.FillRectangle(BackBrush, sL, sT, sW, sH)
            BackBrush.Dispose()
        Else
            g.FillRectangle(Brushes.Black, sL, sT, sW, sH)
        End If

        If Agg.ShowPumpOnOff Then
            'Paint Pump On Off
            Dim R1 As New Rectangle(sL + 3, sT + (sH * 0.1F), sW * 0.15F, sH * 0.6F)
            g.FillRectangle(Brushes.Black, R1)
            Dim Pump1Brush As New System.Drawing.Drawing2D.LinearGradientBrush(New PointF(R1.X, R1.Y), New PointF(R1.X + R1.Width, R1.Y), Color.FromArgb(255, 200, 190, 100), Color.FromArgb(255, 100, 95, 50))
            g.FillRectangle(Pump1Brush, R1.X, T1, R1.Width, H1)
            Pump1Brush.Dispose()
            g.DrawRectangle(FramePen, R1)
        End If

        If Agg.ShowPumpSpeed Then
            'Paint PumpSpeed
            Dim R2 As New Rectangle(sL + 3 + (sW * 0.2F), sT + (sH * 0.1F), sW * 0.15F, sH * 0.6F)
            g.FillRectangle(Brushes.Black, R2)
            Dim Pump2Brush As New System.Drawing.Drawing2D.LinearGradientBrush(New PointF(R2.X, R2.Y), New PointF(R2.X + R2.Width, R2.Y), Color.FromArgb(255, 200, 190, 100), Color.FromArgb(255, 100, 95, 50))
            g.FillRectangle(Pump2Brush, R2.X, T2, R2.Width, H2)
            Pump2Brush.Dispose()
            g.DrawRectangle(FramePen, R2)
        End If

        If Agg.ShowValve Then
            'Paint Valve
            Dim R3 As New Rectangle(sL + 3, (sT + (sH * 0.75F)), (sW * 0.2F) + (sW * 0.15F), (sH * 0.2F))
            g.FillRectangle(Brushes.Black, R3)
            Dim ValveBrush As New System.Drawing.Drawing2D.LinearGradientBrush(New PointF(R3.X, R3.Y), New PointF(R3.X + R3.Width, R3.Y), Color.FromArgb(255, 200, 190, 100), Color.FromArgb(255, 100, 95, 50))
            g.FillRectangle(ValveBrush, R3.X, T3, R3.Width, H3)
            ValveBrush.Dispose()
            g.DrawRectangle(FramePen, R3)
        End If

        If Agg.ShowPanTilt Then
            'Paint Pan Tilt
            Dim PT_CrossesSize As Single = 2.0F
            ' The cross arm is 2 pixels at Zoom 1 and shrinks as the view widens.
            PT_CrossesSize = PT_CrossesSize / Me.Zoom

            ' A square whose side is 35% of the box width, at 60% across and 15% down. Pan and
            ' tilt place the cross as fractions of its side.
            Dim R4 As New RectangleF(sL + (sW * 0.6F), sT + (sH * 0.15F), (sW * 0.35F), (sW * 0.35F))
            g.FillRectangle(Brushes.Black, R4)

            Dim xPos As Single = (R4.Width * nPan) + R4.Left
            Dim yPos As Single = (R4.Height * nTilt) + R4.Top

            g.DrawLine(Pens.White, xPos - PT_CrossesSize, yPos, xPos + PT_CrossesSize, yPos)
            g.DrawLine(Pens.White, xPos, yPos - PT_CrossesSize, xPos, yPos + PT_CrossesSize)
        End If

        g.DrawRectangle(FramePen, sL, sT, sW, sH)
        FramePen.Dispose()

        If (Agg.Selected) Then
            Dim newColor As Color = Color.Red
            ' A selected aggregate with HasFocus set is outlined and numbered in yellow instead of
            ' red.
            If (Agg.HasFocus) Then newColor = Color.Yellow

            Dim SelPen As New Pen(newColor)
            g.DrawRectangle(SelPen, sL, sT, sW, sH)
            SelPen.Dispose()

            'Draw the Selection index:
            Dim size As SizeF = g.MeasureString(Agg.SelectedIndex, ScaleFont)
            Dim Brush As New SolidBrush(newColor)
            g.DrawString(Agg.SelectedIndex, ScaleFont, Brush, sL + sW - size.Width, sT + sH - size.Height)
            Brush.Dispose()
        End If

        'Paint Name
        Dim NameStr As String = Agg.Name
        ' Names longer than 7 characters are cut to 7 and given "...", so labels stay near the box
        ' width.
        If Len(NameStr) > 7 Then NameStr = Microsoft.VisualBasic.Left(NameStr, 7) & "..."
        Dim Size2 As SizeF = g.MeasureString(NameStr, ScaleFont)
        Dim TextColor As Color = Color.White
        If Agg.Selected Then TextColor = Color.Red

        Dim TextBrush As New SolidBrush(TextColor)
        g.DrawString(NameStr, ScaleFont, TextBrush, sL + (sW / 2.0F) - (Size2.Width / 2.0F), sT + sH + 2)
        TextBrush.Dispose()

        ' Shows "rdm" in the top-right corner as soon as any fixture in the aggregate has a linked
        ' RDM device.
        Dim HasRDM_Devices As Boolean = False
        For Each Fix As TFixture In Agg.TempListFixtures
            If Fix.RDM_Devices.Count > 0 Then
                HasRDM_Devices = True
                Exit For
            End If
        Next
        If HasRDM_Devices Then
            Dim RDMText As String = "rdm"
            Dim Size3 As SizeF = g.MeasureString(RDMText, ScaleFont)
            g.DrawString(RDMText, ScaleFont, Brushes.White, sL + sW - Size3.Width, sT + 2.0F)
        End If
    End Sub

    ''' <summary>
    ''' Reads the live output value of every function in every parameter of every fixture in the
    ''' aggregate. It turns colour channels into a colour, and the on/off, speed, valve, pan and
    ''' tilt channels into raw values. When several functions share a type, the one visited last
    ''' wins.
    ''' </summary>
    Private Sub GetAgg_ParameterValues(ByVal Agg As TWPSAggregat, _
                                       ByRef retBackColor As Color, _
                                       ByRef retPumpOnOff As Single, _
                                       ByRef retPumpSpeed As Single, _
                                       ByRef retValve As Single, _
                                       ByRef retPan As Single, _
                                       ByRef retTilt As Single)

        ' Used when the aggregate has no colour functions, giving a dark blue box.
        Dim R As Integer = 20
        Dim G As Integer = 20
        Dim B As Integer = 60
        Dim PumpOnOff As Single = 0.0F
        Dim PumpSpeed As Single = 0.0F
        Dim Valve As Single = 0.0F
        Dim Pan As Single = 0.0F
        Dim Tilt As Single = 0.0F
        ' -1 means no dimmer function was found, so the colour is left unscaled. Any dimmer value
        ' from the loop replaces it.
        Dim OutputMultiplyer As Single = -1.0F


        For Each Fix As FennoZa.TFixture In Agg.TempListFixtures
            For Each Param As FennoZa.TParameter In Fix.Parameters
                For Each Func As FennoZa.TFunction In Param.Functions
                    Dim FuncAddr As FennoZa.DMXAddress = Common.ENGINE.CHANNELLIST.GetDMXAddress(Func.UID)
                    ' Each function's UID is resolved to its DMX address through the channel list,
                    ' and the current value is read from the engine's output buffer.
                    Dim FuncValue As Single = Common.ENGINE.OUTPUTBUFFER.Value(FuncAddr)

                    If Func.FunctionType = FennoZa.TFunctionTypes.Red Then R = 255 * FuncValue
                    If Func.FunctionType = FennoZa.TFunctionTypes.Green Then G = 255 * FuncValue
                    If Func.FunctionType = FennoZa.TFunctionTypes.Blue Then B = 255 * FuncValue

                    ' Cyan, magenta and yellow act subtractively on red, green and blue. A cyan
                    ' value of 1 gives R = 0, and 0.25 gives 255 - 63.75, stored as 191.
                    If Func.FunctionType = FennoZa.TFunctionTypes.CYAN Then R = 255 - (255 * FuncValue)
                    If Func.FunctionType = FennoZa.TFunctionTypes.MAGENTA Then G = 255 - (255 * FuncValue)
                    If Func.FunctionType = FennoZa.TFunctionTypes.YELLOW Then B = 255 - (255 * FuncValue)

                    If Func.FunctionType = FennoZa.TFunctionTypes.OnOff Then PumpOnOff = FuncValue
                    If Func.FunctionType = FennoZa.TFunctionTypes.Speed Then PumpSpeed = FuncValue
                    If Func.FunctionType = FennoZa.TFunctionTypes.Valve Then Valve = FuncValue

                    If Func.FunctionType = FennoZa.TFunctionTypes.Dimmer Then OutputMultiplyer = FuncValue
                    If Func.FunctionType = FennoZa.TFunctionTypes.Pan Then Pan = FuncValue
                    If Func.FunctionType = FennoZa.TFunctionTypes.Tilt Then Tilt = FuncValue

                Next
            Next
        Next

        ' The dimmer scales all three channels. Red at 1.0 with a dimmer of 0.5 gives 127.5, which
        ' the Integer assignment rounds to 128.
        If OutputMultiplyer > -1.0F Then
            R = R * OutputMultiplyer
            G = G * OutputMultiplyer
            B = B * OutputMultiplyer
        End If

        retBackColor = Color.FromArgb(R, G, B)
        retPumpOnOff = PumpOnOff
        retPumpSpeed = PumpSpeed
        retValve = Valve
        retPan = Pan
        retTilt = Tilt

    End Sub

    ''' <summary>
    ''' Draws grid lines every StepCM centimetres. Each loop starts one step before the multiple at
    ''' or below the view edge and runs two steps past the view's far edge, so lines cover the whole
    ''' panel during panning.
    ''' </summary>
    Private Sub DrawGrid(ByVal g As Graphics)
        Dim GridColor As Color = Color.FromArgb(40, 40, 40)
        Dim GridPen As New Pen(GridColor)
        Dim StepCM As Single = Me.GetStepWidth

        ' Int rounds down, also for negatives. ViewLeft 250 with a 100 cm step starts at 100 and
        ' ends at 1100. ViewLeft -250 starts at -400.
        Dim To_cmX As Single = (Int(Me.ViewLeft / StepCM) * StepCM) - StepCM
        Dim Till_cmX As Single = To_cmX + Me.ViewWidth + (StepCM * 2.0F)

        For gX As Single = To_cmX To Till_cmX Step StepCM
            Dim px As Single = Me.CentiToPixel(gX - Me.ViewLeft)
            g.DrawLine(GridPen, px, 0, px, Me.pDraw.Height)
        Next

        Dim To_cmY As Single = (Int(Me.ViewTop / StepCM) * StepCM) - StepCM
        Dim Till_cmY As Single = To_cmY + Me.ViewHeight + (StepCM * 2.0F)

        For gY As Single = To_cmY To Till_cmY Step StepCM
            Dim py As Single = Me.CentiToPixel(gY - Me.ViewTop)
            g.DrawLine(GridPen, 0, py, Me.pDraw.Width, py)
        Next

        GridPen.Dispose()

    End Sub

    ''' <summary>
    ''' Draws the ruler along the top and left edges. It has minor ticks every tenth of a grid step
    ''' and major ticks with metre labels every grid step. Semi-transparent bands go over the ticks,
    ''' and red marks show the cursor position.
    ''' </summary>
    Private Sub DrawRule(ByVal g As Graphics)
        Dim BackBrush As New SolidBrush(Color.FromArgb(150, 100, 100, 100))
        Dim TextBrush As New SolidBrush(Color.FromArgb(150, 255, 255, 255))
        Dim StepCM As Single = Me.GetStepWidth

        Dim To_cmX As Single = (Int(Me.ViewLeft / StepCM) * StepCM) - StepCM
        Dim Till_cmX As Single = To_cmX + Me.ViewWidth + (StepCM * 2.0F)

        For gX As Single = To_cmX To Till_cmX Step (StepCM / 10.0F)
            Dim px As Single = Me.CentiToPixel(gX - Me.ViewLeft)
            g.DrawLine(Pens.WhiteSmoke, px, 35, px, 30)
        Next

        For gX As Single = To_cmX To Till_cmX Step StepCM
            Dim px As Single = Me.CentiToPixel(gX - Me.ViewLeft)
            g.DrawLine(Pens.WhiteSmoke, px, 35, px, 25)
            ' Labels are in metres with two decimals. A line at 350 cm reads "3.50".
            Dim str As String = Format((gX / 100.0F), "0.00")

            Dim Size As SizeF = g.MeasureString(str, Me.Font)
            g.DrawString(str, Me.Font, TextBrush, px - (Size.Width / 2.0F), (35 - 10) - Size.Height)
        Next

        Dim To_cmY As Single = (Int(Me.ViewTop / StepCM) * StepCM) - StepCM
        Dim Till_cmY As Single = To_cmY + Me.ViewHeight + (StepCM * 2.0F)

        For gY As Single = To_cmY To Till_cmY Step (StepCM / 10.0F)
            Dim py As Single = Me.CentiToPixel(gY - Me.ViewTop)
            g.DrawLine(Pens.WhiteSmoke, 55, py, 55 - 5, py)
        Next

        For gY As Single = To_cmY To Till_cmY Step StepCM
            Dim py As Single = Me.CentiToPixel(gY - Me.ViewTop)
            g.DrawLine(Pens.WhiteSmoke, 55, py, 55 - 10, py)
            Dim str As String = Format((gY / 100.0F), "0.00")

            Dim Size As SizeF = g.MeasureString(str, Me.Font)
            g.DrawString(str, Me.Font, TextBrush, (55 - 10) - Size.Width, py - (Size.Height / 2.0F))
        Next

        'Mouse Cursor
        Dim Pos_X As Single = Me.CentiToPixel(Me.CursorCMX - Me.ViewLeft)
        Dim Pos_Y As Single = Me.CentiToPixel(Me.CursorCMY - Me.ViewTop)

        ' The bands are drawn after the ticks and labels. Being half transparent, they tint them
        ' rather than hide them.
        g.FillRectangle(BackBrush, 0, 10, Me.pDraw.Width, 30)
        g.FillRectangle(BackBrush, 10, 0, 50, Me.pDraw.Height)

        g.DrawLine(Pens.Red, Pos_X, 10, Pos_X, 40)
        g.DrawLine(Pens.Red, 10, Pos_Y, 60, Pos_Y)
        BackBrush.Dispose()
        TextBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Grid spacing from the visible width. Under 500 cm it is 10 cm, up to 5000 cm it is 100 cm,
    ''' and beyond that 1000 cm. At Zoom 1 the view is 800 cm wide, so the step is 100 cm. A
    ''' negative width falls through to 10 cm.
    ''' </summary>
    Private Function GetStepWidth() As Single
        If Me.ViewWidth >= 0.0F And Me.ViewWidth < 500.0F Then
            Return 10.0F
        ElseIf Me.ViewWidth >= 500.0F And Me.ViewWidth < 5000.0F Then
            Return 100.0F
        ElseIf Me.ViewWidth >= 5000.0F Then
            Return 1000.0F
        Else
            Return 10.0F
        End If
    End Function

    ''' <summary>
    ''' Draws the rubber band in world coordinates, so it stays fixed to the sketch if the view
    ''' moves during the drag.
    ''' </summary>
    Private Sub DrawSelectionFrame(ByVal g As Graphics)
        If Me.SelectionFrame.IsEmpty Then Exit Sub

        Dim SelectBrush As New SolidBrush(Color.FromArgb(100, 255, 255, 0))
        Dim sL As Single = Me.CentiToPixel(Me.SelectionFrame.Left - Me.ViewLeft)
        Dim sT As Single = Me.CentiToPixel(Me.SelectionFrame.Top - Me.ViewTop)
        Dim sW As Single = Me.CentiToPixel(Me.SelectionFrame.Width)
        Dim sH As Single = Me.CentiToPixel(Me.SelectionFrame.Height)

        g.FillRectangle(SelectBrush, sL, sT, sW, sH)
        SelectBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Converts a pixel distance to centimetres at the current scale. With ViewWidth 800 and a 400
    ''' px panel, 100 px is 200 cm. Absolute positions also need ViewLeft or ViewTop added.
    ''' </summary>
    Private Function PixelToCenti(ByVal px As Single) As Single
        Return (Me.ViewWidth / Me.pDraw.Width) * px
    End Function

    ''' <summary>
    ''' Inverse of PixelToCenti. Callers subtract ViewLeft or ViewTop first to get panel positions.
    ''' </summary>
    Private Function CentiToPixel(ByVal cm As Single) As Single
        Return (Me.pDraw.Width / Me.ViewWidth) * cm
    End Function

    ''' <summary>
    ''' Returns the aggregate on the given layer whose rectangle contains the point, edges included.
    ''' The reversed copy makes the last-drawn, topmost aggregate win when several overlap. Returns
    ''' Nothing when none matches.
    ''' </summary>
    Public Function FindAggregat(ByVal OnLayer As TWPSLayer, ByVal cmPos As PointF) As TWPSAggregat
        'Liefert das DRADATOAggregat auf einem Layer zurück zu einer bestimmten cm-Position
        Dim Aggs As New List(Of TWPSAggregat)
        Aggs.AddRange(Common.PROJECT.Aggregats)
        Aggs.Reverse()
        For Each A As TWPSAggregat In Aggs
            If (A.LayerGUID = OnLayer.GUID) Then
               If (cmPos.X >= A.Left) And cmPos.X <= (A.Left + A.Width) And _
                    cmPos.Y >= A.Top And cmPos.Y <= (A.Top + A.Height) Then

                    Return A
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Moves only the selected aggregates of the given layer, so a selection left on another layer
    ''' isn't dragged along unseen.
    ''' </summary>
    Public Sub MoveAggregats(ByVal Layer As TWPSLayer, ByVal delta As PointF)
        For Each Agg As TWPSAggregat In Common.PROJECT.Aggregats
            If (Agg.LayerGUID = Layer.GUID) And Agg.Selected Then
                Agg.Left += delta.X
                Agg.Top += delta.Y
            End If
        Next
    End Sub

    ''' <summary>
    ''' Selects aggregates on the layer whose middle point lies inside the frame, edges included.
    ''' Without Shift the old selection is cleared first, and with Shift the new hits are added
    ''' behind it in selection order.
    ''' </summary>
    Public Sub SelectFromFrame(ByVal Layer As TWPSLayer, ByVal F As RectangleF)
        If Not My.Computer.Keyboard.ShiftKeyDown Then
            Common.ENGINE.DeSelectAll(Me)
            AktSelectionIndex = 0
        End If

        For Each Agg As TWPSAggregat In Common.PROJECT.Aggregats
            If Agg.LayerGUID = Layer.GUID Then
                Dim Mid As PointF = Agg.MiddlePoint
                If (Mid.X >= F.Left) And (Mid.X <= F.Right) And (Mid.Y >= F.Top) And (Mid.Y <= F.Bottom) Then
                    If Not (Agg.Selected) Then
                        Agg.Selected = True
                        Agg.SelectedIndex = AktSelectionIndex + 1
                        AktSelectionIndex += 1
                    End If
                End If
            End If
        Next

        ' Raised even when the frame hit nothing, since the selection may still have been cleared.
        Common.ENGINE.Raise_AfterSelect(Me)
    End Sub

    ''' <summary>
    ''' Rebinds the layer combo to the project's layers, makes the first layer current if there is
    ''' none, and shows the current layer in the combo.
    ''' </summary>
    Private Sub ShowLayers()
        If Common.PROJECT Is Nothing Then Exit Sub

        Me.LockCombo = True

        Me.cmbLayer.DataSource = Nothing
        Me.cmbLayer.DataSource = Common.PROJECT.Layer

        Me.LockCombo = False

        If (Common.ENGINE.AktLayer Is Nothing) And (Me.cmbLayer.Items.Count > 0) Then
            Common.ENGINE.AktLayer = DirectCast(cmbLayer.Items(0), TWPSLayer)
        End If

        ' Assigned after LockCombo is released, so the change handler runs and sets AktLayer to
        ' this same item.
        Me.cmbLayer.SelectedItem = Common.ENGINE.AktLayer

    End Sub

    Private Sub btnNewLayer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewLayer.Click
        ' An empty name cancels. The new layer becomes current before the combo is rebound, so
        ' ShowLayers selects it.
        Dim NewName As String = Common.InputBox("Insert new Layername", True, "", "")
        If NewName = "" Then Exit Sub

        Dim NewLayer As New TWPSLayer
        NewLayer.Name = NewName
        Common.PROJECT.Layer.Add(NewLayer)
        Common.ENGINE.AktLayer = NewLayer
        Me.ShowLayers()
    End Sub

    Private Sub btnRenameLayer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRenameLayer.Click
        Dim NewName As String = Common.InputBox("Insert new Layername", True, "", Common.ENGINE.AktLayer.Name)
        If NewName = "" Then Exit Sub

        ' The combo is rebound afterwards so the new name appears in its list.
        Common.ENGINE.AktLayer.Name = NewName

        Me.ShowLayers()

    End Sub

    ''' <summary>
    ''' Deletes the current layer. The last layer stays, and a layer that still holds groups is
    ''' kept until they are deleted; afterwards the first layer becomes the current one.
    ''' </summary>
    Private Sub btnDelLayer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelLayer.Click
        Dim DelLayer As TWPSLayer = Common.ENGINE.AktLayer
        If DelLayer Is Nothing Then Exit Sub

        If Common.PROJECT.Layer.Count <= 1 Then
            MsgBox("The last layer can't be deleted.", MsgBoxStyle.Information)
            Exit Sub
        End If

        For Each Agg As TWPSAggregat In Common.PROJECT.Aggregats
            If Agg.LayerGUID = DelLayer.GUID Then
                MsgBox("This layer is not empty. Delete its Aggregats first.", MsgBoxStyle.Information)
                Exit Sub
            End If
        Next

        If MsgBox("Delete layer " & DelLayer.Name & "?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub

        Common.PROJECT.Layer.Remove(DelLayer)
        ' Clearing the current layer makes ShowLayers fall back to its first-item rule instead of
        ' pointing at the removed layer.
        Common.ENGINE.AktLayer = Nothing
        Me.ShowLayers()
        Me.pDraw.Refresh()
    End Sub

    ''' <summary>
    ''' Changing the combo switches the engine's current layer. Painting and all hit tests follow it
    ''' from the next redraw.
    ''' </summary>
    Private Sub cmbLayer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLayer.SelectedIndexChanged
        If Me.LockCombo Then Exit Sub

        If Me.cmbLayer.SelectedItem Is Nothing Then Exit Sub

        Common.ENGINE.AktLayer = DirectCast(Me.cmbLayer.SelectedItem, TWPSLayer)
    End Sub

    ''' <summary>
    ''' Gives every selected aggregate the same name. The prompt is pre-filled with the name of the
    ''' first aggregate in selection order.
    ''' </summary>
    Private Sub RenameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RenameToolStripMenuItem.Click
        Dim SelectedAggregats As List(Of TWPSAggregat) = Common.ENGINE.GetSelectedAggregatsOrderBySelection()
        If SelectedAggregats.Count <= 0 Then Exit Sub

        Dim NewName As String = Common.InputBox("Insert new Name", True, "", SelectedAggregats(0).Name)
        If NewName = "" Then Exit Sub

        For Each Agg As TWPSAggregat In SelectedAggregats
            Agg.Name = NewName
        Next

        Me.pDraw.Refresh()

    End Sub

    ''' <summary>
    ''' Entry point for the engine's duplicate event. It runs the same confirmation and copying as
    ''' the menu item.
    ''' </summary>
    Private Sub EXT_Duplicate(ByVal sender As Object)
        Me.DuplicateToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Clones each selected aggregate, 10 cm right and down from its source. The selection moves
    ''' from each source to its copy. Each copied fixture is re-addressed to the next free DMX
    ''' address, and each copied function gets a fresh UID registered in the channel list.
    ''' </summary>
    Private Sub DuplicateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DuplicateToolStripMenuItem.Click
        Dim SelectedAggregats As List(Of TWPSAggregat) = Common.ENGINE.GetSelectedAggregatsOrderBySelection()
        If SelectedAggregats.Count <= 0 Then Exit Sub

        If MsgBox("Duplicate selected Aggregats?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub

        ' The sensor thread and the engine's main thread are paused while channel-list data and
        ' the aggregate list change. They resume after the address list is rebuilt.
        Screens.Screen_ShowLib.PauseSensorThread = True
        Common.ENGINE.MainThread_Pause(True)

        For Each Agg As TWPSAggregat In SelectedAggregats
            Dim NeuAgg As TWPSAggregat = DirectCast(Agg.Clone, TWPSAggregat)

            Agg.Selected = False

            NeuAgg.Selected = True

            NeuAgg.Left += 10.0F
            NeuAgg.Top += 10.0F

            For Each Fix As FennoZa.TFixture In NeuAgg.TempListFixtures
                ' The search starts from the fixture's current address and uses its range. When no
                ' valid free address is found, the copy keeps the source's address.
                Dim NextAddress As FennoZa.DMXAddress = Tools.GetNextFreeAddress(Fix.DMXLine, Fix.DMXAddress, Fix.GetRange)
                If NextAddress.IsValid Then
                    Fix.DMXLine = NextAddress.DMXLine
                    Fix.DMXAddress = NextAddress.DMXChannel
                End If

                For Each Param As FennoZa.TParameter In Fix.Parameters
                    For Each Func As FennoZa.TFunction In Param.Functions
                        ' A new UID per function lets the copy's output values be looked up
                        ' separately from the source's in the channel list.
                        Dim NewUID As Integer = Common.ENGINE.CHANNELLIST.CreateUID()
                        Func.UID = NewUID
                        Common.ENGINE.CHANNELLIST.SetInfo(NewUID, Fix, Param, Func)
                    Next
                Next
            Next

            Common.PROJECT.Aggregats.Add(NeuAgg)
        Next

        ' Rebuilds the channel list's address data once, after all copies are registered.
        Common.ENGINE.CHANNELLIST.RestoreAddressList()

        Common.ENGINE.Raise_AfterSelect(Me)

        Screens.Screen_ShowLib.PauseSensorThread = False
        Common.ENGINE.MainThread_Pause(False)
        Me.pDraw.Refresh()
    End Sub

    ''' <summary>
    ''' Also reached through the Delete key while the mouse is over the panel. Each selected
    ''' aggregate's fixtures are unpatched from the channel list before the aggregate leaves the
    ''' project, with the worker threads paused throughout.
    ''' </summary>
    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem.Click
        Dim SelectedAggregats As List(Of TWPSAggregat) = Common.ENGINE.GetSelectedAggregatsOrderBySelection()
        If SelectedAggregats.Count <= 0 Then Exit Sub

        If MsgBox("Delete selected Aggregats?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub

        Screens.Screen_ShowLib.PauseSensorThread = True
        Common.ENGINE.MainThread_Pause(True)

        For Each Agg As TWPSAggregat In SelectedAggregats
            For Each Fix As FennoZa.TFixture In Agg.TempListFixtures
                Common.ENGINE.CHANNELLIST.RemoveFixture(Fix)

                If Common.ENGINE.CHANNELLIST.ListPatchedFixtures.IndexOf(Fix) > -1 Then
                    Common.ENGINE.CHANNELLIST.ListPatchedFixtures.Remove(Fix)
                End If
            Next

            Common.PROJECT.Aggregats.Remove(Agg)
        Next

        Common.ENGINE.CHANNELLIST.RestoreAddressList()

        Screens.Screen_ShowLib.PauseSensorThread = False
        Common.ENGINE.MainThread_Pause(False)

        Common.ENGINE.Raise_AfterSelect(Me)

        Me.pDraw.Refresh()
    End Sub

    ''' <summary>
    ''' Unlinks every RDM device from every fixture of the selected aggregates. The device's
    ''' ConnectedFixtureGUID and the fixture's device list are both cleared, and then all views are
    ''' asked to refresh.
    ''' </summary>
    Private Sub RemoveRDMConnectedDevicesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveRDMConnectedDevicesToolStripMenuItem.Click
        Dim SelectedAggregats As List(Of TWPSAggregat) = Common.ENGINE.GetSelectedAggregatsOrderBySelection()
        If SelectedAggregats.Count <= 0 Then Exit Sub

        For Each Agg As TWPSAggregat In SelectedAggregats
            For Each Fix As FennoZa.TFixture In Agg.TempListFixtures
                If Fix.RDM_Devices.Count > 0 Then
                    For Each dev As FennoZa.RDMDevice In Fix.RDM_Devices
                        dev.ConnectedFixtureGUID = ""
                    Next
                    Fix.RDM_Devices.Clear()
                End If
            Next
        Next

        Common.ENGINE.Raise_RefreshAllViews(Me)

    End Sub

    ''' <summary>
    ''' The dialog opens only with something selected and gets no arguments here.
    ''' </summary>
    Private Sub VisiblePropertiesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VisiblePropertiesToolStripMenuItem.Click
        Dim SelectedAggregats As List(Of TWPSAggregat) = Common.ENGINE.GetSelectedAggregatsOrderBySelection()
        If SelectedAggregats.Count <= 0 Then
            MsgBox("There is nothing selected.", MsgBoxStyle.Information)
            Exit Sub
        End If

        Dim Form As New frmVisibleProperties
        Form.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Clears the selection, then opens the patch wizard with the current layer and the world point
    ''' of the right click that opened the menu.
    ''' </summary>
    Private Sub AddNewComponentsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddNewComponentsToolStripMenuItem.Click
        Common.ENGINE.DeSelectAll(Me)
        Dim PW As New frmPatchWizzard
        PW.ShowDialog(Me, Common.ENGINE.AktLayer.GUID, Me.memCMX, memCMY)
        Common.ENGINE.Raise_AfterSelect(Me)
    End Sub

    ''' <summary>
    ''' Copies the chosen image into the project folder, replacing any file of the same name. The
    ''' project stores only the file name. The image's size in centimetres comes from its pixel size
    ''' at the current scale: a 400 px wide image in a 400 px panel showing 800 cm becomes 800 cm
    ''' wide.
    ''' </summary>
    Private Sub SetBackgroundimageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetBackgroundimageToolStripMenuItem.Click
        Dim OPD As New OpenFileDialog
        OPD.Filter = "All Formats|*.jpg;*.png;*.bmp;*.gif;*.tif"
        If OPD.ShowDialog(Common.MainForm) <> Windows.Forms.DialogResult.OK Then Exit Sub

        Dim FI As New IO.FileInfo(OPD.FileName)
        If Not FI.Exists Then
            MsgBox("File not found!", MsgBoxStyle.Critical)
            Exit Sub
        End If

        Dim DestinationInfo As New IO.FileInfo(IO.Path.Combine(Common.AktProjectPath.FullName, FI.Name))

        ' When the copy throws, the code still goes on and loads whatever file is at the
        ' destination path.
        Try
            FI.CopyTo(DestinationInfo.FullName, True)
        Catch ex As Exception

        End Try

        Dim NewImg As Image = Image.FromFile(DestinationInfo.FullName)
        If Not NewImg Is Nothing Then
            Common.PROJECT.Backgroundimage_Filename = DestinationInfo.Name
            Common.PROJECT.BackgroundImage = NewImg
            Common.PROJECT.BackgroundImageWidth = Me.PixelToCenti(NewImg.Width)
            Common.PROJECT.BackgroundImageHeight = Me.PixelToCenti(NewImg.Height)
        End If
    End Sub

    Private Sub BackgroundimagePropertiesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackgroundimagePropertiesToolStripMenuItem.Click
        Dim Form As New frmBackgroundImageProperties
        Form.ShowDialog(Common.MainForm)

        Me.pDraw.Refresh()
    End Sub

    Private Sub RemoveBackgroundimageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveBackgroundimageToolStripMenuItem.Click
        If MsgBox("Remove Backgroundimage?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub

        ' Clears the image, its file name and its position. The stored width and height keep their
        ' last values.
        Common.PROJECT.BackgroundImage = Nothing
        Common.PROJECT.Backgroundimage_Filename = ""
        Common.PROJECT.BackgroundImageLeft = 0.0F
        Common.PROJECT.BackgroundImageTop = 0.0F

        Me.pDraw.Refresh()

    End Sub

    ''' <summary>
    ''' Creates a digital output aggregate for a user-given number from 1 to 8, stored as a
    ''' zero-based ID. It holds one fixture with one pump-control parameter, one on/off function and
    ''' three presets, and is placed at the right-click point on the current layer and patched to a
    ''' fixed DMX address.
    ''' </summary>
    Private Sub AddNewDigitalOutputToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddNewDigitalOutputToolStripMenuItem.Click
        Dim iNumber As String = Common.InputBox("Insert Digital Output Number (1-8)", False, "", "")
        If iNumber = "" Then Exit Sub

        If Not IsNumeric(iNumber) Then Exit Sub

        ' Input "3" gives Nr 3, which is stored as DigitalOutputID 2, named "DOut:3" and addressed
        ' to channel 3 on the fixed line.
        Dim Nr As Integer = CInt(Val(iNumber))

        If Nr < 1 Or Nr > 8 Then
            MsgBox("Allow range is 1-8", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' Refuses a number that an existing digital output already uses. Allowed is True when such
        ' an aggregate was found.
        Dim Allowed As Boolean = False
        For Each Agg2 As TWPSAggregat In Common.PROJECT.Aggregats
            If Agg2.IsDigitalOutput And (Agg2.DigitalOutputID = Nr - 1) Then
                Allowed = True
            End If
        Next

        If Allowed Then
            MsgBox("This Digitaloutput number is allready in used.", MsgBoxStyle.Information)
            Exit Sub
        End If

        'New DigitalOutput
        Dim NewDO As New TWPSAggregat
        Dim NewFix As New FennoZa.TFixture
        NewDO.TempListFixtures.Add(NewFix)
        ' The fixture is kept both in the temporary object list and by GUID, like the aggregate's
        ' other fixtures.
        NewDO.FixtureGUIDs.Add(NewFix.FixGUID)
        NewDO.IsDigitalOutput = True
        NewDO.DigitalOutputID = Nr - 1
        Common.PROJECT.Aggregats.Add(NewDO)

        Dim NewPar As New FennoZa.TParameter(FennoZa.TParameterFunction.PumpControl)
        Dim NewFunc As New FennoZa.TFunction(1, TFunctionTypes.OnOff, 0)
        NewPar.Functions.Add(NewFunc)

        NewFix.Parameters.Add(NewPar)

        ' The fixture gets the next patch ID before it is patched.
        NewFix.PatchID = Tools.GetNextStartByPatchID()

        NewDO.Left = Me.memCMX
        NewDO.Top = Me.memCMY
        NewDO.Name = "DOut:" & Nr
        NewDO.LayerGUID = Common.ENGINE.AktLayer.GUID
        NewDO.ShowPumpOnOff = True

        Dim Pr_On As New FennoZa.TPreset("On", FennoZa.TPresetType.ptPumpOn, &HFF, &HFF)
        Dim Pr_ROff As New FennoZa.TPreset("Remanent Off", FennoZa.TPresetType.ptOffHold, 30, 30)
        Dim Pr_Off As New FennoZa.TPreset("Off", FennoZa.TPresetType.ptPumpOff, 0, 0)

        NewFunc.Presets.Add(Pr_On)
        NewFunc.Presets.Add(Pr_ROff)
        NewFunc.Presets.Add(Pr_Off)

        'Set Address
        Dim newDMXAddr As New FennoZa.DMXAddress(127, Nr)
        NewFix.DMXLine = newDMXAddr.DMXLine
        NewFix.DMXAddress = newDMXAddr.DMXChannel

        Common.ENGINE.CHANNELLIST.ListPatchedFixtures.Add(NewFix)

        ' Only the main thread is paused while the function's UID is created and registered, and
        ' while the address list is rebuilt.
        Common.ENGINE.MainThread_Pause(True)
        Dim FuncUID As Integer = Common.ENGINE.CHANNELLIST.CreateUID
        NewFunc.UID = FuncUID
        Common.ENGINE.CHANNELLIST.SetInfo(FuncUID, NewFix, NewPar, NewFunc)
        Common.ENGINE.CHANNELLIST.RestoreAddressList()

        Common.ENGINE.MainThread_Pause(False)

    End Sub

End Class
