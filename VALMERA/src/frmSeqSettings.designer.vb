<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSeqSettings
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.mtSequenceLenght = New System.Windows.Forms.MaskedTextBox
        Me.lblAudioStart = New System.Windows.Forms.Label
        Me.mtAudioStartTime = New System.Windows.Forms.MaskedTextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.TrackBar1 = New System.Windows.Forms.TrackBar
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnRemoveAudio = New System.Windows.Forms.Button
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Sequence length"
        '
        'mtSequenceLenght
        '
        Me.mtSequenceLenght.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mtSequenceLenght.Location = New System.Drawing.Point(122, 29)
        Me.mtSequenceLenght.Mask = "##:##:##:##"
        Me.mtSequenceLenght.Name = "mtSequenceLenght"
        Me.mtSequenceLenght.PromptChar = Global.Microsoft.VisualBasic.ChrW(45)
        Me.mtSequenceLenght.Size = New System.Drawing.Size(109, 25)
        Me.mtSequenceLenght.TabIndex = 1
        Me.mtSequenceLenght.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblAudioStart
        '
        Me.lblAudioStart.Location = New System.Drawing.Point(12, 66)
        Me.lblAudioStart.Name = "lblAudioStart"
        Me.lblAudioStart.Size = New System.Drawing.Size(104, 13)
        Me.lblAudioStart.TabIndex = 0
        Me.lblAudioStart.Text = "Audio starttime"
        '
        'mtAudioStartTime
        '
        Me.mtAudioStartTime.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mtAudioStartTime.Location = New System.Drawing.Point(122, 60)
        Me.mtAudioStartTime.Mask = "##:##:##:##"
        Me.mtAudioStartTime.Name = "mtAudioStartTime"
        Me.mtAudioStartTime.PromptChar = Global.Microsoft.VisualBasic.ChrW(45)
        Me.mtAudioStartTime.Size = New System.Drawing.Size(109, 25)
        Me.mtAudioStartTime.TabIndex = 1
        Me.mtAudioStartTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 97)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Audio volume"
        '
        'TrackBar1
        '
        Me.TrackBar1.AutoSize = False
        Me.TrackBar1.Location = New System.Drawing.Point(122, 97)
        Me.TrackBar1.Maximum = 100
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(109, 20)
        Me.TrackBar1.TabIndex = 2
        Me.TrackBar1.TickFrequency = 10
        '
        'TextBox1
        '
        Me.TextBox1.Enabled = False
        Me.TextBox1.Location = New System.Drawing.Point(237, 97)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(65, 20)
        Me.TextBox1.TabIndex = 3
        Me.TextBox1.Text = "100 %"
        Me.TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(84, 162)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(165, 162)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnRemoveAudio
        '
        Me.btnRemoveAudio.Location = New System.Drawing.Point(122, 123)
        Me.btnRemoveAudio.Name = "btnRemoveAudio"
        Me.btnRemoveAudio.Size = New System.Drawing.Size(109, 23)
        Me.btnRemoveAudio.TabIndex = 6
        Me.btnRemoveAudio.Text = "Remove Audio"
        Me.btnRemoveAudio.UseVisualStyleBackColor = True
        '
        'frmSeqSettings
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(313, 197)
        Me.Controls.Add(Me.btnRemoveAudio)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.TrackBar1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.mtAudioStartTime)
        Me.Controls.Add(Me.lblAudioStart)
        Me.Controls.Add(Me.mtSequenceLenght)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmSeqSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Sequence properties"
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents mtSequenceLenght As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblAudioStart As System.Windows.Forms.Label
    Friend WithEvents mtAudioStartTime As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnRemoveAudio As System.Windows.Forms.Button
End Class
