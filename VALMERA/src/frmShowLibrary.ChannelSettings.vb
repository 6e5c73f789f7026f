Imports FennoZa

Partial Public Class frmShowLibrary
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stops the selected effect: a scene fades back to the home values of its functions, the
    ''' same way a sequence block with FadeOut does.
    ''' </summary>
    Private Sub EffectStopToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EffectStopToolStripMenuItem.Click
        If TypeOf (LastItem.Tag) Is TBaseEffect Then
            Dim FS As New TEffectFadeSettings(0, 0)
            FS.FadeToHome = True
            ENGINE.Effect_Execute(ENGINE.SYSTIME, LastItem.Tag, FS)
        End If
    End Sub

#Region "Masters and DMX range (tab 2)"
    ''' <summary>
    ''' A master check box sets its master in the first free master slot of every selected
    ''' function (Checked) or clears it from all their slots (otherwise).
    ''' </summary>
    Private Sub chkMaster_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkGrand.CheckedChanged, chkWind.CheckedChanged, chkSub1.CheckedChanged, chkSub2.CheckedChanged, chkSub3.CheckedChanged, chkSub4.CheckedChanged, chkSub5.CheckedChanged, chkSub6.CheckedChanged
        If MastersLock Then Exit Sub
        Dim chk As CheckBox = sender
        Dim M As VirtualMasterDefines = MasterOfCheckBox(chk)

        For Each F As TFunction In GetSelectedMasterFunctions()
            If chk.CheckState = CheckState.Checked Then
                SetFunctionMaster(F, M)
            Else
                ClearFunctionMaster(F, M)
            End If
        Next
    End Sub

    Private Shared Sub SetFunctionMaster(ByVal F As TFunction, ByVal M As VirtualMasterDefines)
        If FunctionHasMaster(F, M) Then Exit Sub
        Const N As VirtualMasterDefines = VirtualMasterDefines.None
        If F.Master1 = N Then
            F.Master1 = M
        ElseIf F.Master2 = N Then
            F.Master2 = M
        ElseIf F.Master3 = N Then
            F.Master3 = M
        ElseIf F.Master4 = N Then
            F.Master4 = M
        ElseIf F.Master5 = N Then
            F.Master5 = M
        ElseIf F.Master6 = N Then
            F.Master6 = M
        ElseIf F.Master7 = N Then
            F.Master7 = M
        ElseIf F.Master8 = N Then
            F.Master8 = M
        ElseIf F.Master9 = N Then
            F.Master9 = M
        ElseIf F.Master10 = N Then
            F.Master10 = M
        End If
    End Sub

    Private Shared Sub ClearFunctionMaster(ByVal F As TFunction, ByVal M As VirtualMasterDefines)
        Const N As VirtualMasterDefines = VirtualMasterDefines.None
        If F.Master1 = M Then F.Master1 = N
        If F.Master2 = M Then F.Master2 = N
        If F.Master3 = M Then F.Master3 = N
        If F.Master4 = M Then F.Master4 = N
        If F.Master5 = M Then F.Master5 = N
        If F.Master6 = M Then F.Master6 = N
        If F.Master7 = M Then F.Master7 = N
        If F.Master8 = M Then F.Master8 = N
        If F.Master9 = M Then F.Master9 = N
        If F.Master10 = M Then F.Master10 = N
    End Sub

    Private Sub nudMinDMX_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudMinDMX.ValueChanged
        If MastersLock Then Exit Sub
        For Each F As TFunction In GetSelectedMasterFunctions()
            F.MinDMX = CByte(nudMinDMX.Value)
        Next
    End Sub

    Private Sub nudMaxDMX_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudMaxDMX.ValueChanged
        If MastersLock Then Exit Sub
        For Each F As TFunction In GetSelectedMasterFunctions()
            F.MaxDMX = CByte(nudMaxDMX.Value)
        Next
    End Sub

    ''' <summary>
    ''' All properties of the selected functions in one property grid; the masters are shown
    ''' again afterwards, as the grid can change them.
    ''' </summary>
    Private Sub btnEnhancedChannelProps_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnhancedChannelProps.Click
        Dim fnList As List(Of TFunction) = GetSelectedMasterFunctions()
        If fnList.Count = 0 Then Exit Sub

        Dim frm As New frmPropertyPage
        frm.PropertyGrid1.SelectedObjects = fnList.ToArray
        frm.ShowDialog(Common.MainForm)
        ShowMasters()
    End Sub
#End Region

End Class
