<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRDMParameter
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
        Me.lvParameters = New System.Windows.Forms.ListView
        Me.colPID = New System.Windows.Forms.ColumnHeader
        Me.colName = New System.Windows.Forms.ColumnHeader
        Me.colAccess = New System.Windows.Forms.ColumnHeader
        Me.colValue = New System.Windows.Forms.ColumnHeader
        Me.btnReadList = New System.Windows.Forms.Button
        Me.btnReadValues = New System.Windows.Forms.Button
        Me.lblValue = New System.Windows.Forms.Label
        Me.txtValue = New System.Windows.Forms.TextBox
        Me.btnWrite = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblDevice
        '
        Me.lblDevice.AutoEllipsis = True
        Me.lblDevice.Location = New System.Drawing.Point(12, 9)
        Me.lblDevice.Name = "lblDevice"
        Me.lblDevice.Size = New System.Drawing.Size(560, 16)
        Me.lblDevice.TabIndex = 0
        Me.lblDevice.Text = "-"
        '
        'lvParameters
        '
        Me.lvParameters.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colPID, Me.colName, Me.colAccess, Me.colValue})
        Me.lvParameters.FullRowSelect = True
        Me.lvParameters.HideSelection = False
        Me.lvParameters.Location = New System.Drawing.Point(15, 32)
        Me.lvParameters.MultiSelect = False
        Me.lvParameters.Name = "lvParameters"
        Me.lvParameters.Size = New System.Drawing.Size(557, 280)
        Me.lvParameters.TabIndex = 1
        Me.lvParameters.UseCompatibleStateImageBehavior = False
        Me.lvParameters.View = System.Windows.Forms.View.Details
        '
        'colPID
        '
        Me.colPID.Text = "PID"
        Me.colPID.Width = 70
        '
        'colName
        '
        Me.colName.Text = "Parameter"
        Me.colName.Width = 220
        '
        'colAccess
        '
        Me.colAccess.Text = "Access"
        Me.colAccess.Width = 80
        '
        'colValue
        '
        Me.colValue.Text = "Value"
        Me.colValue.Width = 160
        '
        'btnReadList
        '
        Me.btnReadList.Location = New System.Drawing.Point(15, 320)
        Me.btnReadList.Name = "btnReadList"
        Me.btnReadList.Size = New System.Drawing.Size(130, 25)
        Me.btnReadList.TabIndex = 2
        Me.btnReadList.Text = "Read parameter list"
        Me.btnReadList.UseVisualStyleBackColor = True
        '
        'btnReadValues
        '
        Me.btnReadValues.Location = New System.Drawing.Point(151, 320)
        Me.btnReadValues.Name = "btnReadValues"
        Me.btnReadValues.Size = New System.Drawing.Size(130, 25)
        Me.btnReadValues.TabIndex = 3
        Me.btnReadValues.Text = "Read values"
        Me.btnReadValues.UseVisualStyleBackColor = True
        '
        'lblValue
        '
        Me.lblValue.AutoSize = True
        Me.lblValue.Location = New System.Drawing.Point(12, 361)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(34, 13)
        Me.lblValue.TabIndex = 4
        Me.lblValue.Text = "Value"
        '
        'txtValue
        '
        Me.txtValue.Location = New System.Drawing.Point(60, 358)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(221, 20)
        Me.txtValue.TabIndex = 5
        '
        'btnWrite
        '
        Me.btnWrite.Location = New System.Drawing.Point(287, 355)
        Me.btnWrite.Name = "btnWrite"
        Me.btnWrite.Size = New System.Drawing.Size(130, 25)
        Me.btnWrite.TabIndex = 6
        Me.btnWrite.Text = "Write value"
        Me.btnWrite.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(472, 355)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 25)
        Me.btnClose.TabIndex = 7
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmRDMParameter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(584, 392)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnWrite)
        Me.Controls.Add(Me.txtValue)
        Me.Controls.Add(Me.lblValue)
        Me.Controls.Add(Me.btnReadValues)
        Me.Controls.Add(Me.btnReadList)
        Me.Controls.Add(Me.lvParameters)
        Me.Controls.Add(Me.lblDevice)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRDMParameter"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "RDM parameters"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDevice As System.Windows.Forms.Label
    Friend WithEvents lvParameters As System.Windows.Forms.ListView
    Friend WithEvents colPID As System.Windows.Forms.ColumnHeader
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colAccess As System.Windows.Forms.ColumnHeader
    Friend WithEvents colValue As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnReadList As System.Windows.Forms.Button
    Friend WithEvents btnReadValues As System.Windows.Forms.Button
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents btnWrite As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
