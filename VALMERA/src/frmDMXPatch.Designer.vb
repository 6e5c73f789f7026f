<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDMXPatch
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
        Me.pnScreen = New System.Windows.Forms.Panel
        Me.cmbUniverse = New System.Windows.Forms.ComboBox
        Me.chkShowDMXValues = New System.Windows.Forms.CheckBox
        Me.FontLabel = New System.Windows.Forms.Label
        Me.pDraw = New System.Windows.Forms.PictureBox
        Me.chkBlind = New System.Windows.Forms.CheckBox
        Me.pnScreen.SuspendLayout()
        CType(Me.pDraw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnScreen
        '
        Me.pnScreen.Controls.Add(Me.chkBlind)
        Me.pnScreen.Controls.Add(Me.cmbUniverse)
        Me.pnScreen.Controls.Add(Me.chkShowDMXValues)
        Me.pnScreen.Controls.Add(Me.FontLabel)
        Me.pnScreen.Controls.Add(Me.pDraw)
        Me.pnScreen.Location = New System.Drawing.Point(2, 8)
        Me.pnScreen.Name = "pnScreen"
        Me.pnScreen.Size = New System.Drawing.Size(757, 338)
        Me.pnScreen.TabIndex = 0
        '
        'cmbUniverse
        '
        Me.cmbUniverse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUniverse.FormattingEnabled = True
        Me.cmbUniverse.Location = New System.Drawing.Point(5, 3)
        Me.cmbUniverse.Name = "cmbUniverse"
        Me.cmbUniverse.Size = New System.Drawing.Size(121, 21)
        Me.cmbUniverse.TabIndex = 1
        '
        'chkShowDMXValues
        '
        Me.chkShowDMXValues.AutoSize = True
        Me.chkShowDMXValues.Location = New System.Drawing.Point(144, 6)
        Me.chkShowDMXValues.Name = "chkShowDMXValues"
        Me.chkShowDMXValues.Size = New System.Drawing.Size(115, 17)
        Me.chkShowDMXValues.TabIndex = 2
        Me.chkShowDMXValues.Text = "Show DMX Values"
        Me.chkShowDMXValues.UseVisualStyleBackColor = True
        '
        'FontLabel
        '
        Me.FontLabel.AutoSize = True
        Me.FontLabel.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FontLabel.Location = New System.Drawing.Point(587, 8)
        Me.FontLabel.Name = "FontLabel"
        Me.FontLabel.Size = New System.Drawing.Size(43, 12)
        Me.FontLabel.TabIndex = 1
        Me.FontLabel.Text = "FontLabel"
        Me.FontLabel.Visible = False
        '
        'pDraw
        '
        Me.pDraw.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pDraw.Location = New System.Drawing.Point(3, 28)
        Me.pDraw.Name = "pDraw"
        Me.pDraw.Size = New System.Drawing.Size(747, 304)
        Me.pDraw.TabIndex = 0
        Me.pDraw.TabStop = False
        '
        'chkBlind
        '
        Me.chkBlind.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkBlind.Location = New System.Drawing.Point(284, 3)
        Me.chkBlind.Name = "chkBlind"
        Me.chkBlind.Size = New System.Drawing.Size(129, 21)
        Me.chkBlind.TabIndex = 25
        Me.chkBlind.Text = "Live stream enabled"
        Me.chkBlind.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkBlind.UseVisualStyleBackColor = True
        '
        'frmDMXPatch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(754, 341)
        Me.Controls.Add(Me.pnScreen)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "frmDMXPatch"
        Me.ShowInTaskbar = False
        Me.Text = "DMX Patch"
        Me.pnScreen.ResumeLayout(False)
        Me.pnScreen.PerformLayout()
        CType(Me.pDraw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnScreen As System.Windows.Forms.Panel
    Friend WithEvents cmbUniverse As System.Windows.Forms.ComboBox
    Friend WithEvents pDraw As System.Windows.Forms.PictureBox
    Friend WithEvents FontLabel As System.Windows.Forms.Label
    Friend WithEvents chkShowDMXValues As System.Windows.Forms.CheckBox
    Friend WithEvents chkBlind As System.Windows.Forms.CheckBox
End Class
