' Shows a week plan as day rows against a 24-hour timeline, and lets the user fill those rows by
' drag and drop. A TWeekplan dropped from a list view becomes the plan on display. A TDayplan
' dropped onto a row writes its GUID and name into that TWeekplanItem. Painting looks each row's
' GUID up in PROJECT.Effects and draws the day plan's items as coloured bars. GetDestinationItem
' repeats the paint layout for hit testing, so the two must keep the same margins. A right-click
' stores the row under the pointer for the Remove menu item.
Imports FennoZa
Public Class frmWeekPlan
    ''' <summary>
    ''' Stays Nothing until a week plan is dropped. Painting and hit testing both check for Nothing
    ''' first.
    ''' </summary>
    Dim AktWeekPlan As TWeekplan

    Public Sub New()

        InitializeComponent()
        AddHandler Common.ENGINE.UserKeyDown, AddressOf UserKeyDown
        ' Without AllowDrop the panel raises none of the drag events handled below.
        pDraw.AllowDrop = True
    End Sub

    ''' <summary>
    ''' Set by the mouse entering and leaving the panel.
    ''' </summary>
    Dim HasFocus As Boolean = False
    Private Sub UserKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    End Sub

    Private Sub pDraw_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pDraw.Paint
        If AktWeekPlan Is Nothing Then
            PaintPleaseDrop(e.Graphics)
            Exit Sub
        End If

        ' Dividing by BaseSF and multiplying back gives the original value, since x / 0.5 * 0.5 =
        ' x. So every size below is its plain literal: fonts of 12 and 8, a left margin of 150 and
        ' a top margin of 50.
        Const BaseSF As Single = 0.5F

        Dim f As New Font(Font.FontFamily, 12 / BaseSF * BaseSF)
        Dim SmallF As New Font(Font.FontFamily, 8 / BaseSF * BaseSF)
        Dim b As New SolidBrush(Color.White)

        e.Graphics.DrawString(AktWeekPlan.Name, SmallF, Brushes.White, 5, 5)

        Dim LeftTimeLine As Single = 150 / BaseSF * BaseSF
        Dim TopTimeLine As Single = 50 / BaseSF * BaseSF
        Dim ItemWidth As Single = pDraw.Width - LeftTimeLine - 30 / BaseSF * BaseSF
        ' Each row gets an equal share of the height below the timeline, less a 10 pixel gap. With
        ' a height of 750 and 7 items, each slot is 100 and each row is 90.
        Dim ItemHight As Single = (pDraw.Height - TopTimeLine) / (AktWeekPlan.Items.Count) - 10 / BaseSF * BaseSF
        For i As Integer = 0 To 23 Step 1
            ' Hour ticks split the row width into 24 parts. With an ItemWidth of 820, hour 6 lands
            ' at 820/24*6 + 150 = 355.
            Dim X As Single = ItemWidth / 24 / BaseSF * BaseSF * i + LeftTimeLine
            Dim Y As Single = 10 / BaseSF * BaseSF

            ' The label is the first five characters of the TimeCode text for hour i at 25 frames
            ' per second.
            Dim s As String = Strings.Left(New TimeCode(i, 0, 0, 0, 25).ToString, 5)
            Dim t As SizeF = e.Graphics.MeasureString(s, SmallF)
            e.Graphics.DrawString(s, SmallF, Brushes.White, X - t.Width / 2, Y)
            e.Graphics.DrawLine(Pens.SlateGray, X, Y + t.Height, X, pDraw.Height)
        Next

        ' WeekdayName follows the current culture, so the culture is switched here to get English
        ' day names. It is set back to de-DE after the loop.
        My.Application.ChangeCulture("en-GB")
        For Each i As TWeekplanItem In AktWeekPlan.Items
            ' A row's position comes from its index in Items, and the same index picks the weekday
            ' label.
            Dim j As Integer = AktWeekPlan.Items.IndexOf(i)

            Dim Y As Single = (pDraw.Height - TopTimeLine) / (AktWeekPlan.Items.Count) * (j) + TopTimeLine
            ' With Monday as the first day, j + 1 maps row 0 to Monday and row 6 to Sunday.
            Dim s As String = WeekdayName(j + 1, False, FirstDayOfWeek.Monday)
            Dim SM As SizeF = e.Graphics.MeasureString(s, f)
            Dim X As Single = LeftTimeLine - SM.Width
            e.Graphics.DrawString(s, f, b, X - 10, Y)

            Dim ItemBounds As RectangleF = New RectangleF(LeftTimeLine, Y, ItemWidth, ItemHight)
            Dim ItemBrush As New SolidBrush(Color.FromArgb(240, 60, 70, 80))
            e.Graphics.FillRectangle(ItemBrush, ItemBounds)
            ItemBrush.Dispose()

            ' An empty GUID marks a row with no day plan. A GUID with no matching effect also
            ' draws no bars.
            If i.DayplanGUID <> "" Then
                Dim tmpDayPlan As TDayplan = GetDayplan(i.DayplanGUID)
                If tmpDayPlan IsNot Nothing Then
                    DrawDayPlanEvents(e.Graphics, tmpDayPlan, ItemBounds)
                End If
            End If
        Next
        My.Application.ChangeCulture("de-DE")
        f.Dispose()
        SmallF.Dispose()
        b.Dispose()
    End Sub

    Private Sub PaintPleaseDrop(ByVal g As Graphics)
        Dim f As New Font(Font.FontFamily, 26)
        Dim s As String = "Please drop weekplan from library!"
        Dim SM As SizeF = g.MeasureString(s, f)
        Dim X As Single = pDraw.Width / 2 - SM.Width / 2
        Dim Y As Single = pDraw.Height / 2 - SM.Height / 2
        g.DrawString(s, f, Brushes.SlateBlue, X, Y)
        f.Dispose()
    End Sub

    Private Sub DrawDayPlanEvents(ByVal g As Graphics, ByVal DP As TDayplan, ByVal R As RectangleF)
        Dim f As New Font(Font.FontFamily, 14)
        Dim SM As SizeF = g.MeasureString(DP.Name, f)
        Dim b As New SolidBrush(Color.FromArgb(100, Color.White))
        ' The name is drawn before the bars, so bars painted later can cover it. Its alpha of 100
        ' keeps it faint.
        g.DrawString(DP.Name, f, b, R.Left + 5, R.Top + R.Height / 2 - SM.Height / 2)

        For Each i As TDayplanItem In DP.Items
            ' The start is turned into seconds at 25 frames per second. Lenght is added to it
            ' directly, so it is read as seconds on the same scale.
            Dim x As Double = TimeCode.ToSeconds(i.StartBy, 25)
            Dim y As Double = x + i.Lenght

            Dim ItemColor1 As Color = Color.FromArgb(180, 0, 150, 250)
            Dim ItemColor2 As Color = Color.FromArgb(180, 0, 50, 150)

            If i.Counts = "endless" Then
                ItemColor1 = Color.FromArgb(180, 0, 250, 0)
                ItemColor2 = Color.FromArgb(180, 0, 150, 0)
            End If
            ' This check runs after the endless check, so an effect item is red even when its
            ' Counts is endless.
            If i.EventType = TDayplanItemType.Effect Then
                ItemColor1 = Color.FromArgb(180, 250, 0, 0)
                ItemColor2 = Color.FromArgb(180, 150, 0, 0)
            End If

            ' Seconds map linearly onto the row, with 86400 being one day. For a row 864 wide, a
            ' 06:00 start (21600 s) sits 216 pixels right of R.Left.
            Dim p1 As Single = (R.Width / 86400 * x) + R.Left
            Dim p2 As Single = (R.Width / 86400 * y) + R.Left


            Dim ItemLenght As Single = p2 - p1


            ' The bar takes 60% of the row height and is centred in it. A row of 90 gives a bar of
            ' 54 that starts 18 below the row top.
            Dim ItemHight As Single = R.Height * 0.6
            Dim ItemTop As Single = R.Top + R.Height / 2 - ItemHight / 2

            ' Both points share p1, so the gradient runs vertically from the bar's top edge to its
            ' bottom edge.
            Dim ItemBrush As New Drawing2D.LinearGradientBrush( _
                New PointF(p1, ItemTop), _
                New PointF(p1, ItemTop + ItemHight), _
                ItemColor1, ItemColor2)

            g.FillRectangle(ItemBrush, p1, ItemTop, ItemLenght, ItemHight)
            ItemBrush.Dispose()

        Next
        f.Dispose()
        b.Dispose()
    End Sub

    Private Function GetDayplan(ByVal GUID As String) As TDayplan
        'Finden Sie die Effekte anhand der GUID
        For Each i As TBaseEffect In PROJECT.Effects
            ' The loop returns the first effect that has this GUID and is a TDayplan. Other effect
            ' types with the same GUID are passed over.
            If i.GUID = GUID And TypeOf i Is TDayplan Then
                Return CType(i, TDayplan)
            End If
        Next
        Return Nothing
    End Function

    Private Sub pDraw_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pDraw.DragEnter
        ' A drag that carries no ListViewItem leaves e.Effect untouched.
        If e.Data.GetDataPresent(GetType(ListViewItem)) Then
            Dim lvi As ListViewItem = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)
            If lvi Is Nothing Then Exit Sub

            If TypeOf lvi.Tag Is TDayplan Or TypeOf lvi.Tag Is TWeekplan Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    Private Sub pDraw_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pDraw.DragOver
        If e.Data.GetDataPresent(GetType(ListViewItem)) Then
            Dim lvi As ListViewItem = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)
            If lvi Is Nothing Then Exit Sub

            If TypeOf lvi.Tag Is TWeekplan Or TypeOf lvi.Tag Is TDayplan Then
                e.Effect = DragDropEffects.Copy

                If TypeOf lvi.Tag Is TDayplan Then
                    ' e.X and e.Y are screen coordinates. They must be turned into panel
                    ' coordinates before hit testing against the row layout.
                    Dim Dest As Point = pDraw.PointToClient(New Point(e.X, e.Y))
                    Dim DestItem As TWeekplanItem = GetDestinationItem(Dest.X, Dest.Y)
                    If DestItem IsNot Nothing Then
                        e.Effect = DragDropEffects.Copy
                    Else
                        e.Effect = DragDropEffects.None
                    End If

                    ' The panel is repainted on every drag-over event while a day plan is dragged.
                    pDraw.Refresh()
                End If
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    Private Sub pDraw_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pDraw.DragDrop
        If e.Data.GetDataPresent(GetType(ListViewItem)) Then
            Dim lvi As ListViewItem = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)
            If lvi Is Nothing Then Exit Sub

            If TypeOf lvi.Tag Is TWeekplan Then
                ' The plan is taken straight from the item's Tag. Later row edits change that same
                ' object.
                AktWeekPlan = CType(lvi.Tag, TWeekplan)
                pDraw.Refresh()
            ElseIf TypeOf lvi.Tag Is TDayplan Then
                Dim AktDayPlan As TDayplan = CType(lvi.Tag, TDayplan)

                Dim Dest As Point = pDraw.PointToClient(New Point(e.X, e.Y))
                Dim DestItem As TWeekplanItem = GetDestinationItem(Dest.X, Dest.Y)
                ' A day plan dropped outside every row is ignored. Both GUID and name are set here,
                ' as Remove clears both GUID and name.
                If DestItem IsNot Nothing Then
                    DestItem.DayplanGUID = AktDayPlan.GUID
                    DestItem.DayplanName = AktDayPlan.Name
                End If

                pDraw.Refresh()
            End If
        End If

    End Sub


    Dim LastItem As TWeekplanItem

    Private Sub pDraw_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pDraw.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim Item As TWeekplanItem = GetDestinationItem(e.X, e.Y)
            If Item IsNot Nothing Then
                LastItem = Item
                ' MousePosition is in screen coordinates, so the menu opens at the pointer.
                CM1.Show(MousePosition)
            End If
        End If
    End Sub

    Private Function GetDestinationItem(ByVal x As Single, ByVal y As Single) As TWeekplanItem
        If AktWeekPlan Is Nothing Then Return Nothing

        ' These values must match the ones used in pDraw_Paint, where the BaseSF scaling cancels
        ' out. If they differ, drops and right-clicks hit the wrong row.
        Dim LeftTimeLine As Single = 150
        Dim TopTimeLine As Single = 50
        Dim ItemWidth As Single = pDraw.Width - LeftTimeLine - 30
        Dim ItemHight As Single = (pDraw.Height - TopTimeLine) / (AktWeekPlan.Items.Count) - 10
        For j As Integer = 0 To AktWeekPlan.Items.Count - 1 Step 1

            Dim Yt As Single = (pDraw.Height - TopTimeLine) / (AktWeekPlan.Items.Count) * (j) + TopTimeLine
            Dim R As RectangleF = New RectangleF(LeftTimeLine, Yt, ItemWidth, ItemHight)

            ' The edges count as inside. A point in the 10 pixel gap between rows matches no row
            ' and gives Nothing. With a height of 750 and 7 items, y = 345 falls in the gap after
            ' row 2.
            If x >= R.Left And x <= R.Right Then
                If y >= R.Top And y <= R.Bottom Then
                    Return AktWeekPlan.Items(j)
                End If
            End If

        Next
        Return Nothing
    End Function

    Private Sub pDraw_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pDraw.MouseEnter
        HasFocus = True
        ' Taking focus lets the panel receive keyboard input while the pointer is over it.
        pDraw.Focus()
    End Sub

    Private Sub pDraw_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pDraw.MouseLeave
        HasFocus = False
    End Sub

    Private Sub RemoveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveToolStripMenuItem.Click
        ' LastItem is Nothing until a row has been right-clicked. After that it keeps the last row
        ' chosen.
        If LastItem Is Nothing Then Exit Sub
        ' With an empty GUID, painting skips the day plan lookup and the row shows only its
        ' background.
        LastItem.DayplanGUID = ""
        LastItem.DayplanName = ""
        pDraw.Refresh()
    End Sub
End Class
