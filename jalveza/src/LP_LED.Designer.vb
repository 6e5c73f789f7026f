<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LP_LED
    Inherits jalveza.LP_BaseControl

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer. Do not modify it
    'using the code editor.
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'LP_LED
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Name = "LP_LED"
        Me.ResumeLayout(False)

    End Sub

End Class
