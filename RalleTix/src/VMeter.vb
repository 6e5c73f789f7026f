''' <summary>
''' Draws a vertical level meter. A left-to-right gradient from Color1 to Color2 fills the repainted
''' area, and a translucent ColorBar bar then rises from the bottom in proportion to where Value
''' sits between Min and Max. Each property setter calls Refresh, so a change repaints at once.
''' </summary>
Public Class VMeter
    Private _Min As Integer = -1
    Private _Max As Integer = 255
    Private _Value As Integer = -1

    Private _Color1 As Color = Color.FromArgb(0, 200, 0)
    Private _Color2 As Color = Color.FromArgb(0, 5, 0)
    Private _BarColor As Color = Color.FromArgb(200, 200, 0)

    Public Property Color1() As System.Drawing.Color
        Get
            Return _Color1
        End Get
        Set(ByVal value As System.Drawing.Color)
            _Color1 = value

            Me.Refresh()
        End Set
    End Property

    Public Property Color2() As System.Drawing.Color
        Get
            Return _Color2
        End Get
        Set(ByVal value As System.Drawing.Color)
            _Color2 = value
            Me.Refresh()
        End Set
    End Property

    Public Property ColorBar() As System.Drawing.Color
        Get
            Return _BarColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _BarColor = value
            Me.Refresh()
        End Set
    End Property

    Public Property Min() As Integer
        Get
            Return _Min
        End Get
        Set(ByVal value As Integer)
            _Min = value
            Me.Refresh()
        End Set
    End Property

    Public Property Max() As Integer
        Get
            Return _Max
        End Get
        Set(ByVal value As Integer)
            _Max = value
            Me.Refresh()
        End Set
    End Property


    Public Property Value() As Integer
        Get
            Return _Value
        End Get
        Set(ByVal value As Integer)
            ' Clamping to Min..Max happens only when the value differs from the current one.
            ' Changing Min or Max later does not re-clamp _Value.
            If _Value <> value Then
                If value < _Min Then value = _Min
                If value > _Max Then value = _Max

                _Value = value

                Me.Refresh()
            End If


        End Set
    End Property

    Private Sub VMeter_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim b1 As New Point(0, 0)
        Dim b2 As New Point(Me.Width, 0)

        Dim lgb As New System.Drawing.Drawing2D.LinearGradientBrush(b1, b2, _Color1, _Color2)
        e.Graphics.FillRectangle(lgb, e.ClipRectangle)

        ' When Max equals Min the bar height would divide by zero, so only the gradient is drawn.
        If Math.Abs(_Max - _Min) = 0 Then Exit Sub
        ' For example, with Height 100, Min -1, Max 255 and Value 127 this gives 100/256*128 = 50
        ' pixels.
        Dim w As Single = (Me.Height / (_Max - _Min)) * (_Value - _Min)

        ' Alpha 100 lets the gradient show through the bar.
        Dim s As New SolidBrush(Color.FromArgb(100, _BarColor))

        ' The top edge is measured down from the bottom, so the bar grows upward.
        Dim tp As Single = Me.Height - w

        e.Graphics.FillRectangle(s, 0, tp, Me.Width, w)

    End Sub
End Class
