<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.VisualStyler1 = New SkinSoft.VisualStyler.VisualStyler(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewProjectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.StoreChangesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PatchingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PatchingToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RDMToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteAllRDMDevicesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveAllRDMDeviceConnectionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WriteDMXAddressesOnFieldToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WriteDMXAddressesFromFieldToPatchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.DMXProgrammingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ChematicViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DayplanerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WeekplanerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.YearplanerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.SequencerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DMXPatchgridToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScriptEditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SystemToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WECSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InfoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lblPlayTime = New System.Windows.Forms.Label()
        Me.chkTimeplanerEnabled = New System.Windows.Forms.CheckBox()
        Me.chkEditMode = New System.Windows.Forms.CheckBox()
        Me.lblTimePlanerEnable = New System.Windows.Forms.Label()
        Me.LivePanel = New VALMERA.TLivePanel()
        Me.lblWECSType = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cm_LivePanel1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddButtonToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddPictureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmLivePanel2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EditPropertiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToFrontToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToBackToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton9 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton10 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton11 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton12 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton13 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton14 = New System.Windows.Forms.ToolStripButton()
        Me.picFoundWECS = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.lblProjectName = New System.Windows.Forms.Label()
        Me.DMXBoardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.VisualStyler1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.cm_LivePanel1.SuspendLayout()
        Me.cmLivePanel2.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.picFoundWECS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'VisualStyler1
        '
        Me.VisualStyler1.HookVisualStyles = True
        Me.VisualStyler1.HostForm = Me
        Me.VisualStyler1.License = CType(resources.GetObject("VisualStyler1.License"), SkinSoft.VisualStyler.Licensing.VisualStylerLicense)
        Me.VisualStyler1.ShowFocusCues = False
        Me.VisualStyler1.ToolStripStyle = SkinSoft.VisualStyler.ToolStripRenderStyle.Default_Color_Table_Normalized
        Me.VisualStyler1.LoadVisualStyle(Nothing, "Brinerix_Skin.vssf")
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MenuStrip1.AutoSize = False
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.PatchingToolStripMenuItem, Me.ShowToolStripMenuItem, Me.SystemToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1143, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewProjectToolStripMenuItem, Me.ToolStripMenuItem1, Me.StoreChangesToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.ToolStripMenuItem2, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'NewProjectToolStripMenuItem
        '
        Me.NewProjectToolStripMenuItem.Name = "NewProjectToolStripMenuItem"
        Me.NewProjectToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.NewProjectToolStripMenuItem.Text = "Open Project Manager"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(190, 6)
        '
        'StoreChangesToolStripMenuItem
        '
        Me.StoreChangesToolStripMenuItem.Name = "StoreChangesToolStripMenuItem"
        Me.StoreChangesToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.StoreChangesToolStripMenuItem.Text = "Save"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save as..."
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(190, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'PatchingToolStripMenuItem
        '
        Me.PatchingToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PatchingToolStripMenuItem1, Me.RDMToolsToolStripMenuItem})
        Me.PatchingToolStripMenuItem.Name = "PatchingToolStripMenuItem"
        Me.PatchingToolStripMenuItem.Size = New System.Drawing.Size(78, 20)
        Me.PatchingToolStripMenuItem.Text = "Assemblies"
        '
        'PatchingToolStripMenuItem1
        '
        Me.PatchingToolStripMenuItem1.Name = "PatchingToolStripMenuItem1"
        Me.PatchingToolStripMenuItem1.Size = New System.Drawing.Size(156, 22)
        Me.PatchingToolStripMenuItem1.Text = "Add assemblies"
        '
        'RDMToolsToolStripMenuItem
        '
        Me.RDMToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteAllRDMDevicesToolStripMenuItem, Me.RemoveAllRDMDeviceConnectionsToolStripMenuItem, Me.WriteDMXAddressesOnFieldToolStripMenuItem, Me.WriteDMXAddressesFromFieldToPatchToolStripMenuItem, Me.ToolStripMenuItem7, Me.DMXProgrammingToolStripMenuItem, Me.DMXBoardToolStripMenuItem})
        Me.RDMToolsToolStripMenuItem.Name = "RDMToolsToolStripMenuItem"
        Me.RDMToolsToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
        Me.RDMToolsToolStripMenuItem.Text = "RDM Tools"
        '
        'DeleteAllRDMDevicesToolStripMenuItem
        '
        Me.DeleteAllRDMDevicesToolStripMenuItem.Name = "DeleteAllRDMDevicesToolStripMenuItem"
        Me.DeleteAllRDMDevicesToolStripMenuItem.Size = New System.Drawing.Size(293, 22)
        Me.DeleteAllRDMDevicesToolStripMenuItem.Text = "Delete all RDM Devices"
        '
        'RemoveAllRDMDeviceConnectionsToolStripMenuItem
        '
        Me.RemoveAllRDMDeviceConnectionsToolStripMenuItem.Name = "RemoveAllRDMDeviceConnectionsToolStripMenuItem"
        Me.RemoveAllRDMDeviceConnectionsToolStripMenuItem.Size = New System.Drawing.Size(293, 22)
        Me.RemoveAllRDMDeviceConnectionsToolStripMenuItem.Text = "Remove all RDM Device connections"
        '
        'WriteDMXAddressesOnFieldToolStripMenuItem
        '
        Me.WriteDMXAddressesOnFieldToolStripMenuItem.Name = "WriteDMXAddressesOnFieldToolStripMenuItem"
        Me.WriteDMXAddressesOnFieldToolStripMenuItem.Size = New System.Drawing.Size(293, 22)
        Me.WriteDMXAddressesOnFieldToolStripMenuItem.Text = "Write DMX-Addresses from Patch to Field"
        '
        'WriteDMXAddressesFromFieldToPatchToolStripMenuItem
        '
        Me.WriteDMXAddressesFromFieldToPatchToolStripMenuItem.Name = "WriteDMXAddressesFromFieldToPatchToolStripMenuItem"
        Me.WriteDMXAddressesFromFieldToPatchToolStripMenuItem.Size = New System.Drawing.Size(293, 22)
        Me.WriteDMXAddressesFromFieldToPatchToolStripMenuItem.Text = "Read DMX-Addresses from Field to Patch"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(290, 6)
        '
        'DMXProgrammingToolStripMenuItem
        '
        Me.DMXProgrammingToolStripMenuItem.Name = "DMXProgrammingToolStripMenuItem"
        Me.DMXProgrammingToolStripMenuItem.Size = New System.Drawing.Size(293, 22)
        Me.DMXProgrammingToolStripMenuItem.Text = "DMX Programming"
        '
        'ShowToolStripMenuItem
        '
        Me.ShowToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ChematicViewToolStripMenuItem, Me.DayplanerToolStripMenuItem, Me.WeekplanerToolStripMenuItem, Me.YearplanerToolStripMenuItem, Me.ToolStripMenuItem4, Me.SequencerToolStripMenuItem, Me.DMXPatchgridToolStripMenuItem, Me.ScriptEditToolStripMenuItem})
        Me.ShowToolStripMenuItem.Name = "ShowToolStripMenuItem"
        Me.ShowToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.ShowToolStripMenuItem.Text = "View"
        '
        'ChematicViewToolStripMenuItem
        '
        Me.ChematicViewToolStripMenuItem.Checked = True
        Me.ChematicViewToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChematicViewToolStripMenuItem.Name = "ChematicViewToolStripMenuItem"
        Me.ChematicViewToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.ChematicViewToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
        Me.ChematicViewToolStripMenuItem.Text = "Schematic sketch"
        '
        'DayplanerToolStripMenuItem
        '
        Me.DayplanerToolStripMenuItem.Name = "DayplanerToolStripMenuItem"
        Me.DayplanerToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F9
        Me.DayplanerToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
        Me.DayplanerToolStripMenuItem.Text = "Dayplaner"
        '
        'WeekplanerToolStripMenuItem
        '
        Me.WeekplanerToolStripMenuItem.Name = "WeekplanerToolStripMenuItem"
        Me.WeekplanerToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F10
        Me.WeekplanerToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
        Me.WeekplanerToolStripMenuItem.Text = "Weekplaner"
        '
        'YearplanerToolStripMenuItem
        '
        Me.YearplanerToolStripMenuItem.Name = "YearplanerToolStripMenuItem"
        Me.YearplanerToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F11
        Me.YearplanerToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
        Me.YearplanerToolStripMenuItem.Text = "Yearplaner"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(182, 6)
        '
        'SequencerToolStripMenuItem
        '
        Me.SequencerToolStripMenuItem.Checked = True
        Me.SequencerToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SequencerToolStripMenuItem.Name = "SequencerToolStripMenuItem"
        Me.SequencerToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F6
        Me.SequencerToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
        Me.SequencerToolStripMenuItem.Text = "Sequencer"
        '
        'DMXPatchgridToolStripMenuItem
        '
        Me.DMXPatchgridToolStripMenuItem.Name = "DMXPatchgridToolStripMenuItem"
        Me.DMXPatchgridToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F7
        Me.DMXPatchgridToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
        Me.DMXPatchgridToolStripMenuItem.Text = "DMX Patchgrid"
        '
        'ScriptEditToolStripMenuItem
        '
        Me.ScriptEditToolStripMenuItem.Name = "ScriptEditToolStripMenuItem"
        Me.ScriptEditToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F8
        Me.ScriptEditToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
        Me.ScriptEditToolStripMenuItem.Text = "Script edit"
        '
        'SystemToolStripMenuItem
        '
        Me.SystemToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WECSToolStripMenuItem})
        Me.SystemToolStripMenuItem.Name = "SystemToolStripMenuItem"
        Me.SystemToolStripMenuItem.Size = New System.Drawing.Size(59, 20)
        Me.SystemToolStripMenuItem.Text = "WECS II"
        '
        'WECSToolStripMenuItem
        '
        Me.WECSToolStripMenuItem.Name = "WECSToolStripMenuItem"
        Me.WECSToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.WECSToolStripMenuItem.Text = "Export Showdata to WECS II"
        Me.WECSToolStripMenuItem.ToolTipText = "Export showdata to WECS II"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InfoToolStripMenuItem, Me.HelpToolStripMenuItem1})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'InfoToolStripMenuItem
        '
        Me.InfoToolStripMenuItem.Name = "InfoToolStripMenuItem"
        Me.InfoToolStripMenuItem.Size = New System.Drawing.Size(118, 22)
        Me.InfoToolStripMenuItem.Text = "Info"
        '
        'HelpToolStripMenuItem1
        '
        Me.HelpToolStripMenuItem1.Name = "HelpToolStripMenuItem1"
        Me.HelpToolStripMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.HelpToolStripMenuItem1.Size = New System.Drawing.Size(118, 22)
        Me.HelpToolStripMenuItem1.Text = "Help"
        '
        'TabControl1
        '
        Me.TabControl1.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(0, 55)
        Me.TabControl1.Multiline = True
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1264, 676)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.TabPage1.Controls.Add(Me.SplitContainer1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1256, 650)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Tag = "XC"
        Me.TabPage1.Text = "Programming"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.SplitContainer3)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(1250, 644)
        Me.SplitContainer1.SplitterDistance = 290
        Me.SplitContainer1.TabIndex = 0
        '
        'SplitContainer3
        '
        Me.SplitContainer3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer3.Name = "SplitContainer3"
        Me.SplitContainer3.Size = New System.Drawing.Size(1250, 290)
        Me.SplitContainer3.SplitterDistance = 960
        Me.SplitContainer3.TabIndex = 0
        '
        'SplitContainer2
        '
        Me.SplitContainer2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Size = New System.Drawing.Size(1250, 350)
        Me.SplitContainer2.SplitterDistance = 573
        Me.SplitContainer2.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage2.Controls.Add(Me.lblPlayTime)
        Me.TabPage2.Controls.Add(Me.chkTimeplanerEnabled)
        Me.TabPage2.Controls.Add(Me.chkEditMode)
        Me.TabPage2.Controls.Add(Me.lblTimePlanerEnable)
        Me.TabPage2.Controls.Add(Me.LivePanel)
        Me.TabPage2.Location = New System.Drawing.Point(4, 4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1256, 650)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Tag = "XC"
        Me.TabPage2.Text = "Livepage"
        '
        'lblPlayTime
        '
        Me.lblPlayTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPlayTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPlayTime.Location = New System.Drawing.Point(170, 4)
        Me.lblPlayTime.Name = "lblPlayTime"
        Me.lblPlayTime.Size = New System.Drawing.Size(742, 23)
        Me.lblPlayTime.TabIndex = 4
        Me.lblPlayTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkTimeplanerEnabled
        '
        Me.chkTimeplanerEnabled.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkTimeplanerEnabled.Location = New System.Drawing.Point(9, 7)
        Me.chkTimeplanerEnabled.Name = "chkTimeplanerEnabled"
        Me.chkTimeplanerEnabled.Size = New System.Drawing.Size(128, 20)
        Me.chkTimeplanerEnabled.TabIndex = 3
        Me.chkTimeplanerEnabled.Text = "Schedule enable"
        Me.chkTimeplanerEnabled.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkTimeplanerEnabled.UseVisualStyleBackColor = True
        '
        'chkEditMode
        '
        Me.chkEditMode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkEditMode.AutoSize = True
        Me.chkEditMode.Location = New System.Drawing.Point(1116, 7)
        Me.chkEditMode.Name = "chkEditMode"
        Me.chkEditMode.Size = New System.Drawing.Size(70, 17)
        Me.chkEditMode.TabIndex = 1
        Me.chkEditMode.Text = "Editmode"
        Me.chkEditMode.UseVisualStyleBackColor = True
        '
        'lblTimePlanerEnable
        '
        Me.lblTimePlanerEnable.BackColor = System.Drawing.Color.Maroon
        Me.lblTimePlanerEnable.Location = New System.Drawing.Point(3, 1)
        Me.lblTimePlanerEnable.Name = "lblTimePlanerEnable"
        Me.lblTimePlanerEnable.Size = New System.Drawing.Size(140, 31)
        Me.lblTimePlanerEnable.TabIndex = 5
        '
        'LivePanel
        '
        Me.LivePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LivePanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LivePanel.Location = New System.Drawing.Point(3, 35)
        Me.LivePanel.Name = "LivePanel"
        Me.LivePanel.Size = New System.Drawing.Size(1210, 664)
        Me.LivePanel.TabIndex = 2
        '
        'lblWECSType
        '
        Me.lblWECSType.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblWECSType.BackColor = System.Drawing.Color.Transparent
        Me.lblWECSType.Location = New System.Drawing.Point(115, 739)
        Me.lblWECSType.Name = "lblWECSType"
        Me.lblWECSType.Size = New System.Drawing.Size(373, 16)
        Me.lblWECSType.TabIndex = 3
        Me.lblWECSType.Text = "None"
        Me.lblWECSType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(8, 741)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Controller"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cm_LivePanel1
        '
        Me.cm_LivePanel1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddButtonToolStripMenuItem, Me.AddPictureToolStripMenuItem})
        Me.cm_LivePanel1.Name = "cm_LivePanel1"
        Me.cm_LivePanel1.Size = New System.Drawing.Size(137, 48)
        '
        'AddButtonToolStripMenuItem
        '
        Me.AddButtonToolStripMenuItem.Name = "AddButtonToolStripMenuItem"
        Me.AddButtonToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.AddButtonToolStripMenuItem.Text = "Add Button"
        '
        'AddPictureToolStripMenuItem
        '
        Me.AddPictureToolStripMenuItem.Name = "AddPictureToolStripMenuItem"
        Me.AddPictureToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.AddPictureToolStripMenuItem.Text = "Add Picture"
        '
        'cmLivePanel2
        '
        Me.cmLivePanel2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditPropertiesToolStripMenuItem, Me.ToolStripMenuItem3, Me.DeleteToolStripMenuItem, Me.ToolStripMenuItem5, Me.ToFrontToolStripMenuItem, Me.ToBackToolStripMenuItem})
        Me.cmLivePanel2.Name = "cmLivePanel2"
        Me.cmLivePanel2.Size = New System.Drawing.Size(151, 104)
        '
        'EditPropertiesToolStripMenuItem
        '
        Me.EditPropertiesToolStripMenuItem.Name = "EditPropertiesToolStripMenuItem"
        Me.EditPropertiesToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.EditPropertiesToolStripMenuItem.Text = "Edit Properties"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(147, 6)
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(147, 6)
        '
        'ToFrontToolStripMenuItem
        '
        Me.ToFrontToolStripMenuItem.Name = "ToFrontToolStripMenuItem"
        Me.ToFrontToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.ToFrontToolStripMenuItem.Text = "to Front"
        '
        'ToBackToolStripMenuItem
        '
        Me.ToBackToolStripMenuItem.Name = "ToBackToolStripMenuItem"
        Me.ToBackToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.ToBackToolStripMenuItem.Text = "to Back"
        '
        'Timer1
        '
        Me.Timer1.Interval = 800
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripButton2, Me.ToolStripSeparator1, Me.ToolStripButton3, Me.ToolStripSeparator2, Me.ToolStripSeparator3, Me.ToolStripButton5, Me.ToolStripButton7, Me.ToolStripButton9, Me.ToolStripButton10, Me.ToolStripButton11, Me.ToolStripButton12, Me.ToolStripSeparator4, Me.ToolStripButton13, Me.ToolStripSeparator5, Me.ToolStripButton14})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 25)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(478, 32)
        Me.ToolStrip1.TabIndex = 7
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = My.Resources.Resources.folder
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(28, 29)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        Me.ToolStripButton1.ToolTipText = "Open Project Manager"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = My.Resources.Resources.save
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(28, 29)
        Me.ToolStripButton2.Text = "ToolStripButton2"
        Me.ToolStripButton2.ToolTipText = "Save Project"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 32)
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton3.Image = My.Resources.Resources.Add26
        Me.ToolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton3.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripButton3.Size = New System.Drawing.Size(28, 29)
        Me.ToolStripButton3.Text = "Add components"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 32)
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 32)
        '
        'ToolStripButton5
        '
        Me.ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton5.Image = My.Resources.Resources.settings
        Me.ToolStripButton5.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton5.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.ToolStripButton5.Name = "ToolStripButton5"
        Me.ToolStripButton5.Size = New System.Drawing.Size(28, 29)
        Me.ToolStripButton5.Text = "ToolStripButton5"
        Me.ToolStripButton5.ToolTipText = "Schematic sketch"
        '
        'ToolStripButton7
        '
        Me.ToolStripButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton7.Image = My.Resources.Resources.sequence
        Me.ToolStripButton7.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton7.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.ToolStripButton7.Name = "ToolStripButton7"
        Me.ToolStripButton7.Size = New System.Drawing.Size(28, 29)
        Me.ToolStripButton7.Text = "ToolStripButton7"
        Me.ToolStripButton7.ToolTipText = "Sequencer"
        '
        'ToolStripButton9
        '
        Me.ToolStripButton9.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton9.Image = My.Resources.Resources.Fixture
        Me.ToolStripButton9.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton9.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.ToolStripButton9.Name = "ToolStripButton9"
        Me.ToolStripButton9.Size = New System.Drawing.Size(28, 29)
        Me.ToolStripButton9.Text = "ToolStripButton9"
        Me.ToolStripButton9.ToolTipText = "DMX Patchgrid"
        '
        'ToolStripButton10
        '
        Me.ToolStripButton10.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton10.Image = My.Resources.Resources.dayplan
        Me.ToolStripButton10.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton10.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.ToolStripButton10.Name = "ToolStripButton10"
        Me.ToolStripButton10.Size = New System.Drawing.Size(28, 29)
        Me.ToolStripButton10.Text = "ToolStripButton10"
        Me.ToolStripButton10.ToolTipText = "Dayplaner"
        '
        'ToolStripButton11
        '
        Me.ToolStripButton11.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton11.Image = My.Resources.Resources.weekplan
        Me.ToolStripButton11.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton11.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.ToolStripButton11.Name = "ToolStripButton11"
        Me.ToolStripButton11.Size = New System.Drawing.Size(28, 29)
        Me.ToolStripButton11.Text = "ToolStripButton11"
        Me.ToolStripButton11.ToolTipText = "Weekplaner"
        '
        'ToolStripButton12
        '
        Me.ToolStripButton12.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton12.Image = My.Resources.Resources.yearplan
        Me.ToolStripButton12.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton12.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.ToolStripButton12.Name = "ToolStripButton12"
        Me.ToolStripButton12.Size = New System.Drawing.Size(28, 29)
        Me.ToolStripButton12.Text = "ToolStripButton12"
        Me.ToolStripButton12.ToolTipText = "Yearplaner"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 32)
        '
        'ToolStripButton13
        '
        Me.ToolStripButton13.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton13.Image = My.Resources.Resources.network_cable
        Me.ToolStripButton13.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton13.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.ToolStripButton13.Name = "ToolStripButton13"
        Me.ToolStripButton13.Size = New System.Drawing.Size(28, 29)
        Me.ToolStripButton13.Text = "Export to WECS II"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Margin = New System.Windows.Forms.Padding(0, 0, 5, 0)
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 32)
        '
        'ToolStripButton14
        '
        Me.ToolStripButton14.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton14.Image = My.Resources.Resources.help
        Me.ToolStripButton14.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton14.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.ToolStripButton14.Name = "ToolStripButton14"
        Me.ToolStripButton14.Size = New System.Drawing.Size(28, 29)
        Me.ToolStripButton14.Text = "ToolStripButton14"
        Me.ToolStripButton14.ToolTipText = "Info"
        '
        'picFoundWECS
        '
        Me.picFoundWECS.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picFoundWECS.BackgroundImage = My.Resources.Resources.ob1
        Me.picFoundWECS.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picFoundWECS.Location = New System.Drawing.Point(75, 731)
        Me.picFoundWECS.Name = "picFoundWECS"
        Me.picFoundWECS.Size = New System.Drawing.Size(30, 31)
        Me.picFoundWECS.TabIndex = 6
        Me.picFoundWECS.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.BackgroundImage = My.Resources.Resources.Logo_Brinerix
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureBox1.Location = New System.Drawing.Point(1145, 6)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(116, 49)
        Me.PictureBox1.TabIndex = 5
        Me.PictureBox1.TabStop = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(420, 6)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 8
        Me.Button1.Text = "RDM Test"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'lblProjectName
        '
        Me.lblProjectName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProjectName.BackColor = System.Drawing.Color.Transparent
        Me.lblProjectName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProjectName.ForeColor = System.Drawing.Color.White
        Me.lblProjectName.Location = New System.Drawing.Point(473, 28)
        Me.lblProjectName.Name = "lblProjectName"
        Me.lblProjectName.Size = New System.Drawing.Size(666, 24)
        Me.lblProjectName.TabIndex = 3
        Me.lblProjectName.Text = "Project : None"
        Me.lblProjectName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DMXBoardToolStripMenuItem
        '
        Me.DMXBoardToolStripMenuItem.Name = "DMXBoardToolStripMenuItem"
        Me.DMXBoardToolStripMenuItem.Size = New System.Drawing.Size(293, 22)
        Me.DMXBoardToolStripMenuItem.Text = "DMX Board"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1264, 762)
        Me.Controls.Add(Me.lblProjectName)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.picFoundWECS)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblWECSType)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BRINERIX Water-Entertainment-Programming-System   WEPS  (c) 2013 BRINERIX GmbH "
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.VisualStyler1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer3.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.cm_LivePanel1.ResumeLayout(False)
        Me.cmLivePanel2.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.picFoundWECS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents VisualStyler1 As SkinSoft.VisualStyler.VisualStyler
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PatchingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SystemToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewProjectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents StoreChangesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PatchingToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RDMToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InfoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents WECSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChematicViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SequencerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DMXPatchgridToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteAllRDMDevicesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveAllRDMDeviceConnectionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WriteDMXAddressesOnFieldToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DayplanerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WeekplanerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents YearplanerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblWECSType As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cm_LivePanel1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddButtonToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmLivePanel2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EditPropertiesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkEditMode As System.Windows.Forms.CheckBox
    Friend WithEvents WriteDMXAddressesFromFieldToPatchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents LivePanel As TLivePanel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents picFoundWECS As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton5 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton7 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton9 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton10 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton11 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton12 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton13 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton14 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblProjectName As System.Windows.Forms.Label
    Friend WithEvents SaveAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkTimeplanerEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents lblPlayTime As System.Windows.Forms.Label
    Friend WithEvents AddPictureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToFrontToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToBackToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DMXProgrammingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblTimePlanerEnable As System.Windows.Forms.Label
    Friend WithEvents HelpToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScriptEditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DMXBoardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
