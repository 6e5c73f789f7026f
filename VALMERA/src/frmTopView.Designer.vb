<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTopView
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
        Me.components = New System.ComponentModel.Container()
        Me.pnScreen = New System.Windows.Forms.Panel()
        Me.btnDelLayer = New System.Windows.Forms.Button()
        Me.btnRenameLayer = New System.Windows.Forms.Button()
        Me.btnNewLayer = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbLayer = New System.Windows.Forms.ComboBox()
        Me.pDraw = New System.Windows.Forms.PictureBox()
        Me.CM1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RenameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DuplicateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.RemoveRDMConnectedDevicesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.VisiblePropertiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CM2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddNewComponentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddNewDigitalOutputToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.SetBackgroundimageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackgroundimagePropertiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveBackgroundimageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnScreen.SuspendLayout()
        CType(Me.pDraw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CM1.SuspendLayout()
        Me.CM2.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnScreen
        '
        Me.pnScreen.Controls.Add(Me.btnDelLayer)
        Me.pnScreen.Controls.Add(Me.btnRenameLayer)
        Me.pnScreen.Controls.Add(Me.btnNewLayer)
        Me.pnScreen.Controls.Add(Me.Label1)
        Me.pnScreen.Controls.Add(Me.cmbLayer)
        Me.pnScreen.Controls.Add(Me.pDraw)
        Me.pnScreen.Location = New System.Drawing.Point(5, 10)
        Me.pnScreen.Name = "pnScreen"
        Me.pnScreen.Size = New System.Drawing.Size(975, 363)
        Me.pnScreen.TabIndex = 0
        '
        'btnDelLayer
        '
        Me.btnDelLayer.Location = New System.Drawing.Point(315, 2)
        Me.btnDelLayer.Name = "btnDelLayer"
        Me.btnDelLayer.Size = New System.Drawing.Size(42, 23)
        Me.btnDelLayer.TabIndex = 3
        Me.btnDelLayer.Text = "Del"
        Me.btnDelLayer.UseVisualStyleBackColor = True
        Me.btnDelLayer.Visible = False
        '
        'btnRenameLayer
        '
        Me.btnRenameLayer.Location = New System.Drawing.Point(272, 2)
        Me.btnRenameLayer.Name = "btnRenameLayer"
        Me.btnRenameLayer.Size = New System.Drawing.Size(42, 23)
        Me.btnRenameLayer.TabIndex = 3
        Me.btnRenameLayer.Text = "Name"
        Me.btnRenameLayer.UseVisualStyleBackColor = True
        Me.btnRenameLayer.Visible = False
        '
        'btnNewLayer
        '
        Me.btnNewLayer.Location = New System.Drawing.Point(229, 2)
        Me.btnNewLayer.Name = "btnNewLayer"
        Me.btnNewLayer.Size = New System.Drawing.Size(42, 23)
        Me.btnNewLayer.TabIndex = 3
        Me.btnNewLayer.Text = "New"
        Me.btnNewLayer.UseVisualStyleBackColor = True
        Me.btnNewLayer.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Layer / WP"
        Me.Label1.Visible = False
        '
        'cmbLayer
        '
        Me.cmbLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLayer.FormattingEnabled = True
        Me.cmbLayer.Location = New System.Drawing.Point(75, 3)
        Me.cmbLayer.Name = "cmbLayer"
        Me.cmbLayer.Size = New System.Drawing.Size(151, 21)
        Me.cmbLayer.TabIndex = 1
        Me.cmbLayer.Visible = False
        '
        'pDraw
        '
        Me.pDraw.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Left) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pDraw.BackColor = System.Drawing.Color.Black
        Me.pDraw.Location = New System.Drawing.Point(7, 4)
        Me.pDraw.Name = "pDraw"
        Me.pDraw.Size = New System.Drawing.Size(961, 354)
        Me.pDraw.TabIndex = 0
        Me.pDraw.TabStop = False
        '
        'CM1
        '
        Me.CM1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RenameToolStripMenuItem, Me.DuplicateToolStripMenuItem, Me.DeleteToolStripMenuItem, Me.ToolStripMenuItem1, Me.RemoveRDMConnectedDevicesToolStripMenuItem, Me.ToolStripMenuItem2, Me.VisiblePropertiesToolStripMenuItem})
        Me.CM1.Name = "CM1"
        Me.CM1.Size = New System.Drawing.Size(208, 126)
        '
        'RenameToolStripMenuItem
        '
        Me.RenameToolStripMenuItem.Name = "RenameToolStripMenuItem"
        Me.RenameToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.RenameToolStripMenuItem.Text = "Rename"
        '
        'DuplicateToolStripMenuItem
        '
        Me.DuplicateToolStripMenuItem.Name = "DuplicateToolStripMenuItem"
        Me.DuplicateToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.DuplicateToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.DuplicateToolStripMenuItem.Text = "Duplicate"
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(204, 6)
        '
        'RemoveRDMConnectedDevicesToolStripMenuItem
        '
        Me.RemoveRDMConnectedDevicesToolStripMenuItem.Name = "RemoveRDMConnectedDevicesToolStripMenuItem"
        Me.RemoveRDMConnectedDevicesToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.RemoveRDMConnectedDevicesToolStripMenuItem.Text = "Disconnect RDM-Devices"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(204, 6)
        '
        'VisiblePropertiesToolStripMenuItem
        '
        Me.VisiblePropertiesToolStripMenuItem.Name = "VisiblePropertiesToolStripMenuItem"
        Me.VisiblePropertiesToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.VisiblePropertiesToolStripMenuItem.Text = "Visible properties"
        '
        'CM2
        '
        Me.CM2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddNewComponentsToolStripMenuItem, Me.AddNewDigitalOutputToolStripMenuItem, Me.ToolStripMenuItem3, Me.SetBackgroundimageToolStripMenuItem, Me.BackgroundimagePropertiesToolStripMenuItem, Me.RemoveBackgroundimageToolStripMenuItem})
        Me.CM2.Name = "CM2"
        Me.CM2.Size = New System.Drawing.Size(228, 120)
        '
        'AddNewComponentsToolStripMenuItem
        '
        Me.AddNewComponentsToolStripMenuItem.Name = "AddNewComponentsToolStripMenuItem"
        Me.AddNewComponentsToolStripMenuItem.Size = New System.Drawing.Size(227, 22)
        Me.AddNewComponentsToolStripMenuItem.Text = "Add new Assemblies"
        '
        'AddNewDigitalOutputToolStripMenuItem
        '
        Me.AddNewDigitalOutputToolStripMenuItem.Name = "AddNewDigitalOutputToolStripMenuItem"
        Me.AddNewDigitalOutputToolStripMenuItem.Size = New System.Drawing.Size(227, 22)
        Me.AddNewDigitalOutputToolStripMenuItem.Text = "Add new Digital Output"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(224, 6)
        '
        'SetBackgroundimageToolStripMenuItem
        '
        Me.SetBackgroundimageToolStripMenuItem.Name = "SetBackgroundimageToolStripMenuItem"
        Me.SetBackgroundimageToolStripMenuItem.Size = New System.Drawing.Size(227, 22)
        Me.SetBackgroundimageToolStripMenuItem.Text = "Set Backgroundimage"
        '
        'BackgroundimagePropertiesToolStripMenuItem
        '
        Me.BackgroundimagePropertiesToolStripMenuItem.Name = "BackgroundimagePropertiesToolStripMenuItem"
        Me.BackgroundimagePropertiesToolStripMenuItem.Size = New System.Drawing.Size(227, 22)
        Me.BackgroundimagePropertiesToolStripMenuItem.Text = "Backgroundimage properties"
        '
        'RemoveBackgroundimageToolStripMenuItem
        '
        Me.RemoveBackgroundimageToolStripMenuItem.Name = "RemoveBackgroundimageToolStripMenuItem"
        Me.RemoveBackgroundimageToolStripMenuItem.Size = New System.Drawing.Size(227, 22)
        Me.RemoveBackgroundimageToolStripMenuItem.Text = "Remove Backgroundimage"
        '
        'frmTopView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(985, 380)
        Me.Controls.Add(Me.pnScreen)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmTopView"
        Me.ShowInTaskbar = False
        Me.Text = "Topview"
        Me.pnScreen.ResumeLayout(False)
        Me.pnScreen.PerformLayout()
        CType(Me.pDraw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CM1.ResumeLayout(False)
        Me.CM2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnScreen As System.Windows.Forms.Panel
    Friend WithEvents pDraw As System.Windows.Forms.PictureBox
    Friend WithEvents CM1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RenameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DuplicateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RemoveRDMConnectedDevicesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents VisiblePropertiesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CM2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddNewComponentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnDelLayer As System.Windows.Forms.Button
    Friend WithEvents btnRenameLayer As System.Windows.Forms.Button
    Friend WithEvents btnNewLayer As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbLayer As System.Windows.Forms.ComboBox
    Friend WithEvents AddNewDigitalOutputToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SetBackgroundimageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackgroundimagePropertiesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveBackgroundimageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
