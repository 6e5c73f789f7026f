<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOpenDialog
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
        Me.lblProjects = New System.Windows.Forms.Label
        Me.lstProjects = New System.Windows.Forms.ListBox
        Me.lblRecent = New System.Windows.Forms.Label
        Me.lstRecent = New System.Windows.Forms.ListBox
        Me.btnOpen = New System.Windows.Forms.Button
        Me.grpNew = New System.Windows.Forms.GroupBox
        Me.lblNewName = New System.Windows.Forms.Label
        Me.txtNewName = New VALMERA.TInputTextBox
        Me.btnNew = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblProjectPath = New System.Windows.Forms.Label
        Me.grpNew.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblProjects
        '
        Me.lblProjects.AutoSize = True
        Me.lblProjects.Location = New System.Drawing.Point(12, 9)
        Me.lblProjects.Name = "lblProjects"
        Me.lblProjects.Size = New System.Drawing.Size(45, 13)
        Me.lblProjects.TabIndex = 0
        Me.lblProjects.Text = "Projects"
        '
        'lstProjects
        '
        Me.lstProjects.FormattingEnabled = True
        Me.lstProjects.Location = New System.Drawing.Point(15, 28)
        Me.lstProjects.Name = "lstProjects"
        Me.lstProjects.Size = New System.Drawing.Size(260, 212)
        Me.lstProjects.Sorted = True
        Me.lstProjects.TabIndex = 1
        '
        'lblRecent
        '
        Me.lblRecent.AutoSize = True
        Me.lblRecent.Location = New System.Drawing.Point(290, 9)
        Me.lblRecent.Name = "lblRecent"
        Me.lblRecent.Size = New System.Drawing.Size(88, 13)
        Me.lblRecent.TabIndex = 2
        Me.lblRecent.Text = "Recently opened"
        '
        'lstRecent
        '
        Me.lstRecent.FormattingEnabled = True
        Me.lstRecent.Location = New System.Drawing.Point(293, 28)
        Me.lstRecent.Name = "lstRecent"
        Me.lstRecent.Size = New System.Drawing.Size(219, 173)
        Me.lstRecent.TabIndex = 3
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(293, 212)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(219, 28)
        Me.btnOpen.TabIndex = 4
        Me.btnOpen.Text = "Open project"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'grpNew
        '
        Me.grpNew.Controls.Add(Me.lblNewName)
        Me.grpNew.Controls.Add(Me.txtNewName)
        Me.grpNew.Controls.Add(Me.btnNew)
        Me.grpNew.Location = New System.Drawing.Point(15, 268)
        Me.grpNew.Name = "grpNew"
        Me.grpNew.Size = New System.Drawing.Size(497, 58)
        Me.grpNew.TabIndex = 5
        Me.grpNew.TabStop = False
        Me.grpNew.Text = "New project"
        '
        'lblNewName
        '
        Me.lblNewName.AutoSize = True
        Me.lblNewName.Location = New System.Drawing.Point(6, 26)
        Me.lblNewName.Name = "lblNewName"
        Me.lblNewName.Size = New System.Drawing.Size(35, 13)
        Me.lblNewName.TabIndex = 0
        Me.lblNewName.Text = "Name"
        '
        'txtNewName
        '
        Me.txtNewName.AllowFullInput = False
        Me.txtNewName.Location = New System.Drawing.Point(47, 23)
        Me.txtNewName.Name = "txtNewName"
        Me.txtNewName.Size = New System.Drawing.Size(273, 20)
        Me.txtNewName.TabIndex = 1
        '
        'btnNew
        '
        Me.btnNew.Location = New System.Drawing.Point(331, 19)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(160, 28)
        Me.btnNew.TabIndex = 2
        Me.btnNew.Text = "Create new project"
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(412, 338)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 28)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblProjectPath
        '
        Me.lblProjectPath.AutoEllipsis = True
        Me.lblProjectPath.Location = New System.Drawing.Point(12, 245)
        Me.lblProjectPath.Name = "lblProjectPath"
        Me.lblProjectPath.Size = New System.Drawing.Size(500, 16)
        Me.lblProjectPath.TabIndex = 7
        Me.lblProjectPath.Text = "-"
        '
        'frmOpenDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(524, 378)
        Me.Controls.Add(Me.lblProjectPath)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.grpNew)
        Me.Controls.Add(Me.btnOpen)
        Me.Controls.Add(Me.lstRecent)
        Me.Controls.Add(Me.lblRecent)
        Me.Controls.Add(Me.lstProjects)
        Me.Controls.Add(Me.lblProjects)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOpenDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Project manager"
        Me.grpNew.ResumeLayout(False)
        Me.grpNew.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblProjects As System.Windows.Forms.Label
    Friend WithEvents lstProjects As System.Windows.Forms.ListBox
    Friend WithEvents lblRecent As System.Windows.Forms.Label
    Friend WithEvents lstRecent As System.Windows.Forms.ListBox
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents grpNew As System.Windows.Forms.GroupBox
    Friend WithEvents lblNewName As System.Windows.Forms.Label
    Friend WithEvents txtNewName As VALMERA.TInputTextBox
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblProjectPath As System.Windows.Forms.Label
End Class
