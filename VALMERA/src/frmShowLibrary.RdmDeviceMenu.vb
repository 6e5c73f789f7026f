' Handles the RDM device tree TV1: reading sensor values, switching identify off, and a
' right-click menu for changing the DMX address, personality or parameters of a device. A sensor
' node's Tag holds a sensor definition and its grandparent's Tag holds the RDMDevice, which
' GetSensorValues relies on. Sensor reads send a request over ENGINE.Network.Connection and then
' show the value already stored in Device.SensorValues. An address change writes to the device
' through WecsRDM, then pauses the engine's main thread while patched fixtures and the address
' list are updated.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Forms
Imports System.Drawing
Imports FennoZa

Partial Public Class frmShowLibrary
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does not wait for the reply to the request it sends, so the text shown comes from whatever
    ''' value Device.SensorValues already holds.
    ''' </summary>
    Private Sub GetSensorValues(ByVal N As TreeNode)


        Dim SEN = CType(N.Tag, FennoZa.RDMDefines.SENSOR_DEFINITION_REQUEST)

        If ENGINE.Network.Connection Is Nothing Then
            Exit Sub
        End If

        Dim ParentFixtureNode = N.Parent.Parent

        Dim Device = CType(ParentFixtureNode.Tag, RDMDevice)
        Dim SensorID As Byte = SEN.SensorID


        Dim Payload As New List(Of Byte)

        ' Request payload is the device UID bytes, then its sub-device bytes, then one sensor ID
        ' byte.
        Payload.AddRange(Device.GetUIDBytes)
        Payload.AddRange(Device.GetSubIDBytes)
        Payload.Add(SensorID)

        ENGINE.Network.Connection.SendMessage(ENGINE.Network.MyLocalIP, ENGINE.Network.AvaiableWECS_IP, TDradatoNetworkConnection.PaketTypeDefines.GetSensorValue, Payload, True)

        Payload.Clear()
        Payload = Nothing


        ' With three stored values, IDs above 2 exit here; with an empty list Count - 1 is -1, so
        ' every ID exits.
        If SensorID > Device.SensorValues.Count - 1 Then
            Exit Sub
        End If

        'Checkcurrent Sensorstate
        Dim SV As FennoZa.RDMDefines.SENSOR_VALUE = Nothing

        For Each S In Device.SensorValues
            If S.SensorID = SensorID Then
                SV = S
                Exit For
            End If
        Next

        ' No stored value for this sensor leaves the node text and colour unchanged.
        If SV Is Nothing Then Exit Sub

        Dim V As UInt32 = SV.PresentValue
        Dim VD As Double = GetPrefixValue(SEN.Prefix, V)
        Dim U As String = GetUnitText(SEN.Unit)

        Dim Col As Color = Color.White

        ' The raw PresentValue is compared with the normal limits before prefix scaling; falling
        ' outside either bound turns the node pink.
        If V > SEN.NormalMaximumValue Then Col = Color.LightPink
        If V < SEN.NormalMinimumValue Then Col = Color.LightPink

        Dim TS As String = SEN.Description & " : " & VD & U

        ' Text is only assigned when it differs, so repeated reads of an unchanged value do not
        ' touch the node.
        If N.Text <> TS Then
            N.Text = SEN.Description & " : " & VD & U
        End If

        N.ForeColor = Col

        ' The fixture node takes the colour of whichever of its sensors was read last, so a later
        ' in-range sensor sets it back to white.
        ParentFixtureNode.ForeColor = Col

    End Sub
    Private Sub btnCheckDeviceExist_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckDeviceExist.Click

        ' The tree is hidden and its layout suspended while the loop runs on the UI thread;
        ' Refresh on the label is what lets the progress text paint between reads.
        Cursor.Current = Cursors.WaitCursor
        TV1.SuspendLayout()
        TV1.Visible = False
        lblCheckDevice.Visible = True

        For Each N In lstSensorNodes

            N.EnsureVisible()

            GetSensorValues(N)

            ' For the third of ten nodes this shows "Read Sensor 3 / 10".
            lblCheckDevice.Text = "Read Sensor " & (lstSensorNodes.IndexOf(N) + 1) & " / " & lstSensorNodes.Count
            lblCheckDevice.Refresh()

        Next

        TV1.ResumeLayout()

        TV1.Visible = True
        lblCheckDevice.Visible = False
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub chkIdentify_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIdentify.CheckedChanged
        ' Only acts if some device was put in identify; sends SetIdentify to the all-ff UID, which
        ' in RDM addresses every device.
        If chkIdentify.Checked = False And OneOrMoreInIdentify = True Then
            ENGINE.Network.WecsRDM.SetIdentify("ff.ff.ff.ff.ff.ff", 0, 0)
            OneOrMoreInIdentify = False
        End If
    End Sub

    Private Sub TabControl1_TabIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Switching tabs turns identify off in the same way when the checkbox is cleared.
        If chkIdentify.Checked = False And OneOrMoreInIdentify = True Then
            ENGINE.Network.WecsRDM.SetIdentify("ff.ff.ff.ff.ff.ff", 0, 0)
            OneOrMoreInIdentify = False
        End If

    End Sub

    Private Sub TV1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TV1.MouseUp

        If e.Button = MouseButtons.Right Then
            ' The node under the pointer is selected first so the menu items act on it; only nodes
            ' tagged RDMDevice get the menu.
            Dim hitNode As TreeNode = TV1.GetNodeAt(e.X, e.Y)
            If hitNode IsNot Nothing Then TV1.SelectedNode = hitNode
            If TV1.SelectedNode Is Nothing Then
                Exit Sub
            End If
            Dim tmpNode As TreeNode = TV1.SelectedNode
            If Not TypeOf (tmpNode.Tag) Is RDMDevice Then
                Exit Sub
            End If

            ' The DMX address item is disabled when the node has child device nodes.
            If HasSubDevices(tmpNode) Then
                Me.ChangeRDMDMXAdressToolStripMenuItem.Enabled = False
                Me.CM2.Show(MousePosition)
            Else
                Me.ChangeRDMDMXAdressToolStripMenuItem.Enabled = True
                Me.CM2.Show(MousePosition)
            End If
        End If


    End Sub

    Private Sub ChangeRDMDMXAdressToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeRDMDMXAdressToolStripMenuItem.Click
        ChangeRDM_DMXAddress(TV1.SelectedNode)
    End Sub

    Private Sub ChangeRDMPersonalityToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeRDMPersonalityToolStripMenuItem.Click
        Dim N As TreeNode = TV1.SelectedNode
        If N Is Nothing Then
            Exit Sub
        End If
        If N.Tag Is Nothing Then
            Exit Sub
        End If


        If Not TypeOf (N.Tag) Is RDMDevice Then
            Exit Sub
        End If
        Dim Dev As RDMDevice = CType(N.Tag, RDMDevice)

        Dim FPF As New frmChangePersonality(ENGINE)

        If Dev IsNot Nothing Then
            FPF.ShowDialog(MainForm, Dev)
        End If

    End Sub

    Private Sub ChangeRDM_DMXAddress(ByVal N As TreeNode)

        Dim Device As RDMDevice = N.Tag
        Dim Addr As Integer = Device.DeviceInformations.DMXStartAddress
        Dim a As String = InputBox("Insert a new DMX-Channel (1-512)", False, "", Addr)

        ' Accepts 1 to 512; a decimal entry such as "12.6" passes and CInt rounds it to 13.
        If IsNumeric(a) = False Then Exit Sub
        If Val(a) < 1 Then Exit Sub
        If Val(a) > 512 Then Exit Sub

        Dim DMXAddr As Integer = CInt(Val(a))

        Cursor.Current = Cursors.WaitCursor

        ' The in-memory address is changed before the write, so it stays changed even when the
        ' write fails.
        Device.DeviceInformations.DMXStartAddress = DMXAddr

        If ENGINE.Network.WecsRDM.WriteDMXAddress(Device, New FennoZa.DMXAddress(VisibleDMXLine, Device.DeviceInformations.DMXStartAddress)) Then
            ' The engine's main thread is paused while each patched fixture holding this device
            ' gets the new address and the address list is rebuilt.
            ENGINE.MainThread_Pause(True)

            For Each F In ENGINE.CHANNELLIST.ListPatchedFixtures
                For Each D In F.RDM_Devices
                    If D Is Device Then
                        F.DMXAddress = DMXAddr
                    End If
                Next
            Next

            ENGINE.CHANNELLIST.RestoreAddressList()
            ENGINE.MainThread_Pause(False)

            'Rebuild Node
            Dim n1 As TreeNode = CreateFixtureTreeNode(Device)
            TV1.SelectedNode.Text = n1.Text

            Cursor.Current = Cursors.Default

        Else
            Cursor.Current = Cursors.Default
            MsgBox("Error on write DMX-Startaddress to field! Please check connections.", MsgBoxStyle.Critical)
        End If

    End Sub

    ''' <summary>
    ''' Checks direct children only; deeper nodes are not examined.
    ''' </summary>
    Private Function HasSubDevices(ByVal N As TreeNode) As Boolean
        For Each C As TreeNode In N.Nodes
            If TypeOf (C.Tag) Is RDMDevice Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub EditRDMParametersettingsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditRDMParametersettingsToolStripMenuItem.Click

        Dim TN As TreeNode = TV1.SelectedNode
        If TN Is Nothing Then Exit Sub

        ' The Tag is assigned without a type check, unlike the personality handler.
        Dim Dev As RDMDevice = TN.Tag

        Dim FPS As New frmRDMParameter()

        FPS.ShowDialog(MainForm, Dev)
        Dim N As TreeNode = CreateFixtureTreeNode(Dev)
        TV1.SelectedNode.Text = N.Text

    End Sub

End Class
