''' <summary>
''' AutoScale Panel
''' </summary>
Public Class ScalePanel
    Inherits Panel

    ''' <summary>
    ''' Holds one snapshot per child control, taken once by InitControls; Resize rebuilds every
    ''' child's geometry from these original values.
    ''' </summary>
    Private lstControls As New List(Of ControlMemo)
    ''' <summary>
    ''' The panel's width and height when the snapshot was taken; they are the denominators of both
    ''' scale factors.
    ''' </summary>
    Private DefWidth As Single
    Private DefHeight As Single
    Private IsInit As Boolean

    ''' <summary>
    ''' Records a child's original position, size and, for labels only, font size; mFont keeps the
    ''' font Resize last created, so the next resize can dispose it.
    ''' </summary>
    Private Class ControlMemo
        Public objControl As Control
        Public mLeft As Single
        Public mTop As Single
        Public mWidth As Single
        Public mHeight As Single
        Public mFontSize As Single
        Public mFont As Font
    End Class

    Public Sub New()
        MyBase.New()
        DefWidth = Me.Width
        DefHeight = Me.Height
        IsInit = False
        AutoScaleEnabled = True
    End Sub

    ''' <summary>
    ''' InitControls runs here before the base layout, so the snapshot records the children as they
    ''' are when layout first begins.
    ''' </summary>
    Protected Overrides Sub InitLayout()
        Me.DoubleBuffered = True
        InitControls()
        MyBase.InitLayout()
    End Sub

    Public Property AutoScaleEnabled As Boolean

    ''' <summary>
    ''' Current size over snapshot size, e.g. a panel designed 400 wide and now 600 wide gives 1.5.
    ''' </summary>
    Public ReadOnly Property ScaleFactorX As Single
        Get
            Return Me.Width / DefWidth
        End Get
    End Property
    Public ReadOnly Property ScaleFactorY As Single
        Get
            Return Me.Height / DefHeight
        End Get
    End Property

    Public Sub InitControls()
        ' After the first snapshot later calls do nothing, so children added afterwards are never
        ' scaled.
        If IsInit = True Then Exit Sub

        Me.DoubleBuffered = True

        DefWidth = Me.Width
        DefHeight = Me.Height
        lstControls.Clear()
        For Each c As Control In Controls
            Dim mc As New ControlMemo()
            mc.objControl = c
            mc.mLeft = c.Left
            mc.mTop = c.Top
            mc.mWidth = c.Width
            mc.mHeight = c.Height
            ' Only labels store a font size; for other controls mFontSize stays 0 and is never
            ' read.
            If TypeOf c Is Label Then
                Dim lb As Label = CType(c, Label)
                mc.mFontSize = lb.Font.Size
            End If
            lstControls.Add(mc)
        Next
        IsInit = True

    End Sub

    Private Sub ScalePanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Resize events before the snapshot exists are ignored, because there are no original
        ' values yet.
        If IsInit = False Then
            Exit Sub
        End If

        If Me.Controls Is Nothing Then Exit Sub
        If DesignMode Then Exit Sub
        If AutoScaleEnabled = False Then Exit Sub

        Me.SuspendLayout()

        ' Example: a child at left 50 and width 100 in a panel resized from 400 to 600 becomes
        ' left 75 and width 150; scaling always starts from the stored originals, so rounding does
        ' not build up over repeated resizes.
        Dim fscalew As Single = (Me.Width) / DefWidth
        Dim fscaleh As Single = (Me.Height) / DefHeight

        If (fscalew > 0 And fscaleh > 0) Then
            For Each c As ControlMemo In lstControls
                c.objControl.Width = c.mWidth * fscalew
                c.objControl.Height = c.mHeight * fscaleh
                c.objControl.Left = c.mLeft * fscalew
                c.objControl.Top = c.mTop * fscaleh
                If TypeOf c.objControl Is Label Then
                    ' Label fonts follow the horizontal factor only, so a purely vertical resize
                    ' leaves text size unchanged.
                    Dim fSize As Single = c.mFontSize * fscalew
                    Dim lb As Label = CType(c.objControl, Label)
                    Dim newFont As New Font(lb.Font.FontFamily, fSize)
                    lb.Font = newFont
                    ' Only fonts created here are disposed; the label's designer font is replaced
                    ' but left alone.
                    If c.mFont IsNot Nothing Then c.mFont.Dispose()
                    c.mFont = newFont
                End If
            Next
        End If

        Me.ResumeLayout()
    End Sub


End Class
