<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPatchWizzard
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
        Me.txtAggregatName = New System.Windows.Forms.TextBox
        Me.btnUp = New System.Windows.Forms.Button
        Me.btnRemoveFixture = New System.Windows.Forms.Button
        Me.btnClearAll = New System.Windows.Forms.Button
        Me.View2 = New System.Windows.Forms.ListView
        Me.View1 = New System.Windows.Forms.ListView
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.pnMatrix = New System.Windows.Forms.Panel
        Me.Label6 = New System.Windows.Forms.Label
        Me.picArrPreview = New System.Windows.Forms.PictureBox
        Me.nudNumAggVert = New System.Windows.Forms.NumericUpDown
        Me.cmbArrangeType = New System.Windows.Forms.ComboBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.chkMatrix = New System.Windows.Forms.CheckBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.nudNumAggHor = New System.Windows.Forms.NumericUpDown
        Me.chkVisibleValve = New System.Windows.Forms.CheckBox
        Me.rbSortByAgg = New System.Windows.Forms.RadioButton
        Me.rbSortByType = New System.Windows.Forms.RadioButton
        Me.chkVisPumpSpeed = New System.Windows.Forms.CheckBox
        Me.chkVisPumpOnOff = New System.Windows.Forms.CheckBox
        Me.chkVisRGB = New System.Windows.Forms.CheckBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.nudChannel = New System.Windows.Forms.NumericUpDown
        Me.nudUniverse = New System.Windows.Forms.NumericUpDown
        Me.btnStartPatch = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.pnMain = New System.Windows.Forms.Panel
        Me.pn1 = New System.Windows.Forms.Panel
        Me.Button7 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label10 = New System.Windows.Forms.Label
        Me.pn2 = New System.Windows.Forms.Panel
        Me.Button10 = New System.Windows.Forms.Button
        Me.btnAddToAssembly = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.Button6 = New System.Windows.Forms.Button
        Me.pn3 = New System.Windows.Forms.Panel
        Me.Button8 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.pn4 = New System.Windows.Forms.Panel
        Me.Button9 = New System.Windows.Forms.Button
        Me.chkVisiblePanTilt = New System.Windows.Forms.CheckBox
        Me.pnMatrix.SuspendLayout()
        CType(Me.picArrPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudNumAggVert, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudNumAggHor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudChannel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudUniverse, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pn1.SuspendLayout()
        Me.pn2.SuspendLayout()
        Me.pn3.SuspendLayout()
        Me.pn4.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtAggregatName
        '
        Me.txtAggregatName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAggregatName.Location = New System.Drawing.Point(318, 25)
        Me.txtAggregatName.Name = "txtAggregatName"
        Me.txtAggregatName.Size = New System.Drawing.Size(150, 20)
        Me.txtAggregatName.TabIndex = 4
        '
        'btnUp
        '
        Me.btnUp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnUp.Image = Global.VALMERA.My.Resources.Resources.folder_up1
        Me.btnUp.Location = New System.Drawing.Point(16, 51)
        Me.btnUp.Name = "btnUp"
        Me.btnUp.Size = New System.Drawing.Size(56, 23)
        Me.btnUp.TabIndex = 3
        Me.btnUp.UseVisualStyleBackColor = True
        '
        'btnRemoveFixture
        '
        Me.btnRemoveFixture.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveFixture.Location = New System.Drawing.Point(372, 51)
        Me.btnRemoveFixture.Name = "btnRemoveFixture"
        Me.btnRemoveFixture.Size = New System.Drawing.Size(96, 23)
        Me.btnRemoveFixture.TabIndex = 2
        Me.btnRemoveFixture.Text = "Remove selected"
        Me.btnRemoveFixture.UseVisualStyleBackColor = True
        '
        'btnClearAll
        '
        Me.btnClearAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClearAll.Location = New System.Drawing.Point(310, 51)
        Me.btnClearAll.Name = "btnClearAll"
        Me.btnClearAll.Size = New System.Drawing.Size(56, 23)
        Me.btnClearAll.TabIndex = 2
        Me.btnClearAll.Text = "Clear all"
        Me.btnClearAll.UseVisualStyleBackColor = True
        '
        'View2
        '
        Me.View2.AllowDrop = True
        Me.View2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.View2.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(96, Byte), Integer), CType(CType(140, Byte), Integer))
        Me.View2.ForeColor = System.Drawing.Color.White
        Me.View2.Location = New System.Drawing.Point(234, 77)
        Me.View2.Name = "View2"
        Me.View2.Size = New System.Drawing.Size(234, 204)
        Me.View2.TabIndex = 1
        Me.View2.UseCompatibleStateImageBehavior = False
        '
        'View1
        '
        Me.View1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.View1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(96, Byte), Integer), CType(CType(140, Byte), Integer))
        Me.View1.ForeColor = System.Drawing.Color.White
        Me.View1.HideSelection = False
        Me.View1.Location = New System.Drawing.Point(16, 77)
        Me.View1.MultiSelect = False
        Me.View1.Name = "View1"
        Me.View1.Size = New System.Drawing.Size(216, 204)
        Me.View1.TabIndex = 1
        Me.View1.UseCompatibleStateImageBehavior = False
        Me.View1.View = System.Windows.Forms.View.Tile
        '
        'Label13
        '
        Me.Label13.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(231, 28)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(82, 13)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Assembly Name"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(13, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Component Library"
        '
        'pnMatrix
        '
        Me.pnMatrix.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pnMatrix.Controls.Add(Me.Label6)
        Me.pnMatrix.Controls.Add(Me.picArrPreview)
        Me.pnMatrix.Controls.Add(Me.nudNumAggVert)
        Me.pnMatrix.Controls.Add(Me.cmbArrangeType)
        Me.pnMatrix.Controls.Add(Me.Label7)
        Me.pnMatrix.Location = New System.Drawing.Point(17, 117)
        Me.pnMatrix.Name = "pnMatrix"
        Me.pnMatrix.Size = New System.Drawing.Size(437, 159)
        Me.pnMatrix.TabIndex = 6
        Me.pnMatrix.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(3, 10)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(138, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Tag = "XC"
        Me.Label6.Text = "Count of assemblies vertical"
        '
        'picArrPreview
        '
        Me.picArrPreview.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picArrPreview.Location = New System.Drawing.Point(162, 61)
        Me.picArrPreview.Name = "picArrPreview"
        Me.picArrPreview.Size = New System.Drawing.Size(90, 90)
        Me.picArrPreview.TabIndex = 5
        Me.picArrPreview.TabStop = False
        '
        'nudNumAggVert
        '
        Me.nudNumAggVert.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudNumAggVert.Location = New System.Drawing.Point(211, 6)
        Me.nudNumAggVert.Name = "nudNumAggVert"
        Me.nudNumAggVert.Size = New System.Drawing.Size(60, 22)
        Me.nudNumAggVert.TabIndex = 0
        Me.nudNumAggVert.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudNumAggVert.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cmbArrangeType
        '
        Me.cmbArrangeType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbArrangeType.FormattingEnabled = True
        Me.cmbArrangeType.Items.AddRange(New Object() {"horizontal from top left", "horizontal from top right", "horizontal from bottom left", "horizontal from bottom right", "vertical from top left", "vertical from top right", "vertical from bottom left", "vertical from bottom right"})
        Me.cmbArrangeType.Location = New System.Drawing.Point(162, 34)
        Me.cmbArrangeType.Name = "cmbArrangeType"
        Me.cmbArrangeType.Size = New System.Drawing.Size(193, 21)
        Me.cmbArrangeType.TabIndex = 4
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(50, 37)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(94, 13)
        Me.Label7.TabIndex = 2
        Me.Label7.Tag = "XC"
        Me.Label7.Text = "Matrix arrangetype"
        '
        'chkMatrix
        '
        Me.chkMatrix.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.chkMatrix.AutoSize = True
        Me.chkMatrix.Location = New System.Drawing.Point(17, 94)
        Me.chkMatrix.Name = "chkMatrix"
        Me.chkMatrix.Size = New System.Drawing.Size(172, 17)
        Me.chkMatrix.TabIndex = 3
        Me.chkMatrix.Text = "Repeat all assemblies as matrix"
        Me.chkMatrix.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label5.Location = New System.Drawing.Point(14, 58)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(208, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Count of assemblies"
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.Location = New System.Drawing.Point(3, 4)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(456, 35)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Choose the number of fountain assemblies"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'nudNumAggHor
        '
        Me.nudNumAggHor.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.nudNumAggHor.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudNumAggHor.Location = New System.Drawing.Point(228, 54)
        Me.nudNumAggHor.Name = "nudNumAggHor"
        Me.nudNumAggHor.Size = New System.Drawing.Size(60, 22)
        Me.nudNumAggHor.TabIndex = 0
        Me.nudNumAggHor.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudNumAggHor.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkVisibleValve
        '
        Me.chkVisibleValve.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkVisibleValve.AutoSize = True
        Me.chkVisibleValve.Checked = True
        Me.chkVisibleValve.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVisibleValve.Location = New System.Drawing.Point(285, 241)
        Me.chkVisibleValve.Name = "chkVisibleValve"
        Me.chkVisibleValve.Size = New System.Drawing.Size(130, 17)
        Me.chkVisibleValve.TabIndex = 11
        Me.chkVisibleValve.Text = "visible Valve / Shutter"
        Me.chkVisibleValve.UseVisualStyleBackColor = True
        '
        'rbSortByAgg
        '
        Me.rbSortByAgg.AutoSize = True
        Me.rbSortByAgg.Location = New System.Drawing.Point(24, 45)
        Me.rbSortByAgg.Name = "rbSortByAgg"
        Me.rbSortByAgg.Size = New System.Drawing.Size(191, 17)
        Me.rbSortByAgg.TabIndex = 10
        Me.rbSortByAgg.Text = "Sort DMX-Addresses by assemblies"
        Me.rbSortByAgg.UseVisualStyleBackColor = True
        '
        'rbSortByType
        '
        Me.rbSortByType.AutoSize = True
        Me.rbSortByType.Checked = True
        Me.rbSortByType.Location = New System.Drawing.Point(24, 22)
        Me.rbSortByType.Name = "rbSortByType"
        Me.rbSortByType.Size = New System.Drawing.Size(267, 17)
        Me.rbSortByType.TabIndex = 10
        Me.rbSortByType.TabStop = True
        Me.rbSortByType.Text = "Sort DMX-Addresses by component types  (Default)"
        Me.rbSortByType.UseVisualStyleBackColor = True
        '
        'chkVisPumpSpeed
        '
        Me.chkVisPumpSpeed.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkVisPumpSpeed.AutoSize = True
        Me.chkVisPumpSpeed.Checked = True
        Me.chkVisPumpSpeed.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVisPumpSpeed.Location = New System.Drawing.Point(285, 218)
        Me.chkVisPumpSpeed.Name = "chkVisPumpSpeed"
        Me.chkVisPumpSpeed.Size = New System.Drawing.Size(119, 17)
        Me.chkVisPumpSpeed.TabIndex = 7
        Me.chkVisPumpSpeed.Text = "visible Pump Speed"
        Me.chkVisPumpSpeed.UseVisualStyleBackColor = True
        '
        'chkVisPumpOnOff
        '
        Me.chkVisPumpOnOff.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkVisPumpOnOff.AutoSize = True
        Me.chkVisPumpOnOff.Checked = True
        Me.chkVisPumpOnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVisPumpOnOff.Location = New System.Drawing.Point(285, 195)
        Me.chkVisPumpOnOff.Name = "chkVisPumpOnOff"
        Me.chkVisPumpOnOff.Size = New System.Drawing.Size(116, 17)
        Me.chkVisPumpOnOff.TabIndex = 7
        Me.chkVisPumpOnOff.Text = "visible Pump OnOff"
        Me.chkVisPumpOnOff.UseVisualStyleBackColor = True
        '
        'chkVisRGB
        '
        Me.chkVisRGB.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkVisRGB.AutoSize = True
        Me.chkVisRGB.Checked = True
        Me.chkVisRGB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVisRGB.Location = New System.Drawing.Point(285, 172)
        Me.chkVisRGB.Name = "chkVisRGB"
        Me.chkVisRGB.Size = New System.Drawing.Size(104, 17)
        Me.chkVisRGB.TabIndex = 7
        Me.chkVisRGB.Text = "visible Lightcolor"
        Me.chkVisRGB.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label12.Location = New System.Drawing.Point(143, 172)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(122, 13)
        Me.Label12.TabIndex = 5
        Me.Label12.Text = "Visible properties"
        '
        'Label11
        '
        Me.Label11.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label11.Location = New System.Drawing.Point(143, 131)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(136, 13)
        Me.Label11.TabIndex = 5
        Me.Label11.Text = "Start by DMX-Address"
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.Location = New System.Drawing.Point(143, 103)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(133, 13)
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "Connect on DMX-Port"
        '
        'nudChannel
        '
        Me.nudChannel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudChannel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudChannel.Location = New System.Drawing.Point(285, 127)
        Me.nudChannel.Maximum = New Decimal(New Integer() {512, 0, 0, 0})
        Me.nudChannel.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudChannel.Name = "nudChannel"
        Me.nudChannel.Size = New System.Drawing.Size(60, 22)
        Me.nudChannel.TabIndex = 3
        Me.nudChannel.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudChannel.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'nudUniverse
        '
        Me.nudUniverse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudUniverse.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudUniverse.Location = New System.Drawing.Point(285, 99)
        Me.nudUniverse.Maximum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.nudUniverse.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudUniverse.Name = "nudUniverse"
        Me.nudUniverse.Size = New System.Drawing.Size(60, 22)
        Me.nudUniverse.TabIndex = 3
        Me.nudUniverse.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudUniverse.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'btnStartPatch
        '
        Me.btnStartPatch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStartPatch.Location = New System.Drawing.Point(252, 293)
        Me.btnStartPatch.Name = "btnStartPatch"
        Me.btnStartPatch.Size = New System.Drawing.Size(134, 23)
        Me.btnStartPatch.TabIndex = 8
        Me.btnStartPatch.Text = "Begin Patching"
        Me.btnStartPatch.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(392, 293)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'pnMain
        '
        Me.pnMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnMain.Location = New System.Drawing.Point(0, 0)
        Me.pnMain.Name = "pnMain"
        Me.pnMain.Size = New System.Drawing.Size(605, 402)
        Me.pnMain.TabIndex = 9
        '
        'pn1
        '
        Me.pn1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pn1.Controls.Add(Me.Button7)
        Me.pn1.Controls.Add(Me.Button2)
        Me.pn1.Controls.Add(Me.Button1)
        Me.pn1.Controls.Add(Me.Label10)
        Me.pn1.Location = New System.Drawing.Point(-257, 66)
        Me.pn1.Name = "pn1"
        Me.pn1.Size = New System.Drawing.Size(470, 319)
        Me.pn1.TabIndex = 9
        '
        'Button7
        '
        Me.Button7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button7.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button7.Location = New System.Drawing.Point(392, 293)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(75, 23)
        Me.Button7.TabIndex = 3
        Me.Button7.Text = "Cancel"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.Location = New System.Drawing.Point(49, 103)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(366, 23)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "Create a new assembly from the BRINERIX component library"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(49, 142)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(366, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Load existing assembly"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label10.Location = New System.Drawing.Point(21, 23)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(422, 60)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "Please choose the source of the components / assemblies"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pn2
        '
        Me.pn2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pn2.Controls.Add(Me.Button10)
        Me.pn2.Controls.Add(Me.btnAddToAssembly)
        Me.pn2.Controls.Add(Me.Button5)
        Me.pn2.Controls.Add(Me.Button6)
        Me.pn2.Controls.Add(Me.btnRemoveFixture)
        Me.pn2.Controls.Add(Me.txtAggregatName)
        Me.pn2.Controls.Add(Me.View1)
        Me.pn2.Controls.Add(Me.btnClearAll)
        Me.pn2.Controls.Add(Me.btnUp)
        Me.pn2.Controls.Add(Me.Label2)
        Me.pn2.Controls.Add(Me.View2)
        Me.pn2.Controls.Add(Me.Label13)
        Me.pn2.Location = New System.Drawing.Point(219, 66)
        Me.pn2.Name = "pn2"
        Me.pn2.Size = New System.Drawing.Size(486, 319)
        Me.pn2.TabIndex = 9
        '
        'Button10
        '
        Me.Button10.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button10.Location = New System.Drawing.Point(128, 293)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(134, 23)
        Me.Button10.TabIndex = 13
        Me.Button10.Text = "Previous step"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'btnAddToAssembly
        '
        Me.btnAddToAssembly.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddToAssembly.Enabled = False
        Me.btnAddToAssembly.Location = New System.Drawing.Point(78, 51)
        Me.btnAddToAssembly.Name = "btnAddToAssembly"
        Me.btnAddToAssembly.Size = New System.Drawing.Size(147, 23)
        Me.btnAddToAssembly.TabIndex = 11
        Me.btnAddToAssembly.Text = "Add to assembly"
        Me.btnAddToAssembly.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button5.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button5.Location = New System.Drawing.Point(408, 293)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(75, 23)
        Me.Button5.TabIndex = 9
        Me.Button5.Text = "Cancel"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button6.Location = New System.Drawing.Point(268, 293)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(134, 23)
        Me.Button6.TabIndex = 10
        Me.Button6.Text = "Next step"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'pn3
        '
        Me.pn3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pn3.Controls.Add(Me.Button8)
        Me.pn3.Controls.Add(Me.Button3)
        Me.pn3.Controls.Add(Me.Button4)
        Me.pn3.Controls.Add(Me.pnMatrix)
        Me.pn3.Controls.Add(Me.Label4)
        Me.pn3.Controls.Add(Me.chkMatrix)
        Me.pn3.Controls.Add(Me.nudNumAggHor)
        Me.pn3.Controls.Add(Me.Label5)
        Me.pn3.Location = New System.Drawing.Point(-1223, 62)
        Me.pn3.Name = "pn3"
        Me.pn3.Size = New System.Drawing.Size(462, 319)
        Me.pn3.TabIndex = 9
        '
        'Button8
        '
        Me.Button8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button8.Location = New System.Drawing.Point(104, 293)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(134, 23)
        Me.Button8.TabIndex = 11
        Me.Button8.Text = "Previous step"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button3.Location = New System.Drawing.Point(384, 293)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(75, 23)
        Me.Button3.TabIndex = 9
        Me.Button3.Text = "Cancel"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button4.Location = New System.Drawing.Point(244, 293)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(134, 23)
        Me.Button4.TabIndex = 10
        Me.Button4.Text = "Next step"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'pn4
        '
        Me.pn4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pn4.Controls.Add(Me.Button9)
        Me.pn4.Controls.Add(Me.chkVisiblePanTilt)
        Me.pn4.Controls.Add(Me.chkVisibleValve)
        Me.pn4.Controls.Add(Me.rbSortByType)
        Me.pn4.Controls.Add(Me.chkVisPumpSpeed)
        Me.pn4.Controls.Add(Me.rbSortByAgg)
        Me.pn4.Controls.Add(Me.chkVisPumpOnOff)
        Me.pn4.Controls.Add(Me.btnCancel)
        Me.pn4.Controls.Add(Me.nudUniverse)
        Me.pn4.Controls.Add(Me.chkVisRGB)
        Me.pn4.Controls.Add(Me.btnStartPatch)
        Me.pn4.Controls.Add(Me.nudChannel)
        Me.pn4.Controls.Add(Me.Label12)
        Me.pn4.Controls.Add(Me.Label8)
        Me.pn4.Controls.Add(Me.Label11)
        Me.pn4.Location = New System.Drawing.Point(-736, 62)
        Me.pn4.Name = "pn4"
        Me.pn4.Size = New System.Drawing.Size(470, 319)
        Me.pn4.TabIndex = 9
        '
        'Button9
        '
        Me.Button9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button9.Location = New System.Drawing.Point(112, 293)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(134, 23)
        Me.Button9.TabIndex = 12
        Me.Button9.Text = "Previous step"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'chkVisiblePanTilt
        '
        Me.chkVisiblePanTilt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkVisiblePanTilt.AutoSize = True
        Me.chkVisiblePanTilt.Checked = True
        Me.chkVisiblePanTilt.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVisiblePanTilt.Location = New System.Drawing.Point(285, 264)
        Me.chkVisiblePanTilt.Name = "chkVisiblePanTilt"
        Me.chkVisiblePanTilt.Size = New System.Drawing.Size(102, 17)
        Me.chkVisiblePanTilt.TabIndex = 11
        Me.chkVisiblePanTilt.Text = "visible Pan / Tilt"
        Me.chkVisiblePanTilt.UseVisualStyleBackColor = True
        '
        'frmPatchWizzard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(605, 402)
        Me.Controls.Add(Me.pnMain)
        Me.Controls.Add(Me.pn1)
        Me.Controls.Add(Me.pn4)
        Me.Controls.Add(Me.pn3)
        Me.Controls.Add(Me.pn2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(621, 433)
        Me.Name = "frmPatchWizzard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Patching"
        Me.pnMatrix.ResumeLayout(False)
        Me.pnMatrix.PerformLayout()
        CType(Me.picArrPreview, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudNumAggVert, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudNumAggHor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudChannel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudUniverse, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pn1.ResumeLayout(False)
        Me.pn2.ResumeLayout(False)
        Me.pn2.PerformLayout()
        Me.pn3.ResumeLayout(False)
        Me.pn3.PerformLayout()
        Me.pn4.ResumeLayout(False)
        Me.pn4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnRemoveFixture As System.Windows.Forms.Button
    Friend WithEvents btnClearAll As System.Windows.Forms.Button
    Friend WithEvents View2 As System.Windows.Forms.ListView
    Friend WithEvents View1 As System.Windows.Forms.ListView
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkMatrix As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents nudNumAggVert As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudNumAggHor As System.Windows.Forms.NumericUpDown
    Friend WithEvents pnMatrix As System.Windows.Forms.Panel
    Friend WithEvents picArrPreview As System.Windows.Forms.PictureBox
    Friend WithEvents cmbArrangeType As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents nudUniverse As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkVisPumpSpeed As System.Windows.Forms.CheckBox
    Friend WithEvents chkVisPumpOnOff As System.Windows.Forms.CheckBox
    Friend WithEvents chkVisRGB As System.Windows.Forms.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents nudChannel As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnStartPatch As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnUp As System.Windows.Forms.Button
    Friend WithEvents txtAggregatName As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents rbSortByAgg As System.Windows.Forms.RadioButton
    Friend WithEvents rbSortByType As System.Windows.Forms.RadioButton
    Friend WithEvents chkVisibleValve As System.Windows.Forms.CheckBox
    Friend WithEvents pnMain As System.Windows.Forms.Panel
    Friend WithEvents pn1 As System.Windows.Forms.Panel
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents pn2 As System.Windows.Forms.Panel
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents pn3 As System.Windows.Forms.Panel
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents pn4 As System.Windows.Forms.Panel
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents btnAddToAssembly As System.Windows.Forms.Button
    Friend WithEvents chkVisiblePanTilt As System.Windows.Forms.CheckBox
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
End Class
