<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangePersonality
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
        Me.lblDevice = New System.Windows.Forms.Label
        Me.lstPersonalities = New System.Windows.Forms.ListBox
        Me.lblCurrent = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblDevice
        '
        Me.lblDevice.AutoEllipsis = True
        Me.lblDevice.Location = New System.Drawing.Point(12, 9)
        Me.lblDevice.Name = "lblDevice"
        Me.lblDevice.Size = New System.Drawing.Size(360, 16)
        Me.lblDevice.TabIndex = 0
        Me.lblDevice.Text = "-"
        '
        'lstPersonalities
        '
        Me.lstPersonalities.FormattingEnabled = True
        Me.lstPersonalities.Location = New System.Drawing.Point(15, 32)
        Me.lstPersonalities.Name = "lstPersonalities"
        Me.lstPersonalities.Size = New System.Drawing.Size(357, 160)
        Me.lstPersonalities.TabIndex = 1
        '
        'lblCurrent
        '
        Me.lblCurrent.AutoEllipsis = True
        Me.lblCurrent.Location = New System.Drawing.Point(12, 200)
        Me.lblCurrent.Name = "lblCurrent"
        Me.lblCurrent.Size = New System.Drawing.Size(360, 16)
        Me.lblCurrent.TabIndex = 2
        Me.lblCurrent.Text = "-"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(216, 225)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 25)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "Set"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(297, 225)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmChangePersonality
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(384, 262)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblCurrent)
        Me.Controls.Add(Me.lstPersonalities)
        Me.Controls.Add(Me.lblDevice)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmChangePersonality"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Change RDM personality"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblDevice As System.Windows.Forms.Label
    Friend WithEvents lstPersonalities As System.Windows.Forms.ListBox
    Friend WithEvents lblCurrent As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
