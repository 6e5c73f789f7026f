''' <summary>
''' A menu control that lists dradatoOrbMenuEntry rows below a head area holding the right-aligned
''' title, over a green gradient. On every paint it sets its own height to fit the rows. If the
''' parent is a ScalePanel, paint and hit-testing both scale the font and head height by the panel's
''' factors, so both compute the same row height. MouseMove turns the pointer Y into a row index,
''' highlights that row unless it is a splitter, and remembers its Key. MouseUp then raises
''' MenuEntryClick with that key. The control starts locked and shows only its background until
''' Unlock is called.
''' </summary>
Public Class dradatoOrbMenu

#Region "Events"
    Public Event MenuEntryClick(ByVal sender As Object, ByVal ClickOnKey As String)
    Public Event LeaveNoEvent(ByVal sender As Object)
#End Region

#Region "public"

#Region "New"
    ''' <summary>Initiates the Control</summary>
    Public Sub New()
        InitializeComponent()
        ' The control starts locked, so paints before Unlock draw only the background.
        Me.Locked = True
        Me.DoubleBuffered = True
    End Sub
#End Region

#Region "Lock"
    ''' <summary>Locks the Menu so that no Update will happen</summary>
    Public Sub Lock()
        Me.Locked = True
    End Sub
#End Region

#Region "Unlock"
    ''' <summary>Unlocks the Menu so that the Menu will be updated and repainted</summary>
    Public Sub Unlock()
        Me.Locked = False
        Me.Refresh()

    End Sub
#End Region

#Region "MenuTitle"
    ''' <summary>Sets or Gets the Menu Title that will be show on the Top of the Menu</summary>
    Public Property MenuTitle As String = "Main Menu"
#End Region

#Region "MenuTitleFont"
    ''' <summary>Sets or Gets the MenuTitleFont of the Menu Title</summary>
    Public Property MenuTitleFont As Font = Me.Font
#End Region

#Region "Item Liste der Entrys"
    ''' <summary>Gets the List of MenuEntrys</summary>
    Public ReadOnly Property Items As List(Of dradatoOrbMenuEntry)
        Get
            ' This returns the same list that paint and hit-testing read, so callers edit entries
            ' in place. Changes show on the next repaint.
            Return Me.lstEntrys
        End Get
    End Property
#End Region

#End Region

#Region "private"

#Region "Events MouseMove"
    Private Sub dradatoOrbMenu_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        ' Highlights are not cleared here; they stay as the last move left them.
        RaiseEvent LeaveNoEvent(Me)
    End Sub

    Private Sub dradatoOrbMenu_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim Scale As Single = 1 '# Den Akuellen Skaliefactor ermitteln
        Dim Headh As Single = Me.HeadAreaHeight
        ' These are reset first, so a pointer over the head, a splitter or past the last row
        ' leaves nothing clickable.
        LastSelectedKey = ""
        CanClick = False
        If Me.Parent IsNot Nothing Then
            If TypeOf Me.Parent Is ScalePanel Then
                Dim P As ScalePanel = Me.Parent
                Scale = P.ScaleFactorX
                Headh = Headh * P.ScaleFactorY
            End If
        End If
        Me.NoHiLighted()


        If e.Y >= Headh Then
            Dim Font2 As New Font(Me.Font.FontFamily, Me.Font.Size * Scale)
            Dim g As Graphics = Me.CreateGraphics
            Dim sizf As SizeF = g.MeasureString("X", Font2)
            g.Dispose() : Font2.Dispose()
            ' Row height is the text height plus AbstandY, matching the step used when painting.
            Dim h = sizf.Height + AbstandY

            Dim PosY As Single = e.Y - Headh
            ' Count cancels out, so this is PosY / h. For example, h = 20 and PosY = 45 give 2.25,
            ' which selects row 2.
            Dim nr As Integer = Int((lstEntrys.Count / (h * lstEntrys.Count)) * PosY)
            ' This rejects positions below the last row.
            If nr >= 0 And nr <= lstEntrys.Count - 1 Then
                If Not lstEntrys(nr).Type = dradatoOrbMenuEntry.dradatoOrbMenuEntryTypes.Splitter Then
                    lstEntrys(nr).IsHightLitet = True
                    LastSelectedKey = lstEntrys(nr).Key
                    CanClick = True
                End If
            End If
        End If
        ' Only the rows, from the head area down, are repainted on hover.
        Me.Invalidate(New Rectangle(0, Int(Headh), Me.Width, Me.Height - Int(Headh)))
    End Sub
#End Region

#Region "Events Mouse"
    Private LastSelectedKey As String = ""
    Private CanClick As Boolean = False
    Private Sub dradatoOrbMenu_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ' The event fires only if the last mouse move landed on a non-splitter row.
        If CanClick = True Then
            RaiseEvent MenuEntryClick(Me, LastSelectedKey)
        End If
    End Sub
#End Region

#Region "Events Paint"
    Private Sub dradatoOrbMenu_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim Scale As Single = 1 '# Den Akuellen Skaliefactor ermitteln
        Dim Headh As Single = Me.HeadAreaHeight
        If Me.Parent IsNot Nothing Then
            If TypeOf Me.Parent Is ScalePanel Then
                Dim P As ScalePanel = Me.Parent
                Scale = P.ScaleFactorX
                Headh = Headh * P.ScaleFactorY
            End If
        End If
        Dim Font2 As New Font(Me.Font.FontFamily, Me.Font.Size * Scale)
        Dim sizf As SizeF = e.Graphics.MeasureString("X", Font2)
        Dim OldHeight As Integer = Me.Height
        ' For example, 4 entries with a text height of 15 and a head of 50 give 4*15 + 50 + 4*5 =
        ' 130.
        Me.Height = (sizf.Height * Me.lstEntrys.Count) + Headh + (Me.lstEntrys.Count * AbstandY)  '# Das Control ReSizen
        ' Under Mono a paint during which the control resizes is thrown away, so it is painted again.
        If Me.Height <> OldHeight Then Me.Invalidate()
        ' i is the top of the current row; it starts just below the head area.
        Dim i As Single = Headh
        FillBackground(e.Graphics)

        ' The background is already drawn, so a locked menu still shows its gradient but no title
        ' or rows.
        If Me.Locked Then Exit Sub '# Wenn Gesperrt, Control nicht zeichnen und so tun als ob... 

        Dim Font1 As New Font(Me.MenuTitleFont.FontFamily, Me.MenuTitleFont.Size * Scale)
        Dim sizT As SizeF = e.Graphics.MeasureString(Me.MenuTitle, Font1)
        ' The title sits AbstandX from the right edge and AbstandY from the top.
        e.Graphics.DrawString(Me.MenuTitle, Font1, New SolidBrush(Me.ForeColor), Me.Width - sizT.Width - AbstandX, AbstandY)


        ' The icon square is 5 pixels smaller than the text height and is drawn 5 pixels below the
        ' row top.
        Dim sIC As New SizeF(sizf.Height - 5, sizf.Height - 5)

        For Each item As dradatoOrbMenuEntry In lstEntrys
            Dim X1 As Single = AbstandX
            ' Text always starts after the icon column, even without an image, so all labels line
            ' up.
            Dim X2 As Single = X1 + AbstandX + sIC.Width

            If item.Type = dradatoOrbMenuEntry.dradatoOrbMenuEntryTypes.Text Then
                If Not item.Image Is Nothing Then e.Graphics.DrawImage(item.Image, X1, i + 5, sIC.Width, sIC.Height)
                e.Graphics.DrawString(item.Text, Font2, New SolidBrush(Me.ForeColor), X2, i)

            ElseIf item.Type = dradatoOrbMenuEntry.dradatoOrbMenuEntryTypes.Splitter Then
                Dim pen As New Pen(New SolidBrush(Color.FromArgb(3, 117, 19)), 2)
                ' The splitter line runs through the vertical middle of the row, inset by AbstandX
                ' on both sides.
                e.Graphics.DrawLine(pen, AbstandX, i + (sizf.Height / 2), Me.Width - AbstandX, i + (sizf.Height / 2))

            End If

            If item.IsHightLitet Then '# Highlight
                Dim soli As New SolidBrush(Color.FromArgb(100, 4, 220, 30))
                ' The translucent highlight is drawn after the row content, so it tints the text
                ' and icon.
                e.Graphics.FillRectangle(soli, 0, i, Me.Width, sizf.Height)
            End If

            ' This advances by the same row height the hit-test divides by.
            i = i + sizf.Height + AbstandY


        Next

    End Sub
#End Region

#Region "Functions"

    ''' <summary>
    ''' The gradient's centre is the top-left corner, so colour runs from the lighter green there to
    ''' the darker green towards the far edges.
    ''' </summary>
    Private Sub FillBackground(ByVal g As Graphics)
        Dim start As Color = Color.FromArgb(4, 221, 35)
        Dim ende As Color = Color.FromArgb(4, 133, 22)

        Dim adjustedRect As Rectangle = New Rectangle(0, 0, Me.Width, Me.Height)

        Dim gp As New Drawing2D.GraphicsPath()
        gp.AddRectangle(adjustedRect)
        Dim pgb As New Drawing2D.PathGradientBrush(gp)

        pgb.CenterColor = Color.FromArgb(255, start)
        Dim colors As Color() = {Color.FromArgb(255, ende)}
        pgb.SurroundColors = colors
        pgb.CenterPoint = New Point(0, 0)

        g.FillRectangle(pgb, adjustedRect)

    End Sub

#End Region

#Region "Register 1"
    Dim lstEntrys As New List(Of dradatoOrbMenuEntry)
    Private Locked As Boolean = False

    ''' <summary>
    ''' These are unscaled values; the head height is multiplied by the ScalePanel's Y factor where
    ''' one is the parent.
    ''' </summary>
    Private HeadAreaHeight As Single = 50
    Private AbstandY As Single = 5
    Private AbstandX As Single = 5

#End Region

#End Region

#Region "Zusätzliche..."
    ''' <summary>
    ''' This is called before each hit-test, so at most one row is highlighted at a time.
    ''' </summary>
    Private Sub NoHiLighted()
        For Each entry As dradatoOrbMenuEntry In Me.lstEntrys
            entry.IsHightLitet = False
        Next
    End Sub

    Private Sub dradatoOrbMenu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
#End Region

End Class
