Partial Public Class frmShowLibrary
    Inherits System.Windows.Forms.Form

    'WICHTIG: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmShowLibrary))
        Me.pnScreen = New System.Windows.Forms.Panel
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripDropDownButton
        Me.IconsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.btnUp = New System.Windows.Forms.Button
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.nudMaxDMX = New System.Windows.Forms.NumericUpDown
        Me.Label5 = New System.Windows.Forms.Label
        Me.nudMinDMX = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.chkSub6 = New System.Windows.Forms.CheckBox
        Me.chkSub3 = New System.Windows.Forms.CheckBox
        Me.chkSub5 = New System.Windows.Forms.CheckBox
        Me.chkSub2 = New System.Windows.Forms.CheckBox
        Me.chkSub4 = New System.Windows.Forms.CheckBox
        Me.chkSub1 = New System.Windows.Forms.CheckBox
        Me.chkWind = New System.Windows.Forms.CheckBox
        Me.chkGrand = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ListView2 = New System.Windows.Forms.ListView
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.TabControl2 = New System.Windows.Forms.TabControl
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.TabPage6 = New System.Windows.Forms.TabPage
        Me.btnIdentifyOff = New System.Windows.Forms.Button
        Me.btnIdentifyOn = New System.Windows.Forms.Button
        Me.lblCheckDevice = New System.Windows.Forms.Label
        Me.TV1 = New System.Windows.Forms.TreeView
        Me.btnDiscovery = New System.Windows.Forms.Button
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.InputConnectorRow1 = New VALMERA.InputConnectorRow
        Me.btnEnhancedChannelProps = New System.Windows.Forms.Button
        Me.btnGetSensorValues = New System.Windows.Forms.Button
        Me.btnCheckDeviceExist = New System.Windows.Forms.Button
        Me.chkIdentify = New System.Windows.Forms.CheckBox
        Me.CM1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CreateNewGroupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.CreateSceneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CreateSequenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator
        Me.CreateDayplanToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CreateWeekplanToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CreateYearplanToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator
        Me.ImportAudiofileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ImportWdsFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator
        Me.RenameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator
        Me.EffectStartToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EffectStopToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.CM2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ChangeRDMPersonalityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ChangeRDMDMXAdressToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditRDMParametersettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.pnScreen.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.nudMaxDMX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMinDMX, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.CM1.SuspendLayout()
        Me.CM2.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnScreen
        '
        Me.pnScreen.Controls.Add(Me.TabControl1)
        resources.ApplyResources(Me.pnScreen, "pnScreen")
        Me.pnScreen.Name = "pnScreen"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.TabStop = False
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.ToolStrip1)
        Me.TabPage1.Controls.Add(Me.btnUp)
        Me.TabPage1.Controls.Add(Me.ListView1)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'ToolStrip1
        '
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.BackColor = System.Drawing.Color.Transparent
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1})
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Tag = "XC"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.IconsToolStripMenuItem, Me.ListToolStripMenuItem})
        resources.ApplyResources(Me.ToolStripButton1, "ToolStripButton1")
        Me.ToolStripButton1.Name = "ToolStripButton1"
        '
        'IconsToolStripMenuItem
        '
        Me.IconsToolStripMenuItem.Name = "IconsToolStripMenuItem"
        resources.ApplyResources(Me.IconsToolStripMenuItem, "IconsToolStripMenuItem")
        '
        'ListToolStripMenuItem
        '
        Me.ListToolStripMenuItem.Name = "ListToolStripMenuItem"
        resources.ApplyResources(Me.ListToolStripMenuItem, "ListToolStripMenuItem")
        '
        'btnUp
        '
        Me.btnUp.ForeColor = System.Drawing.SystemColors.Control
        Me.btnUp.Image = My.Resources.Resources.folder_up1
        resources.ApplyResources(Me.btnUp, "btnUp")
        Me.btnUp.Name = "btnUp"
        Me.btnUp.UseVisualStyleBackColor = True
        '
        'ListView1
        '
        Me.ListView1.AllowColumnReorder = True
        Me.ListView1.AllowDrop = True
        resources.ApplyResources(Me.ListView1, "ListView1")
        Me.ListView1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(96, Byte), Integer), CType(CType(140, Byte), Integer))
        Me.ListView1.ForeColor = System.Drawing.Color.White
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HideSelection = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.ShowGroups = False
        Me.ListView1.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListView1.UseCompatibleStateImageBehavior = False
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.ListView2)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Controls.Add(Me.nudMaxDMX)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.nudMinDMX)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'nudMaxDMX
        '
        resources.ApplyResources(Me.nudMaxDMX, "nudMaxDMX")
        Me.nudMaxDMX.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudMaxDMX.Name = "nudMaxDMX"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'nudMinDMX
        '
        resources.ApplyResources(Me.nudMinDMX, "nudMinDMX")
        Me.nudMinDMX.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudMinDMX.Name = "nudMinDMX"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.chkSub6)
        Me.GroupBox1.Controls.Add(Me.chkSub3)
        Me.GroupBox1.Controls.Add(Me.chkSub5)
        Me.GroupBox1.Controls.Add(Me.chkSub2)
        Me.GroupBox1.Controls.Add(Me.chkSub4)
        Me.GroupBox1.Controls.Add(Me.chkSub1)
        Me.GroupBox1.Controls.Add(Me.chkWind)
        Me.GroupBox1.Controls.Add(Me.chkGrand)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'chkSub6
        '
        resources.ApplyResources(Me.chkSub6, "chkSub6")
        Me.chkSub6.Name = "chkSub6"
        Me.chkSub6.UseVisualStyleBackColor = True
        '
        'chkSub3
        '
        resources.ApplyResources(Me.chkSub3, "chkSub3")
        Me.chkSub3.Name = "chkSub3"
        Me.chkSub3.UseVisualStyleBackColor = True
        '
        'chkSub5
        '
        resources.ApplyResources(Me.chkSub5, "chkSub5")
        Me.chkSub5.Name = "chkSub5"
        Me.chkSub5.UseVisualStyleBackColor = True
        '
        'chkSub2
        '
        resources.ApplyResources(Me.chkSub2, "chkSub2")
        Me.chkSub2.Name = "chkSub2"
        Me.chkSub2.UseVisualStyleBackColor = True
        '
        'chkSub4
        '
        resources.ApplyResources(Me.chkSub4, "chkSub4")
        Me.chkSub4.Name = "chkSub4"
        Me.chkSub4.UseVisualStyleBackColor = True
        '
        'chkSub1
        '
        resources.ApplyResources(Me.chkSub1, "chkSub1")
        Me.chkSub1.Name = "chkSub1"
        Me.chkSub1.UseVisualStyleBackColor = True
        '
        'chkWind
        '
        resources.ApplyResources(Me.chkWind, "chkWind")
        Me.chkWind.Name = "chkWind"
        Me.chkWind.UseVisualStyleBackColor = True
        '
        'chkGrand
        '
        resources.ApplyResources(Me.chkGrand, "chkGrand")
        Me.chkGrand.Name = "chkGrand"
        Me.chkGrand.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'ListView2
        '
        resources.ApplyResources(Me.ListView2, "ListView2")
        Me.ListView2.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(96, Byte), Integer), CType(CType(140, Byte), Integer))
        Me.ListView2.ForeColor = System.Drawing.Color.White
        Me.ListView2.HideSelection = False
        Me.ListView2.MultiSelect = False
        Me.ListView2.Name = "ListView2"
        Me.ListView2.UseCompatibleStateImageBehavior = False
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.TabControl2)
        Me.TabPage3.Controls.Add(Me.btnIdentifyOff)
        Me.TabPage3.Controls.Add(Me.btnIdentifyOn)
        Me.TabPage3.Controls.Add(Me.lblCheckDevice)
        Me.TabPage3.Controls.Add(Me.TV1)
        Me.TabPage3.Controls.Add(Me.btnDiscovery)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TabControl2
        '
        resources.ApplyResources(Me.TabControl2, "TabControl2")
        Me.TabControl2.Controls.Add(Me.TabPage5)
        Me.TabControl2.Controls.Add(Me.TabPage6)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        '
        'TabPage5
        '
        resources.ApplyResources(Me.TabPage5, "TabPage5")
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'TabPage6
        '
        resources.ApplyResources(Me.TabPage6, "TabPage6")
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'btnIdentifyOff
        '
        resources.ApplyResources(Me.btnIdentifyOff, "btnIdentifyOff")
        Me.btnIdentifyOff.Name = "btnIdentifyOff"
        Me.btnIdentifyOff.UseVisualStyleBackColor = True
        '
        'btnIdentifyOn
        '
        resources.ApplyResources(Me.btnIdentifyOn, "btnIdentifyOn")
        Me.btnIdentifyOn.Name = "btnIdentifyOn"
        Me.btnIdentifyOn.UseVisualStyleBackColor = True
        '
        'lblCheckDevice
        '
        resources.ApplyResources(Me.lblCheckDevice, "lblCheckDevice")
        Me.lblCheckDevice.Name = "lblCheckDevice"
        '
        'TV1
        '
        resources.ApplyResources(Me.TV1, "TV1")
        Me.TV1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(96, Byte), Integer), CType(CType(140, Byte), Integer))
        Me.TV1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TV1.HideSelection = False
        Me.TV1.Name = "TV1"
        Me.TV1.ShowPlusMinus = False
        Me.TV1.ShowRootLines = False
        '
        'btnDiscovery
        '
        resources.ApplyResources(Me.btnDiscovery, "btnDiscovery")
        Me.btnDiscovery.Name = "btnDiscovery"
        Me.btnDiscovery.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.InputConnectorRow1)
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'InputConnectorRow1
        '
        Me.InputConnectorRow1.DATA = Nothing
        resources.ApplyResources(Me.InputConnectorRow1, "InputConnectorRow1")
        Me.InputConnectorRow1.Name = "InputConnectorRow1"
        '
        'btnEnhancedChannelProps
        '
        resources.ApplyResources(Me.btnEnhancedChannelProps, "btnEnhancedChannelProps")
        Me.btnEnhancedChannelProps.Name = "btnEnhancedChannelProps"
        Me.btnEnhancedChannelProps.UseVisualStyleBackColor = True
        '
        'btnGetSensorValues
        '
        resources.ApplyResources(Me.btnGetSensorValues, "btnGetSensorValues")
        Me.btnGetSensorValues.Name = "btnGetSensorValues"
        Me.btnGetSensorValues.UseVisualStyleBackColor = True
        '
        'btnCheckDeviceExist
        '
        resources.ApplyResources(Me.btnCheckDeviceExist, "btnCheckDeviceExist")
        Me.btnCheckDeviceExist.Name = "btnCheckDeviceExist"
        Me.btnCheckDeviceExist.UseVisualStyleBackColor = True
        '
        'chkIdentify
        '
        resources.ApplyResources(Me.chkIdentify, "chkIdentify")
        Me.chkIdentify.Name = "chkIdentify"
        Me.chkIdentify.UseVisualStyleBackColor = True
        '
        'CM1
        '
        Me.CM1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CreateNewGroupToolStripMenuItem, Me.ToolStripMenuItem1, Me.CreateSceneToolStripMenuItem, Me.CreateSequenceToolStripMenuItem, Me.ToolStripMenuItem6, Me.CreateDayplanToolStripMenuItem, Me.CreateWeekplanToolStripMenuItem, Me.CreateYearplanToolStripMenuItem, Me.ToolStripMenuItem5, Me.ImportAudiofileToolStripMenuItem, Me.ImportWdsFileToolStripMenuItem, Me.ToolStripMenuItem2, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.DeleteToolStripMenuItem, Me.ToolStripMenuItem3, Me.RenameToolStripMenuItem, Me.EditToolStripMenuItem, Me.ToolStripMenuItem4, Me.EffectStartToolStripMenuItem, Me.EffectStopToolStripMenuItem})
        Me.CM1.Name = "CM1"
        resources.ApplyResources(Me.CM1, "CM1")
        '
        'CreateNewGroupToolStripMenuItem
        '
        Me.CreateNewGroupToolStripMenuItem.Name = "CreateNewGroupToolStripMenuItem"
        resources.ApplyResources(Me.CreateNewGroupToolStripMenuItem, "CreateNewGroupToolStripMenuItem")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'CreateSceneToolStripMenuItem
        '
        Me.CreateSceneToolStripMenuItem.Name = "CreateSceneToolStripMenuItem"
        resources.ApplyResources(Me.CreateSceneToolStripMenuItem, "CreateSceneToolStripMenuItem")
        '
        'CreateSequenceToolStripMenuItem
        '
        Me.CreateSequenceToolStripMenuItem.Name = "CreateSequenceToolStripMenuItem"
        resources.ApplyResources(Me.CreateSequenceToolStripMenuItem, "CreateSequenceToolStripMenuItem")
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        resources.ApplyResources(Me.ToolStripMenuItem6, "ToolStripMenuItem6")
        '
        'CreateDayplanToolStripMenuItem
        '
        Me.CreateDayplanToolStripMenuItem.Name = "CreateDayplanToolStripMenuItem"
        resources.ApplyResources(Me.CreateDayplanToolStripMenuItem, "CreateDayplanToolStripMenuItem")
        '
        'CreateWeekplanToolStripMenuItem
        '
        Me.CreateWeekplanToolStripMenuItem.Name = "CreateWeekplanToolStripMenuItem"
        resources.ApplyResources(Me.CreateWeekplanToolStripMenuItem, "CreateWeekplanToolStripMenuItem")
        '
        'CreateYearplanToolStripMenuItem
        '
        Me.CreateYearplanToolStripMenuItem.Name = "CreateYearplanToolStripMenuItem"
        resources.ApplyResources(Me.CreateYearplanToolStripMenuItem, "CreateYearplanToolStripMenuItem")
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        resources.ApplyResources(Me.ToolStripMenuItem5, "ToolStripMenuItem5")
        '
        'ImportAudiofileToolStripMenuItem
        '
        Me.ImportAudiofileToolStripMenuItem.Name = "ImportAudiofileToolStripMenuItem"
        resources.ApplyResources(Me.ImportAudiofileToolStripMenuItem, "ImportAudiofileToolStripMenuItem")
        '
        'ImportWdsFileToolStripMenuItem
        '
        Me.ImportWdsFileToolStripMenuItem.Name = "ImportWdsFileToolStripMenuItem"
        resources.ApplyResources(Me.ImportWdsFileToolStripMenuItem, "ImportWdsFileToolStripMenuItem")
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        resources.ApplyResources(Me.CopyToolStripMenuItem, "CopyToolStripMenuItem")
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        resources.ApplyResources(Me.PasteToolStripMenuItem, "PasteToolStripMenuItem")
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        resources.ApplyResources(Me.DeleteToolStripMenuItem, "DeleteToolStripMenuItem")
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        '
        'RenameToolStripMenuItem
        '
        Me.RenameToolStripMenuItem.Name = "RenameToolStripMenuItem"
        resources.ApplyResources(Me.RenameToolStripMenuItem, "RenameToolStripMenuItem")
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        resources.ApplyResources(Me.EditToolStripMenuItem, "EditToolStripMenuItem")
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        resources.ApplyResources(Me.ToolStripMenuItem4, "ToolStripMenuItem4")
        '
        'EffectStartToolStripMenuItem
        '
        Me.EffectStartToolStripMenuItem.Name = "EffectStartToolStripMenuItem"
        resources.ApplyResources(Me.EffectStartToolStripMenuItem, "EffectStartToolStripMenuItem")
        '
        'EffectStopToolStripMenuItem
        '
        Me.EffectStopToolStripMenuItem.Name = "EffectStopToolStripMenuItem"
        resources.ApplyResources(Me.EffectStopToolStripMenuItem, "EffectStopToolStripMenuItem")
        '
        'CM2
        '
        Me.CM2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ChangeRDMPersonalityToolStripMenuItem, Me.ChangeRDMDMXAdressToolStripMenuItem, Me.EditRDMParametersettingsToolStripMenuItem})
        Me.CM2.Name = "CM2"
        resources.ApplyResources(Me.CM2, "CM2")
        '
        'ChangeRDMPersonalityToolStripMenuItem
        '
        Me.ChangeRDMPersonalityToolStripMenuItem.Name = "ChangeRDMPersonalityToolStripMenuItem"
        resources.ApplyResources(Me.ChangeRDMPersonalityToolStripMenuItem, "ChangeRDMPersonalityToolStripMenuItem")
        '
        'ChangeRDMDMXAdressToolStripMenuItem
        '
        Me.ChangeRDMDMXAdressToolStripMenuItem.Name = "ChangeRDMDMXAdressToolStripMenuItem"
        resources.ApplyResources(Me.ChangeRDMDMXAdressToolStripMenuItem, "ChangeRDMDMXAdressToolStripMenuItem")
        '
        'EditRDMParametersettingsToolStripMenuItem
        '
        Me.EditRDMParametersettingsToolStripMenuItem.Name = "EditRDMParametersettingsToolStripMenuItem"
        resources.ApplyResources(Me.EditRDMParametersettingsToolStripMenuItem, "EditRDMParametersettingsToolStripMenuItem")
        '
        'frmShowLibrary
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.TabPage2.Controls.Add(Me.btnEnhancedChannelProps)
        Me.Controls.Add(Me.pnScreen)
        Me.TabPage3.Controls.Add(Me.btnCheckDeviceExist)
        Me.TabPage3.Controls.Add(Me.chkIdentify)
        Me.TabPage3.Controls.Add(Me.btnGetSensorValues)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.KeyPreview = True
        Me.Name = "frmShowLibrary"
        Me.ShowInTaskbar = False
        Me.pnScreen.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.nudMaxDMX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMinDMX, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.CM1.ResumeLayout(False)
        Me.CM2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnScreen As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents CM1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CreateNewGroupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
End Class
