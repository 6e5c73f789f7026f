<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVisibleProperties
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chkColor = New System.Windows.Forms.CheckBox()
        Me.chkPumpOnOff = New System.Windows.Forms.CheckBox()
        Me.chkPumpSpeed = New System.Windows.Forms.CheckBox()
        Me.chkValve = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.chkPanTilt = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'chkColor
        '
        Me.chkColor.Location = New System.Drawing.Point(25, 24)
        Me.chkColor.Name = "chkColor"
        Me.chkColor.Size = New System.Drawing.Size(127, 17)
        Me.chkColor.TabIndex = 0
        Me.chkColor.Text = "RGB / CMY Color"
        Me.chkColor.UseVisualStyleBackColor = True
        '
        'chkPumpOnOff
        '
        Me.chkPumpOnOff.Location = New System.Drawing.Point(25, 47)
        Me.chkPumpOnOff.Name = "chkPumpOnOff"
        Me.chkPumpOnOff.Size = New System.Drawing.Size(108, 17)
        Me.chkPumpOnOff.TabIndex = 0
        Me.chkPumpOnOff.Text = "Pump on / off"
        Me.chkPumpOnOff.UseVisualStyleBackColor = True
        '
        'chkPumpSpeed
        '
        Me.chkPumpSpeed.Location = New System.Drawing.Point(25, 70)
        Me.chkPumpSpeed.Name = "chkPumpSpeed"
        Me.chkPumpSpeed.Size = New System.Drawing.Size(102, 17)
        Me.chkPumpSpeed.TabIndex = 0
        Me.chkPumpSpeed.Text = "Pump speed"
        Me.chkPumpSpeed.UseVisualStyleBackColor = True
        '
        'chkValve
        '
        Me.chkValve.Location = New System.Drawing.Point(25, 93)
        Me.chkValve.Name = "chkValve"
        Me.chkValve.Size = New System.Drawing.Size(115, 17)
        Me.chkValve.TabIndex = 0
        Me.chkValve.Text = "Valve / Shutter"
        Me.chkValve.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(23, 154)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(104, 154)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'chkPanTilt
        '
        Me.chkPanTilt.Location = New System.Drawing.Point(25, 116)
        Me.chkPanTilt.Name = "chkPanTilt"
        Me.chkPanTilt.Size = New System.Drawing.Size(87, 17)
        Me.chkPanTilt.TabIndex = 0
        Me.chkPanTilt.Text = "Pan / Tilt"
        Me.chkPanTilt.UseVisualStyleBackColor = True
        '
        'frmVisibleProperties
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(202, 186)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.chkPanTilt)
        Me.Controls.Add(Me.chkValve)
        Me.Controls.Add(Me.chkPumpSpeed)
        Me.Controls.Add(Me.chkPumpOnOff)
        Me.Controls.Add(Me.chkColor)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmVisibleProperties"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Visible properties"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chkColor As System.Windows.Forms.CheckBox
    Friend WithEvents chkPumpOnOff As System.Windows.Forms.CheckBox
    Friend WithEvents chkPumpSpeed As System.Windows.Forms.CheckBox
    Friend WithEvents chkValve As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents chkPanTilt As System.Windows.Forms.CheckBox

End Class
