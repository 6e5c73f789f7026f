<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VirtualMasterFader
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.XFaderVertical1 = New RalleTix.xFaderVertical
        Me.lblValue = New System.Windows.Forms.Label
        Me.txtGrandMaster = New System.Windows.Forms.TextBox
        Me.txtVMName = New System.Windows.Forms.TextBox
        Me.lblVMNumber = New System.Windows.Forms.Label
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.XFaderVertical1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblValue, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtGrandMaster, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 39)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(48, 292)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'XFaderVertical1
        '
        Me.XFaderVertical1.BackColor = System.Drawing.Color.Black
        Me.XFaderVertical1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XFaderVertical1.FaderButton = My.Resources.btn_mg_pressed_cyan
        Me.XFaderVertical1.Location = New System.Drawing.Point(3, 43)
        Me.XFaderVertical1.Max = 255
        Me.XFaderVertical1.Min = 0
        Me.XFaderVertical1.Name = "XFaderVertical1"
        Me.XFaderVertical1.Size = New System.Drawing.Size(42, 246)
        Me.XFaderVertical1.Style = RalleTix.xFaderVertical.enStyle.MGS
        Me.XFaderVertical1.TabIndex = 0
        Me.XFaderVertical1.Value = 0
        '
        'lblValue
        '
        Me.lblValue.BackColor = System.Drawing.Color.Black
        Me.lblValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblValue.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblValue.ForeColor = System.Drawing.Color.White
        Me.lblValue.Location = New System.Drawing.Point(3, 20)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(42, 20)
        Me.lblValue.TabIndex = 1
        Me.lblValue.Text = "000"
        Me.lblValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtGrandMaster
        '
        Me.txtGrandMaster.BackColor = System.Drawing.Color.Maroon
        Me.txtGrandMaster.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtGrandMaster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtGrandMaster.ForeColor = System.Drawing.Color.White
        Me.txtGrandMaster.Location = New System.Drawing.Point(3, 3)
        Me.txtGrandMaster.Name = "txtGrandMaster"
        Me.txtGrandMaster.Size = New System.Drawing.Size(42, 13)
        Me.txtGrandMaster.TabIndex = 2
        Me.txtGrandMaster.Text = "0"
        Me.txtGrandMaster.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtVMName
        '
        Me.txtVMName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtVMName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtVMName.Location = New System.Drawing.Point(3, 16)
        Me.txtVMName.Name = "txtVMName"
        Me.txtVMName.Size = New System.Drawing.Size(48, 20)
        Me.txtVMName.TabIndex = 3
        Me.txtVMName.Text = "NoName"
        Me.txtVMName.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblVMNumber
        '
        Me.lblVMNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblVMNumber.BackColor = System.Drawing.Color.Transparent
        Me.lblVMNumber.ForeColor = System.Drawing.Color.White
        Me.lblVMNumber.Location = New System.Drawing.Point(3, 0)
        Me.lblVMNumber.Name = "lblVMNumber"
        Me.lblVMNumber.Size = New System.Drawing.Size(48, 13)
        Me.lblVMNumber.TabIndex = 4
        Me.lblVMNumber.Text = "VM-1"
        Me.lblVMNumber.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'VirtualMasterFader
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.Controls.Add(Me.lblVMNumber)
        Me.Controls.Add(Me.txtVMName)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.DoubleBuffered = True
        Me.Name = "VirtualMasterFader"
        Me.Size = New System.Drawing.Size(54, 334)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XFaderVertical1 As RalleTix.xFaderVertical
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents txtGrandMaster As System.Windows.Forms.TextBox
    Friend WithEvents txtVMName As System.Windows.Forms.TextBox
    Friend WithEvents lblVMNumber As System.Windows.Forms.Label

End Class
