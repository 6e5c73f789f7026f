Imports FennoZa

''' <summary>
''' RDM tab (tab 3): the handlers of the device tree, the line tabs, discovery, identify and the
''' sensor display timer.
''' </summary>
Partial Public Class frmShowLibrary
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The device picked last in the tree.
    ''' </summary>
    Private SelectedRDMDevice As RDMDevice = Nothing

    ''' <summary>
    ''' Timer1 refreshes the sensor nodes and the device nodes' online state in turn.
    ''' </summary>
    Private TimerTurn As Integer = 0

    Private Sub TV1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TV1.AfterSelect
        If e.Node Is Nothing OrElse Not TypeOf e.Node.Tag Is RDMDevice Then Exit Sub
        SelectedRDMDevice = CType(e.Node.Tag, RDMDevice)

        If chkIdentify.Checked Then
            ' Only the device picked identifies itself.
            If OneOrMoreInIdentify Then ENGINE.Network.WecsRDM.SetIdentify("ff.ff.ff.ff.ff.ff", 0, 0)
            ENGINE.Network.WecsRDM.SetIdentify(SelectedRDMDevice.UniqueID, SelectedRDMDevice.SubDeviceID, 1)
            OneOrMoreInIdentify = True
        End If
    End Sub

    Private Sub TabControl2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl2.SelectedIndexChanged
        VisibleDMXLine = TabControl2.SelectedIndex
        ShowAllRDMDevices()
    End Sub

    Private Sub btnIdentifyOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIdentifyOn.Click
        If SelectedRDMDevice Is Nothing Then Exit Sub
        If ENGINE.Network.WecsRDM.SetIdentify(SelectedRDMDevice.UniqueID, SelectedRDMDevice.SubDeviceID, 1) Then OneOrMoreInIdentify = True
    End Sub

    Private Sub btnIdentifyOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIdentifyOff.Click
        ENGINE.Network.WecsRDM.SetIdentify("ff.ff.ff.ff.ff.ff", 0, 0)
        OneOrMoreInIdentify = False
    End Sub

    ''' <summary>
    ''' Reads the sensor values of the line's devices through the controller now and shows them.
    ''' </summary>
    Private Sub btnGetSensorValues_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetSensorValues.Click
        PauseSensorThread = True
        Cursor.Current = Cursors.WaitCursor
        For Each Dev As RDMDevice In PROJECT.RDMDevices.ToArray
            If Dev.FoundOnDMXLine <> VisibleDMXLine Then Continue For
            AddHandler Dev.RDM_COMMAND, AddressOf ENGINE.Network.RouteRDMCommand
            Try
                Dev.State_Online = Dev.Start_ReadSensorValues(VisibleDMXLine, TNetwork.CONTROLLER_UID) And Dev.SensorValues.Count > 0
            Finally
                RemoveHandler Dev.RDM_COMMAND, AddressOf ENGINE.Network.RouteRDMCommand
            End Try
        Next
        ShowAllRDMDevices()
        For Each N As TreeNode In lstSensorNodes
            ShowSensorValue(N)
        Next
        Cursor.Current = Cursors.Default
        PauseSensorThread = False
    End Sub

    ''' <summary>
    ''' Discovery on the line shown: new (all devices unmuted first, every device answers) or
    ''' update (only devices not found before answer). Devices already in the project are kept
    ''' with their links, new ones are added; then every found device's information, parameters
    ''' and sensors are read.
    ''' </summary>
    Private Sub btnDiscovery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDiscovery.Click
        Dim dlg As New frmRDMDicoveryType
        Dim DiscType As Integer = dlg.ShowDialog(MainForm)
        If DiscType = 0 Then Exit Sub

        PauseSensorThread = True
        Cursor.Current = Cursors.WaitCursor
        Dim wait As New frmWaitDialog
        wait.Show(MainForm)
        wait.ShowInfo("RDM discovery on DMX line " & (VisibleDMXLine + 1), 0)

        Dim Net As TNetwork = ENGINE.Network
        AddHandler RDMTools.RDM_DISCOVERY, AddressOf Net.RouteRDMDiscovery
        AddHandler RDMTools.RDM_COMMAND, AddressOf Net.RouteRDMCommand
        Try
            RDMTools.StartDiscoveryThread(VisibleDMXLine, TNetwork.CONTROLLER_UID, DiscType = 1)
            Do While RDMTools.DiscoveryInProgress
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
        Finally
            RemoveHandler RDMTools.RDM_DISCOVERY, AddressOf Net.RouteRDMDiscovery
            RemoveHandler RDMTools.RDM_COMMAND, AddressOf Net.RouteRDMCommand
        End Try

        Dim Found As List(Of RDMDevice) = MergeDiscoveredDevices(PROJECT.RDMDevices, RDMTools.UniqueIDlist.ToArray, VisibleDMXLine)
        For Each Dev As RDMDevice In Found
            wait.ShowInfo("Read device " & Dev.UniqueID, 100.0F / Found.Count * Found.IndexOf(Dev), Found.IndexOf(Dev) + 1, Found.Count)
            AddHandler Dev.RDM_COMMAND, AddressOf Net.RouteRDMCommand
            Try
                Dev.Start_ReadParameter(VisibleDMXLine, TNetwork.CONTROLLER_UID)
                Dev.Start_ReadDeviceInfo(VisibleDMXLine, TNetwork.CONTROLLER_UID)
                Dev.Start_ReadSensorValues(VisibleDMXLine, TNetwork.CONTROLLER_UID)
            Finally
                RemoveHandler Dev.RDM_COMMAND, AddressOf Net.RouteRDMCommand
            End Try
            Application.DoEvents()
        Next

        wait.Close()
        Cursor.Current = Cursors.Default
        PauseSensorThread = False
        ShowAllRDMDevices()
    End Sub

    ''' <summary>
    ''' The devices of the UIDs found on a line: a device already in the list (same UID, sub-device
    ''' 0) is kept, so its fixture link stays, otherwise a new one is added. All returned devices are
    ''' online on that line.
    ''' </summary>
    Friend Shared Function MergeDiscoveredDevices(ByVal Devices As List(Of RDMDevice), ByVal UIDs As IEnumerable(Of String), ByVal DMXLine As Integer) As List(Of RDMDevice)
        Dim ret As New List(Of RDMDevice)
        For Each UID As String In UIDs
            Dim Dev As RDMDevice = Devices.FirstOrDefault(Function(d) String.Equals(d.UniqueID, UID, StringComparison.OrdinalIgnoreCase) And d.SubDeviceID = 0)
            If Dev Is Nothing Then
                Dev = New RDMDevice(UID, 0)
                Devices.Add(Dev)
            End If
            Dev.FoundOnDMXLine = DMXLine
            Dev.State_Online = True
            If Not ret.Contains(Dev) Then ret.Add(Dev)
        Next
        Return ret
    End Function

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If TimerLOCK Or _Pause_SensorThread Then Exit Sub
        TimerLOCK = True
        Try
            TimerTurn += 1
            If TimerTurn Mod 2 = 0 Then
                For Each N As TreeNode In lstSensorNodes
                    ShowSensorValue(N)
                Next
            Else
                For Each N As TreeNode In TV1.Nodes
                    ShowOnlineState(N)
                Next
            End If
        Catch ex As Exception
        Finally
            TimerLOCK = False
        End Try
    End Sub

    Private Sub ShowOnlineState(ByVal N As TreeNode)
        If TypeOf N.Tag Is RDMDevice Then
            Dim key As String = CreateFixtureTreeNode(CType(N.Tag, RDMDevice)).StateImageKey
            If N.Parent IsNot Nothing Then key = "blue_caro"
            If N.StateImageKey <> key Then N.StateImageKey = key
        End If
        For Each C As TreeNode In N.Nodes
            ShowOnlineState(C)
        Next
    End Sub

    ''' <summary>
    ''' Shows a sensor node's last value (as the devices hold it) with its unit; light pink outside
    ''' the normal range, as GetSensorValues shows it, without asking the controller.
    ''' </summary>
    Private Sub ShowSensorValue(ByVal N As TreeNode)
        Dim SEN As RDMDefines.SENSOR_DEFINITION_REQUEST = CType(N.Tag, RDMDefines.SENSOR_DEFINITION_REQUEST)
        Dim Device As RDMDevice = CType(N.Parent.Parent.Tag, RDMDevice)
        Dim SV As RDMDefines.SENSOR_VALUE = Nothing
        SyncLock Device.SensorValues
            SV = Device.SensorValues.FirstOrDefault(Function(s) s.SensorID = SEN.SensorID)
        End SyncLock
        If SV Is Nothing Then Exit Sub

        Dim V As Integer = SV.PresentValue
        Dim Col As Color = Color.White
        If V > SEN.NormalMaximumValue Or V < SEN.NormalMinimumValue Then Col = Color.LightPink
        Dim TS As String = SEN.Description & " : " & GetPrefixValue(SEN.Prefix, V) & GetUnitText(SEN.Unit)
        If N.Text <> TS Then N.Text = TS
        If N.ForeColor <> Col Then N.ForeColor = Col
    End Sub

End Class
