<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InputConnectorRow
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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.cmbCommand2 = New System.Windows.Forms.ComboBox
        Me.lblCommand2 = New System.Windows.Forms.Label
        Me.cmbParameter2 = New System.Windows.Forms.ComboBox
        Me.txtHint2 = New System.Windows.Forms.TextBox
        Me.lblCaption2 = New System.Windows.Forms.Label
        Me.txtValue2 = New System.Windows.Forms.TextBox
        Me.lblParameter2 = New System.Windows.Forms.Label
        Me.lblValue2 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmbCommand1 = New System.Windows.Forms.ComboBox
        Me.lblCommand1 = New System.Windows.Forms.Label
        Me.cmbParameter1 = New System.Windows.Forms.ComboBox
        Me.txtHint1 = New System.Windows.Forms.TextBox
        Me.lblCaption1 = New System.Windows.Forms.Label
        Me.txtValue1 = New System.Windows.Forms.TextBox
        Me.lblParameter1 = New System.Windows.Forms.Label
        Me.lblValue1 = New System.Windows.Forms.Label
        Me.cmbConnector = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblInputName = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.Controls.Add(Me.GroupBox2)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.cmbConnector)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.lblInputName)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(281, 421)
        Me.Panel1.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.cmbCommand2)
        Me.GroupBox2.Controls.Add(Me.lblCommand2)
        Me.GroupBox2.Controls.Add(Me.cmbParameter2)
        Me.GroupBox2.Controls.Add(Me.txtHint2)
        Me.GroupBox2.Controls.Add(Me.lblCaption2)
        Me.GroupBox2.Controls.Add(Me.txtValue2)
        Me.GroupBox2.Controls.Add(Me.lblParameter2)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.lblValue2)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 253)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(265, 134)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Negative Trigger"
        '
        'cmbCommand2
        '
        Me.cmbCommand2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCommand2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCommand2.FormattingEnabled = True
        Me.cmbCommand2.Location = New System.Drawing.Point(100, 19)
        Me.cmbCommand2.Name = "cmbCommand2"
        Me.cmbCommand2.Size = New System.Drawing.Size(159, 21)
        Me.cmbCommand2.TabIndex = 2
        '
        'lblCommand2
        '
        Me.lblCommand2.Location = New System.Drawing.Point(6, 22)
        Me.lblCommand2.Name = "lblCommand2"
        Me.lblCommand2.Size = New System.Drawing.Size(91, 13)
        Me.lblCommand2.TabIndex = 0
        Me.lblCommand2.Text = "Command"
        '
        'cmbParameter2
        '
        Me.cmbParameter2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbParameter2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbParameter2.FormattingEnabled = True
        Me.cmbParameter2.Location = New System.Drawing.Point(100, 46)
        Me.cmbParameter2.Name = "cmbParameter2"
        Me.cmbParameter2.Size = New System.Drawing.Size(159, 21)
        Me.cmbParameter2.TabIndex = 3
        '
        'txtHint2
        '
        Me.txtHint2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHint2.Location = New System.Drawing.Point(100, 99)
        Me.txtHint2.Name = "txtHint2"
        Me.txtHint2.Size = New System.Drawing.Size(159, 20)
        Me.txtHint2.TabIndex = 4
        '
        'lblCaption2
        '
        Me.lblCaption2.Location = New System.Drawing.Point(6, 102)
        Me.lblCaption2.Name = "lblCaption2"
        Me.lblCaption2.Size = New System.Drawing.Size(68, 13)
        Me.lblCaption2.TabIndex = 0
        Me.lblCaption2.Text = "Caption"
        '
        'txtValue2
        '
        Me.txtValue2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtValue2.Location = New System.Drawing.Point(100, 73)
        Me.txtValue2.Name = "txtValue2"
        Me.txtValue2.Size = New System.Drawing.Size(65, 20)
        Me.txtValue2.TabIndex = 5
        Me.txtValue2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblParameter2
        '
        Me.lblParameter2.Location = New System.Drawing.Point(6, 49)
        Me.lblParameter2.Name = "lblParameter2"
        Me.lblParameter2.Size = New System.Drawing.Size(91, 13)
        Me.lblParameter2.TabIndex = 0
        Me.lblParameter2.Text = "Parameter"
        '
        'lblValue2
        '
        Me.lblValue2.Location = New System.Drawing.Point(6, 76)
        Me.lblValue2.Name = "lblValue2"
        Me.lblValue2.Size = New System.Drawing.Size(68, 13)
        Me.lblValue2.TabIndex = 0
        Me.lblValue2.Text = "Value"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.cmbCommand1)
        Me.GroupBox1.Controls.Add(Me.lblCommand1)
        Me.GroupBox1.Controls.Add(Me.cmbParameter1)
        Me.GroupBox1.Controls.Add(Me.txtHint1)
        Me.GroupBox1.Controls.Add(Me.lblCaption1)
        Me.GroupBox1.Controls.Add(Me.txtValue1)
        Me.GroupBox1.Controls.Add(Me.lblParameter1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.lblValue1)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 94)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(265, 134)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Positive Trigger"
        '
        'cmbCommand1
        '
        Me.cmbCommand1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCommand1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCommand1.FormattingEnabled = True
        Me.cmbCommand1.Location = New System.Drawing.Point(100, 19)
        Me.cmbCommand1.Name = "cmbCommand1"
        Me.cmbCommand1.Size = New System.Drawing.Size(159, 21)
        Me.cmbCommand1.TabIndex = 2
        '
        'lblCommand1
        '
        Me.lblCommand1.Location = New System.Drawing.Point(6, 22)
        Me.lblCommand1.Name = "lblCommand1"
        Me.lblCommand1.Size = New System.Drawing.Size(91, 13)
        Me.lblCommand1.TabIndex = 0
        Me.lblCommand1.Text = "Command"
        '
        'cmbParameter1
        '
        Me.cmbParameter1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbParameter1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbParameter1.FormattingEnabled = True
        Me.cmbParameter1.Location = New System.Drawing.Point(100, 46)
        Me.cmbParameter1.Name = "cmbParameter1"
        Me.cmbParameter1.Size = New System.Drawing.Size(159, 21)
        Me.cmbParameter1.TabIndex = 3
        '
        'txtHint1
        '
        Me.txtHint1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHint1.Location = New System.Drawing.Point(100, 99)
        Me.txtHint1.Name = "txtHint1"
        Me.txtHint1.Size = New System.Drawing.Size(159, 20)
        Me.txtHint1.TabIndex = 4
        '
        'lblCaption1
        '
        Me.lblCaption1.Location = New System.Drawing.Point(6, 102)
        Me.lblCaption1.Name = "lblCaption1"
        Me.lblCaption1.Size = New System.Drawing.Size(68, 13)
        Me.lblCaption1.TabIndex = 0
        Me.lblCaption1.Text = "Caption"
        '
        'txtValue1
        '
        Me.txtValue1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtValue1.Location = New System.Drawing.Point(100, 73)
        Me.txtValue1.Name = "txtValue1"
        Me.txtValue1.Size = New System.Drawing.Size(65, 20)
        Me.txtValue1.TabIndex = 5
        Me.txtValue1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblParameter1
        '
        Me.lblParameter1.Location = New System.Drawing.Point(6, 49)
        Me.lblParameter1.Name = "lblParameter1"
        Me.lblParameter1.Size = New System.Drawing.Size(91, 13)
        Me.lblParameter1.TabIndex = 0
        Me.lblParameter1.Text = "Parameter"
        '
        'lblValue1
        '
        Me.lblValue1.Location = New System.Drawing.Point(6, 76)
        Me.lblValue1.Name = "lblValue1"
        Me.lblValue1.Size = New System.Drawing.Size(68, 13)
        Me.lblValue1.TabIndex = 0
        Me.lblValue1.Text = "Value"
        '
        'cmbConnector
        '
        Me.cmbConnector.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbConnector.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbConnector.FormattingEnabled = True
        Me.cmbConnector.Location = New System.Drawing.Point(125, 50)
        Me.cmbConnector.Name = "cmbConnector"
        Me.cmbConnector.Size = New System.Drawing.Size(142, 21)
        Me.cmbConnector.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(265, 32)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Config Digital Inputconnectors"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblInputName
        '
        Me.lblInputName.Location = New System.Drawing.Point(14, 53)
        Me.lblInputName.Name = "lblInputName"
        Me.lblInputName.Size = New System.Drawing.Size(105, 13)
        Me.lblInputName.TabIndex = 0
        Me.lblInputName.Text = "Input Connector"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.Location = New System.Drawing.Point(171, 76)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "%"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.Location = New System.Drawing.Point(171, 76)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(68, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "%"
        '
        'InputConnectorRow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Name = "InputConnectorRow"
        Me.Size = New System.Drawing.Size(281, 421)
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblInputName As System.Windows.Forms.Label
    Friend WithEvents txtHint1 As System.Windows.Forms.TextBox
    Friend WithEvents cmbParameter1 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbCommand1 As System.Windows.Forms.ComboBox
    Friend WithEvents lblCaption1 As System.Windows.Forms.Label
    Friend WithEvents lblValue1 As System.Windows.Forms.Label
    Friend WithEvents lblParameter1 As System.Windows.Forms.Label
    Friend WithEvents lblCommand1 As System.Windows.Forms.Label
    Friend WithEvents txtValue1 As System.Windows.Forms.TextBox
    Friend WithEvents cmbConnector As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbCommand2 As System.Windows.Forms.ComboBox
    Friend WithEvents lblCommand2 As System.Windows.Forms.Label
    Friend WithEvents cmbParameter2 As System.Windows.Forms.ComboBox
    Friend WithEvents txtHint2 As System.Windows.Forms.TextBox
    Friend WithEvents lblCaption2 As System.Windows.Forms.Label
    Friend WithEvents txtValue2 As System.Windows.Forms.TextBox
    Friend WithEvents lblParameter2 As System.Windows.Forms.Label
    Friend WithEvents lblValue2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class
