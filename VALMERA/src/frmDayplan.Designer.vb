<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDayplan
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
        Me.components = New System.ComponentModel.Container
        Me.pnScreen = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.pDraw = New System.Windows.Forms.PictureBox
        Me.CM1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DuplicateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.SetNumLoopsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SetAsNormalShowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CM2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddAllOffEventToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.pnScreen.SuspendLayout()
        CType(Me.pDraw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CM1.SuspendLayout()
        Me.CM2.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnScreen
        '
        Me.pnScreen.Controls.Add(Me.Label1)
        Me.pnScreen.Controls.Add(Me.pDraw)
        Me.pnScreen.Location = New System.Drawing.Point(12, 12)
        Me.pnScreen.Name = "pnScreen"
        Me.pnScreen.Size = New System.Drawing.Size(959, 346)
        Me.pnScreen.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Dayplaner"
        '
        'pDraw
        '
        Me.pDraw.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pDraw.BackColor = System.Drawing.Color.Black
        Me.pDraw.Location = New System.Drawing.Point(3, 19)
        Me.pDraw.Name = "pDraw"
        Me.pDraw.Size = New System.Drawing.Size(953, 324)
        Me.pDraw.TabIndex = 1
        Me.pDraw.TabStop = False
        '
        'CM1
        '
        Me.CM1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DuplicateToolStripMenuItem, Me.DeleteToolStripMenuItem, Me.ToolStripMenuItem1, Me.SetAsNormalShowToolStripMenuItem, Me.SetNumLoopsToolStripMenuItem})
        Me.CM1.Name = "CM1"
        Me.CM1.Size = New System.Drawing.Size(214, 98)
        '
        'DuplicateToolStripMenuItem
        '
        Me.DuplicateToolStripMenuItem.Name = "DuplicateToolStripMenuItem"
        Me.DuplicateToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.DuplicateToolStripMenuItem.Text = "Duplicate"
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(210, 6)
        '
        'SetNumLoopsToolStripMenuItem
        '
        Me.SetNumLoopsToolStripMenuItem.Name = "SetNumLoopsToolStripMenuItem"
        Me.SetNumLoopsToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.SetNumLoopsToolStripMenuItem.Text = "Set as endless repeat show"
        '
        'SetAsNormalShowToolStripMenuItem
        '
        Me.SetAsNormalShowToolStripMenuItem.Name = "SetAsNormalShowToolStripMenuItem"
        Me.SetAsNormalShowToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.SetAsNormalShowToolStripMenuItem.Text = "Set as standard show"
        '
        'CM2
        '
        Me.CM2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddAllOffEventToolStripMenuItem})
        Me.CM2.Name = "CM2"
        Me.CM2.Size = New System.Drawing.Size(162, 26)
        '
        'AddAllOffEventToolStripMenuItem
        '
        Me.AddAllOffEventToolStripMenuItem.Name = "AddAllOffEventToolStripMenuItem"
        Me.AddAllOffEventToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.AddAllOffEventToolStripMenuItem.Text = "Add all off event"
        '
        'frmDayplan
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(991, 374)
        Me.Controls.Add(Me.pnScreen)
        Me.Name = "frmDayplan"
        Me.Text = "frmDayplan"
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
    Friend WithEvents DuplicateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SetNumLoopsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetAsNormalShowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CM2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddAllOffEventToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
