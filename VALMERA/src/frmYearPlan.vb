''' <summary>
''' Shows a year plan as a 12-by-31 grid of month rows and day columns, and lets the user place,
''' move and remove day-plan and week-plan entries on it. A plan is dragged in from a list view: a
''' year plan replaces the one shown, and a day or week plan becomes a new item on the date under
''' the drop point. Painting and hit-testing share the pan offsets and zoom, so a cell drawn at a
''' spot maps back to the same date under the cursor. Left-drag moves the selected item, right-drag
''' pans, the wheel zooms, and Delete or the context menu removes selected items.
''' </summary>
Public Class frmYearPlan

    ''' <summary>
    ''' The plan being edited; Nothing until a year plan is dropped, and then painting shows only
    ''' the drop prompt and most mouse actions do nothing.
    ''' </summary>
    Private AktYearPlan As TYearplan

    ''' <summary>
    ''' Pan offsets in unzoomed units; multiplying by Zoom gives the pixel shift of the whole grid.
    ''' </summary>
    Private ViewLeft As Single = 0
    Private ViewTop As Single = 0
    ''' <summary>
    ''' Scale factor for cell size, fonts and pan offsets, kept between 0.8 and 4 by the wheel
    ''' handler.
    ''' </summary>
    Private Zoom As Single = 1.0

    ''' <summary>
    ''' Date under the cursor, shown in the header; holds the default DateTime (year 1) when the
    ''' cursor is off the grid or on an impossible day, which is why callers test Year &gt;= 2000.
    ''' </summary>
    Private CursorDate As DateTime
    ''' <summary>
    ''' Set while the mouse is over the drawing panel; gates wheel zoom and the Delete shortcut.
    ''' </summary>
    Private HasFocus As Boolean = False

    ''' <summary>
    ''' Last mouse position, used as the starting point for each right-drag pan step.
    ''' </summary>
    Private mmx As Single
    Private mmy As Single

    ''' <summary>
    ''' True only when a left press landed on an item, allowing that item to follow the cursor while
    ''' the button is held.
    ''' </summary>
    Private CanMove As Boolean
    Private LastFoundItem As TYearPlanItem

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Delete arrives through the shared engine key event rather than this form's own key
        ' handling, so HasFocus decides whether it applies here.
        AddHandler Common.ENGINE.UserKeyDown, AddressOf UserKeyDown

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.pDraw.AllowDrop = True

    End Sub

    ''' <summary>
    ''' Runs the same removal as the context menu; a single selected item is removed at once,
    ''' several ask for confirmation.
    ''' </summary>
    Private Sub UserKeyDown(ByVal sender As Object, ByVal e As Windows.Forms.KeyEventArgs)
        If Me.HasFocus = True Then
            If e.KeyCode = Windows.Forms.Keys.Delete Then
                RemoveToolStripMenuItem_Click(Nothing, Nothing)
            End If
        End If
    End Sub

#Region "General Paint"
    ''' <summary>
    ''' Events are painted after the grid so item cells cover the day cells beneath them.
    ''' </summary>
    Private Sub pDraw_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pDraw.Paint
        If Me.AktYearPlan Is Nothing Then
            Me.PaintPleaseDrop(e.Graphics)
        Else
            Me.PaintGrid(e.Graphics)
            Me.PaintEvents(e.Graphics)
            Me.PaintRule(e.Graphics)
        End If
    End Sub

    Private Sub PaintPleaseDrop(ByVal g As Graphics)
        Dim F1 As New Font(Me.Font.FontFamily, 26.0!)
        Dim txt As String = "Please drop yearplan from library!"
        Dim SF As SizeF = g.MeasureString(txt, F1)
        ' Centres the prompt: half the panel size minus half the measured text size.
        Dim dx As Single = Me.pDraw.Width / 2 - SF.Width / 2
        Dim dy As Single = Me.pDraw.Height / 2 - SF.Height / 2
        g.DrawString(txt, F1, System.Drawing.Brushes.SlateBlue, dx, dy)
        F1.Dispose()
    End Sub

#End Region

#Region "Yearplaner Painting"

    Private Sub PaintGrid(ByVal g As Graphics)

        ' Cells fill the panel at zoom 1 and grow with Zoom; e.g. a 620-pixel-wide panel gives
        ' 20-pixel cells at zoom 1 and 30 at zoom 1.5.
        Dim CellHeight As Single = Me.CentiToPixel(Me.pDraw.Height / 12)
        Dim CellWidth As Single = Me.CentiToPixel(Me.pDraw.Width / 31)

        Dim FDays As New Font(Me.Font.FontFamily, 14.0! * Me.Zoom)


        Dim brText As New SolidBrush(Color.FromArgb(180, Color.White))
        Dim brWeekdayBG As New SolidBrush(Color.FromArgb(180, 50, 50, 50))
        Dim brSundayBG As New SolidBrush(Color.FromArgb(180, 150, 50, 50))

        ' Month and weekday names and the header date are produced under en-GB, and the culture is
        ' set to de-DE at the end of the method.
        My.Application.ChangeCulture("en-GB")

        For nMonth As Integer = 0 To 11
            Dim y As Single = nMonth * CellHeight + Me.CentiToPixel(Me.ViewTop)

            'Monatsnamen links einzeichnen 
            Dim txtMonatsName As String = MonthName(nMonth + 1, False)
            Dim sfMonthName As SizeF = g.MeasureString(txtMonatsName, FDays)
            Dim dy As Single = y + CellHeight / 2 - sfMonthName.Height / 2

            ' Every month gets 31 columns; cells for days the month lacks are only outlined, not
            ' filled or labelled.
            For i As Integer = 0 To 30
                Dim x As Single = i * CellWidth + Me.CentiToPixel(Me.ViewLeft)

                'Spalteinummer oben einzeichnen 
                Dim txtColNumber As String = (i + 1) & "."
                Dim txtSF As SizeF = g.MeasureString(txtColNumber, FDays)
                Dim dx As Single = x + CellWidth / 2 - txtSF.Width / 2
                ' Column numbers sit at a fixed y of 3, so they follow horizontal panning but not
                ' vertical.
                g.DrawString(txtColNumber, FDays, brText, dx, 3)

                'Zelle einzeichnen
                g.DrawRectangle(System.Drawing.Pens.SlateGray, x, y, CellWidth, CellHeight)
                Dim tDate As String = Format((i + 1), "00") & "." & Format((nMonth + 1), "00") & "." & AktYearPlan.Yearnumber
                ' A DateTime is only built when the day-month-year text passes IsDate, so the
                ' constructor is not reached for combinations such as 31 April.
                If IsDate(tDate) Then

                    Dim DT As New DateTime(AktYearPlan.Yearnumber, nMonth + 1, i + 1)
                    ' DayOfWeek counts Sunday as 0, so adding 1 gives the 1-based number
                    ' WeekdayName expects with Sunday as first day; dow 1 is Sunday and gets the
                    ' reddish background.
                    Dim dow As Integer = DT.DayOfWeek + 1

                    Dim Brush As SolidBrush = brWeekdayBG
                    If dow = 1 Then Brush = brSundayBG

                    'Hintergrud Füllen
                    g.FillRectangle(Brush, x, y, CellWidth, CellHeight)
                    g.DrawRectangle(System.Drawing.Pens.SlateGray, x, y, CellWidth, CellHeight)

                    'Wochentagsname einzeichnen
                    Dim txtDOW As String = WeekdayName(dow, True, FirstDayOfWeek.Sunday)
                    Dim sfDOW As SizeF = g.MeasureString(txtDOW, FDays)
                    Dim dyDOW = y + CellHeight / 2 - (sfDOW.Height / 2)
                    Dim dx2A As Single = x + CellWidth / 2 - sfDOW.Width / 2
                    g.DrawString(txtDOW, FDays, System.Drawing.Brushes.SlateGray, dx2A, dyDOW)
                End If
            Next

            'Monatsnamen einzeichnen
            g.DrawString(txtMonatsName, FDays, System.Drawing.Brushes.White, 3, dy)
        Next

        'Yearplanname einzeichnen
        Dim FYPlan As New Font(Me.Font.FontFamily, 24.0!)
        Dim brYPlan As New SolidBrush(Color.FromArgb(180, Color.SlateGray))
        Dim txtYearplanName As String = Me.AktYearPlan.Name
        Dim sfYear As SizeF = g.MeasureString(txtYearplanName, FYPlan)
        g.DrawString(txtYearplanName, FYPlan, brYPlan, 30, 30)

        Dim YearplanDate As String = "--.--.----"
        ' A default CursorDate (year 1) means no valid date is under the cursor, so a placeholder
        ' is shown instead.
        If Me.CursorDate.Year >= 2000 Then
            YearplanDate = Me.CursorDate.ToShortDateString()
        End If

        Dim sfDateActual As SizeF = g.MeasureString(YearplanDate, FYPlan)
        ' Right-aligned by subtracting the measured text width from the panel width.
        g.DrawString(YearplanDate, FYPlan, brYPlan, Me.pDraw.Width - sfDateActual.Width, 30)

        My.Application.ChangeCulture("de-DE")
        FDays.Dispose()
        brText.Dispose()
        brWeekdayBG.Dispose()
        brSundayBG.Dispose()
        FYPlan.Dispose()
        brYPlan.Dispose()

    End Sub

    Private Sub PaintEvents(ByVal g As Graphics)

        Dim CellHeight As Single = Me.CentiToPixel(Me.pDraw.Height / 12)
        Dim CellWidth As Single = Me.CentiToPixel(Me.pDraw.Width / 31)

        Dim EventFont As New Font(Me.Font.FontFamily, 7.0! * Me.Zoom)

        ' Each item is drawn over its day cell in list order, so a later item on the same date
        ' covers an earlier one.
        For Each YPItem As TYearPlanItem In Me.AktYearPlan.Items

            ' Green gradient for week plans, blue for day plans; selection overrides either with
            ' yellow.
            Dim bc1 As Color = Color.FromArgb(180, 0, 255, 0)
            Dim bc2 As Color = Color.FromArgb(180, 0, 50, 0)

            If YPItem.EventIsDayplan = True Then
                bc1 = Color.FromArgb(180, 0, 0, 255)
                bc2 = Color.FromArgb(180, 0, 0, 50)
            End If


            If YPItem.Selected Then
                bc1 = Color.FromArgb(180, 255, 255, 0)
                bc2 = Color.FromArgb(180, 50, 50, 0)
            End If

            ' Same placement formula as PaintGrid, so day 1 of month 1 lands on the top-left cell.
            Dim x As Single = (YPItem.Daynumber - 1) * CellWidth + Me.CentiToPixel(Me.ViewLeft)
            Dim y As Single = (YPItem.MonthNumber - 1) * CellHeight + Me.CentiToPixel(Me.ViewTop)
            Dim brPaint As New Drawing2D.LinearGradientBrush(New PointF(x, y), New PointF(x, y + CellHeight), bc1, bc2)

            g.FillRectangle(brPaint, x, y, CellWidth, CellHeight)
            brPaint.Dispose()
            g.DrawRectangle(System.Drawing.Pens.SlateGray, x, y, CellWidth, CellHeight)

            Dim sTxt As String = YPItem.EventName
            ' Names longer than eight characters are cut to eight plus "..", e.g. "Conference"
            ' becomes "Conferen..".
            If Len(sTxt) > 8 Then
                sTxt = Strings.Left(sTxt, 8) & ".."
            End If
            Dim txtSF As SizeF = g.MeasureString(sTxt, EventFont)
            Dim dx As Single = x + CellWidth / 2 - txtSF.Width / 2
            Dim dy As Single = y + CellHeight / 2 - txtSF.Height / 2

            g.DrawString(sTxt, EventFont, System.Drawing.Brushes.White, dx, dy)

            Dim sWeekDayPlan As String = "[W]"
            If YPItem.EventIsDayplan = True Then
                sWeekDayPlan = "[D]"
            End If
            ' The top-left tag tells the entry kind apart even when the item is selected and
            ' yellow.
            g.DrawString(sWeekDayPlan, EventFont, System.Drawing.Brushes.White, x, y)

        Next
        EventFont.Dispose()

    End Sub

    Private Sub PaintRule(ByVal g As Graphics)

    End Sub

#End Region

#Region "Mouse Convert"

    ''' <summary>
    ''' Converts a panel pixel distance into unzoomed units; CentiToPixel is its inverse, so both
    ''' must change together.
    ''' </summary>
    Private Function PixelToCenti(ByVal px As Single) As Single
        Return px / Me.Zoom
    End Function

    Private Function CentiToPixel(ByVal cm As Single) As Single
        Return cm * Me.Zoom
    End Function

#End Region

#Region "Dragdrop User"
    Private Sub pDraw_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pDraw.DragEnter
        ' Only list-view items whose Tag is a day, week or year plan are accepted; any other data
        ' leaves the effect untouched.
        If e.Data.GetDataPresent(GetType(System.Windows.Forms.ListViewItem)) Then
            Dim LVI1 As ListViewItem = e.Data.GetData(GetType(ListViewItem))
            If LVI1 Is Nothing Then Exit Sub
            If TypeOf LVI1.Tag Is TDayplan Or _
                TypeOf LVI1.Tag Is TWeekplan Or _
                TypeOf LVI1.Tag Is TYearplan Then

                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    Private Sub pDraw_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pDraw.DragOver
        If e.Data.GetDataPresent(GetType(System.Windows.Forms.ListViewItem)) Then
            Dim LVI1 As ListViewItem = e.Data.GetData(GetType(ListViewItem))
            If LVI1 Is Nothing Then Exit Sub

            If TypeOf LVI1.Tag Is TWeekplan Or _
                TypeOf LVI1.Tag Is TDayplan Or _
                TypeOf LVI1.Tag Is TYearplan Then
                e.Effect = DragDropEffects.Copy
                Dim pt As Point = Me.pDraw.PointToClient(New Point(e.X, e.Y))
                ' Updating CursorDate while dragging shows the target date in the header before
                ' the drop.
                Me.CursorDate = Me.GetDateFromCursor(pt.X, pt.Y)
                Me.pDraw.Refresh()
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    Private Sub pDraw_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pDraw.DragDrop
        If e.Data.GetDataPresent(GetType(System.Windows.Forms.ListViewItem)) Then
            Dim LVI1 As ListViewItem = e.Data.GetData(GetType(ListViewItem))
            If LVI1 Is Nothing Then Exit Sub

            If TypeOf LVI1.Tag Is TYearplan Then
                ' Dropping a year plan replaces the one shown; its existing items are painted as
                ' they are.
                Me.AktYearPlan = CType(LVI1.Tag, TYearplan)
            ElseIf TypeOf LVI1.Tag Is TWeekplan Then
                ' Day and week plans need a year plan to go into, so they are ignored until one is
                ' shown.
                If Me.AktYearPlan Is Nothing Then Exit Sub
                Me.DeSelectAll()
                Dim Wpl As TWeekplan = CType(LVI1.Tag, TWeekplan)
                Dim P1 As Point = Me.pDraw.PointToClient(New Point(e.X, e.Y))
                Dim DT As DateTime = Me.GetDateFromCursor(P1.X, P1.Y)
                Me.CursorDate = DT
                ' A drop outside the grid or on an impossible day gives the default date, and no
                ' item is added.
                If Me.CursorDate.Year >= 2000 Then
                    Dim NewYPItem As New TYearPlanItem
                    NewYPItem.EventIsDayplan = False
                    NewYPItem.Daynumber = Me.CursorDate.Day
                    NewYPItem.MonthNumber = Me.CursorDate.Month
                    NewYPItem.EventGUID = Wpl.GUID
                    NewYPItem.EventName = Wpl.Name
                    ' The new item starts selected after DeSelectAll, so it alone can be removed
                    ' or reached by the context menu right away.
                    NewYPItem.Selected = True
                    Me.AktYearPlan.Items.Add(NewYPItem)
                End If

            ElseIf TypeOf LVI1.Tag Is TDayplan Then
                If Me.AktYearPlan Is Nothing Then Exit Sub
                Me.DeSelectAll()
                Dim DPlan As TDayplan = CType(LVI1.Tag, TDayplan)
                Dim P1 As Point = Me.pDraw.PointToClient(New Point(e.X, e.Y))
                Dim DT As DateTime = Me.GetDateFromCursor(P1.X, P1.Y)
                Me.CursorDate = DT
                If Me.CursorDate.Year >= 2000 Then
                    Dim NewYPItem As New TYearPlanItem
                    NewYPItem.EventIsDayplan = True
                    NewYPItem.Daynumber = Me.CursorDate.Day
                    NewYPItem.MonthNumber = Me.CursorDate.Month
                    NewYPItem.EventGUID = DPlan.GUID
                    NewYPItem.EventName = DPlan.Name
                    NewYPItem.Selected = True
                    Me.AktYearPlan.Items.Add(NewYPItem)
                End If
            End If
            Me.pDraw.Refresh()
        End If
    End Sub
#End Region

#Region "Mouse User"

    Private Sub pDraw_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseDown
        ' Stored for every button so a right-drag pan measures its first step from the press
        ' point.
        Me.mmx = e.X
        Me.mmy = e.Y
        Me.LastFoundItem = Nothing
        Me.CanMove = False


        ' A left press clears every selection and selects at most the first item on the clicked
        ' date; a right press keeps the current selection for the context menu.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Me.DeSelectAll()
            Me.LastFoundItem = Me.FindItemFromCursor(e.X, e.Y)

            If Me.LastFoundItem IsNot Nothing Then
                Me.LastFoundItem.Selected = True
                Me.CanMove = True
            End If
        End If

        Me.pDraw.Refresh()

    End Sub

    Private Sub pDraw_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseMove
        Me.pDraw.Focus()

        ' Recomputed on every move so the header date follows the cursor and a held item knows its
        ' target date.
        Me.CursorDate = Me.GetDateFromCursor(e.X, e.Y)

        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim DX As Single = e.X - Me.mmx
            Me.mmx = e.X
            Dim DY As Single = e.Y - Me.mmy
            Me.mmy = e.Y

            ' The pixel delta is divided by Zoom so the grid moves exactly with the mouse at any
            ' zoom.
            Me.ViewLeft += Me.PixelToCenti(DX)
            Me.ViewTop += Me.PixelToCenti(DY)

            Me.pDraw.Refresh()

        End If

        If e.Button = Windows.Forms.MouseButtons.Left And Me.CanMove = True Then
            If Me.LastFoundItem IsNot Nothing Then
                ' Off-grid or impossible dates are skipped, so the item stays on its last valid
                ' day.
                If Me.CursorDate.Year >= 2000 Then
                    Me.LastFoundItem.Daynumber = Me.CursorDate.Day
                    Me.LastFoundItem.MonthNumber = Me.CursorDate.Month
                End If
            End If
        End If

        Me.pDraw.Refresh()

    End Sub

    Private Sub pDraw_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' The menu only opens over an item that is already selected, i.e. one chosen earlier
            ' by a left click or a drop.
            Dim YPitem As TYearPlanItem = Me.FindItemFromCursor(e.X, e.Y)
            If YPitem IsNot Nothing Then
                If YPitem.Selected Then
                    Me.CM1.Show(Control.MousePosition)
                End If
            End If
        End If
    End Sub

    Private Sub pDraw_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseWheel
        If Me.HasFocus = False Then Exit Sub

        ' Visible width and height in unzoomed units before the zoom step, compared with the
        ' values after it.
        Dim oW As Single = Me.PixelToCenti(Me.pDraw.Width)
        Dim oH As Single = Me.PixelToCenti(Me.pDraw.Height)

        If e.Delta > 0 Then
            Me.Zoom += 0.1F
            If Me.Zoom > 4 Then Me.Zoom = 4
        Else
            Me.Zoom -= 0.1F
            If Me.Zoom < 0.8F Then Me.Zoom = 0.8F
        End If

        Dim nW As Single = Me.PixelToCenti(Me.pDraw.Width)
        Dim nH As Single = Me.PixelToCenti(Me.pDraw.Height)
        Dim dX As Single = nW - oW
        Dim dY As Single = nH - oH
        ' Shifts the view by the change in visible size; e.g. an 800-pixel panel going from zoom 1
        ' to 1.1 shrinks from 800 to about 727 units, moving ViewLeft by about -73.
        Me.ViewLeft += dX
        Me.ViewTop += dY

        Me.pDraw.Refresh()

    End Sub

    Private Sub pDraw_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pDraw.MouseEnter
        Me.HasFocus = True
    End Sub

    Private Sub pDraw_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pDraw.MouseLeave
        Me.HasFocus = False
    End Sub

    ''' <summary>
    ''' Inverts the cell layout: removes zoom and pan, then scales by 31 columns and 12 rows. For a
    ''' 620-pixel panel at zoom 1 with no pan, x = 45 gives Int(31 / 620 * 45) + 1 = Int(2.25) + 1 =
    ''' day 3.
    ''' </summary>
    Private Function GetDateFromCursor(ByVal x As Single, ByVal y As Single) As DateTime

        ' Nothing for a DateTime is its default value (year 1), which callers detect with the Year
        ' >= 2000 test.
        If Me.AktYearPlan Is Nothing Then Return Nothing

        Dim dx As Single = PixelToCenti(x) - Me.ViewLeft
        Dim dy As Single = PixelToCenti(y) - Me.ViewTop

        Dim CalcWidth As Single = Me.pDraw.Width
        Dim CalcHeight As Single = Me.pDraw.Height

        Dim nDay As Integer = Int(31 / CalcWidth * dx) + 1
        Dim nMonth As Integer = Int(12 / CalcHeight * dy) + 1

        If nDay < 1 Then Return Nothing
        If nDay > 31 Then Return Nothing

        If nMonth < 1 Then Return Nothing
        If nMonth > 12 Then Return Nothing

        ' The text check rejects day numbers the month lacks before the DateTime constructor could
        ' throw on them.
        Dim sDate As String = Format(nDay, "00") & "." & Format(nMonth, "00") & "." & AktYearPlan.Yearnumber
        If IsDate(sDate) Then
            Return New DateTime(Me.AktYearPlan.Yearnumber, nMonth, nDay)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Clears the flag on every item; does nothing while no year plan is shown.
    ''' </summary>
    Private Sub DeSelectAll()
        If Me.AktYearPlan Is Nothing Then Exit Sub
        For Each item As TYearPlanItem In Me.AktYearPlan.Items
            item.Selected = False
        Next
    End Sub

    ''' <summary>
    ''' Returns the first item in list order whose day and month match the date under the point, or
    ''' Nothing.
    ''' </summary>
    Private Function FindItemFromCursor(ByVal x As Single, ByVal y As Single) As TYearPlanItem
        Dim DT As DateTime = Me.GetDateFromCursor(x, y)
        ' This check also covers the no-plan case, since GetDateFromCursor returns the default
        ' date then, so AktYearPlan is never read while Nothing.
        If DT.Year < 2000 Then Return Nothing

        For Each item As TYearPlanItem In Me.AktYearPlan.Items
            If item.Daynumber = DT.Day And item.MonthNumber = DT.Month Then
                Return item
            End If
        Next

        Return Nothing
    End Function

#End Region

    Private Sub RemoveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveToolStripMenuItem.Click
        If Me.AktYearPlan Is Nothing Then Exit Sub
        ' Selected items are collected first so Items is not changed while it is being enumerated.
        Dim lstRemove As New List(Of TYearPlanItem)
        For Each YPI As TYearPlanItem In Me.AktYearPlan.Items
            If YPI.Selected Then
                lstRemove.Add(YPI)
            End If
        Next

        ' One selected item is removed without asking; with none selected nothing is removed and
        ' the panel just repaints.
        If lstRemove.Count > 1 Then
            If MsgBox("Remove all selected ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                Exit Sub
            End If
        End If

        For Each YPI As TYearPlanItem In lstRemove
            Me.AktYearPlan.Items.Remove(YPI)
        Next

        Me.pDraw.Refresh()

    End Sub
End Class
