<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBackgroundImageProperties
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblFile = New System.Windows.Forms.Label
        Me.lblLeft = New System.Windows.Forms.Label
        Me.nudLeft = New System.Windows.Forms.NumericUpDown
        Me.lblTop = New System.Windows.Forms.Label
        Me.nudTop = New System.Windows.Forms.NumericUpDown
        Me.lblWidth = New System.Windows.Forms.Label
        Me.nudWidth = New System.Windows.Forms.NumericUpDown
        Me.lblHeight = New System.Windows.Forms.Label
        Me.nudHeight = New System.Windows.Forms.NumericUpDown
        Me.lblScale = New System.Windows.Forms.Label
        Me.nudScale = New System.Windows.Forms.NumericUpDown
        Me.chkKeepAspect = New System.Windows.Forms.CheckBox
        Me.btnOriginal = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        CType(Me.nudLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudScale, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblFile
        '
        Me.lblFile.AutoSize = True
        Me.lblFile.Location = New System.Drawing.Point(12, 12)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.TabIndex = 0
        Me.lblFile.Text = "-"
        '
        'lblLeft
        '
        Me.lblLeft.AutoSize = True
        Me.lblLeft.Location = New System.Drawing.Point(12, 42)
        Me.lblLeft.Name = "lblLeft"
        Me.lblLeft.TabIndex = 0
        Me.lblLeft.Text = "Left (cm)"
        '
        'nudLeft
        '
        Me.nudLeft.DecimalPlaces = 1
        Me.nudLeft.Location = New System.Drawing.Point(120, 40)
        Me.nudLeft.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudLeft.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.nudLeft.Name = "nudLeft"
        Me.nudLeft.Size = New System.Drawing.Size(100, 20)
        Me.nudLeft.TabIndex = 1
        '
        'lblTop
        '
        Me.lblTop.AutoSize = True
        Me.lblTop.Location = New System.Drawing.Point(12, 70)
        Me.lblTop.Name = "lblTop"
        Me.lblTop.TabIndex = 0
        Me.lblTop.Text = "Top (cm)"
        '
        'nudTop
        '
        Me.nudTop.DecimalPlaces = 1
        Me.nudTop.Location = New System.Drawing.Point(120, 68)
        Me.nudTop.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudTop.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.nudTop.Name = "nudTop"
        Me.nudTop.Size = New System.Drawing.Size(100, 20)
        Me.nudTop.TabIndex = 1
        '
        'lblWidth
        '
        Me.lblWidth.AutoSize = True
        Me.lblWidth.Location = New System.Drawing.Point(12, 98)
        Me.lblWidth.Name = "lblWidth"
        Me.lblWidth.TabIndex = 0
        Me.lblWidth.Text = "Width (cm)"
        '
        'nudWidth
        '
        Me.nudWidth.DecimalPlaces = 1
        Me.nudWidth.Location = New System.Drawing.Point(120, 96)
        Me.nudWidth.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudWidth.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudWidth.Name = "nudWidth"
        Me.nudWidth.Size = New System.Drawing.Size(100, 20)
        Me.nudWidth.TabIndex = 1
        '
        'lblHeight
        '
        Me.lblHeight.AutoSize = True
        Me.lblHeight.Location = New System.Drawing.Point(12, 126)
        Me.lblHeight.Name = "lblHeight"
        Me.lblHeight.TabIndex = 0
        Me.lblHeight.Text = "Height (cm)"
        '
        'nudHeight
        '
        Me.nudHeight.DecimalPlaces = 1
        Me.nudHeight.Location = New System.Drawing.Point(120, 124)
        Me.nudHeight.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nudHeight.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudHeight.Name = "nudHeight"
        Me.nudHeight.Size = New System.Drawing.Size(100, 20)
        Me.nudHeight.TabIndex = 1
        '
        'lblScale
        '
        Me.lblScale.AutoSize = True
        Me.lblScale.Location = New System.Drawing.Point(12, 154)
        Me.lblScale.Name = "lblScale"
        Me.lblScale.TabIndex = 0
        Me.lblScale.Text = "Scale (%)"
        '
        'nudScale
        '
        Me.nudScale.DecimalPlaces = 0
        Me.nudScale.Location = New System.Drawing.Point(120, 152)
        Me.nudScale.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nudScale.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudScale.Name = "nudScale"
        Me.nudScale.Size = New System.Drawing.Size(100, 20)
        Me.nudScale.TabIndex = 1
        '
        'chkKeepAspect
        '
        Me.chkKeepAspect.AutoSize = True
        Me.chkKeepAspect.Checked = True
        Me.chkKeepAspect.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkKeepAspect.Location = New System.Drawing.Point(120, 180)
        Me.chkKeepAspect.Name = "chkKeepAspect"
        Me.chkKeepAspect.TabIndex = 2
        Me.chkKeepAspect.Text = "Keep aspect ratio"
        Me.chkKeepAspect.UseVisualStyleBackColor = True
        '
        'btnOriginal
        '
        Me.btnOriginal.Location = New System.Drawing.Point(12, 210)
        Me.btnOriginal.Name = "btnOriginal"
        Me.btnOriginal.Size = New System.Drawing.Size(120, 25)
        Me.btnOriginal.TabIndex = 3
        Me.btnOriginal.Text = "Image size"
        Me.btnOriginal.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(140, 210)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 25)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(225, 210)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 25)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmBackgroundImageProperties
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(320, 247)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnOriginal)
        Me.Controls.Add(Me.chkKeepAspect)
        Me.Controls.Add(Me.nudScale)
        Me.Controls.Add(Me.lblScale)
        Me.Controls.Add(Me.nudHeight)
        Me.Controls.Add(Me.lblHeight)
        Me.Controls.Add(Me.nudWidth)
        Me.Controls.Add(Me.lblWidth)
        Me.Controls.Add(Me.nudTop)
        Me.Controls.Add(Me.lblTop)
        Me.Controls.Add(Me.nudLeft)
        Me.Controls.Add(Me.lblLeft)
        Me.Controls.Add(Me.lblFile)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBackgroundImageProperties"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Backgroundimage properties"
        CType(Me.nudLeft, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudScale, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents lblLeft As System.Windows.Forms.Label
    Friend WithEvents nudLeft As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblTop As System.Windows.Forms.Label
    Friend WithEvents nudTop As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblWidth As System.Windows.Forms.Label
    Friend WithEvents nudWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblHeight As System.Windows.Forms.Label
    Friend WithEvents nudHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblScale As System.Windows.Forms.Label
    Friend WithEvents nudScale As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkKeepAspect As System.Windows.Forms.CheckBox
    Friend WithEvents btnOriginal As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
