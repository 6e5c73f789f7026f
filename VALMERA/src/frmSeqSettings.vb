' Edits the engine's current sequence. The constructor fills the controls from AktSequence. OK
' writes the values back through GetValues and closes only if that succeeds. Removing audio clears
' the file name, re-runs InitAudio with the project path and refreshes all views.
Imports FennoZa

Public Class frmSeqSettings

    Public Sub New()
        InitializeComponent()
        ShowValues()
    End Sub

    Private Sub ShowValues()
        ' Seconds are shown as time-code text, and GetValues parses that text back with the same
        ' 25, so the value read back matches the value shown.
        mtSequenceLenght.Text = New TimeCode(Common.ENGINE.AktSequence.SequenceLenght, 25).ToTimeCodeString
        mtAudioStartTime.Text = New TimeCode(Common.ENGINE.AktSequence.AudioStartTime, 25).ToTimeCodeString
        TrackBar1.Value = Common.ENGINE.AktSequence.AudioVolumen
        TextBox1.Text = TrackBar1.Value & " %"
    End Sub

    Private Sub TrackBar1_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
        TextBox1.Text = TrackBar1.Value & " %"
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' If parsing fails, the dialog stays open with DialogResult unset, so the user can correct
        ' the entry.
        If Not GetValues() Then Exit Sub
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Function GetValues() As Boolean
        Try
            Common.ENGINE.AktSequence.SequenceLenght = TimeCode.ToSeconds(mtSequenceLenght.Text, 25)
            Common.ENGINE.AktSequence.AudioStartTime = TimeCode.ToSeconds(mtAudioStartTime.Text, 25)
            Common.ENGINE.AktSequence.AudioVolumen = TrackBar1.Value

            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

    Private Sub btnRemoveAudio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveAudio.Click
        If Not MsgBox("Remove audiotrack from current sequence?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then Exit Sub
        Common.ENGINE.AktSequence.AudioFilename = ""
        Common.ENGINE.AktSequence.InitAudio(Common.ENGINE.CurrentProjectPath)
        Common.ENGINE.Raise_RefreshAllViews(Me)
    End Sub


End Class
