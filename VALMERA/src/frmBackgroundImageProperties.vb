''' <summary>
''' Position and size (in cm of the schematic sketch) of the project's background image, with a
''' scale in percent of the current size. OK writes them to the project (saved in project.weps).
''' </summary>
Public Class frmBackgroundImageProperties

    ''' <summary>
    ''' Set while the form writes width and height itself, so the two ValueChanged handlers do not
    ''' recompute each other from a half-updated pair.
    ''' </summary>
    Private Lock As Boolean = False
    ''' <summary>
    ''' Width divided by height. It stays 1.0 until a positive height is known; a sketch of 40 cm by
    ''' 20 cm gives 2.
    ''' </summary>
    Private Aspect As Double = 1.0

    Private Sub frmBackgroundImageProperties_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim P As TWPSProject = Common.PROJECT
        ' With no project, the boxes keep their designer values and Aspect stays 1.0.
        If P Is Nothing Then Exit Sub

        Lock = True
        If P.Backgroundimage_Filename <> "" Then
            lblFile.Text = P.Backgroundimage_Filename
        Else
            lblFile.Text = "No backgroundimage"
        End If
        ' Stored values outside a box's range are clamped rather than assigned, because setting
        ' NumericUpDown.Value out of range throws ArgumentOutOfRangeException.
        nudLeft.Value = Clamp(nudLeft, P.BackgroundImageLeft)
        nudTop.Value = Clamp(nudTop, P.BackgroundImageTop)
        nudWidth.Value = Clamp(nudWidth, P.BackgroundImageWidth)
        nudHeight.Value = Clamp(nudHeight, P.BackgroundImageHeight)
        ' Scale always starts at 100, so the width and height boxes show the stored size; the
        ' scale is applied only in btnOK_Click.
        nudScale.Value = 100
        If P.BackgroundImageHeight > 0 Then Aspect = P.BackgroundImageWidth / P.BackgroundImageHeight
        btnOriginal.Enabled = (P.BackgroundImage IsNot Nothing)
        Lock = False
    End Sub

    Private Function Clamp(ByVal n As NumericUpDown, ByVal v As Double) As Decimal
        Dim d As Decimal = CDec(v)
        If d < n.Minimum Then d = n.Minimum
        If d > n.Maximum Then d = n.Maximum
        Return d
    End Function

    Private Sub nudWidth_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudWidth.ValueChanged
        If Lock Then Exit Sub
        ' Height becomes width / Aspect, so Aspect 2 and width 30 give height 15. With the box
        ' unchecked, nothing is changed here, and only the height handler records a new ratio.
        If chkKeepAspect.Checked And Aspect > 0 Then
            Lock = True
            nudHeight.Value = Clamp(nudHeight, CDbl(nudWidth.Value) / Aspect)
            Lock = False
        End If
    End Sub

    Private Sub nudHeight_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudHeight.ValueChanged
        If Lock Then Exit Sub
        If chkKeepAspect.Checked Then
            Lock = True
            nudWidth.Value = Clamp(nudWidth, CDbl(nudHeight.Value) * Aspect)
            Lock = False
        ElseIf nudHeight.Value > 0 Then
            ' Unchecked, each height edit stores the typed width/height ratio, so checking the box
            ' afterwards keeps the proportions now shown.
            Aspect = CDbl(nudWidth.Value) / CDbl(nudHeight.Value)
        End If
    End Sub

    ''' <summary>
    ''' Back to the image's own pixel size, one pixel a centimetre.
    ''' </summary>
    Private Sub btnOriginal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOriginal.Click
        Dim img As Image = Common.PROJECT.BackgroundImage
        If img Is Nothing Then Exit Sub
        Lock = True
        ' One pixel maps to one centimetre: an 800 x 600 image gives width 800, height 600 and
        ' Aspect 1.333.
        nudWidth.Value = Clamp(nudWidth, img.Width)
        nudHeight.Value = Clamp(nudHeight, img.Height)
        nudScale.Value = 100
        If img.Height > 0 Then Aspect = img.Width / img.Height
        Lock = False
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim P As TWPSProject = Common.PROJECT
        If P IsNot Nothing Then
            ' The scale multiplies width and height only; left and top are stored as typed. At 200
            ' %, width 40 is stored as 80.
            Dim s As Single = CSng(nudScale.Value) / 100.0F
            P.BackgroundImageLeft = CSng(nudLeft.Value)
            P.BackgroundImageTop = CSng(nudTop.Value)
            P.BackgroundImageWidth = CSng(nudWidth.Value) * s
            P.BackgroundImageHeight = CSng(nudHeight.Value) * s
        End If
        ' OK is returned even when no project was open and nothing was written.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
