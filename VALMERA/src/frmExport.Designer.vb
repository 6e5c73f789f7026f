<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExport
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.clbExpShows = New System.Windows.Forms.CheckedListBox
        Me.chkExpTimeplan = New System.Windows.Forms.CheckBox
        Me.btnExportOverNetwork = New System.Windows.Forms.Button
        Me.btnExportToSD = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnSelAll = New System.Windows.Forms.Button
        Me.btnSelNone = New System.Windows.Forms.Button
        Me.ProgressLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 61)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(167, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Select Shows"
        '
        'clbExpShows
        '
        Me.clbExpShows.CheckOnClick = True
        Me.clbExpShows.FormattingEnabled = True
        Me.clbExpShows.Location = New System.Drawing.Point(15, 77)
        Me.clbExpShows.Name = "clbExpShows"
        Me.clbExpShows.Size = New System.Drawing.Size(421, 154)
        Me.clbExpShows.TabIndex = 2
        '
        'chkExpTimeplan
        '
        Me.chkExpTimeplan.Location = New System.Drawing.Point(12, 21)
        Me.chkExpTimeplan.Name = "chkExpTimeplan"
        Me.chkExpTimeplan.Size = New System.Drawing.Size(154, 17)
        Me.chkExpTimeplan.TabIndex = 3
        Me.chkExpTimeplan.Text = "Export Timeplaner"
        Me.chkExpTimeplan.UseVisualStyleBackColor = True
        '
        'btnExportOverNetwork
        '
        Me.btnExportOverNetwork.Location = New System.Drawing.Point(70, 294)
        Me.btnExportOverNetwork.Name = "btnExportOverNetwork"
        Me.btnExportOverNetwork.Size = New System.Drawing.Size(289, 23)
        Me.btnExportOverNetwork.TabIndex = 4
        Me.btnExportOverNetwork.Text = "Export to WECS II - node"
        Me.btnExportOverNetwork.UseVisualStyleBackColor = True
        '
        'btnExportToSD
        '
        Me.btnExportToSD.Location = New System.Drawing.Point(70, 323)
        Me.btnExportToSD.Name = "btnExportToSD"
        Me.btnExportToSD.Size = New System.Drawing.Size(289, 23)
        Me.btnExportToSD.TabIndex = 4
        Me.btnExportToSD.Text = "Export to local folder"
        Me.btnExportToSD.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(166, 358)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 23)
        Me.btnClose.TabIndex = 5
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnSelAll
        '
        Me.btnSelAll.Location = New System.Drawing.Point(12, 233)
        Me.btnSelAll.Name = "btnSelAll"
        Me.btnSelAll.Size = New System.Drawing.Size(68, 19)
        Me.btnSelAll.TabIndex = 6
        Me.btnSelAll.Text = "Select all"
        Me.btnSelAll.UseVisualStyleBackColor = True
        '
        'btnSelNone
        '
        Me.btnSelNone.Location = New System.Drawing.Point(83, 233)
        Me.btnSelNone.Name = "btnSelNone"
        Me.btnSelNone.Size = New System.Drawing.Size(68, 19)
        Me.btnSelNone.TabIndex = 6
        Me.btnSelNone.Text = "Select none"
        Me.btnSelNone.UseVisualStyleBackColor = True
        '
        'ProgressLabel
        '
        Me.ProgressLabel.Location = New System.Drawing.Point(12, 269)
        Me.ProgressLabel.Name = "ProgressLabel"
        Me.ProgressLabel.Size = New System.Drawing.Size(280, 13)
        Me.ProgressLabel.TabIndex = 7
        Me.ProgressLabel.Text = "ProgressLabel"
        '
        'frmExport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(448, 393)
        Me.Controls.Add(Me.ProgressLabel)
        Me.Controls.Add(Me.btnSelNone)
        Me.Controls.Add(Me.btnSelAll)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnExportToSD)
        Me.Controls.Add(Me.btnExportOverNetwork)
        Me.Controls.Add(Me.chkExpTimeplan)
        Me.Controls.Add(Me.clbExpShows)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmExport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Export to WECS II"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents clbExpShows As System.Windows.Forms.CheckedListBox
    Friend WithEvents chkExpTimeplan As System.Windows.Forms.CheckBox
    Friend WithEvents btnExportOverNetwork As System.Windows.Forms.Button
    Friend WithEvents btnExportToSD As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnSelAll As System.Windows.Forms.Button
    Friend WithEvents btnSelNone As System.Windows.Forms.Button
    Friend WithEvents ProgressLabel As System.Windows.Forms.Label
End Class
