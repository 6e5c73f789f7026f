Imports FennoZa

Partial Public Class frmProgrammer
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One of the ten function buttons P1..P10: that function becomes the selected one, the
    ''' selection of its slots in all focused groups is toggled (left button), and the fader and
    ''' effect controls show its values.
    ''' </summary>
    Private Sub ChannelPresetButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If lstChannelButton Is Nothing Then Exit Sub
        Dim index As Integer = lstChannelButton.IndexOf(CType(sender, ChannelPresetButton))
        If index < 0 Then Exit Sub
        Dim realindex As Integer = index + AktPage * lstChannelButton.Count
        If realindex > AktFunctionTypes.Count - 1 Then Exit Sub

        AktSelectedFunction = AktFunctionTypes(realindex)

        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim uids As List(Of Integer) = GetFocusedFunctionUIDs(AktSelectedFunction.FunktionName)
            ' The first function decides: selected ones are deselected, otherwise all are selected.
            Dim newState As Boolean = Not Common.ENGINE.CHASER.Programmer_IsSlotSelected(AktSelectedFunction.UID)
            For Each uid As Integer In uids
                Common.ENGINE.CHASER.Programmer_SelectSlot(uid, newState)
            Next
        End If

        ShowFunctionButtons()
        ShowCurrentValues()
    End Sub

    ''' <summary>
    ''' UIDs of every function with this key (function name plus parameter index) in the focused
    ''' groups.
    ''' </summary>
    Private Function GetFocusedFunctionUIDs(ByVal FunktionName As String) As List(Of Integer)
        Dim ret As New List(Of Integer)
        For Each agg As TWPSAggregat In lstEditAggregats
            For Each fix As TFixture In agg.TempListFixtures
                For Each para As TParameter In fix.Parameters
                    For Each f As TFunction In para.Functions
                        If f.Name & para.ParameterIndex = FunktionName Then
                            If ret.IndexOf(f.UID) = -1 Then ret.Add(f.UID)
                        End If
                    Next
                Next
            Next
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Shows the selected function's value on the fader and its button, and its slot effect in
    ''' the effect controls (type, waves, amplitude, phase, offset, speed).
    ''' </summary>
    Private Sub ShowCurrentValues()
        Dim slot As TSlotValue = Nothing
        If AktSelectedFunction IsNot Nothing Then
            slot = Common.ENGINE.CHASER.Programmer_GetSlot(AktSelectedFunction.UID)
        End If

        If slot Is Nothing Then
            Fader1.Value = 0
            FaderButton.Text = "---"
            Exit Sub
        End If

        Fader1.Value = slot.ValueEnd
        If rbDMX.Checked Then
            FaderButton.Text = CStr(slot.ToDMX)
        Else
            FaderButton.Text = Format(slot.ToPercent, "0.0")
        End If

        Dim fx As TSlotEffect = slot.Effect
        If fx Is Nothing Then Exit Sub

        LockCombo = True
        Dim fxName As String = [Enum].GetName(GetType(TSlotEffect.TSlotEffectType), fx.FXType)
        Dim i As Integer = cmbFX.Items.IndexOf(fxName)
        If i >= 0 Then cmbFX.SelectedIndex = i
        LockCombo = False

        SetTrackBar(tbNumFig, fx.NumWaves)
        SetTrackBar(tbAmplit, CInt(Math.Round(fx.Amplitude * 100)))
        SetTrackBar(tbPhase, CInt(Math.Round(fx.Phase)))
        SetTrackBar(tbOffset, CInt(Math.Round(fx.Offset)))
        SetTrackBar(tbRPM, CInt(Math.Round(fx.RpM)))

        txtNumFig.Text = CStr(fx.NumWaves)
        txtAmplit.Text = CStr(CInt(Math.Round(fx.Amplitude * 100)))
        txtPhase.Text = CStr(CInt(Math.Round(fx.Phase)))
        txtOffset.Text = CStr(CInt(Math.Round(fx.Offset)))
        txtRpM.Text = CStr(CInt(Math.Round(fx.RpM)))
    End Sub

    ''' <summary>
    ''' Sets a track bar, clamped to its range.
    ''' </summary>
    Private Sub SetTrackBar(ByVal tb As TrackBar, ByVal v As Integer)
        If v < tb.Minimum Then v = tb.Minimum
        If v > tb.Maximum Then v = tb.Maximum
        tb.Value = v
    End Sub

    ''' <summary>
    ''' Fills FixtureOnPanTilt with the fixtures of the focused groups that have a pan or tilt
    ''' function (the dots of the XY pad).
    ''' </summary>
    Private Sub ExtractPanTiltFixtures()
        FixtureOnPanTilt.Clear()
        For Each agg As TWPSAggregat In lstEditAggregats
            For Each fix As TFixture In agg.TempListFixtures
                Dim hasPT As Boolean = False
                For Each para As TParameter In fix.Parameters
                    For Each f As TFunction In para.Functions
                        If f.FunctionType = TFunctionTypes.Pan Or f.FunctionType = TFunctionTypes.Tilt Then hasPT = True
                    Next
                Next
                If hasPT AndAlso FixtureOnPanTilt.IndexOf(fix) = -1 Then FixtureOnPanTilt.Add(fix)
            Next
        Next
    End Sub

End Class
