' Dialog for editing five display flags on all currently selected aggregats at once. The
' constructor calls ShowValues, which takes each checkbox state from the first selected aggregat
' and sets it to Indeterminate where any other selected aggregat differs. OK writes back only the
' boxes that are not Indeterminate, so a flag that was mixed keeps each aggregat's own value
' unless the user picks a definite state.
Imports FennoZa.xmlio
Imports FennoZa

Public Class frmVisibleProperties

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ShowValues()
    End Sub

    ' Zeigt die aktuellen Werte an
    Private Sub ShowValues()
        ' The selection order matters here only because the first aggregat sets the starting box
        ' states.
        Dim cL As List(Of TWPSAggregat)
        cL = ENGINE.GetSelectedAggregatsOrderBySelection

        ' With an empty selection, the boxes keep their designer defaults.
        If cL.Count > 0 Then
            chkColor.Checked = cL(0).ShowLightColor
            chkPumpOnOff.Checked = cL(0).ShowPumpOnOff
            chkPumpSpeed.Checked = cL(0).ShowPumpSpeed
            chkValve.Checked = cL(0).ShowValve
            chkPanTilt.Checked = cL(0).ShowPanTilt

            ' The loop includes the first aggregat again, which always matches. Any later mismatch
            ' makes the box Indeterminate, for example light color True then False.
            For Each A As TWPSAggregat In cL
                If (A.ShowLightColor <> chkColor.Checked) Then
                    chkColor.CheckState = CheckState.Indeterminate
                End If
                If (A.ShowPumpOnOff <> chkPumpOnOff.Checked) Then
                    chkPumpOnOff.CheckState = CheckState.Indeterminate
                End If
                If (A.ShowPumpSpeed <> chkPumpSpeed.Checked) Then
                    chkPumpSpeed.CheckState = CheckState.Indeterminate
                End If
                If (A.ShowValve <> chkValve.Checked) Then
                    chkValve.CheckState = CheckState.Indeterminate
                End If
                If (A.ShowPanTilt <> chkPanTilt.Checked) Then
                    chkPanTilt.CheckState = CheckState.Indeterminate
                End If
            Next
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel closes without writing anything back.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim cL As List(Of TWPSAggregat)
        ' The selection is read again when OK is pressed, not taken from when the dialog opened.
        cL = ENGINE.GetSelectedAggregatsOrderBySelection

        For Each A As TWPSAggregat In cL
            ' A box left Indeterminate is skipped. Any other box state is copied to every selected
            ' aggregat.
            If chkColor.CheckState <> CheckState.Indeterminate Then A.ShowLightColor = chkColor.Checked
            If chkPumpOnOff.CheckState <> CheckState.Indeterminate Then A.ShowPumpOnOff = chkPumpOnOff.Checked
            If chkPumpSpeed.CheckState <> CheckState.Indeterminate Then A.ShowPumpSpeed = chkPumpSpeed.Checked
            If chkValve.CheckState <> CheckState.Indeterminate Then A.ShowValve = chkValve.Checked
            If chkPanTilt.CheckState <> CheckState.Indeterminate Then A.ShowPanTilt = chkPanTilt.Checked
        Next

        ' Formular schließen
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
