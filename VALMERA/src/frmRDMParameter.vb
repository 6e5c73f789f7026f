Imports FennoZa

''' <summary>
''' Shows an RDM device's parameters (PID, name, access, value) read through the controller, and
''' writes a new value to a settable parameter.
''' </summary>
Public Class frmRDMParameter

    ''' <summary>
    ''' Device the dialog works on. ShowDialog sets it before the base ShowDialog runs Load, and it
    ''' stays Nothing when the dialog is opened without a device.
    ''' </summary>
    Private _Device As RDMDevice

    ''' <summary>
    ''' The device is stored before the base call because the Load handler runs inside that call and
    ''' reads _Device.
    ''' </summary>
    Overloads Function ShowDialog(ByVal owner As Form, ByVal Device As RDMDevice) As DialogResult
        _Device = Device
        Return MyBase.ShowDialog(owner)
    End Function

    Private Sub frmRDMParameter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Without a device, the read and write buttons are disabled and the list stays empty, so
        ' the RDM handlers below never reach the Nothing device.
        If _Device Is Nothing Then
            btnReadList.Enabled = False
            btnReadValues.Enabled = False
            btnWrite.Enabled = False
            Exit Sub
        End If
        lblDevice.Text = _Device.ToString
        ShowParameters()
    End Sub

    Private Sub BeginRDM()
        ' The device's RDM_COMMAND event goes to the network only between BeginRDM and EndRDM.
        ' Every caller pairs them in Try/Finally, so the handler is removed and the cursor reset
        ' even when a read or write throws.
        AddHandler _Device.RDM_COMMAND, AddressOf Common.ENGINE.Network.RouteRDMCommand
        Cursor.Current = Cursors.WaitCursor
    End Sub

    Private Sub EndRDM()
        RemoveHandler _Device.RDM_COMMAND, AddressOf Common.ENGINE.Network.RouteRDMCommand
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Text for the Access column. Any command class other than the three listed gives an empty
    ''' string.
    ''' </summary>
    Private Shared Function AccessText(ByVal C As RDMDefines.COMMAND_CLASS_DEFINES) As String
        Select Case C
            Case RDMDefines.COMMAND_CLASS_DEFINES.CC_GET : Return "get"
            Case RDMDefines.COMMAND_CLASS_DEFINES.CC_SET : Return "set"
            Case RDMDefines.COMMAND_CLASS_DEFINES.CC_GET_SET : Return "get/set"
        End Select
        Return ""
    End Function

    Private Sub ShowParameters()
        ' Rebuilds the rows from the device's ParameterInformations. Each row keeps its descriptor
        ' in Tag and has an empty fourth column (index 3) for the value handlers. The PID shows as
        ' four hex digits, for example 240 as "0x00F0".
        lvParameters.Items.Clear()
        If _Device.ParameterInformations Is Nothing Then Exit Sub
        For Each P As RDMDefines.PARAMETER_INFO_DESCRIPTION In _Device.ParameterInformations
            Dim li As ListViewItem = lvParameters.Items.Add("0x" & CInt(P.PID).ToString("X4"))
            li.SubItems.Add(P.ToString)
            li.SubItems.Add(AccessText(P.Command))
            li.SubItems.Add("")
            li.Tag = P
        Next
    End Sub

    ''' <summary>
    ''' Reads the device's list of supported parameters and their descriptions.
    ''' </summary>
    Private Sub btnReadList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadList.Click
        BeginRDM()
        Try
            _Device.Start_ReadParameter(_Device.FoundOnDMXLine, TNetwork.CONTROLLER_UID)
        Finally
            EndRDM()
        End Try
        ' Refilling the list shows the newly read descriptions, but it also empties every value
        ' column, so values must be read again.
        ShowParameters()
    End Sub

    ''' <summary>
    ''' Reads the value of every readable parameter.
    ''' </summary>
    Private Sub btnReadValues_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadValues.Click
        BeginRDM()
        Try
            For Each li As ListViewItem In lvParameters.Items
                Dim P As RDMDefines.PARAMETER_INFO_DESCRIPTION = CType(li.Tag, RDMDefines.PARAMETER_INFO_DESCRIPTION)
                ' A set-only parameter cannot be read, so its value column keeps its text.
                If P.Command = RDMDefines.COMMAND_CLASS_DEFINES.CC_SET Then Continue For
                li.SubItems(3).Text = _Device.ReadParameterValue(_Device.FoundOnDMXLine, TNetwork.CONTROLLER_UID, P)
            Next
        Finally
            EndRDM()
        End Try
    End Sub

    Private Sub lvParameters_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvParameters.SelectedIndexChanged
        If lvParameters.SelectedItems.Count = 0 Then Exit Sub
        Dim li As ListViewItem = lvParameters.SelectedItems(0)
        Dim P As RDMDefines.PARAMETER_INFO_DESCRIPTION = CType(li.Tag, RDMDefines.PARAMETER_INFO_DESCRIPTION)
        ' The value box starts with the last read value. Write is enabled only for set and get/set
        ' parameters.
        txtValue.Text = li.SubItems(3).Text
        btnWrite.Enabled = (P.Command = RDMDefines.COMMAND_CLASS_DEFINES.CC_SET Or P.Command = RDMDefines.COMMAND_CLASS_DEFINES.CC_GET_SET)
    End Sub

    ''' <summary>
    ''' Writes the value to the selected parameter and reads it back.
    ''' </summary>
    Private Sub btnWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWrite.Click
        If lvParameters.SelectedItems.Count = 0 Then Exit Sub
        Dim li As ListViewItem = lvParameters.SelectedItems(0)
        Dim P As RDMDefines.PARAMETER_INFO_DESCRIPTION = CType(li.Tag, RDMDefines.PARAMETER_INFO_DESCRIPTION)
        Dim ok As Boolean
        BeginRDM()
        Try
            ok = _Device.WriteParameterValue(_Device.FoundOnDMXLine, TNetwork.CONTROLLER_UID, P, txtValue.Text)
            ' The value is read back only after a successful write, and only when the parameter is
            ' readable. A set-only parameter keeps its old column text.
            If ok And P.Command <> RDMDefines.COMMAND_CLASS_DEFINES.CC_SET Then
                li.SubItems(3).Text = _Device.ReadParameterValue(_Device.FoundOnDMXLine, TNetwork.CONTROLLER_UID, P)
            End If
        Finally
            EndRDM()
        End Try
        ' The message comes after EndRDM, so the wait cursor is already gone when it shows.
        If Not ok Then MsgBox("Error on write parameter to field! Please check connections.", MsgBoxStyle.Critical)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
