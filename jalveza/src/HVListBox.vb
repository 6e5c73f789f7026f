' Draws rows of image items that scroll vertically as a whole and horizontally row by row, and
' turns left-button drags and clicks into scrolling, selection, drag-and-drop and the ClickOnIcon
' event. Each row is a HVListBoxHorizontalArea that holds its own horizontal offsets, while the
' control keeps the vertical offsets and remembers the row under the last press in MemArea.
' MouseDown picks the row and item. MouseMove fixes a drag to one axis after 10 pixels and feeds
' deltas through MoveToXPos or MoveToYPos into Approche, which clamps and repaints. MouseUp treats
' a press without any scroll step as a click.
Imports System.Drawing.Drawing2D

Public Class HVListBox
	Private lstHorArea As New List(Of HVListBoxHorizontalArea)
	''' <summary>
	''' While this is True, Paint draws nothing, so callers can add many rows and items and repaint
	''' once on Unlock.
	''' </summary>
	Private Locket As Boolean = False

	''' <summary>
	''' Vertical scroll offset in pixels, subtracted from every row's top; only Approche sets it, as
	''' the negated AktPositionY.
	''' </summary>
	Private ViewTop As Single = 0

	Public Property HeaderHeight As Single = 15
	Public Property FoodHeight As Single = 25

	Private LockHor As Boolean = False
	Private LockVer As Boolean = False

	Private Beschleunigen As Boolean = False

	''' <summary>
	''' Row under the last mouse press, or Nothing; MouseMove, MouseUp and Approche change only this
	''' row's horizontal state.
	''' </summary>
	Private MemArea As HVListBoxHorizontalArea = Nothing
	Private MemX As Single = 0
	Private MemY As Single = 0
	''' <summary>
	''' Once a drag passes 10 pixels these flags fix it to one axis until MouseUp clears them.
	''' </summary>
	Private CanMoveX As Boolean
	Private CanMoveY As Boolean
	Private SollYPos As Single
	Private SollPositionY As Single = 0
	Private AktPositionY As Single = 0
	''' <summary>
	''' Set by every scroll step so that MouseUp does not treat the end of a drag as a click.
	''' </summary>
	Private HasMove As Boolean = False

	Public Property DefaultItemWidth As Single = 80
	Public Property DefaultItemHeight As Single = 80

	Public Event ClickOnIcon(sender As Object, Area As HVListBoxHorizontalArea, Item As HVListBoxItem)

	''' <summary>
	''' Built from the control's font when the control is created, so later changes to Font do not
	''' reach it.
	''' </summary>
	Public Property HeaderFont As Font = New Font(Me.Font.FontFamily, Me.Font.Size)

	Public Property LockVerticalMove As Boolean = False
	Public Property LockHorizontalMove As Boolean = False
	Public Property TextAlign As ContentAlignment = ContentAlignment.BottomCenter
	Public Property ClickMode As Boolean = False

	Public Sub New()

		' Dieser Aufruf ist für den Designer erforderlich.
		InitializeComponent()

		' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

	End Sub

	Private Sub HVListBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load

	End Sub

	Public Sub Clear()
		lstHorArea.Clear()
	End Sub

	Public Sub Lock()
		Locket = True
	End Sub

	Public Sub Unlock()
		Locket = False
		Me.Refresh()
	End Sub

	Public Sub DeSelectAll()
		For Each A As HVListBoxHorizontalArea In lstHorArea
			For Each I As HVListBoxItem In A.Items
				I.Selected = False
			Next
		Next
	End Sub

	Public Function AddHorizontalArea(Text As String, Key As String) As HVListBoxHorizontalArea
		Dim NewArea As New HVListBoxHorizontalArea
		NewArea.Text = Text
		NewArea.Key = Key
		lstHorArea.Add(NewArea)
		Return NewArea
	End Function

	Public Sub AddHorizontalArea(lstAreas As List(Of HVListBoxHorizontalArea))
		For Each Area As HVListBoxHorizontalArea In lstAreas
			lstHorArea.Add(Area)
		Next
	End Sub

	Public Function GetHorizontalArea(Key As String) As HVListBoxHorizontalArea
		For Each A As HVListBoxHorizontalArea In lstHorArea
			' Keys compare without regard to case, and the first match wins if keys repeat.
			If A.Key.ToUpper = Key.ToUpper Then Return A
		Next
		Return Nothing
	End Function

	Public Property HorizontalMargin As Single = 5
	Public Property HorizontalDistance As Single = 0
	Private Sub HVListBox_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
		If Locket Then Exit Sub

		e.Graphics.CompositingQuality = CompositingQuality.HighQuality
		e.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
		e.Graphics.SmoothingMode = SmoothingMode.HighQuality
		e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

		' Rows are stacked at a fixed pitch of item height plus header plus FoodHeight, 80 + 15 +
		' 25 = 120 by default, whether or not they are drawn.
		Dim AktPosY As Single = 0
		For Each A As HVListBoxHorizontalArea In lstHorArea
			Dim AY As Single = AktPosY - ViewTop
			Dim AY2 As Single = AY + DefaultItemHeight
			If AY2 > 0 And AY < Me.Height Then

				' PaintArea reads only the left and top of this rectangle.
				Dim AP As New RectangleF(HorizontalMargin, AY, Me.Width - (2 * HorizontalMargin), AY2)
				Using HB As New SolidBrush(Me.ForeColor)
					e.Graphics.DrawString(A.Text, HeaderFont, HB, 10, AY)
				End Using
				PaintArea(e.Graphics, A, AP)

			End If
			AktPosY += (DefaultItemHeight + HeaderHeight + FoodHeight)
		Next

	End Sub

	Private Sub PaintArea(g As Graphics, Area As HVListBoxHorizontalArea, Location As RectangleF)
		Dim PosX As Single = Location.Left
		Dim PosY As Single = Location.Top
		For Each Item As HVListBoxItem In Area.Items
			' Each cell starts one item width plus HorizontalDistance after the previous one and
			' is shifted left by the row's ViewLeft.
			Dim IPX As Single = PosX - Area.ViewLeft
			Dim IPY As Single = PosY + HeaderHeight
			Dim W As Single = DefaultItemWidth
			Dim H As Single = DefaultItemHeight

			' The image fills 80 percent of the cell, centred: an 80 by 80 cell gives a 64-pixel
			' image, 8 pixels in from each side.
			Dim ImW As Single = W * 0.8
			Dim ImH As Single = H * 0.8

			Dim ImX As Single = IPX + ((W / 2) - (ImW / 2))
			Dim ImY As Single = IPY + ((H / 2) - (ImH / 2))

			' A missing image is replaced with a resource image, and the replacement is stored on
			' the item itself.
			If Item.ItemImage Is Nothing Then Item.ItemImage = My.Resources.CueButton

			If Item.Selected Then
				' A selected item gets a glow 35 percent of the cell wider on each side (28 pixels
				' for an 80-pixel cell), an image enlarged by a third of that, and text 5 points
				' larger set 0.1625 of the cell height (13 pixels) below the image.
				Dim A As Single = DefaultItemWidth / 100 * 35
				Dim AH As Single = DefaultItemHeight / 100 * 35
				Using Glow As Image = My.Resources.Resources.btn_glow
					g.DrawImage(Glow, ImX - A, ImY - AH, ImW + (A * 2), ImH + (AH * 2))
				End Using

				g.DrawImage(Item.ItemImage, ImX - (A / 3), ImY - (AH / 3), ImW + ((A / 3) * 2), ImH + ((AH / 3) * 2))


				Dim F As New Font(Me.Font.FontFamily, Me.Font.Size + 5)
				Dim ms As SizeF = g.MeasureString(Item.Text, F)
				Dim TextX As Single = IPX + ((W / 2) - (ms.Width / 2))
				Dim TextY As Single = ImY + ImH + (0.1625 * DefaultItemHeight)
				If TextAlign = ContentAlignment.BottomCenter Then
					TextX = TextX : TextY = TextY
				ElseIf TextAlign = TextAlign.MiddleCenter Then
					' MiddleCenter centres the text vertically on the image; any other alignment
					' keeps the position below the image.
					TextX = TextX : TextY = ImY + (ImH / 2) - (ms.Height / 2)
				End If

				Using TB As New SolidBrush(Me.ForeColor)
					g.DrawString(Item.Text, F, TB, TextX, TextY)
				End Using
				F.Dispose()
			Else

				g.DrawImage(Item.ItemImage, ImX, ImY, ImW, ImH)
				Dim ms As SizeF = g.MeasureString(Item.Text, Me.Font)
				Dim TextX As Single = IPX + ((W / 2) - (ms.Width / 2))
				Dim TextY As Single = ImY + ImH + 3
				If TextAlign = ContentAlignment.BottomCenter Then
					TextX = TextX : TextY = TextY
				ElseIf TextAlign = TextAlign.MiddleCenter Then
					TextX = TextX : TextY = ImY + (ImH / 2) - (ms.Height / 2)
				End If
				' Unselected text is clipped to the image width plus HorizontalDistance and one
				' line of height.
				g.SetClip(New RectangleF(ImX - (HorizontalDistance / 2), TextY - 1, ImW + HorizontalDistance, ms.Height))
				Using TB As New SolidBrush(Me.ForeColor)
					g.DrawString(Item.Text, Me.Font, TB, TextX, TextY)
				End Using
				g.ResetClip()

			End If

			PosX += (DefaultItemWidth + HorizontalDistance)
		Next

		' Content width here counts items only, without HorizontalDistance, the same measure
		' Approche uses for its right limit.
		PaintHScrollBar(g, Area.ViewLeft, Area.Items.Count * DefaultItemWidth, PosY + HeaderHeight + DefaultItemHeight + 15)

	End Sub

	Private Sub PaintHScrollBar(g As Graphics, Value As Single, MaxValue As Single, PosY As Single)
		' The thumb length is Width squared over content width: a width of 400 and content of 800
		' give 50 percent and a 200-pixel thumb, whose left edge moves (400 - 200) / (800 - 400) =
		' 0.5 pixel per pixel of Value. When the content fits, MaxValue becomes Width and the
		' thumb spans the whole control at 0.
		Dim VsbHeight As Single = Me.Width
		If MaxValue < VsbHeight Then MaxValue = VsbHeight

		Dim PrzVsbHeight As Single = (100 / MaxValue) * VsbHeight
		Dim PAbsSchalterMasse As Single = (VsbHeight / 100) * PrzVsbHeight

		Dim SchalterPos As Single
		If MaxValue > Me.Width Then SchalterPos = ((VsbHeight - PAbsSchalterMasse) / (MaxValue - Me.Width)) * Value
		Using SB As New SolidBrush(Color.FromArgb(30, Color.DarkBlue))
			g.FillRectangle(SB, SchalterPos, PosY - 3, PAbsSchalterMasse, 8)
		End Using
	End Sub

	Private Function FindArea(MouseY As Single) As HVListBoxHorizontalArea
		Dim AktPosY As Single = 0
		For Each A As HVListBoxHorizontalArea In lstHorArea
			Dim AY As Single = AktPosY - ViewTop
			' Hit testing uses the full row pitch with inclusive bounds, so a point on a boundary
			' belongs to the upper row.
			Dim AY2 As Single = AY + DefaultItemHeight + HeaderHeight + FoodHeight
			If MouseY >= AY And MouseY <= AY2 Then
				Return A
			End If
			AktPosY += (DefaultItemHeight + HeaderHeight + FoodHeight)
		Next
		Return Nothing
	End Function

	''' <summary>
	''' The index comes from the scrolled position less the left margin; with ViewLeft 100, MouseX 70,
	''' HorizontalMargin 5 and a step of 80, 165 / 80 gives item 2.
	''' </summary>
	Private Function FindItem(Area As HVListBoxHorizontalArea, MouseX As Single) As HVListBoxItem
		Dim Idx As Integer

		Dim AbsX As Single = Area.ViewLeft + MouseX - HorizontalMargin
		' Int floors, so a press left of the margin gives a negative index and Nothing.
		Idx = Int(AbsX / (DefaultItemWidth + HorizontalDistance))

		If Idx >= 0 And Idx <= Area.Items.Count - 1 Then
			Return Area.Items(Idx)
		End If

		Return Nothing
	End Function

	Private Sub HVListBox_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
		MemArea = Nothing
		' MemY is kept even when no row is hit, so a vertical drag can start outside the rows.
		MemY = e.Y
		Dim HArea As HVListBoxHorizontalArea = FindArea(e.Y)
		If HArea Is Nothing Then Exit Sub

		MemArea = HArea
		MemX = e.X
		LockHor = False
		LockVer = False

		Dim FItem As HVListBoxItem = FindItem(MemArea, e.X)
		If Not FItem Is Nothing Then
			' Pressing an already selected item locks both axes so the drag does not scroll;
			' outside ClickMode it also starts a drag-and-drop of the item, which blocks until the
			' drop ends.
			If FItem.Selected Then
				LockHor = True
				LockVer = True
				If Not ClickMode Then DoDragDrop(FItem, DragDropEffects.Move)
			Else
				' In ClickMode the item is highlighted at once, and MouseUp clears it again.
				If ClickMode Then FItem.Selected = True : Me.Refresh()
			End If
		End If
	End Sub

	Private Sub HVListBox_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove

		If e.Button = MouseButtons.Left Then
			Dim DiffY As Single = e.Y - MemY
			' Thresholds are measured from the press point, because MemY and MemX move only after
			' a scroll step; the first step therefore carries the whole distance, for example 11
			' pixels.
			If Math.Abs(DiffY) > 10 And CanMoveX = False Then
				CanMoveY = True : LockHor = True
			End If
			If CanMoveY And LockVer = False And LockVerticalMove = False Then
				MoveToYPos(DiffY)
				MemY = e.Y
				Exit Sub
			End If

			If MemArea Is Nothing Then Exit Sub

			Dim DiffX As Single = e.X - MemX
			If Math.Abs(DiffX) > 10 Then
				CanMoveX = True : LockVer = True
			End If
			' Horizontal scrolling needs the row unlocked by a vertical drag or by a press on a
			' selected item.
			If CanMoveX And LockHor = False And CanMoveY = False And LockHorizontalMove = False Then
				MoveToXPos(DiffX)
				MemX = e.X
			End If
		End If
	End Sub

	Private Sub HVListBox_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp
		If e.Button = MouseButtons.Left Then
			If HasMove = False Then
				If Not MemArea Is Nothing Then
					' The item is looked up at the release point, but within the row that was
					' pressed.
					Dim FItem As HVListBoxItem = FindItem(MemArea, e.X)
					If Not FItem Is Nothing Then
						DeSelectAll()
						If Not ClickMode Then FItem.Selected = True
						RaiseEvent ClickOnIcon(Me, MemArea, FItem)
					End If
				End If
			End If
		End If
		If ClickMode Then DeSelectAll()
		CanMoveX = False
		CanMoveY = False
		HasMove = False
		Me.Refresh()
	End Sub

	Private Sub MoveToXPos(DiffX As Single)
		If MemArea Is Nothing Then Exit Sub
		' Dragging right raises the target and so lowers ViewLeft, which moves the content with
		' the pointer.
		MemArea.SollPositionX += DiffX

		Approche(Nothing, Nothing)
		HasMove = True
	End Sub

	Private Sub MoveToYPos(DiffY As Single)
		SollPositionY += DiffY
		Approche(Nothing, Nothing)
		HasMove = True
	End Sub

	Private Sub Approche(sender As Object, e As EventArgs)

		' The current positions jump straight to the targets, and the view offsets are their
		' negations.
		AktPositionY = SollPositionY

		ViewTop = -AktPositionY

		' The clamps write only the targets, so an overshoot painted now is pulled back on the
		' next call; there is no lower limit for vertical scrolling.
		If ViewTop < 0 Then
			SollPositionY = 0
		End If

		Dim MaxValue As Single = 0
		If Not MemArea Is Nothing Then

			MemArea.AktPositionX = MemArea.SollPositionX
			MemArea.ViewLeft = -MemArea.AktPositionX

			If MemArea.ViewLeft < 0 Then
				MemArea.SollPositionX = 0
			End If

			' Right limit: 10 items of 80 in a 400-pixel control give 400, so a ViewLeft of 450
			' sets the target to -400.
			MaxValue = MemArea.Items.Count * DefaultItemWidth - Me.Width

			If MaxValue < 0 Then
				MaxValue = 0
			End If

			If MemArea.ViewLeft > MaxValue Then
				MemArea.SollPositionX = -MaxValue
			End If

		End If

		Me.Refresh()

	End Sub

	Private Sub HVListBox_Resize(sender As Object, e As EventArgs) Handles Me.Resize

	End Sub
End Class

Public Class HVListBoxHorizontalArea
	''' <summary>
	''' Holds one row's items together with its own horizontal target, current position and view
	''' offset, which HVListBox updates through Friend access.
	''' </summary>
	Private lstItem As New List(Of HVListBoxItem)

	Friend Property AktPositionX As Single = 0
	Friend Property SollPositionX As Single = 0
	Friend Property ViewLeft As Single = 0
	Public Property Text As String = ""
	Public Property Key As String = ""
	Public Property Path As String = ""

	Public Function AddItem(Text As String, ItemImage As Image, Key As String) As HVListBoxItem
		Dim NewItem As New HVListBoxItem
		NewItem.ItemImage = ItemImage
		NewItem.Text = Text
		NewItem.Key = Key
		lstItem.Add(NewItem)
		Return NewItem
	End Function

	''' <summary>
	''' Returns the internal list itself, so changes made through it change the row.
	''' </summary>
	Public ReadOnly Property Items As List(Of HVListBoxItem)

		Get
			Return lstItem
		End Get
	End Property

	Private TTimer As New Timer
	Private Speed As Single = 0
End Class

Public Class HVListBoxItem
	Public Property Text As String
	Public Property ItemImage As Image
	Public Property Key As String
	''' <summary>
	''' Selected items are painted with a glow and larger text, and pressing a selected item starts
	''' drag-and-drop instead of scrolling.
	''' </summary>
	Public Property Selected As Boolean
	Public Property Tag As Object
End Class
