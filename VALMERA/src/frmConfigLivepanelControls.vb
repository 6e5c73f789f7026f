''' <summary>
''' A modal dialog edits a live-panel button in place. ShowDialog stores the control in EditControl
''' and fills the form from it, and OK writes the form values back into that same object. The
''' constructor builds the sequence list once from the project's effects, with an entry named
''' "Nothing" and an empty GUID placed first. Only TLivePanelButton is handled: for other controls
''' the form stays blank and OK never closes it. Each color label works as a swatch whose BackColor
''' holds the chosen color, including the fore colors.
''' </summary>
Public Class frmConfigLivepanelControls

    Private EditControl As TLivePanelBaseControl

    Sub New()
        InitializeComponent()

        Dim EFFECTS As New List(Of TEffect_Sequence)

        Dim NothingS As New TEffect_Sequence
        NothingS.Name = "Nothing"
        NothingS.GUID = ""
        EFFECTS.Add(NothingS)

        For Each EFX As TBaseEffect In PROJECT.Effects
            If TypeOf EFX Is TEffect_Sequence Then
                EFFECTS.Add(DirectCast(EFX, TEffect_Sequence))
            End If
            'Also add wds sequences
            If TypeOf EFX Is TEffect_WDSFile Then
                ' WDS file effects are wrapped in new TEffect_Sequence objects that copy the name
                ' and GUIDs, so every combo item is the same type and the GUID can be read the
                ' same way. These wrappers are not added to the project.
                Dim Eff As New TEffect_Sequence
                Eff.Name = EFX.Name
                Eff.GUID = EFX.GUID
                Eff.ParentGUID = EFX.ParentGUID
                EFFECTS.Add(Eff)
            End If
        Next
        cmbSeq.DataSource = EFFECTS
    End Sub

    Overloads Function ShowDialog(ByVal owner As Form, ByVal CTR As TLivePanelBaseControl) As System.Windows.Forms.DialogResult
        Me.EditControl = CTR
        ShowValues(CTR)
        Return MyBase.ShowDialog(owner)
    End Function

    Private Sub ShowValues(ByVal CTR As TLivePanelBaseControl)
        If TypeOf CTR Is TLivePanelButton Then
            TabControl1.SelectedIndex = 0

            Dim BUTTON As TLivePanelButton = CTR

            txtText.Text = BUTTON.Text
            lblBackColor.BackColor = BUTTON.BackColor
            lblForeColor.BackColor = BUTTON.ForeColor
            lblBackColorChecked.BackColor = BUTTON.BackColor_Checked
            lblForeColorChecked.BackColor = BUTTON.ForeColor_Checked


            'Cmbbox
            cmbSeq.SelectedIndex = -1
            ' SelectedIndex was reset to -1 first, so an unmatched GUID leaves nothing selected.
            ' The loop never exits early, so if GUIDs repeat, the last match wins.
            For Each e As TBaseEffect In cmbSeq.Items
                If e.GUID = BUTTON.EffectContentGUID Then
                    cmbSeq.SelectedItem = e
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Read the values from the Schaltflächen
    ''' </summary>
    ''' <param name="CTR">The Button</param>
    Private Function GetValues(ByVal CTR As TLivePanelBaseControl) As Boolean
        If TypeOf CTR Is TLivePanelButton Then
            ' A missing selection happens when no item matched the stored GUID and the user picked
            ' none. Returning here blocks OK before any field of the button is changed.
            If cmbSeq.SelectedItem Is Nothing Then
                Return False
            End If

            Dim BUTTON As TLivePanelButton = CTR


            BUTTON.EffectContentGUID = cmbSeq.SelectedItem.GUID

            ' The commands are fixed: activating always runs and deactivating always aborts,
            ' whatever the form shows.
            BUTTON.CommandActivate = TDradatoNetworkConnection.CommandTypeDefines.RUN
            BUTTON.CommandDeactivate = TDradatoNetworkConnection.CommandTypeDefines.ABORT

            BUTTON.BackColor = lblBackColor.BackColor
            BUTTON.ForeColor = lblForeColor.BackColor

            BUTTON.BackColor_Checked = lblBackColorChecked.BackColor
            BUTTON.ForeColor_Checked = lblForeColorChecked.BackColor

            BUTTON.Text = txtText.Text

            Return True
        Else
            Return False
        End If
    End Function


    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' On failure the dialog stays open without any message.
        If Not GetValues(Me.EditControl) Then Exit Sub
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' The form closes without setting DialogResult, so a modal ShowDialog returns Cancel and
        ' EditControl is left unchanged.
        Me.Close()
    End Sub

    ''' <summary>
    ''' One handler serves both back-color swatches. The sender decides which label seeds the dialog
    ''' and receives its color, and cancelling the dialog keeps the old color.
    ''' </summary>
    Private Sub lblBackColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblBackColor.Click, lblBackColorChecked.Click
        Dim ColorD As New ColorDialog
        If sender Is lblBackColor Then
            ColorD.Color = lblBackColor.BackColor
            If ColorD.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                lblBackColor.BackColor = ColorD.Color
            End If
        ElseIf sender Is lblBackColorChecked Then
            ColorD.Color = lblBackColorChecked.BackColor
            If ColorD.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                lblBackColorChecked.BackColor = ColorD.Color
            End If
        End If

    End Sub

    ''' <summary>
    ''' This mirrors the back-color handler for the two fore-color swatches.
    ''' </summary>
    Private Sub lblForeColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblForeColor.Click, lblForeColorChecked.Click
        Dim ColorD As New ColorDialog
        If sender Is lblForeColor Then
            ColorD.Color = lblForeColor.BackColor
            If ColorD.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                lblForeColor.BackColor = ColorD.Color
            End If
        ElseIf sender Is lblForeColorChecked Then
            ColorD.Color = lblForeColorChecked.BackColor
            If ColorD.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                lblForeColorChecked.BackColor = ColorD.Color
            End If
        End If
    End Sub
End Class
