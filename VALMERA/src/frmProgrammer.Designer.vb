Partial Class frmProgrammer
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.lc9 = New System.Windows.Forms.Label
        Me.lc8 = New System.Windows.Forms.Label
        Me.lc7 = New System.Windows.Forms.Label
        Me.lc6 = New System.Windows.Forms.Label
        Me.lc5 = New System.Windows.Forms.Label
        Me.lc4 = New System.Windows.Forms.Label
        Me.lc3 = New System.Windows.Forms.Label
        Me.lc2 = New System.Windows.Forms.Label
        Me.lc1 = New System.Windows.Forms.Label
        Me.lblYellow = New System.Windows.Forms.Label
        Me.lblMagenta = New System.Windows.Forms.Label
        Me.lblCyan = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.lblBlue = New System.Windows.Forms.Label
        Me.lblGreen = New System.Windows.Forms.Label
        Me.lblRed = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.pColorMix = New System.Windows.Forms.PictureBox
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.btnSync = New System.Windows.Forms.Button
        Me.txtRpM = New System.Windows.Forms.TextBox
        Me.txtOffset = New System.Windows.Forms.TextBox
        Me.txtPhase = New System.Windows.Forms.TextBox
        Me.txtAmplit = New System.Windows.Forms.TextBox
        Me.txtNumFig = New System.Windows.Forms.TextBox
        Me.tbRPM = New System.Windows.Forms.TrackBar
        Me.Label10 = New System.Windows.Forms.Label
        Me.tbOffset = New System.Windows.Forms.TrackBar
        Me.Label9 = New System.Windows.Forms.Label
        Me.tbPhase = New System.Windows.Forms.TrackBar
        Me.Label8 = New System.Windows.Forms.Label
        Me.tbAmplit = New System.Windows.Forms.TrackBar
        Me.Label6 = New System.Windows.Forms.Label
        Me.tbNumFig = New System.Windows.Forms.TrackBar
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.cmbFX = New System.Windows.Forms.ComboBox
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.Label12 = New System.Windows.Forms.Label
        Me.btnArrMiddleToOut = New System.Windows.Forms.Button
        Me.btnArrOutToMiddle = New System.Windows.Forms.Button
        Me.btnArrEndToStart = New System.Windows.Forms.Button
        Me.btnArrLeftToRight = New System.Windows.Forms.Button
        Me.btnArrNo = New System.Windows.Forms.Button
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.btnCenter = New System.Windows.Forms.Button
        Me.rbAbsolute = New System.Windows.Forms.RadioButton
        Me.rbRelative = New System.Windows.Forms.RadioButton
        Me.chkSwapXY = New System.Windows.Forms.CheckBox
        Me.chkInvY = New System.Windows.Forms.CheckBox
        Me.chkInvX = New System.Windows.Forms.CheckBox
        Me.chkLockY = New System.Windows.Forms.CheckBox
        Me.chkLockX = New System.Windows.Forms.CheckBox
        Me.pMovement = New System.Windows.Forms.PictureBox
        Me.btnPagePrev = New System.Windows.Forms.Button
        Me.btnPageNext = New System.Windows.Forms.Button
        Me.pnScreen = New System.Windows.Forms.Panel
        Me.Button1 = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnRecordScene = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.FaderButton = New System.Windows.Forms.Button
        Me.Fader1 = New VALMERA.Fader
        Me.bArr4 = New System.Windows.Forms.Button
        Me.bArr3 = New System.Windows.Forms.Button
        Me.bArr2 = New System.Windows.Forms.Button
        Me.bArr5 = New System.Windows.Forms.Button
        Me.btnSelNull = New System.Windows.Forms.Button
        Me.bArr1 = New System.Windows.Forms.Button
        Me.bArr6 = New System.Windows.Forms.Button
        Me.bArr7 = New System.Windows.Forms.Button
        Me.bArr8 = New System.Windows.Forms.Button
        Me.rbDMX = New System.Windows.Forms.RadioButton
        Me.rbPercent = New System.Windows.Forms.RadioButton
        Me.btnRelease = New System.Windows.Forms.Button
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnFocusLast = New System.Windows.Forms.Button
        Me.btnFocusNext = New System.Windows.Forms.Button
        Me.btnFocusPrev = New System.Windows.Forms.Button
        Me.btnFocusFirst = New System.Windows.Forms.Button
        Me.btnFocusAll = New System.Windows.Forms.Button
        Me.P10 = New VALMERA.ChannelPresetButton
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.P9 = New VALMERA.ChannelPresetButton
        Me.P8 = New VALMERA.ChannelPresetButton
        Me.P1 = New VALMERA.ChannelPresetButton
        Me.P7 = New VALMERA.ChannelPresetButton
        Me.P2 = New VALMERA.ChannelPresetButton
        Me.P6 = New VALMERA.ChannelPresetButton
        Me.P3 = New VALMERA.ChannelPresetButton
        Me.P5 = New VALMERA.ChannelPresetButton
        Me.P4 = New VALMERA.ChannelPresetButton
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.pColorMix, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage4.SuspendLayout()
        CType(Me.tbRPM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbPhase, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbAmplit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbNumFig, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.pMovement, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnScreen.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.ItemSize = New System.Drawing.Size(60, 20)
        Me.TabControl1.Location = New System.Drawing.Point(7, 101)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(254, 250)
        Me.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl1.TabIndex = 3
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lc9)
        Me.TabPage2.Controls.Add(Me.lc8)
        Me.TabPage2.Controls.Add(Me.lc7)
        Me.TabPage2.Controls.Add(Me.lc6)
        Me.TabPage2.Controls.Add(Me.lc5)
        Me.TabPage2.Controls.Add(Me.lc4)
        Me.TabPage2.Controls.Add(Me.lc3)
        Me.TabPage2.Controls.Add(Me.lc2)
        Me.TabPage2.Controls.Add(Me.lc1)
        Me.TabPage2.Controls.Add(Me.lblYellow)
        Me.TabPage2.Controls.Add(Me.lblMagenta)
        Me.TabPage2.Controls.Add(Me.lblCyan)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.lblBlue)
        Me.TabPage2.Controls.Add(Me.lblGreen)
        Me.TabPage2.Controls.Add(Me.lblRed)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.pColorMix)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(246, 222)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Color"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lc9
        '
        Me.lc9.BackColor = System.Drawing.Color.Black
        Me.lc9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lc9.Location = New System.Drawing.Point(186, 198)
        Me.lc9.Name = "lc9"
        Me.lc9.Size = New System.Drawing.Size(20, 20)
        Me.lc9.TabIndex = 2
        '
        'lc8
        '
        Me.lc8.BackColor = System.Drawing.Color.White
        Me.lc8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lc8.Location = New System.Drawing.Point(163, 198)
        Me.lc8.Name = "lc8"
        Me.lc8.Size = New System.Drawing.Size(20, 20)
        Me.lc8.TabIndex = 2
        '
        'lc7
        '
        Me.lc7.BackColor = System.Drawing.Color.Violet
        Me.lc7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lc7.Location = New System.Drawing.Point(140, 198)
        Me.lc7.Name = "lc7"
        Me.lc7.Size = New System.Drawing.Size(20, 20)
        Me.lc7.TabIndex = 2
        '
        'lc6
        '
        Me.lc6.BackColor = System.Drawing.Color.Cyan
        Me.lc6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lc6.Location = New System.Drawing.Point(117, 198)
        Me.lc6.Name = "lc6"
        Me.lc6.Size = New System.Drawing.Size(20, 20)
        Me.lc6.TabIndex = 2
        '
        'lc5
        '
        Me.lc5.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lc5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lc5.Location = New System.Drawing.Point(94, 198)
        Me.lc5.Name = "lc5"
        Me.lc5.Size = New System.Drawing.Size(20, 20)
        Me.lc5.TabIndex = 2
        '
        'lc4
        '
        Me.lc4.BackColor = System.Drawing.Color.Yellow
        Me.lc4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lc4.Location = New System.Drawing.Point(72, 198)
        Me.lc4.Name = "lc4"
        Me.lc4.Size = New System.Drawing.Size(20, 20)
        Me.lc4.TabIndex = 2
        '
        'lc3
        '
        Me.lc3.BackColor = System.Drawing.Color.Blue
        Me.lc3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lc3.Location = New System.Drawing.Point(49, 198)
        Me.lc3.Name = "lc3"
        Me.lc3.Size = New System.Drawing.Size(20, 20)
        Me.lc3.TabIndex = 2
        '
        'lc2
        '
        Me.lc2.BackColor = System.Drawing.Color.Lime
        Me.lc2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lc2.Location = New System.Drawing.Point(26, 198)
        Me.lc2.Name = "lc2"
        Me.lc2.Size = New System.Drawing.Size(20, 20)
        Me.lc2.TabIndex = 2
        '
        'lc1
        '
        Me.lc1.BackColor = System.Drawing.Color.Red
        Me.lc1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lc1.Location = New System.Drawing.Point(3, 198)
        Me.lc1.Name = "lc1"
        Me.lc1.Size = New System.Drawing.Size(20, 20)
        Me.lc1.TabIndex = 2
        '
        'lblYellow
        '
        Me.lblYellow.Location = New System.Drawing.Point(200, 149)
        Me.lblYellow.Name = "lblYellow"
        Me.lblYellow.Size = New System.Drawing.Size(37, 19)
        Me.lblYellow.TabIndex = 1
        Me.lblYellow.Text = "0"
        Me.lblYellow.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMagenta
        '
        Me.lblMagenta.Location = New System.Drawing.Point(200, 130)
        Me.lblMagenta.Name = "lblMagenta"
        Me.lblMagenta.Size = New System.Drawing.Size(37, 19)
        Me.lblMagenta.TabIndex = 1
        Me.lblMagenta.Text = "0"
        Me.lblMagenta.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCyan
        '
        Me.lblCyan.Location = New System.Drawing.Point(200, 111)
        Me.lblCyan.Name = "lblCyan"
        Me.lblCyan.Size = New System.Drawing.Size(37, 19)
        Me.lblCyan.TabIndex = 1
        Me.lblCyan.Text = "0"
        Me.lblCyan.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(200, 92)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(37, 19)
        Me.Label7.TabIndex = 1
        Me.Label7.Text = "CMY"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblBlue
        '
        Me.lblBlue.Location = New System.Drawing.Point(200, 63)
        Me.lblBlue.Name = "lblBlue"
        Me.lblBlue.Size = New System.Drawing.Size(37, 19)
        Me.lblBlue.TabIndex = 1
        Me.lblBlue.Text = "0"
        Me.lblBlue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblGreen
        '
        Me.lblGreen.Location = New System.Drawing.Point(200, 44)
        Me.lblGreen.Name = "lblGreen"
        Me.lblGreen.Size = New System.Drawing.Size(37, 19)
        Me.lblGreen.TabIndex = 1
        Me.lblGreen.Text = "0"
        Me.lblGreen.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblRed
        '
        Me.lblRed.Location = New System.Drawing.Point(200, 25)
        Me.lblRed.Name = "lblRed"
        Me.lblRed.Size = New System.Drawing.Size(37, 19)
        Me.lblRed.TabIndex = 1
        Me.lblRed.Text = "0"
        Me.lblRed.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(200, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(37, 19)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "RGB"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pColorMix
        '
        Me.pColorMix.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pColorMix.BackColor = System.Drawing.Color.Transparent
        Me.pColorMix.BackgroundImage = My.Resources.Resources.HSB1
        Me.pColorMix.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pColorMix.Cursor = System.Windows.Forms.Cursors.Cross
        Me.pColorMix.Location = New System.Drawing.Point(3, 3)
        Me.pColorMix.Name = "pColorMix"
        Me.pColorMix.Size = New System.Drawing.Size(185, 185)
        Me.pColorMix.TabIndex = 0
        Me.pColorMix.TabStop = False
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.btnSync)
        Me.TabPage4.Controls.Add(Me.txtRpM)
        Me.TabPage4.Controls.Add(Me.txtOffset)
        Me.TabPage4.Controls.Add(Me.txtPhase)
        Me.TabPage4.Controls.Add(Me.txtAmplit)
        Me.TabPage4.Controls.Add(Me.txtNumFig)
        Me.TabPage4.Controls.Add(Me.tbRPM)
        Me.TabPage4.Controls.Add(Me.Label10)
        Me.TabPage4.Controls.Add(Me.tbOffset)
        Me.TabPage4.Controls.Add(Me.Label9)
        Me.TabPage4.Controls.Add(Me.tbPhase)
        Me.TabPage4.Controls.Add(Me.Label8)
        Me.TabPage4.Controls.Add(Me.tbAmplit)
        Me.TabPage4.Controls.Add(Me.Label6)
        Me.TabPage4.Controls.Add(Me.tbNumFig)
        Me.TabPage4.Controls.Add(Me.Label5)
        Me.TabPage4.Controls.Add(Me.Label4)
        Me.TabPage4.Controls.Add(Me.cmbFX)
        Me.TabPage4.Location = New System.Drawing.Point(4, 24)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(246, 222)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Effect"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'btnSync
        '
        Me.btnSync.Location = New System.Drawing.Point(9, 195)
        Me.btnSync.Name = "btnSync"
        Me.btnSync.Size = New System.Drawing.Size(230, 23)
        Me.btnSync.TabIndex = 15
        Me.btnSync.Text = "Synchronize with running effects"
        Me.btnSync.UseVisualStyleBackColor = True
        '
        'txtRpM
        '
        Me.txtRpM.Location = New System.Drawing.Point(189, 162)
        Me.txtRpM.Name = "txtRpM"
        Me.txtRpM.Size = New System.Drawing.Size(51, 20)
        Me.txtRpM.TabIndex = 3
        Me.txtRpM.Text = "0"
        Me.txtRpM.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(189, 133)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.Size = New System.Drawing.Size(51, 20)
        Me.txtOffset.TabIndex = 3
        Me.txtOffset.Text = "0"
        Me.txtOffset.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtPhase
        '
        Me.txtPhase.Location = New System.Drawing.Point(189, 104)
        Me.txtPhase.Name = "txtPhase"
        Me.txtPhase.Size = New System.Drawing.Size(51, 20)
        Me.txtPhase.TabIndex = 3
        Me.txtPhase.Text = "0"
        Me.txtPhase.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtAmplit
        '
        Me.txtAmplit.Location = New System.Drawing.Point(189, 75)
        Me.txtAmplit.Name = "txtAmplit"
        Me.txtAmplit.Size = New System.Drawing.Size(51, 20)
        Me.txtAmplit.TabIndex = 3
        Me.txtAmplit.Text = "0"
        Me.txtAmplit.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtNumFig
        '
        Me.txtNumFig.Location = New System.Drawing.Point(189, 46)
        Me.txtNumFig.Name = "txtNumFig"
        Me.txtNumFig.Size = New System.Drawing.Size(51, 20)
        Me.txtNumFig.TabIndex = 3
        Me.txtNumFig.Text = "0"
        Me.txtNumFig.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbRPM
        '
        Me.tbRPM.AutoSize = False
        Me.tbRPM.LargeChange = 1
        Me.tbRPM.Location = New System.Drawing.Point(75, 162)
        Me.tbRPM.Maximum = 200
        Me.tbRPM.Name = "tbRPM"
        Me.tbRPM.Size = New System.Drawing.Size(111, 26)
        Me.tbRPM.TabIndex = 2
        Me.tbRPM.TickFrequency = 10
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(4, 165)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(30, 13)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "RpM"
        '
        'tbOffset
        '
        Me.tbOffset.AutoSize = False
        Me.tbOffset.LargeChange = 1
        Me.tbOffset.Location = New System.Drawing.Point(75, 133)
        Me.tbOffset.Maximum = 360
        Me.tbOffset.Minimum = -360
        Me.tbOffset.Name = "tbOffset"
        Me.tbOffset.Size = New System.Drawing.Size(111, 26)
        Me.tbOffset.TabIndex = 2
        Me.tbOffset.TickFrequency = 50
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(4, 136)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(35, 13)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Offset"
        '
        'tbPhase
        '
        Me.tbPhase.AutoSize = False
        Me.tbPhase.LargeChange = 1
        Me.tbPhase.Location = New System.Drawing.Point(75, 104)
        Me.tbPhase.Maximum = 360
        Me.tbPhase.Minimum = -360
        Me.tbPhase.Name = "tbPhase"
        Me.tbPhase.Size = New System.Drawing.Size(111, 26)
        Me.tbPhase.TabIndex = 2
        Me.tbPhase.TickFrequency = 50
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(4, 107)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(37, 13)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "Phase"
        '
        'tbAmplit
        '
        Me.tbAmplit.AutoSize = False
        Me.tbAmplit.LargeChange = 1
        Me.tbAmplit.Location = New System.Drawing.Point(75, 75)
        Me.tbAmplit.Maximum = 100
        Me.tbAmplit.Name = "tbAmplit"
        Me.tbAmplit.Size = New System.Drawing.Size(111, 26)
        Me.tbAmplit.TabIndex = 2
        Me.tbAmplit.TickFrequency = 10
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(4, 78)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(53, 13)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Amplitude"
        '
        'tbNumFig
        '
        Me.tbNumFig.AutoSize = False
        Me.tbNumFig.LargeChange = 1
        Me.tbNumFig.Location = New System.Drawing.Point(75, 46)
        Me.tbNumFig.Maximum = 50
        Me.tbNumFig.Minimum = 1
        Me.tbNumFig.Name = "tbNumFig"
        Me.tbNumFig.Size = New System.Drawing.Size(111, 26)
        Me.tbNumFig.TabIndex = 2
        Me.tbNumFig.TickFrequency = 5
        Me.tbNumFig.Value = 1
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(4, 49)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(66, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Num Waves"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(4, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(31, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Type"
        '
        'cmbFX
        '
        Me.cmbFX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFX.FormattingEnabled = True
        Me.cmbFX.Location = New System.Drawing.Point(75, 19)
        Me.cmbFX.Name = "cmbFX"
        Me.cmbFX.Size = New System.Drawing.Size(164, 21)
        Me.cmbFX.TabIndex = 0
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Label12)
        Me.TabPage3.Controls.Add(Me.btnArrMiddleToOut)
        Me.TabPage3.Controls.Add(Me.btnArrOutToMiddle)
        Me.TabPage3.Controls.Add(Me.btnArrEndToStart)
        Me.TabPage3.Controls.Add(Me.btnArrLeftToRight)
        Me.TabPage3.Controls.Add(Me.btnArrNo)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(246, 222)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Stepper"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(36, 18)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(168, 17)
        Me.Label12.TabIndex = 1
        Me.Label12.Text = "Modify selected channels"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnArrMiddleToOut
        '
        Me.btnArrMiddleToOut.Location = New System.Drawing.Point(36, 157)
        Me.btnArrMiddleToOut.Name = "btnArrMiddleToOut"
        Me.btnArrMiddleToOut.Size = New System.Drawing.Size(168, 23)
        Me.btnArrMiddleToOut.TabIndex = 0
        Me.btnArrMiddleToOut.Text = "From center to outside"
        Me.btnArrMiddleToOut.UseVisualStyleBackColor = True
        '
        'btnArrOutToMiddle
        '
        Me.btnArrOutToMiddle.Location = New System.Drawing.Point(36, 128)
        Me.btnArrOutToMiddle.Name = "btnArrOutToMiddle"
        Me.btnArrOutToMiddle.Size = New System.Drawing.Size(168, 23)
        Me.btnArrOutToMiddle.TabIndex = 0
        Me.btnArrOutToMiddle.Text = "From outside to center"
        Me.btnArrOutToMiddle.UseVisualStyleBackColor = True
        '
        'btnArrEndToStart
        '
        Me.btnArrEndToStart.Location = New System.Drawing.Point(36, 99)
        Me.btnArrEndToStart.Name = "btnArrEndToStart"
        Me.btnArrEndToStart.Size = New System.Drawing.Size(168, 23)
        Me.btnArrEndToStart.TabIndex = 0
        Me.btnArrEndToStart.Text = "From end to start"
        Me.btnArrEndToStart.UseVisualStyleBackColor = True
        '
        'btnArrLeftToRight
        '
        Me.btnArrLeftToRight.Location = New System.Drawing.Point(36, 70)
        Me.btnArrLeftToRight.Name = "btnArrLeftToRight"
        Me.btnArrLeftToRight.Size = New System.Drawing.Size(168, 23)
        Me.btnArrLeftToRight.TabIndex = 0
        Me.btnArrLeftToRight.Text = "From start to end"
        Me.btnArrLeftToRight.UseVisualStyleBackColor = True
        '
        'btnArrNo
        '
        Me.btnArrNo.Location = New System.Drawing.Point(36, 41)
        Me.btnArrNo.Name = "btnArrNo"
        Me.btnArrNo.Size = New System.Drawing.Size(168, 23)
        Me.btnArrNo.TabIndex = 0
        Me.btnArrNo.Text = "Disabled"
        Me.btnArrNo.UseVisualStyleBackColor = True
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnCenter)
        Me.TabPage1.Controls.Add(Me.rbAbsolute)
        Me.TabPage1.Controls.Add(Me.rbRelative)
        Me.TabPage1.Controls.Add(Me.chkSwapXY)
        Me.TabPage1.Controls.Add(Me.chkInvY)
        Me.TabPage1.Controls.Add(Me.chkInvX)
        Me.TabPage1.Controls.Add(Me.chkLockY)
        Me.TabPage1.Controls.Add(Me.chkLockX)
        Me.TabPage1.Controls.Add(Me.pMovement)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(246, 222)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Movement"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btnCenter
        '
        Me.btnCenter.Location = New System.Drawing.Point(190, 161)
        Me.btnCenter.Name = "btnCenter"
        Me.btnCenter.Size = New System.Drawing.Size(49, 25)
        Me.btnCenter.TabIndex = 14
        Me.btnCenter.Text = "Center"
        Me.btnCenter.UseVisualStyleBackColor = True
        '
        'rbAbsolute
        '
        Me.rbAbsolute.Appearance = System.Windows.Forms.Appearance.Button
        Me.rbAbsolute.Location = New System.Drawing.Point(98, 192)
        Me.rbAbsolute.Name = "rbAbsolute"
        Me.rbAbsolute.Size = New System.Drawing.Size(88, 24)
        Me.rbAbsolute.TabIndex = 4
        Me.rbAbsolute.Text = "Absolute"
        Me.rbAbsolute.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rbAbsolute.UseVisualStyleBackColor = True
        '
        'rbRelative
        '
        Me.rbRelative.Appearance = System.Windows.Forms.Appearance.Button
        Me.rbRelative.Checked = True
        Me.rbRelative.Location = New System.Drawing.Point(6, 192)
        Me.rbRelative.Name = "rbRelative"
        Me.rbRelative.Size = New System.Drawing.Size(88, 24)
        Me.rbRelative.TabIndex = 4
        Me.rbRelative.TabStop = True
        Me.rbRelative.Text = "Relative"
        Me.rbRelative.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rbRelative.UseVisualStyleBackColor = True
        '
        'chkSwapXY
        '
        Me.chkSwapXY.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkSwapXY.Location = New System.Drawing.Point(190, 120)
        Me.chkSwapXY.Name = "chkSwapXY"
        Me.chkSwapXY.Size = New System.Drawing.Size(49, 25)
        Me.chkSwapXY.TabIndex = 3
        Me.chkSwapXY.Text = "Swap XY"
        Me.chkSwapXY.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkSwapXY.UseVisualStyleBackColor = True
        '
        'chkInvY
        '
        Me.chkInvY.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkInvY.Location = New System.Drawing.Point(191, 93)
        Me.chkInvY.Name = "chkInvY"
        Me.chkInvY.Size = New System.Drawing.Size(49, 25)
        Me.chkInvY.TabIndex = 3
        Me.chkInvY.Text = "Inv Y"
        Me.chkInvY.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkInvY.UseVisualStyleBackColor = True
        '
        'chkInvX
        '
        Me.chkInvX.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkInvX.Location = New System.Drawing.Point(191, 66)
        Me.chkInvX.Name = "chkInvX"
        Me.chkInvX.Size = New System.Drawing.Size(49, 25)
        Me.chkInvX.TabIndex = 3
        Me.chkInvX.Text = "Inv X"
        Me.chkInvX.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkInvX.UseVisualStyleBackColor = True
        '
        'chkLockY
        '
        Me.chkLockY.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkLockY.Location = New System.Drawing.Point(191, 33)
        Me.chkLockY.Name = "chkLockY"
        Me.chkLockY.Size = New System.Drawing.Size(49, 25)
        Me.chkLockY.TabIndex = 3
        Me.chkLockY.Text = "Lock Y"
        Me.chkLockY.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkLockY.UseVisualStyleBackColor = True
        '
        'chkLockX
        '
        Me.chkLockX.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkLockX.Location = New System.Drawing.Point(191, 6)
        Me.chkLockX.Name = "chkLockX"
        Me.chkLockX.Size = New System.Drawing.Size(49, 25)
        Me.chkLockX.TabIndex = 2
        Me.chkLockX.Text = "Lock X"
        Me.chkLockX.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkLockX.UseVisualStyleBackColor = True
        '
        'pMovement
        '
        Me.pMovement.BackColor = System.Drawing.Color.Black
        Me.pMovement.Location = New System.Drawing.Point(6, 6)
        Me.pMovement.Name = "pMovement"
        Me.pMovement.Size = New System.Drawing.Size(180, 180)
        Me.pMovement.TabIndex = 0
        Me.pMovement.TabStop = False
        '
        'btnPagePrev
        '
        Me.btnPagePrev.Location = New System.Drawing.Point(3, 18)
        Me.btnPagePrev.Name = "btnPagePrev"
        Me.btnPagePrev.Size = New System.Drawing.Size(24, 65)
        Me.btnPagePrev.TabIndex = 8
        Me.btnPagePrev.Text = "<"
        Me.btnPagePrev.UseVisualStyleBackColor = True
        '
        'btnPageNext
        '
        Me.btnPageNext.Location = New System.Drawing.Point(476, 18)
        Me.btnPageNext.Name = "btnPageNext"
        Me.btnPageNext.Size = New System.Drawing.Size(24, 65)
        Me.btnPageNext.TabIndex = 9
        Me.btnPageNext.Text = ">"
        Me.btnPageNext.UseVisualStyleBackColor = True
        '
        'pnScreen
        '
        Me.pnScreen.Controls.Add(Me.Button1)
        Me.pnScreen.Controls.Add(Me.Panel1)
        Me.pnScreen.Controls.Add(Me.Label1)
        Me.pnScreen.Controls.Add(Me.FaderButton)
        Me.pnScreen.Controls.Add(Me.Fader1)
        Me.pnScreen.Controls.Add(Me.bArr4)
        Me.pnScreen.Controls.Add(Me.bArr3)
        Me.pnScreen.Controls.Add(Me.bArr2)
        Me.pnScreen.Controls.Add(Me.bArr5)
        Me.pnScreen.Controls.Add(Me.btnSelNull)
        Me.pnScreen.Controls.Add(Me.bArr1)
        Me.pnScreen.Controls.Add(Me.bArr6)
        Me.pnScreen.Controls.Add(Me.bArr7)
        Me.pnScreen.Controls.Add(Me.bArr8)
        Me.pnScreen.Controls.Add(Me.rbDMX)
        Me.pnScreen.Controls.Add(Me.rbPercent)
        Me.pnScreen.Controls.Add(Me.btnRelease)
        Me.pnScreen.Controls.Add(Me.Label11)
        Me.pnScreen.Controls.Add(Me.Label2)
        Me.pnScreen.Controls.Add(Me.btnFocusLast)
        Me.pnScreen.Controls.Add(Me.btnFocusNext)
        Me.pnScreen.Controls.Add(Me.btnFocusPrev)
        Me.pnScreen.Controls.Add(Me.btnFocusFirst)
        Me.pnScreen.Controls.Add(Me.btnFocusAll)
        Me.pnScreen.Controls.Add(Me.btnPagePrev)
        Me.pnScreen.Controls.Add(Me.btnPageNext)
        Me.pnScreen.Controls.Add(Me.TabControl1)
        Me.pnScreen.Controls.Add(Me.P10)
        Me.pnScreen.Controls.Add(Me.PictureBox1)
        Me.pnScreen.Controls.Add(Me.P9)
        Me.pnScreen.Controls.Add(Me.P8)
        Me.pnScreen.Controls.Add(Me.P1)
        Me.pnScreen.Controls.Add(Me.P7)
        Me.pnScreen.Controls.Add(Me.P2)
        Me.pnScreen.Controls.Add(Me.P6)
        Me.pnScreen.Controls.Add(Me.P3)
        Me.pnScreen.Controls.Add(Me.P5)
        Me.pnScreen.Controls.Add(Me.P4)
        Me.pnScreen.Location = New System.Drawing.Point(5, 10)
        Me.pnScreen.Name = "pnScreen"
        Me.pnScreen.Size = New System.Drawing.Size(558, 353)
        Me.pnScreen.TabIndex = 10
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(391, 143)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(126, 23)
        Me.Button1.TabIndex = 23
        Me.Button1.Text = "Release and Clear"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Panel1.Controls.Add(Me.btnRecordScene)
        Me.Panel1.Location = New System.Drawing.Point(506, 18)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(49, 65)
        Me.Panel1.TabIndex = 22
        '
        'btnRecordScene
        '
        Me.btnRecordScene.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnRecordScene.Location = New System.Drawing.Point(4, 5)
        Me.btnRecordScene.Name = "btnRecordScene"
        Me.btnRecordScene.Size = New System.Drawing.Size(40, 55)
        Me.btnRecordScene.TabIndex = 19
        Me.btnRecordScene.Text = "Create Scene"
        Me.btnRecordScene.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(29, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(200, 13)
        Me.Label1.TabIndex = 21
        Me.Label1.Text = "Component channels:"
        '
        'FaderButton
        '
        Me.FaderButton.Location = New System.Drawing.Point(291, 138)
        Me.FaderButton.Name = "FaderButton"
        Me.FaderButton.Size = New System.Drawing.Size(75, 23)
        Me.FaderButton.TabIndex = 19
        Me.FaderButton.Text = "000"
        Me.FaderButton.UseVisualStyleBackColor = True
        '
        'Fader1
        '
        Me.Fader1.BackColor = System.Drawing.Color.Transparent
        Me.Fader1.Location = New System.Drawing.Point(291, 164)
        Me.Fader1.Name = "Fader1"
        Me.Fader1.NumTicks = 11
        Me.Fader1.Size = New System.Drawing.Size(75, 155)
        Me.Fader1.TabIndex = 17
        Me.Fader1.Value = 0.0!
        '
        'bArr4
        '
        Me.bArr4.BackgroundImage = My.Resources.Resources.dir2
        Me.bArr4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.bArr4.Location = New System.Drawing.Point(471, 319)
        Me.bArr4.Name = "bArr4"
        Me.bArr4.Size = New System.Drawing.Size(30, 23)
        Me.bArr4.TabIndex = 16
        Me.bArr4.UseVisualStyleBackColor = True
        '
        'bArr3
        '
        Me.bArr3.BackgroundImage = My.Resources.Resources.dir1
        Me.bArr3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.bArr3.Location = New System.Drawing.Point(471, 296)
        Me.bArr3.Name = "bArr3"
        Me.bArr3.Size = New System.Drawing.Size(30, 23)
        Me.bArr3.TabIndex = 16
        Me.bArr3.UseVisualStyleBackColor = True
        '
        'bArr2
        '
        Me.bArr2.BackgroundImage = My.Resources.Resources.dir8
        Me.bArr2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.bArr2.Location = New System.Drawing.Point(471, 273)
        Me.bArr2.Name = "bArr2"
        Me.bArr2.Size = New System.Drawing.Size(30, 23)
        Me.bArr2.TabIndex = 16
        Me.bArr2.UseVisualStyleBackColor = True
        '
        'bArr5
        '
        Me.bArr5.BackgroundImage = My.Resources.Resources.dir3
        Me.bArr5.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.bArr5.Location = New System.Drawing.Point(440, 319)
        Me.bArr5.Name = "bArr5"
        Me.bArr5.Size = New System.Drawing.Size(30, 23)
        Me.bArr5.TabIndex = 16
        Me.bArr5.UseVisualStyleBackColor = True
        '
        'btnSelNull
        '
        Me.btnSelNull.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnSelNull.Location = New System.Drawing.Point(440, 296)
        Me.btnSelNull.Name = "btnSelNull"
        Me.btnSelNull.Size = New System.Drawing.Size(30, 23)
        Me.btnSelNull.TabIndex = 16
        Me.btnSelNull.Text = "N"
        Me.btnSelNull.UseVisualStyleBackColor = True
        '
        'bArr1
        '
        Me.bArr1.BackgroundImage = My.Resources.Resources.dir7
        Me.bArr1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.bArr1.Location = New System.Drawing.Point(440, 273)
        Me.bArr1.Name = "bArr1"
        Me.bArr1.Size = New System.Drawing.Size(30, 23)
        Me.bArr1.TabIndex = 16
        Me.bArr1.UseVisualStyleBackColor = True
        '
        'bArr6
        '
        Me.bArr6.BackgroundImage = My.Resources.Resources.dir4
        Me.bArr6.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.bArr6.Location = New System.Drawing.Point(409, 319)
        Me.bArr6.Name = "bArr6"
        Me.bArr6.Size = New System.Drawing.Size(30, 23)
        Me.bArr6.TabIndex = 16
        Me.bArr6.UseVisualStyleBackColor = True
        '
        'bArr7
        '
        Me.bArr7.BackgroundImage = My.Resources.Resources.dir5
        Me.bArr7.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.bArr7.Location = New System.Drawing.Point(409, 296)
        Me.bArr7.Name = "bArr7"
        Me.bArr7.Size = New System.Drawing.Size(30, 23)
        Me.bArr7.TabIndex = 16
        Me.bArr7.UseVisualStyleBackColor = True
        '
        'bArr8
        '
        Me.bArr8.BackgroundImage = My.Resources.Resources.dir6
        Me.bArr8.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.bArr8.Location = New System.Drawing.Point(409, 273)
        Me.bArr8.Name = "bArr8"
        Me.bArr8.Size = New System.Drawing.Size(30, 23)
        Me.bArr8.TabIndex = 16
        Me.bArr8.UseVisualStyleBackColor = True
        '
        'rbDMX
        '
        Me.rbDMX.AutoSize = True
        Me.rbDMX.Location = New System.Drawing.Point(492, 89)
        Me.rbDMX.Name = "rbDMX"
        Me.rbDMX.Size = New System.Drawing.Size(49, 17)
        Me.rbDMX.TabIndex = 15
        Me.rbDMX.Text = "DMX"
        Me.rbDMX.UseVisualStyleBackColor = True
        '
        'rbPercent
        '
        Me.rbPercent.AutoSize = True
        Me.rbPercent.Checked = True
        Me.rbPercent.Location = New System.Drawing.Point(444, 89)
        Me.rbPercent.Name = "rbPercent"
        Me.rbPercent.Size = New System.Drawing.Size(42, 17)
        Me.rbPercent.TabIndex = 15
        Me.rbPercent.TabStop = True
        Me.rbPercent.Text = "   %"
        Me.rbPercent.UseVisualStyleBackColor = True
        '
        'btnRelease
        '
        Me.btnRelease.Location = New System.Drawing.Point(391, 116)
        Me.btnRelease.Name = "btnRelease"
        Me.btnRelease.Size = New System.Drawing.Size(126, 23)
        Me.btnRelease.TabIndex = 13
        Me.btnRelease.Text = "Release"
        Me.btnRelease.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.ForeColor = System.Drawing.Color.White
        Me.Label11.Location = New System.Drawing.Point(392, 257)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(126, 13)
        Me.Label11.TabIndex = 12
        Me.Label11.Text = "Effect orientation"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(392, 186)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(125, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Selection"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnFocusLast
        '
        Me.btnFocusLast.Location = New System.Drawing.Point(488, 226)
        Me.btnFocusLast.Name = "btnFocusLast"
        Me.btnFocusLast.Size = New System.Drawing.Size(30, 23)
        Me.btnFocusLast.TabIndex = 11
        Me.btnFocusLast.Text = ">|"
        Me.btnFocusLast.UseVisualStyleBackColor = True
        '
        'btnFocusNext
        '
        Me.btnFocusNext.Location = New System.Drawing.Point(456, 226)
        Me.btnFocusNext.Name = "btnFocusNext"
        Me.btnFocusNext.Size = New System.Drawing.Size(30, 23)
        Me.btnFocusNext.TabIndex = 11
        Me.btnFocusNext.Text = ">"
        Me.btnFocusNext.UseVisualStyleBackColor = True
        '
        'btnFocusPrev
        '
        Me.btnFocusPrev.Location = New System.Drawing.Point(424, 226)
        Me.btnFocusPrev.Name = "btnFocusPrev"
        Me.btnFocusPrev.Size = New System.Drawing.Size(30, 23)
        Me.btnFocusPrev.TabIndex = 11
        Me.btnFocusPrev.Text = "<"
        Me.btnFocusPrev.UseVisualStyleBackColor = True
        '
        'btnFocusFirst
        '
        Me.btnFocusFirst.Location = New System.Drawing.Point(392, 226)
        Me.btnFocusFirst.Name = "btnFocusFirst"
        Me.btnFocusFirst.Size = New System.Drawing.Size(30, 23)
        Me.btnFocusFirst.TabIndex = 11
        Me.btnFocusFirst.Text = "|<"
        Me.btnFocusFirst.UseVisualStyleBackColor = True
        '
        'btnFocusAll
        '
        Me.btnFocusAll.Location = New System.Drawing.Point(392, 202)
        Me.btnFocusAll.Name = "btnFocusAll"
        Me.btnFocusAll.Size = New System.Drawing.Size(126, 23)
        Me.btnFocusAll.TabIndex = 10
        Me.btnFocusAll.Text = "All"
        Me.btnFocusAll.UseVisualStyleBackColor = True
        '
        'P10
        '
        Me.P10.Checked = False
        Me.P10.ColorBottom = System.Drawing.Color.FromArgb(CType(CType(62, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(202, Byte), Integer))
        Me.P10.ColorBottomChecked = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.P10.ColorTop = System.Drawing.Color.FromArgb(CType(CType(119, Byte), Integer), CType(CType(175, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.P10.ColorTopChecked = System.Drawing.Color.Maroon
        Me.P10.Enabled = False
        Me.P10.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.P10.ForeColor = System.Drawing.Color.White
        Me.P10.Location = New System.Drawing.Point(428, 18)
        Me.P10.Name = "P10"
        Me.P10.PresetImage = Nothing
        Me.P10.Selected = False
        Me.P10.Size = New System.Drawing.Size(42, 65)
        Me.P10.TabIndex = 7
        Me.P10.Text = "---"
        Me.P10.Text1 = Nothing
        Me.P10.Text2 = "---"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Black
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(312, 103)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.TabIndex = 5
        Me.PictureBox1.TabStop = False
        '
        'P9
        '
        Me.P9.Checked = False
        Me.P9.ColorBottom = System.Drawing.Color.FromArgb(CType(CType(62, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(202, Byte), Integer))
        Me.P9.ColorBottomChecked = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.P9.ColorTop = System.Drawing.Color.FromArgb(CType(CType(119, Byte), Integer), CType(CType(175, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.P9.ColorTopChecked = System.Drawing.Color.Maroon
        Me.P9.Enabled = False
        Me.P9.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.P9.ForeColor = System.Drawing.Color.White
        Me.P9.Location = New System.Drawing.Point(384, 18)
        Me.P9.Name = "P9"
        Me.P9.PresetImage = Nothing
        Me.P9.Selected = False
        Me.P9.Size = New System.Drawing.Size(42, 65)
        Me.P9.TabIndex = 7
        Me.P9.Text = "---"
        Me.P9.Text1 = Nothing
        Me.P9.Text2 = "---"
        '
        'P8
        '
        Me.P8.Checked = False
        Me.P8.ColorBottom = System.Drawing.Color.FromArgb(CType(CType(62, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(202, Byte), Integer))
        Me.P8.ColorBottomChecked = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.P8.ColorTop = System.Drawing.Color.FromArgb(CType(CType(119, Byte), Integer), CType(CType(175, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.P8.ColorTopChecked = System.Drawing.Color.Maroon
        Me.P8.Enabled = False
        Me.P8.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.P8.ForeColor = System.Drawing.Color.White
        Me.P8.Location = New System.Drawing.Point(340, 18)
        Me.P8.Name = "P8"
        Me.P8.PresetImage = Nothing
        Me.P8.Selected = False
        Me.P8.Size = New System.Drawing.Size(42, 65)
        Me.P8.TabIndex = 7
        Me.P8.Text = "---"
        Me.P8.Text1 = Nothing
        Me.P8.Text2 = "---"
        '
        'P1
        '
        Me.P1.Checked = False
        Me.P1.ColorBottom = System.Drawing.Color.FromArgb(CType(CType(62, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(202, Byte), Integer))
        Me.P1.ColorBottomChecked = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.P1.ColorTop = System.Drawing.Color.FromArgb(CType(CType(119, Byte), Integer), CType(CType(175, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.P1.ColorTopChecked = System.Drawing.Color.Maroon
        Me.P1.Enabled = False
        Me.P1.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.P1.ForeColor = System.Drawing.Color.White
        Me.P1.Location = New System.Drawing.Point(32, 18)
        Me.P1.Name = "P1"
        Me.P1.PresetImage = Nothing
        Me.P1.Selected = False
        Me.P1.Size = New System.Drawing.Size(42, 65)
        Me.P1.TabIndex = 7
        Me.P1.Text = "---"
        Me.P1.Text1 = Nothing
        Me.P1.Text2 = "---"
        '
        'P7
        '
        Me.P7.Checked = False
        Me.P7.ColorBottom = System.Drawing.Color.FromArgb(CType(CType(62, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(202, Byte), Integer))
        Me.P7.ColorBottomChecked = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.P7.ColorTop = System.Drawing.Color.FromArgb(CType(CType(119, Byte), Integer), CType(CType(175, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.P7.ColorTopChecked = System.Drawing.Color.Maroon
        Me.P7.Enabled = False
        Me.P7.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.P7.ForeColor = System.Drawing.Color.White
        Me.P7.Location = New System.Drawing.Point(296, 18)
        Me.P7.Name = "P7"
        Me.P7.PresetImage = Nothing
        Me.P7.Selected = False
        Me.P7.Size = New System.Drawing.Size(42, 65)
        Me.P7.TabIndex = 7
        Me.P7.Text = "---"
        Me.P7.Text1 = Nothing
        Me.P7.Text2 = "---"
        '
        'P2
        '
        Me.P2.Checked = False
        Me.P2.ColorBottom = System.Drawing.Color.FromArgb(CType(CType(62, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(202, Byte), Integer))
        Me.P2.ColorBottomChecked = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.P2.ColorTop = System.Drawing.Color.FromArgb(CType(CType(119, Byte), Integer), CType(CType(175, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.P2.ColorTopChecked = System.Drawing.Color.Maroon
        Me.P2.Enabled = False
        Me.P2.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.P2.ForeColor = System.Drawing.Color.White
        Me.P2.Location = New System.Drawing.Point(76, 18)
        Me.P2.Name = "P2"
        Me.P2.PresetImage = Nothing
        Me.P2.Selected = False
        Me.P2.Size = New System.Drawing.Size(42, 65)
        Me.P2.TabIndex = 7
        Me.P2.Text = "---"
        Me.P2.Text1 = Nothing
        Me.P2.Text2 = "---"
        '
        'P6
        '
        Me.P6.Checked = False
        Me.P6.ColorBottom = System.Drawing.Color.FromArgb(CType(CType(62, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(202, Byte), Integer))
        Me.P6.ColorBottomChecked = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.P6.ColorTop = System.Drawing.Color.FromArgb(CType(CType(119, Byte), Integer), CType(CType(175, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.P6.ColorTopChecked = System.Drawing.Color.Maroon
        Me.P6.Enabled = False
        Me.P6.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.P6.ForeColor = System.Drawing.Color.White
        Me.P6.Location = New System.Drawing.Point(252, 18)
        Me.P6.Name = "P6"
        Me.P6.PresetImage = Nothing
        Me.P6.Selected = False
        Me.P6.Size = New System.Drawing.Size(42, 65)
        Me.P6.TabIndex = 7
        Me.P6.Text = "---"
        Me.P6.Text1 = Nothing
        Me.P6.Text2 = "---"
        '
        'P3
        '
        Me.P3.Checked = False
        Me.P3.ColorBottom = System.Drawing.Color.FromArgb(CType(CType(62, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(202, Byte), Integer))
        Me.P3.ColorBottomChecked = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.P3.ColorTop = System.Drawing.Color.FromArgb(CType(CType(119, Byte), Integer), CType(CType(175, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.P3.ColorTopChecked = System.Drawing.Color.Maroon
        Me.P3.Enabled = False
        Me.P3.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.P3.ForeColor = System.Drawing.Color.White
        Me.P3.Location = New System.Drawing.Point(120, 18)
        Me.P3.Name = "P3"
        Me.P3.PresetImage = Nothing
        Me.P3.Selected = False
        Me.P3.Size = New System.Drawing.Size(42, 65)
        Me.P3.TabIndex = 7
        Me.P3.Text = "---"
        Me.P3.Text1 = Nothing
        Me.P3.Text2 = "---"
        '
        'P5
        '
        Me.P5.Checked = False
        Me.P5.ColorBottom = System.Drawing.Color.FromArgb(CType(CType(62, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(202, Byte), Integer))
        Me.P5.ColorBottomChecked = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.P5.ColorTop = System.Drawing.Color.FromArgb(CType(CType(119, Byte), Integer), CType(CType(175, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.P5.ColorTopChecked = System.Drawing.Color.Maroon
        Me.P5.Enabled = False
        Me.P5.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.P5.ForeColor = System.Drawing.Color.White
        Me.P5.Location = New System.Drawing.Point(208, 18)
        Me.P5.Name = "P5"
        Me.P5.PresetImage = Nothing
        Me.P5.Selected = False
        Me.P5.Size = New System.Drawing.Size(42, 65)
        Me.P5.TabIndex = 7
        Me.P5.Text = "---"
        Me.P5.Text1 = Nothing
        Me.P5.Text2 = "---"
        '
        'P4
        '
        Me.P4.Checked = False
        Me.P4.ColorBottom = System.Drawing.Color.FromArgb(CType(CType(62, Byte), Integer), CType(CType(129, Byte), Integer), CType(CType(202, Byte), Integer))
        Me.P4.ColorBottomChecked = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.P4.ColorTop = System.Drawing.Color.FromArgb(CType(CType(119, Byte), Integer), CType(CType(175, Byte), Integer), CType(CType(251, Byte), Integer))
        Me.P4.ColorTopChecked = System.Drawing.Color.Maroon
        Me.P4.Enabled = False
        Me.P4.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.P4.ForeColor = System.Drawing.Color.White
        Me.P4.Location = New System.Drawing.Point(164, 18)
        Me.P4.Name = "P4"
        Me.P4.PresetImage = Nothing
        Me.P4.Selected = False
        Me.P4.Size = New System.Drawing.Size(42, 65)
        Me.P4.TabIndex = 7
        Me.P4.Text = "---"
        Me.P4.Text1 = Nothing
        Me.P4.Text2 = "---"
        '
        'frmProgrammer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(574, 376)
        Me.Controls.Add(Me.pnScreen)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmProgrammer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Programmer"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        CType(Me.pColorMix, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        CType(Me.tbRPM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbPhase, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbAmplit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbNumFig, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.pMovement, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnScreen.ResumeLayout(False)
        Me.pnScreen.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
