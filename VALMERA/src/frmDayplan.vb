' Shows a day plan as a grid with one row per hour and one column per minute, where content
' dropped from a library list is placed at the snapped cursor time, then selected, dragged,
' duplicated, deleted or flagged through context menus. The drag handlers, mouse handlers and menu
' handlers all edit the items of AktDayplan and then trigger Paint, which draws grid, items and
' ruler from the pan offsets and Zoom. The conversion helpers (MinuteToPixel, PixelToMinute,
' HourToPixel, PixelToHour, CalculateTimeFromCursor) are the only bridge between pixels and
' seconds since midnight. Item start times are kept as TimeCode strings and parsed back with
' ToSeconds on every read. Each mouse-up runs Quantize and then CheckOverlap, so selected items
' snap to 5 s and overlapping starts are pushed apart.
Imports FennoZa

Public Class frmDayplan

    ''' <summary>
    ''' Plan being edited; stays Nothing until a TDayplan is dropped, and Paint shows only the drop
    ''' hint while it is Nothing.
    ''' </summary>
    Private AktDayplan As TDayplan = Nothing

    'Alles was mit dem msw zu tun hat
    Private PixelLeft As Single = 0
    Private PixelTop As Single = 0
    ''' <summary>
    ''' Scale factor kept between 0.8 and 4 by the wheel handler; at 1 the whole 24 h grid fits the
    ''' control exactly.
    ''' </summary>
    Private Zoom As Single = 1
    ''' <summary>
    ''' Seconds since midnight, normally snapped to 5 s; drives the highlighted ruler numbers and
    ''' the large time readout.
    ''' </summary>
    Private CurrentTimeSek As Double = 0 'Zeit wo sich der Cursor gerade befindet

    ''' <summary>
    ''' Set by MouseEnter and cleared by MouseLeave; gates the Delete key and wheel zoom.
    ''' </summary>
    Private HasFocus As Boolean = False

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        AddHandler Common.ENGINE.UserKeyDown, AddressOf UserKeyDown
        ' Without this the DragEnter, DragOver and DragDrop handlers below are never raised.
        pDraw.AllowDrop = True
        RefreshAll()
    End Sub

    Private Sub RefreshAll()
        pDraw.Refresh()
    End Sub

    Private Sub UserKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If HasFocus Then 'Nur wenn Mouse im Picturebox also auf Fensterfocus
            If e.KeyCode = Keys.Delete Then
                ' Reuses the menu handler, so the Delete key gets the same confirmation box.
                DeleteToolStripMenuItem_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub pDraw_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pDraw.DragEnter
        'WICHTIG!!! e.effect setzen sonst ist kein Mausschild sichtbar und Drop deaktiviert
        If e.Data.GetDataPresent(GetType(ListViewItem)) Then
            Dim LVT As ListViewItem = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)
            If LVT Is Nothing Then Exit Sub

            ' Only these three tag types are accepted; any other ListViewItem gets None and cannot
            ' be dropped.
            If TypeOf LVT.Tag Is TEffect_Sequence Or TypeOf LVT.Tag Is TEffect_WDSFile Or TypeOf LVT.Tag Is TDayplan Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    Private Sub pDraw_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pDraw.DragOver
        If e.Data.GetDataPresent(GetType(ListViewItem)) Then
            Dim LVT As ListViewItem = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)
            If LVT Is Nothing Then Exit Sub

            If TypeOf LVT.Tag Is TEffect_Sequence Or TypeOf LVT.Tag Is TEffect_WDSFile Or TypeOf LVT.Tag Is TDayplan Then
                e.Effect = DragDropEffects.Copy

                ' Only content items move the cursor preview; dragging a dayplan leaves
                ' CurrentTimeSek unchanged.
                If TypeOf LVT.Tag Is TEffect_Sequence Then
                    Dim p As Point = pDraw.PointToClient(New Point(e.X, e.Y))

                    CurrentTimeSek = CalculateTimeFromCursor(p.X, p.Y)
                    ' Floors to a multiple of 5 s, e.g. 3607.4 gives Int(721.48) = 721, so 3605.
                    CurrentTimeSek = Int(CurrentTimeSek / 5) * 5
                    pDraw.Refresh()
                ElseIf TypeOf LVT.Tag Is TEffect_WDSFile Then
                    Dim p As Point = pDraw.PointToClient(New Point(e.X, e.Y))

                    CurrentTimeSek = CalculateTimeFromCursor(p.X, p.Y)
                    CurrentTimeSek = Int(CurrentTimeSek / 5) * 5
                    pDraw.Refresh()
                End If
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub


    Private Sub pDraw_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pDraw.DragDrop
        If e.Data.GetDataPresent(GetType(ListViewItem)) Then
            Dim LVT As ListViewItem = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)
            If LVT Is Nothing Then Exit Sub

            ' Dropping a TDayplan replaces the plan being shown; content dropped while no plan is
            ' loaded is ignored below.
            If TypeOf LVT.Tag Is TDayplan Then 'Tagdaten sind ja vom Typ Sequenz oder Effekt
                AktDayplan = CType(LVT.Tag, TDayplan)
                RefreshAll()
            ElseIf TypeOf LVT.Tag Is TEffect_Sequence Then
                If AktDayplan Is Nothing Then Exit Sub

                Dim p As Point = pDraw.PointToClient(New Point(e.X, e.Y))
                CurrentTimeSek = CalculateTimeFromCursor(p.X, p.Y)
                CurrentTimeSek = Int(CurrentTimeSek / 5) * 5

                Dim EF As TEffect_Sequence = CType(LVT.Tag, TEffect_Sequence)
                DeSelectAllItem()

                ' Pulls the start back so the sequence ends by midnight, e.g. start 86390 with
                ' length 30 becomes 86370.
                If CurrentTimeSek + EF.SequenceLenght > 86400 Then
                    CurrentTimeSek = 86400 - EF.SequenceLenght
                End If

                Dim TDI As New TDayplanItem
                TDI.ContentGUID = EF.GUID
                TDI.EventName = EF.Name
                ' Start is stored as a TimeCode string; every reader converts it back with
                ' TimeCode.ToSeconds(…, 25).
                TDI.StartBy = New TimeCode(CurrentTimeSek, 25).ToString
                TDI.Lenght = EF.SequenceLenght
                TDI.Selected = True
                AktDayplan.Items.Add(TDI)

                pDraw.Refresh()
            ElseIf TypeOf LVT.Tag Is TEffect_WDSFile Then
                If AktDayplan Is Nothing Then Exit Sub

                Dim p As Point = pDraw.PointToClient(New Point(e.X, e.Y))
                CurrentTimeSek = CalculateTimeFromCursor(p.X, p.Y)
                CurrentTimeSek = Int(CurrentTimeSek / 5) * 5

                Dim EF As TEffect_WDSFile = CType(LVT.Tag, TEffect_WDSFile)
                DeSelectAllItem()

                Dim TDI As New TDayplanItem
                TDI.ContentGUID = EF.GUID
                ' Keeps the name without its last four characters, e.g. a 10-character name keeps
                ' its first 6.
                TDI.EventName = Strings.Left(EF.Name, Len(EF.Name) - 4)
                TDI.StartBy = New TimeCode(CurrentTimeSek, 25).ToString
                TDI.Lenght = EF.Lenght
                TDI.Selected = True
                ' Lengths of 10 s or less are raised to 10 s; this branch does not pull the start
                ' back from midnight.
                If TDI.Lenght <= 10 Then TDI.Lenght = 10
                AktDayplan.Items.Add(TDI)

                pDraw.Refresh()
            End If
        End If
    End Sub

    Private Sub pDraw_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pDraw.Paint
        If AktDayplan Is Nothing Then
            PaintPleaseDrop(e.Graphics)
            Exit Sub
        End If

        ' Order matters: items paint over the grid and the ruler numbers paint over both.
        DrawGrid(e.Graphics)
        DrawEvents(e.Graphics)
        DrawLineal(e.Graphics)
    End Sub

    Private Sub PaintPleaseDrop(ByVal g As Graphics)
        Dim FT As Font = New Font(Me.Font.FontFamily, 26)

        Dim Str As String = "Please drop dayplan from library!"
        Dim SF As SizeF = g.MeasureString(Str, FT)
        ' Centres the hint text in the control.
        Dim px As Single = CType(pDraw.Width / 2 - SF.Width / 2, Single)
        Dim py As Single = CType(pDraw.Height / 2 - SF.Height / 2, Single)

        g.DrawString(Str, FT, Brushes.SlateBlue, px, py)
    End Sub

    Private Sub DrawGrid(ByVal g As Graphics)
        ' Full grid is Width*Zoom wide and Height*Zoom high, so 61 vertical and 25 horizontal
        ' lines bound 60 minute columns and 24 hour rows.
        Dim MS60 As Single = MinuteToPixel(60)
        Dim HH24 As Single = HourToPixel(24)

        'Senkrechte
        For i As Integer = 0 To 60
            Dim x As Single = MinuteToPixel(i) + PixelLeft

            g.DrawLine(Pens.SlateGray, x, PixelTop, x, PixelTop + HH24)
        Next

        'Waagerechte
        For i As Integer = 0 To 24
            Dim y As Single = HourToPixel(i) + PixelTop
            g.DrawLine(Pens.SlateGray, PixelLeft, y, PixelLeft + MS60, y)
        Next
    End Sub

    Private Sub DrawEvents(ByVal g As Graphics)
        If AktDayplan Is Nothing Then Exit Sub

        For Each ITEM As TDayplanItem In AktDayplan.Items
            DrawItem(g, ITEM)
        Next
    End Sub

    Private Sub DrawItem(ByVal g As Graphics, ByVal IT As TDayplanItem)
        ' Font grows and shrinks with Zoom so labels keep their size relative to the cells.
        Dim FT As Font = New Font(Me.Font.FontFamily, 7 * Zoom)

        ' Round trip through seconds gives separate Hour, Minute and Second fields; the row comes
        ' from the hour, the x position from minutes plus fractional seconds.
        Dim TC As New TimeCode(TimeCode.ToSeconds(IT.StartBy, 25), 25)
        Dim Y As Single = HourToPixel(TC.Hour) + PixelTop
        Dim X As Single = MinuteToPixel(TC.Minute + TC.Second / 60) + PixelLeft

        ' Width is the length in minutes, e.g. 300 s spans 5 columns.
        Dim WX As Single = MinuteToPixel(IT.Lenght / 60)
        Dim WY As Single = HourToPixel(1)

        Dim R060X As Single = MinuteToPixel(60) + PixelLeft
        Dim R000X As Single = MinuteToPixel(0) + PixelLeft

        Dim ItemColor1 As Color = Color.FromArgb(180, 0, 150, 250) 'Blau
        Dim ItemColor2 As Color = Color.FromArgb(180, 0, 50, 150)
        ' Later checks overwrite earlier ones, so Selected (orange) wins over EventTypes.of (red),
        ' which wins over endless (green) and the blue default.
        If IT.Counts = "endless" Then
            ItemColor1 = Color.FromArgb(180, 0, 250, 0) 'Grün
            ItemColor2 = Color.FromArgb(180, 0, 150, 0)
        End If
        If IT.EventType = EventTypes.of Then
            ItemColor1 = Color.FromArgb(180, 250, 0, 0) 'Rot
            ItemColor2 = Color.FromArgb(180, 150, 0, 0)
        End If
        If IT.Selected Then
            ItemColor1 = Color.FromArgb(180, 250, 150, 0) 'Orange
            ItemColor2 = Color.FromArgb(180, 150, 50, 0)
        End If

        'Liegt der item komplett auf einer Zeile

        If X + WX <= R060X Then
            'Item liegt nur in einer Zeile
            Dim LinearBrush As New Drawing2D.LinearGradientBrush(New PointF(X, Y), New PointF(X, Y + WY), ItemColor1, ItemColor2)

            g.FillRectangle(LinearBrush, X, Y, WX, WY)
        Else
            'Item liegt in mehreren Zeilen

            Dim R1X As Single = R060X - X
            Dim R1Brush As New Drawing2D.LinearGradientBrush(New PointF(X, Y), New PointF(X, Y + WY), ItemColor1, ItemColor2)
            g.FillRectangle(R1Brush, X, Y, R1X, WY)

            Dim R2X As Single = WX - R1X
            Dim R2Y As Single = Y + WY
            Dim R2Brush As New Drawing2D.LinearGradientBrush(New PointF(R000X, R2Y), New PointF(R000X, R2Y + WY), ItemColor1, ItemColor2)
            g.FillRectangle(R2Brush, R000X, R2Y, R2X, WY)
        End If

        'E-Namen
        g.DrawString(IT.EventName, FT, Brushes.White, X + 1, Y + 2)
        If IT.Counts = "endless" Then
            Dim ES As String = "[B]"
            Dim SF As SizeF = g.MeasureString(ES, FT)
            g.DrawString(ES, FT, Brushes.White, X + 1, Y + WY - SF.Height)
        End If

        If IT.EventType = EventTypes.of Then
            Dim ES As String = "[X]"
            Dim SF As SizeF = g.MeasureString(ES, FT)
            g.DrawString(ES, FT, Brushes.White, X + 1, Y + WY - SF.Height)
        End If
    End Sub

    Private Sub DrawLineal(ByVal g As Graphics)
        Dim dBrush As New SolidBrush(Color.FromArgb(100, 250, 250, 250))
        Dim hBrush As New SolidBrush(Color.FromArgb(255, 255, 255, 255))
        ' Despite its name this is the width of one minute column, used to centre each minute
        ' number in its column.
        Dim MS60 As Single = MinuteToPixel(1)
        Dim HH24 As Single = HourToPixel(1)
        Dim TC As New TimeCode(CurrentTimeSek, 25)

        'Minutenzahlen
        For i As Integer = 0 To 59
            Dim SF As SizeF = g.MeasureString(i, Me.Font)
            Dim X As Single = MinuteToPixel(i) + PixelLeft + MS60 / 2 - SF.Width / 2

            ' The number matching the cursor time is drawn opaque white, all others translucent.
            If i <> TC.Minute Then
                g.DrawString(i, Me.Font, dBrush, X, 10)
            Else
                g.DrawString(i, Me.Font, hBrush, X, 10)
            End If
        Next

        'Stundenzahlen
        For i As Integer = 0 To 23
            Dim SF As SizeF = g.MeasureString(i, Me.Font)
            Dim Y As Single = HourToPixel(i) + PixelTop + HH24 / 2 - SF.Height / 2

            If i <> TC.Hour Then
                g.DrawString(i, Me.Font, dBrush, 5, Y)
            Else
                g.DrawString(i, Me.Font, hBrush, 5, Y)
            End If
        Next

        'Curserzeit-Zahlen
        Dim SzCursor As String = New TimeCode(CurrentTimeSek, 25).ToString
        Dim FTCursor As New Font(Me.Font.FontFamily, 30)
        Dim SFCursor As SizeF = g.MeasureString(SzCursor, FTCursor)
        g.DrawString(SzCursor, FTCursor, dBrush, pDraw.Width - SFCursor.Width, 40)

        ' Paint calls this only when AktDayplan is set, so Name is read from a loaded plan.
        g.DrawString(AktDayplan.Name, FTCursor, dBrush, 40, 40)
    End Sub


    ''' <summary>
    ''' Last mouse position, the reference for drag deltas; after a right-click without movement it
    ''' also holds the point where the context menu was opened.
    ''' </summary>
    Private mmx As Single = 0
    Private mmy As Single = 0
    ''' <summary>
    ''' CanMove is true only when a left press landed on an item; HasMove separates a right-click
    ''' from a right-drag pan.
    ''' </summary>
    Private CanMove As Boolean = False
    Private HasMove As Boolean = False
    Private Sub pDraw_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseDown
        mmx = e.X
        mmy = e.Y
        CanMove = False
        HasMove = False

        ' Ctrl+left is handled at mouse-up as a toggle; with Shift the existing selection is kept
        ' and the hit item is added.
        If e.Button = Windows.Forms.MouseButtons.Left And My.Computer.Keyboard.CtrlKeyDown = False Then
            If My.Computer.Keyboard.ShiftKeyDown = False Then
                DeSelectAllItem()
                LastSelectedEvent = Nothing
            End If
            Dim TDI As TDayplanItem = FindItem(e.X, e.Y)
            If TDI IsNot Nothing Then
                TDI.Selected = True
                CanMove = True
                LastSelectedEvent = TDI
            End If

            pDraw.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' While set, MouseMove pins CurrentTimeSek to this item's start so the ruler follows the item
    ''' instead of the pointer.
    ''' </summary>
    Private LastSelectedEvent As TDayplanItem = Nothing
    Private Sub pDraw_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseMove
        pDraw.Focus()

        ' More than 1 px of movement marks the press as a drag, which suppresses the right-click
        ' menu at mouse-up.
        If Math.Abs(e.X - mmx) > 1 Or Math.Abs(e.Y - mmy) > 1 Then HasMove = True

        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' mmx and mmy are reset each step, so each delta is incremental.
            Dim DeltaX = e.X - mmx : mmx = e.X
            Dim DeltaY = e.Y - mmy : mmy = e.Y

            PixelLeft += DeltaX
            PixelTop += DeltaY
            pDraw.Refresh()
        End If

        If e.Button = Windows.Forms.MouseButtons.Left And CanMove = True Then
            Dim DeltaX = e.X - mmx : mmx = e.X
            ' mmy is reset only once the vertical delta reaches a whole hour, so small vertical
            ' moves add up until they cross a row; e.g. at 20 px per hour, 12 px moves nothing and
            ' 21 px moves 3600 s.
            Dim DeltaY = e.Y - mmy : If PixelToHour(DeltaY) <> 0 Then mmy = e.Y

            Dim H1 As Double = PixelToHour(1)
            ' Horizontal movement gives fractional minutes, so items move by arbitrary seconds
            ' here and are snapped only by Quantize at mouse-up.
            Dim Sek As Double = PixelToMinute(DeltaX) * 60 + PixelToHour(DeltaY) * 3600

            MoveSelected(Sek)
        End If

        CurrentTimeSek = CalculateTimeFromCursor(e.X, e.Y)
        CurrentTimeSek = Int(CurrentTimeSek / 5) * 5

        If LastSelectedEvent IsNot Nothing Then 'Dann das Lastselected fixieren
            CurrentTimeSek = TimeCode.ToSeconds(LastSelectedEvent.StartBy, 25)
        End If

        pDraw.Refresh()
    End Sub

    Private Sub pDraw_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseUp
        If AktDayplan Is Nothing Then Exit Sub

        ' Ctrl+left toggles the item under the pointer at release rather than at press.
        If e.Button = Windows.Forms.MouseButtons.Left And My.Computer.Keyboard.CtrlKeyDown = True Then
            Dim TDI As TDayplanItem = FindItem(e.X, e.Y)
            If TDI IsNot Nothing Then
                TDI.Selected = Not TDI.Selected
                If TDI.Selected Then LastSelectedEvent = TDI
            End If
        End If

        ' Runs on every mouse-up of any button, snapping selected items and resolving overlaps.
        Quantize()

        pDraw.Refresh()

        If e.Button = Windows.Forms.MouseButtons.Right And HasMove = False Then 'Wenn Rechte nicht bewegt wurde
            Dim TDI As TDayplanItem = FindItem(e.X, e.Y)
            If TDI IsNot Nothing Then
                ' Right-click on a selected item opens CM1, on empty space CM2, and on an
                ' unselected item nothing.
                If TDI.Selected = True Then CM1.Show(MousePosition)
            Else
                CM2.Show(Windows.Forms.Control.MousePosition)
            End If
        End If
    End Sub

    Private Sub pDraw_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseWheel

        If HasFocus = False Then Exit Sub

        ' Visible span before the zoom step; the height is also measured through PixelToMinute, so
        ' both axes use the same correction formula.
        Dim aXsekLeft As Single = PixelToMinute(pDraw.Width)
        Dim aXsekTop As Single = PixelToMinute(pDraw.Height)


        If e.Delta > 0 Then
            Zoom += 0.1
            If Zoom > 4 Then Zoom = 4
        Else
            Zoom -= 0.1
            If Zoom < 0.8 Then Zoom = 0.8
        End If

        Dim XsekLeft As Single = PixelToMinute(pDraw.Width)
        Dim XsekTop As Single = PixelToMinute(pDraw.Height)

        Dim DeltaXsekLeft As Single = XsekLeft - aXsekLeft
        Dim DeltaXsekTop As Single = XsekTop - aXsekTop

        ' Pan shifts by the change in visible minutes in new-zoom pixels, which works out to
        ' size*(1 - new/old); e.g. width 600 going from 1 to 1.1 moves PixelLeft by -60.
        Dim DeltaXPixelLeft As Single = MinuteToPixel(DeltaXsekLeft)
        Dim DeltaXPixeltop As Single = MinuteToPixel(DeltaXsekTop)

        PixelLeft += DeltaXPixelLeft
        PixelTop += DeltaXPixeltop

        pDraw.Refresh()
    End Sub

    Private Sub pDraw_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pDraw.MouseEnter
        HasFocus = True
    End Sub

    Private Sub pDraw_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pDraw.MouseLeave
        HasFocus = False
    End Sub


    ''' <summary>
    ''' 60 minutes span Width*Zoom pixels, e.g. width 600 at zoom 1 gives 10 px per minute; the pan
    ''' offset is not included.
    ''' </summary>
    Private Function MinuteToPixel(ByVal m As Single) As Single
        Dim M60 As Single = 60 / Zoom
        Return pDraw.Width / M60 * m
    End Function

    Private Function PixelToMinute(ByVal px As Single) As Single
        Dim M60 As Single = 60 / Zoom
        Return (M60) / pDraw.Width * px
    End Function

    ''' <summary>
    ''' 24 hours span Height*Zoom pixels, so one row is Height*Zoom/24.
    ''' </summary>
    Private Function HourToPixel(ByVal h As Integer) As Single
        Dim H24 As Single = 24 / Zoom
        Return pDraw.Height / H24 * h
    End Function

    Private Function PixelToHour(ByVal px As Single) As Integer
        Dim H24 As Single = 24 / Zoom
        ' Truncates toward zero, then restores the sign, so at 20 px per hour -30 px gives -1, not
        ' -2.
        Dim v As Integer = Int(H24 / pDraw.Height * Math.Abs(px))

        If px >= 0 Then Return v Else Return 0 - v

    End Function

    Private Sub DeSelectAllItem()
        If AktDayplan Is Nothing Then Exit Sub

        For Each ITEM As TDayplanItem In AktDayplan.Items
            ITEM.Selected = False
        Next
    End Sub

    ''' <summary>
    ''' Result ranges from 0 to 86399.4; e.g. at 10 px per minute and 20 px per hour, offset (125,
    ''' 50) gives H = 2, M = 12.5, so 7950 s.
    ''' </summary>
    Private Function CalculateTimeFromCursor(ByVal x As Single, ByVal y As Single) As Double
        Dim H As Integer = PixelToHour(y - PixelTop)
        Dim M As Single = PixelToMinute(x - PixelLeft)

        If H < 0 Then H = 0
        If H > 23 Then H = 23

        If M < 0 Then M = 0
        If M > 59.99 Then M = 59.99

        Return H * 3600 + M * 60
    End Function

    ''' <summary>
    ''' Hit test compares times, not rectangles, so the wrapped part of an item on the next row is
    ''' found too; both span ends count as inside.
    ''' </summary>
    Private Function FindItem(ByVal x As Single, ByVal y As Single) As TDayplanItem
        If AktDayplan Is Nothing Then Return Nothing

        Dim Sek As Double = CalculateTimeFromCursor(x, y)

        Dim LI As List(Of TDayplanItem) = New List(Of TDayplanItem)
        LI.AddRange(AktDayplan.Items)
        ' Items are drawn in list order, so searching from the end returns the one drawn on top.
        LI.Reverse() 'Zuerst das letzte item überprüfen, der obenliegende

        For Each TDI As TDayplanItem In LI
            Dim TCSek As Double = TimeCode.ToSeconds(TDI.StartBy, 25)
            If Sek >= TCSek And Sek <= TCSek + TDI.Lenght Then Return TDI
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Two passes make a group move all or nothing: if any selected item would start before 0 or
    ''' end after 86400, no item moves for this step.
    ''' </summary>
    Private Sub MoveSelected(ByVal DeltaTime As Double)
        Dim Ok As Boolean = True

        For Each TDI As TDayplanItem In AktDayplan.Items
            If TDI.Selected = True Then
                Dim oSek As Double = TimeCode.ToSeconds(TDI.StartBy, 25)
                oSek += DeltaTime
                Dim End1 As Double = oSek + TDI.Lenght

                If oSek < 0 Or End1 > 86400 Then
                    Ok = False
                    Exit For
                End If

            End If
        Next

        If Ok = False Then Exit Sub

        For Each TDI As TDayplanItem In AktDayplan.Items
            If TDI.Selected = True Then
                Dim oSek As Double = TimeCode.ToSeconds(TDI.StartBy, 25)
                oSek += DeltaTime
                Dim End1 As Double = oSek + TDI.Lenght

                TDI.StartBy = New TimeCode(oSek, 25).ToString
            End If
        Next
    End Sub

    ''' <summary>
    ''' Selected items are first kept 5 s before midnight, then floored to 5 s; e.g. length 100 at
    ''' 86350 becomes 86295.
    ''' </summary>
    Private Sub Quantize()
        For Each TDI As TDayplanItem In AktDayplan.Items
            If TDI.Selected = True Then
                Dim Sek As Double = TimeCode.ToSeconds(TDI.StartBy, 25)
                If Sek + TDI.Lenght > 86400 Then 'nicht größer als 24h
                    Sek = 86400 - TDI.Lenght - 5
                End If
                Sek = Int(Sek / 5) * 5

                TDI.StartBy = New TimeCode(Sek, 25).ToString
            End If
        Next
        CheckOverlap()
    End Sub

    ''' <summary>
    ''' Looks for the first item whose start lies inside another item's span, moves it to 1 s after
    ''' that item's end, then rescans from the beginning by recursion until a pass moves nothing;
    ''' e.g. A at 100 for 60 s and B at 130 move B to 161.
    ''' </summary>
    Private Sub CheckOverlap()
        Dim Ok As Boolean = False
        For Each TDI1 As TDayplanItem In AktDayplan.Items
            Dim Start As Double = TimeCode.ToSeconds(TDI1.StartBy, 25)
            Dim Ende = Start + TDI1.Lenght
            Dim Move As Boolean = False
            Dim MoveTo As Double = 0
            For Each TDI2 As TDayplanItem In AktDayplan.Items
                If TDI1 IsNot TDI2 Then
                    Dim T2S As Double = TimeCode.ToSeconds(TDI2.StartBy, 25)
                    Dim T2E As Double = T2S + TDI2.Lenght
                    If (Start) >= T2S And (Start) <= (T2E) Then
                        Move = True
                        MoveTo = T2S + TDI2.Lenght + 1
                        ' A move that would pass midnight is dropped, so that item keeps its
                        ' overlap.
                        If MoveTo + TDI1.Lenght > 86400 Then
                            MoveTo = 86400 - TDI1.Lenght
                            Move = False
                        End If
                        Exit For
                    End If
                End If
            Next
            If Move = True Then
                Ok = True
                TDI1.StartBy = New TimeCode(MoveTo, 25).ToString
                Exit For
            End If
        Next
        If Ok = True Then
            CheckOverlap()
        End If
    End Sub

    Private Sub DuplicateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DuplicateToolStripMenuItem.Click
        Dim LI As New List(Of TDayplanItem)
        For Each TDI As TDayplanItem In AktDayplan.Items
            If TDI.Selected Then
                ' Each copy starts 30 s later, held at least 1 s before midnight; copies become
                ' the selection and originals are deselected.
                Dim NI As TDayplanItem = CType(TDI.Clone, TDayplanItem)

                Dim Time As Double = TimeCode.ToSeconds(NI.StartBy, 25)
                Time += 30
                If Time + TDI.Lenght > 86400 Then Time = 86400 - TDI.Lenght - 1

                NI.StartBy = New TimeCode(Time, 25).ToString
                NI.Selected = True
                TDI.Selected = False
                LI.Add(NI)
            End If
        Next
        ' Copies are added after the loop so the collection is not changed while it is being
        ' enumerated.
        AktDayplan.Items.AddRange(LI.ToArray)
        pDraw.Refresh()
    End Sub

    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem.Click
        If AktDayplan Is Nothing Then Exit Sub

        ' Selected items are collected first for the same reason, and the count is shown in the
        ' confirmation box.
        Dim LI As New List(Of TDayplanItem)
        For Each TDI As TDayplanItem In AktDayplan.Items
            If TDI.Selected Then LI.Add(TDI)
        Next
        If LI.Count > 0 Then
            If MsgBox("Delete " & LI.Count & " items?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                For Each TDI As TDayplanItem In LI
                    AktDayplan.Items.Remove(TDI)
                Next
                pDraw.Refresh()
            End If
        End If
    End Sub

    Private Sub SetAsBreakShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetNumLoopsToolStripMenuItem.Click
        For Each TDI As TDayplanItem In AktDayplan.Items
            ' Items of type EventTypes.of are never switched to endless or back.
            If TDI.Selected = True And TDI.EventType <> EventTypes.of Then
                TDI.Counts = "endless"
            End If
        Next
        pDraw.Refresh()
    End Sub

    Private Sub SetAsNormalShowToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetAsNormalShowToolStripMenuItem.Click
        For Each TDI As TDayplanItem In AktDayplan.Items
            If TDI.Selected = True And TDI.EventType <> EventTypes.of Then
                TDI.Counts = "1"
            End If
        Next
        pDraw.Refresh()
    End Sub

    Private Sub AddAllOffEventToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddAllOffEventToolStripMenuItem.Click
        DeSelectAllItem()
        ' Uses the unsnapped time at the point where the right button was pressed; the new event
        ' is 60 s long and becomes the only selection.
        Dim S As Double = CalculateTimeFromCursor(mmx, mmy)

        Dim NewDI As New TDayplanItem
        NewDI.EventType = EventTypes.of
        NewDI.EventName = "all off"
        NewDI.Counts = 1
        NewDI.StartBy = New TimeCode(S, 25).ToString
        NewDI.Lenght = 60
        NewDI.Selected = True
        AktDayplan.Items.Add(NewDI)

        pDraw.Refresh()
    End Sub

End Class
