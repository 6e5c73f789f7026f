<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRDMDicoveryType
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
        Me.btnNewDisc = New System.Windows.Forms.Button
        Me.btnUpdateDisc = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btnNewDisc
        '
        Me.btnNewDisc.Location = New System.Drawing.Point(12, 22)
        Me.btnNewDisc.Name = "btnNewDisc"
        Me.btnNewDisc.Size = New System.Drawing.Size(187, 23)
        Me.btnNewDisc.TabIndex = 0
        Me.btnNewDisc.Text = "New RDM - discovery"
        Me.btnNewDisc.UseVisualStyleBackColor = True
        '
        'btnUpdateDisc
        '
        Me.btnUpdateDisc.Location = New System.Drawing.Point(12, 51)
        Me.btnUpdateDisc.Name = "btnUpdateDisc"
        Me.btnUpdateDisc.Size = New System.Drawing.Size(187, 23)
        Me.btnUpdateDisc.TabIndex = 1
        Me.btnUpdateDisc.Text = "Update RDM - discovery"
        Me.btnUpdateDisc.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(62, 120)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(89, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmRDMDicoveryType
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(209, 152)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnUpdateDisc)
        Me.Controls.Add(Me.btnNewDisc)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRDMDicoveryType"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Discovery type"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnNewDisc As System.Windows.Forms.Button
    Friend WithEvents btnUpdateDisc As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
