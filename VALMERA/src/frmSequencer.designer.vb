<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSequencer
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
        Me.pDraw = New System.Windows.Forms.PictureBox()
        Me.btnSeqSettings = New System.Windows.Forms.Button()
        Me.lblSeqName = New System.Windows.Forms.Label()
        Me.btnPlay = New System.Windows.Forms.Button()
        Me.FontLabel = New System.Windows.Forms.Label()
        Me.tbScale = New System.Windows.Forms.TrackBar()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.btnLast = New System.Windows.Forms.Button()
        Me.btnFWD = New System.Windows.Forms.Button()
        Me.btnPrev = New System.Windows.Forms.Button()
        Me.btnFirst = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblAudioStartTime = New System.Windows.Forms.Label()
        Me.lblAudioLenght = New System.Windows.Forms.Label()
        Me.pAudio = New System.Windows.Forms.PictureBox()
        Me.lblSeqLenght = New System.Windows.Forms.Label()
        Me.lblCursoPos = New System.Windows.Forms.Label()
        Me.lblSongPos = New System.Windows.Forms.Label()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.pTime = New System.Windows.Forms.PictureBox()
        Me.cm1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DuplicateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.SequencePropertiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnScreen.SuspendLayout()
        CType(Me.pDraw, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbScale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pAudio, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cm1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnScreen
        '
        Me.pnScreen.Controls.Add(Me.pDraw)
        Me.pnScreen.Controls.Add(Me.btnSeqSettings)
        Me.pnScreen.Controls.Add(Me.lblSeqName)
        Me.pnScreen.Controls.Add(Me.btnPlay)
        Me.pnScreen.Controls.Add(Me.FontLabel)
        Me.pnScreen.Controls.Add(Me.tbScale)
        Me.pnScreen.Controls.Add(Me.btnStop)
        Me.pnScreen.Controls.Add(Me.btnLast)
        Me.pnScreen.Controls.Add(Me.btnFWD)
        Me.pnScreen.Controls.Add(Me.btnPrev)
        Me.pnScreen.Controls.Add(Me.btnFirst)
        Me.pnScreen.Controls.Add(Me.Label9)
        Me.pnScreen.Controls.Add(Me.Label1)
        Me.pnScreen.Controls.Add(Me.Label7)
        Me.pnScreen.Controls.Add(Me.Label3)
        Me.pnScreen.Controls.Add(Me.Label4)
        Me.pnScreen.Controls.Add(Me.lblAudioStartTime)
        Me.pnScreen.Controls.Add(Me.lblAudioLenght)
        Me.pnScreen.Controls.Add(Me.pAudio)
        Me.pnScreen.Controls.Add(Me.lblSeqLenght)
        Me.pnScreen.Controls.Add(Me.lblCursoPos)
        Me.pnScreen.Controls.Add(Me.lblSongPos)
        Me.pnScreen.Controls.Add(Me.VScrollBar1)
        Me.pnScreen.Controls.Add(Me.HScrollBar1)
        Me.pnScreen.Controls.Add(Me.pTime)
        Me.pnScreen.Location = New System.Drawing.Point(3, 3)
        Me.pnScreen.Name = "pnScreen"
        Me.pnScreen.Size = New System.Drawing.Size(751, 342)
        Me.pnScreen.TabIndex = 0
        '
        'pDraw
        '
        Me.pDraw.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pDraw.BackColor = System.Drawing.Color.Black
        Me.pDraw.Location = New System.Drawing.Point(3, 127)
        Me.pDraw.Name = "pDraw"
        Me.pDraw.Size = New System.Drawing.Size(723, 191)
        Me.pDraw.TabIndex = 1
        Me.pDraw.TabStop = False
        '
        'btnSeqSettings
        '
        Me.btnSeqSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSeqSettings.Location = New System.Drawing.Point(639, 48)
        Me.btnSeqSettings.Name = "btnSeqSettings"
        Me.btnSeqSettings.Size = New System.Drawing.Size(87, 21)
        Me.btnSeqSettings.TabIndex = 12
        Me.btnSeqSettings.Text = "Properties"
        Me.btnSeqSettings.UseVisualStyleBackColor = True
        '
        'lblSeqName
        '
        Me.lblSeqName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeqName.Location = New System.Drawing.Point(6, 48)
        Me.lblSeqName.Name = "lblSeqName"
        Me.lblSeqName.Size = New System.Drawing.Size(195, 22)
        Me.lblSeqName.TabIndex = 13
        Me.lblSeqName.Text = "No Sequence loaded"
        Me.lblSeqName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnPlay
        '
        Me.btnPlay.Location = New System.Drawing.Point(336, 33)
        Me.btnPlay.Name = "btnPlay"
        Me.btnPlay.Size = New System.Drawing.Size(39, 31)
        Me.btnPlay.TabIndex = 11
        Me.btnPlay.Text = "Play"
        Me.btnPlay.UseVisualStyleBackColor = True
        '
        'FontLabel
        '
        Me.FontLabel.AutoSize = True
        Me.FontLabel.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FontLabel.Location = New System.Drawing.Point(700, 101)
        Me.FontLabel.Name = "FontLabel"
        Me.FontLabel.Size = New System.Drawing.Size(43, 12)
        Me.FontLabel.TabIndex = 10
        Me.FontLabel.Text = "FontLabel"
        Me.FontLabel.Visible = False
        '
        'tbScale
        '
        Me.tbScale.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbScale.AutoSize = False
        Me.tbScale.Location = New System.Drawing.Point(598, 316)
        Me.tbScale.Maximum = 500
        Me.tbScale.Minimum = 10
        Me.tbScale.Name = "tbScale"
        Me.tbScale.Size = New System.Drawing.Size(128, 26)
        Me.tbScale.TabIndex = 9
        Me.tbScale.TickFrequency = 25
        Me.tbScale.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tbScale.Value = 100
        '
        'btnStop
        '
        Me.btnStop.Location = New System.Drawing.Point(295, 33)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(39, 31)
        Me.btnStop.TabIndex = 7
        Me.btnStop.Text = "Stop"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'btnLast
        '
        Me.btnLast.Location = New System.Drawing.Point(418, 33)
        Me.btnLast.Name = "btnLast"
        Me.btnLast.Size = New System.Drawing.Size(39, 31)
        Me.btnLast.TabIndex = 7
        Me.btnLast.Text = ">|"
        Me.btnLast.UseVisualStyleBackColor = True
        '
        'btnFWD
        '
        Me.btnFWD.Location = New System.Drawing.Point(377, 33)
        Me.btnFWD.Name = "btnFWD"
        Me.btnFWD.Size = New System.Drawing.Size(39, 31)
        Me.btnFWD.TabIndex = 7
        Me.btnFWD.Text = ">>"
        Me.btnFWD.UseVisualStyleBackColor = True
        '
        'btnPrev
        '
        Me.btnPrev.Location = New System.Drawing.Point(254, 33)
        Me.btnPrev.Name = "btnPrev"
        Me.btnPrev.Size = New System.Drawing.Size(39, 31)
        Me.btnPrev.TabIndex = 7
        Me.btnPrev.Text = "<<"
        Me.btnPrev.UseVisualStyleBackColor = True
        '
        'btnFirst
        '
        Me.btnFirst.Location = New System.Drawing.Point(213, 33)
        Me.btnFirst.Name = "btnFirst"
        Me.btnFirst.Size = New System.Drawing.Size(39, 31)
        Me.btnFirst.TabIndex = 7
        Me.btnFirst.Text = "|<"
        Me.btnFirst.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.Location = New System.Drawing.Point(525, 16)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(110, 16)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "Audio Starttime"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(9, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(117, 16)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Sequence name"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.Location = New System.Drawing.Point(525, 30)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(110, 16)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Audio length"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.Location = New System.Drawing.Point(522, 1)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(113, 16)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Sequence Length"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(9, 4)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(117, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Cursor"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblAudioStartTime
        '
        Me.lblAudioStartTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAudioStartTime.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAudioStartTime.Location = New System.Drawing.Point(636, 16)
        Me.lblAudioStartTime.Name = "lblAudioStartTime"
        Me.lblAudioStartTime.Size = New System.Drawing.Size(101, 14)
        Me.lblAudioStartTime.TabIndex = 4
        Me.lblAudioStartTime.Text = "00:00:00:00"
        Me.lblAudioStartTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblAudioLenght
        '
        Me.lblAudioLenght.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAudioLenght.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAudioLenght.Location = New System.Drawing.Point(636, 30)
        Me.lblAudioLenght.Name = "lblAudioLenght"
        Me.lblAudioLenght.Size = New System.Drawing.Size(101, 14)
        Me.lblAudioLenght.TabIndex = 4
        Me.lblAudioLenght.Text = "00:00:00:00"
        Me.lblAudioLenght.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pAudio
        '
        Me.pAudio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pAudio.BackColor = System.Drawing.Color.Black
        Me.pAudio.Location = New System.Drawing.Point(3, 99)
        Me.pAudio.Name = "pAudio"
        Me.pAudio.Size = New System.Drawing.Size(723, 27)
        Me.pAudio.TabIndex = 5
        Me.pAudio.TabStop = False
        '
        'lblSeqLenght
        '
        Me.lblSeqLenght.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSeqLenght.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeqLenght.Location = New System.Drawing.Point(636, 2)
        Me.lblSeqLenght.Name = "lblSeqLenght"
        Me.lblSeqLenght.Size = New System.Drawing.Size(101, 14)
        Me.lblSeqLenght.TabIndex = 4
        Me.lblSeqLenght.Text = "00:00:00:00"
        Me.lblSeqLenght.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCursoPos
        '
        Me.lblCursoPos.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCursoPos.Location = New System.Drawing.Point(6, 17)
        Me.lblCursoPos.Name = "lblCursoPos"
        Me.lblCursoPos.Size = New System.Drawing.Size(120, 18)
        Me.lblCursoPos.TabIndex = 4
        Me.lblCursoPos.Text = "00:00:00:00"
        Me.lblCursoPos.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSongPos
        '
        Me.lblSongPos.Font = New System.Drawing.Font("Courier New", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSongPos.Location = New System.Drawing.Point(209, 8)
        Me.lblSongPos.Name = "lblSongPos"
        Me.lblSongPos.Size = New System.Drawing.Size(248, 21)
        Me.lblSongPos.TabIndex = 4
        Me.lblSongPos.Text = "00:00:00:00"
        Me.lblSongPos.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VScrollBar1.Location = New System.Drawing.Point(729, 127)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 191)
        Me.VScrollBar1.TabIndex = 2
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HScrollBar1.Location = New System.Drawing.Point(3, 321)
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(592, 17)
        Me.HScrollBar1.TabIndex = 3
        '
        'pTime
        '
        Me.pTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pTime.BackColor = System.Drawing.Color.Black
        Me.pTime.Location = New System.Drawing.Point(3, 71)
        Me.pTime.Name = "pTime"
        Me.pTime.Size = New System.Drawing.Size(723, 27)
        Me.pTime.TabIndex = 0
        Me.pTime.TabStop = False
        '
        'cm1
        '
        Me.cm1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteToolStripMenuItem, Me.DuplicateToolStripMenuItem, Me.ToolStripMenuItem1, Me.SequencePropertiesToolStripMenuItem})
        Me.cm1.Name = "cm1"
        Me.cm1.Size = New System.Drawing.Size(128, 76)
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(127, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete"
        '
        'DuplicateToolStripMenuItem
        '
        Me.DuplicateToolStripMenuItem.Name = "DuplicateToolStripMenuItem"
        Me.DuplicateToolStripMenuItem.Size = New System.Drawing.Size(127, 22)
        Me.DuplicateToolStripMenuItem.Text = "Duplicate"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(124, 6)
        '
        'SequencePropertiesToolStripMenuItem
        '
        Me.SequencePropertiesToolStripMenuItem.Name = "SequencePropertiesToolStripMenuItem"
        Me.SequencePropertiesToolStripMenuItem.Size = New System.Drawing.Size(127, 22)
        Me.SequencePropertiesToolStripMenuItem.Text = "Properties"
        '
        'frmSequencer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(937, 394)
        Me.Controls.Add(Me.pnScreen)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.KeyPreview = True
        Me.Name = "frmSequencer"
        Me.ShowInTaskbar = False
        Me.Text = "Sequencer"
        Me.pnScreen.ResumeLayout(False)
        Me.pnScreen.PerformLayout()
        CType(Me.pDraw, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbScale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pAudio, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cm1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnScreen As System.Windows.Forms.Panel
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents pDraw As System.Windows.Forms.PictureBox
    Friend WithEvents pTime As System.Windows.Forms.PictureBox
    Friend WithEvents pAudio As System.Windows.Forms.PictureBox
    Friend WithEvents lblSongPos As System.Windows.Forms.Label
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents btnLast As System.Windows.Forms.Button
    Friend WithEvents btnFWD As System.Windows.Forms.Button
    Friend WithEvents btnPrev As System.Windows.Forms.Button
    Friend WithEvents btnFirst As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblCursoPos As System.Windows.Forms.Label
    Friend WithEvents tbScale As System.Windows.Forms.TrackBar
    Friend WithEvents FontLabel As System.Windows.Forms.Label
    Friend WithEvents btnPlay As System.Windows.Forms.Button
    Friend WithEvents btnSeqSettings As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblAudioStartTime As System.Windows.Forms.Label
    Friend WithEvents lblAudioLenght As System.Windows.Forms.Label
    Friend WithEvents lblSeqLenght As System.Windows.Forms.Label
    Friend WithEvents cm1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DuplicateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblSeqName As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SequencePropertiesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
