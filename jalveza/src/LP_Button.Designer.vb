Partial Class LP_Button
    Inherits LP_BaseControl

    Private Sub InitializeComponent()
        Me.DradatoButton1 = New dradatoButton()
        Me.SuspendLayout()
        '
        'DradatoButton1
        '
        Me.DradatoButton1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(96, Byte), Integer), CType(CType(140, Byte), Integer))
        Me.DradatoButton1.BackColorSwitchOff = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(96, Byte), Integer), CType(CType(140, Byte), Integer))
        Me.DradatoButton1.BackColorSwitchOn = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.DradatoButton1.BackgroundTransparent = False
        Me.DradatoButton1.ButtonText = "Unnamed"
        Me.DradatoButton1.ButtonTextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.DradatoButton1.Checked = False
        Me.DradatoButton1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DradatoButton1.DrawTextBehindImage = False
        Me.DradatoButton1.ForeColor = System.Drawing.Color.White
        Me.DradatoButton1.ForeColorSwitchOff = System.Drawing.Color.LightGray
        Me.DradatoButton1.ForeColorSwitchOn = System.Drawing.Color.White
        Me.DradatoButton1.ImageHighLight_Checked = Nothing
        Me.DradatoButton1.ImageHighLight_Unchecked = Nothing
        Me.DradatoButton1.ImageSwitch_Checked = Nothing
        Me.DradatoButton1.ImageSwitch_Unchecked = Nothing
        Me.DradatoButton1.Location = New System.Drawing.Point(0, 0)
        Me.DradatoButton1.Name = "DradatoButton1"
        Me.DradatoButton1.Size = New System.Drawing.Size(161, 125)
        Me.DradatoButton1.TabIndex = 0
        '
        'LP_Button
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.DradatoButton1)
        Me.Name = "LP_Button"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DradatoButton1 As dradatoButton
End Class
