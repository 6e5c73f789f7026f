<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDMXBoard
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
        Me.lblFrom = New System.Windows.Forms.Label
        Me.nudFrom = New System.Windows.Forms.NumericUpDown
        Me.lblTo = New System.Windows.Forms.Label
        Me.nudTo = New System.Windows.Forms.NumericUpDown
        Me.lblValue = New System.Windows.Forms.Label
        Me.tbValue = New System.Windows.Forms.TrackBar
        Me.nudValue = New System.Windows.Forms.NumericUpDown
        Me.btnSet = New System.Windows.Forms.Button
        Me.btnFull = New System.Windows.Forms.Button
        Me.btnZero = New System.Windows.Forms.Button
        Me.btnAllZero = New System.Windows.Forms.Button
        Me.lstValues = New System.Windows.Forms.ListBox
        Me.lblValues = New System.Windows.Forms.Label
        Me.btnClose = New System.Windows.Forms.Button
        CType(Me.nudFrom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblFrom
        '
        Me.lblFrom.AutoSize = True
        Me.lblFrom.Location = New System.Drawing.Point(12, 16)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(70, 13)
        Me.lblFrom.TabIndex = 0
        Me.lblFrom.Text = "Channel from"
        '
        'nudFrom
        '
        Me.nudFrom.Location = New System.Drawing.Point(100, 14)
        Me.nudFrom.Maximum = New Decimal(New Integer() {1024, 0, 0, 0})
        Me.nudFrom.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudFrom.Name = "nudFrom"
        Me.nudFrom.Size = New System.Drawing.Size(70, 20)
        Me.nudFrom.TabIndex = 1
        Me.nudFrom.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.lblTo.Location = New System.Drawing.Point(185, 16)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(16, 13)
        Me.lblTo.TabIndex = 2
        Me.lblTo.Text = "to"
        '
        'nudTo
        '
        Me.nudTo.Location = New System.Drawing.Point(210, 14)
        Me.nudTo.Maximum = New Decimal(New Integer() {1024, 0, 0, 0})
        Me.nudTo.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudTo.Name = "nudTo"
        Me.nudTo.Size = New System.Drawing.Size(70, 20)
        Me.nudTo.TabIndex = 3
        Me.nudTo.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblValue
        '
        Me.lblValue.AutoSize = True
        Me.lblValue.Location = New System.Drawing.Point(12, 56)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(34, 13)
        Me.lblValue.TabIndex = 4
        Me.lblValue.Text = "Value"
        '
        'tbValue
        '
        Me.tbValue.LargeChange = 16
        Me.tbValue.Location = New System.Drawing.Point(95, 46)
        Me.tbValue.Maximum = 255
        Me.tbValue.Name = "tbValue"
        Me.tbValue.Size = New System.Drawing.Size(262, 45)
        Me.tbValue.TabIndex = 5
        Me.tbValue.TickFrequency = 16
        '
        'nudValue
        '
        Me.nudValue.Location = New System.Drawing.Point(363, 52)
        Me.nudValue.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudValue.Name = "nudValue"
        Me.nudValue.Size = New System.Drawing.Size(60, 20)
        Me.nudValue.TabIndex = 6
        '
        'btnSet
        '
        Me.btnSet.Location = New System.Drawing.Point(15, 97)
        Me.btnSet.Name = "btnSet"
        Me.btnSet.Size = New System.Drawing.Size(95, 25)
        Me.btnSet.TabIndex = 7
        Me.btnSet.Text = "Set"
        Me.btnSet.UseVisualStyleBackColor = True
        '
        'btnFull
        '
        Me.btnFull.Location = New System.Drawing.Point(116, 97)
        Me.btnFull.Name = "btnFull"
        Me.btnFull.Size = New System.Drawing.Size(95, 25)
        Me.btnFull.TabIndex = 8
        Me.btnFull.Text = "Full (255)"
        Me.btnFull.UseVisualStyleBackColor = True
        '
        'btnZero
        '
        Me.btnZero.Location = New System.Drawing.Point(217, 97)
        Me.btnZero.Name = "btnZero"
        Me.btnZero.Size = New System.Drawing.Size(95, 25)
        Me.btnZero.TabIndex = 9
        Me.btnZero.Text = "Zero (0)"
        Me.btnZero.UseVisualStyleBackColor = True
        '
        'btnAllZero
        '
        Me.btnAllZero.Location = New System.Drawing.Point(318, 97)
        Me.btnAllZero.Name = "btnAllZero"
        Me.btnAllZero.Size = New System.Drawing.Size(105, 25)
        Me.btnAllZero.TabIndex = 10
        Me.btnAllZero.Text = "All channels 0"
        Me.btnAllZero.UseVisualStyleBackColor = True
        '
        'lblValues
        '
        Me.lblValues.AutoSize = True
        Me.lblValues.Location = New System.Drawing.Point(12, 135)
        Me.lblValues.Name = "lblValues"
        Me.lblValues.Size = New System.Drawing.Size(148, 13)
        Me.lblValues.TabIndex = 11
        Me.lblValues.Text = "Channels not 0 (channel: value)"
        '
        'lstValues
        '
        Me.lstValues.FormattingEnabled = True
        Me.lstValues.Location = New System.Drawing.Point(15, 153)
        Me.lstValues.MultiColumn = True
        Me.lstValues.Name = "lstValues"
        Me.lstValues.Size = New System.Drawing.Size(408, 160)
        Me.lstValues.TabIndex = 12
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(328, 324)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(95, 25)
        Me.btnClose.TabIndex = 13
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmDMXBoard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(437, 361)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lstValues)
        Me.Controls.Add(Me.lblValues)
        Me.Controls.Add(Me.btnAllZero)
        Me.Controls.Add(Me.btnZero)
        Me.Controls.Add(Me.btnFull)
        Me.Controls.Add(Me.btnSet)
        Me.Controls.Add(Me.nudValue)
        Me.Controls.Add(Me.tbValue)
        Me.Controls.Add(Me.lblValue)
        Me.Controls.Add(Me.nudTo)
        Me.Controls.Add(Me.lblTo)
        Me.Controls.Add(Me.nudFrom)
        Me.Controls.Add(Me.lblFrom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDMXBoard"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DMX Board"
        CType(Me.nudFrom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFrom As System.Windows.Forms.Label
    Friend WithEvents nudFrom As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents nudTo As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents tbValue As System.Windows.Forms.TrackBar
    Friend WithEvents nudValue As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnSet As System.Windows.Forms.Button
    Friend WithEvents btnFull As System.Windows.Forms.Button
    Friend WithEvents btnZero As System.Windows.Forms.Button
    Friend WithEvents btnAllZero As System.Windows.Forms.Button
    Friend WithEvents lstValues As System.Windows.Forms.ListBox
    Friend WithEvents lblValues As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
