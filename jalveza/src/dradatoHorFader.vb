''' <summary>
''' A horizontal fader control that fills a gradient bar from the left in proportion to Value within
''' Min to Max, and draws a light marker at the fill edge. Dragging with the left button shifts
''' Value by the pointer's horizontal travel since the last mouse event, where the full width equals
''' Max minus Min. The result is clamped, FaderScroll is raised and the control repaints. Setting
''' Value from code repaints only when the value changes and never raises FaderScroll.
''' </summary>
Public Class dradatoHorFader

    Private _Value As Single = 0
    Public Property Min As Single = 0
    Public Property Max As Single = 1
    Public Property Value As Single
        Get
            Return _Value
        End Get
        Set(ByVal value As Single)
            If value = _Value Then Exit Property
            _Value = value
            Me.Refresh()
        End Set
    End Property
    Public Property FaderBackColor As Color = Color.DarkGray
    Public Property FaderColor As Color = Color.Blue

    Public Event FaderScroll(ByVal sender As Object, ByVal e As EventArgs)


    Private Sub dradatoHorFader_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim lgbGround As New System.Drawing.Drawing2D.LinearGradientBrush(New PointF(0, 0), New PointF(0, Me.Height), Color.FromArgb(120, FaderBackColor), Color.FromArgb(200, FaderBackColor))
        Dim lgbListen As New System.Drawing.Drawing2D.LinearGradientBrush(New PointF(0, 0), New PointF(0, Me.Height), Color.FromArgb(200, FaderColor), Color.FromArgb(20, FaderColor))

        e.Graphics.FillRectangle(lgbGround, Me.ClientRectangle)

        ' Fill width is Width / (Max - Min) * (Value - Min). For example, with a width of 200, Min
        ' 0, Max 1 and Value 0.25, the fill is 50 pixels wide.
        Dim rec As New Rectangle(0, 0, ((Me.Width / (Me.Max - Me.Min) * (Me._Value - Me.Min))), Me.Height)
        e.Graphics.FillRectangle(lgbListen, rec)

        ' The marker is 6 pixels wide and starts 3 pixels left of the fill edge, so it is centred
        ' on that edge.
        e.Graphics.FillRectangle(Brushes.LightBlue, rec.Right - 3, rec.Top, 6, rec.Height)

        lgbGround.Dispose()
        lgbListen.Dispose()

    End Sub

    Private mem As Single = 0

    Private Sub dradatoHorFader_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' This records the press position, so the first drag step is measured from where the
        ' button went down.
        mem = e.X
    End Sub

    Private Sub dradatoHorFader_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim mo As Single = e.X - mem
            mem = e.X
            ' This converts pixel travel into value units. For example, a 10 pixel move on a 200
            ' pixel control with range 1 gives 0.05.
            Dim anteil As Single = (Max - Min) / Me.Width * mo
            Dim _new As Single = Me._Value
            _new = _new + anteil

            If _new < Min Then _new = Min
            If _new > Max Then _new = Max

            ' This writes the backing field directly, so the Value setter's change check and
            ' refresh are bypassed; the refresh happens below instead.
            Me._Value = _new

            ' This is raised on every left-button move, even when clamping left the value
            ' unchanged.
            RaiseEvent FaderScroll(Me, Nothing)
            Me.Refresh()
        End If
    End Sub

    Private Sub dradatoHorFader_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

    End Sub

End Class
