' A two-button stepper control: pressing the left half raises ValueUp and pressing the right half
' raises ValueDown. Each fires once on the press and then on every 150 ms timer tick while the
' button is held. ButtonID records which half was pressed and is cleared on release, which also
' stops the timer.
Imports System.Math

Public Class dradatoUpDownControl

    ''' <summary>
    ''' The colour change happens only when this property is set through a dradatoUpDownControl
    ''' reference. Setting Enabled through a base Control reference changes the state without the
    ''' colour.
    ''' </summary>
    Public Shadows Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
            If value Then
                BackColor = Color.FromArgb(0, 96, 140)
            End If
            If Not value Then
                BackColor = Color.FromArgb(61, 61, 61)
            End If
        End Set
    End Property

    Public Event ValueUp(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event ValueDown(ByVal sender As Object, ByVal e As System.EventArgs)
    Private mTimer As Timer
    Private ButtonID As Integer = 0

    Public Sub New()
        InitializeComponent()
        mTimer = New Timer()
        mTimer.Interval = 150
        mTimer.Enabled = False
        AddHandler mTimer.Tick, AddressOf Timer_Tick
    End Sub

    ''' <summary>
    ''' Any mouse button starts the repeat, and a press exactly at half the width counts as the left
    ''' half.
    ''' </summary>
    Private Sub dradatoUpDownControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ButtonID = 0
        If e.X <= Me.Width / 2 Then
            ButtonID = 1
        Else
            ButtonID = 2
        End If
        ' Fires the first step on the press itself instead of waiting 150 ms for the first tick.
        Timer_Tick(Nothing, Nothing)
        mTimer.Enabled = True
    End Sub

    Private Sub dradatoUpDownControl_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        mTimer.Enabled = False
        ButtonID = 0
    End Sub

    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If ButtonID = 1 Then
            RaiseEvent ValueUp(Me, New EventArgs)
        Else
            If ButtonID = 2 Then
                RaiseEvent ValueDown(Me, New EventArgs)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each image is a square with sides of Height - 4, set 2 px from the top and 8 px in from its
    ''' side. Example: Height 24 and Width 100 put 20 px images at x 8 and x 72.
    ''' </summary>
    Private Sub dradatoUpDownControl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim U_Image As Image = My.Resources.up_circular
        Dim D_Image As Image = My.Resources.down_circular

        Dim img_h As Single = Height - 4

        Dim px_l As Single = 8
        Dim px_r As Single = Width - 8 - img_h
        Dim py_y As Single = 2
        Dim py_h As Single = Height - 4

        e.Graphics.DrawImage(U_Image, New RectangleF(px_l, py_y, img_h, py_h))
        e.Graphics.DrawImage(D_Image, New RectangleF(px_r, py_y, img_h, py_h))
        U_Image.Dispose()
        D_Image.Dispose()


    End Sub
End Class
