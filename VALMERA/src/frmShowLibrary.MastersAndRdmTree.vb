Imports FennoZa

Partial Public Class frmShowLibrary
    Inherits System.Windows.Forms.Form

#Region "Masters (tab 2)"
    ''' <summary>
    ''' Set while ShowMasters fills the master check boxes, so their change handlers do not write
    ''' the shown state back into the functions.
    ''' </summary>
    Private MastersLock As Boolean = False

    ''' <summary>
    ''' The virtual master each master check box stands for: the eight masters of the export's
    ''' master table (TExportStreamWECS.CreateMasters), so Sub master 5 and 6 are the masters 7 and 8.
    ''' </summary>
    Private Function MasterOfCheckBox(ByVal chk As CheckBox) As VirtualMasterDefines
        If chk Is chkGrand Then Return VirtualMasterDefines.vNano_Grandmaster
        If chk Is chkWind Then Return VirtualMasterDefines.vNano_Windprofile_1
        If chk Is chkSub1 Then Return VirtualMasterDefines.vNano_Submaster_1
        If chk Is chkSub2 Then Return VirtualMasterDefines.vNano_Submaster_2
        If chk Is chkSub3 Then Return VirtualMasterDefines.vNano_Submaster_3
        If chk Is chkSub4 Then Return VirtualMasterDefines.vNano_Submaster_4
        If chk Is chkSub5 Then Return VirtualMasterDefines.vNano_Windprofile_2
        If chk Is chkSub6 Then Return VirtualMasterDefines.vNano_Windprofile_3
        Return VirtualMasterDefines.None
    End Function

    ''' <summary>
    ''' Is the master set in any of the function's ten master slots?
    ''' </summary>
    Private Shared Function FunctionHasMaster(ByVal F As TFunction, ByVal M As VirtualMasterDefines) As Boolean
        Return F.Master1 = M Or F.Master2 = M Or F.Master3 = M Or F.Master4 = M Or F.Master5 = M Or _
               F.Master6 = M Or F.Master7 = M Or F.Master8 = M Or F.Master9 = M Or F.Master10 = M
    End Function

    ''' <summary>
    ''' The functions of the selected groups that the selected entries of the function list name.
    ''' </summary>
    Private Function GetSelectedMasterFunctions() As List(Of TFunction)
        Dim ret As New List(Of TFunction)
        Dim aggs As List(Of TWPSAggregat) = ENGINE.GetSelectedAggregatsOrderBySelection()
        For Each li As ListViewItem In ListView2.SelectedItems
            If li.Tag Is Nothing Then Continue For
            For Each F As TFunction In GetFunctionsFromName(aggs, CStr(li.Tag))
                If ret.IndexOf(F) = -1 Then ret.Add(F)
            Next
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Shows for the selected functions which masters are set: checked when all have it,
    ''' unchecked when none has it, indeterminate when they differ; MinDMX and MaxDMX of the first.
    ''' </summary>
    Private Sub ShowMasters()
        Dim fnList As List(Of TFunction) = GetSelectedMasterFunctions()

        MastersLock = True
        Try
            For Each chk As CheckBox In New CheckBox() {chkGrand, chkSub1, chkSub2, chkSub3, chkSub4, chkSub5, chkSub6, chkWind}
                Dim M As VirtualMasterDefines = MasterOfCheckBox(chk)
                Dim countSet As Integer = 0
                For Each F As TFunction In fnList
                    If FunctionHasMaster(F, M) Then countSet += 1
                Next
                If fnList.Count = 0 Or countSet = 0 Then
                    chk.CheckState = CheckState.Unchecked
                ElseIf countSet = fnList.Count Then
                    chk.CheckState = CheckState.Checked
                Else
                    chk.CheckState = CheckState.Indeterminate
                End If
            Next

            If fnList.Count > 0 Then
                nudMinDMX.Value = Math.Max(nudMinDMX.Minimum, Math.Min(nudMinDMX.Maximum, CDec(fnList(0).MinDMX)))
                nudMaxDMX.Value = Math.Max(nudMaxDMX.Minimum, Math.Min(nudMaxDMX.Maximum, CDec(fnList(0).MaxDMX)))
            End If
        Finally
            MastersLock = False
        End Try
    End Sub
#End Region

#Region "RDM device tree (tab 3)"
    ''' <summary>
    ''' Builds the device tree of the DMX line shown (VisibleDMXLine): one node per device (Tag the
    ''' RDMDevice), its sub-devices below it, and a "Sensors" node with one node per sensor (Tag
    ''' the sensor definition). The sensor nodes are kept in lstSensorNodes.
    ''' </summary>
    Private Sub ShowAllRDMDevices()
        If PROJECT Is Nothing Then Exit Sub

        TV1.BeginUpdate()
        Try
            TV1.Nodes.Clear()
            lstSensorNodes.Clear()
            FixtureCounter = 0

            Dim devices As RDMDevice() = PROJECT.RDMDevices.ToArray

            For Each Dev As RDMDevice In devices
                If Dev.FoundOnDMXLine <> VisibleDMXLine Then Continue For
                If Dev.SubDeviceID <> 0 Then Continue For

                Dim N As TreeNode = CreateFixtureTreeNode(Dev)
                TV1.Nodes.Add(N)
                FixtureCounter += 1
                AddSensorNodes(N, Dev)

                ' Sub-devices of the same device
                For Each SubDev As RDMDevice In devices
                    If SubDev.SubDeviceID = 0 Then Continue For
                    If SubDev.UniqueID <> Dev.UniqueID Then Continue For
                    If SubDev.FoundOnDMXLine <> VisibleDMXLine Then Continue For
                    Dim SN As TreeNode = CreateFixtureTreeNode(SubDev)
                    SN.StateImageKey = "blue_caro"
                    N.Nodes.Add(SN)
                    AddSensorNodes(SN, SubDev)
                Next
            Next
        Finally
            TV1.EndUpdate()
        End Try
    End Sub

    Private Sub AddSensorNodes(ByVal DeviceNode As TreeNode, ByVal Dev As RDMDevice)
        If Dev.SensorInformations Is Nothing OrElse Dev.SensorInformations.Count = 0 Then Exit Sub
        Dim SensorsNode As TreeNode = DeviceNode.Nodes.Add("Sensors")
        For Each SEN As RDMDefines.SENSOR_DEFINITION_REQUEST In Dev.SensorInformations
            Dim SN As TreeNode = SensorsNode.Nodes.Add(SEN.Description)
            SN.Tag = SEN
            lstSensorNodes.Add(SN)
        Next
    End Sub

    ''' <summary>
    ''' A tree node for a device: start address, model, manufacturer, UID, sub-device and
    ''' personality; red when offline, yellow online, green when linked to a fixture.
    ''' </summary>
    Private Function CreateFixtureTreeNode(ByVal Device As RDMDevice) As TreeNode
        Dim Info As RDMDefines.DEVICE_INFO_DESCRIPTION = Device.DeviceInformations
        Dim txt As String = ""
        If Info IsNot Nothing Then
            txt = "[" & Format(Info.DMXStartAddress, "000") & "] " & Info.DeviceModelDescription & " " & Info.Manufacturer
        End If
        txt = Trim(txt) & "  (" & Device.UniqueID
        If Device.SubDeviceID <> 0 Then txt &= " sub:" & Device.SubDeviceID
        txt &= ")"
        If Info IsNot Nothing AndAlso Info.DMXPersonality <> "" Then txt &= "  Personality " & Info.DMXPersonality
        If Info IsNot Nothing AndAlso Info.DeviceLabel <> "" Then txt &= "  '" & Info.DeviceLabel & "'"

        Dim N As New TreeNode(txt)
        N.Tag = Device
        If Not Device.State_Online Then
            N.StateImageKey = "red_caro"
        ElseIf Device.ConnectedFixtureGUID <> "" Then
            N.StateImageKey = "green_caro"
        Else
            N.StateImageKey = "yellow_caro"
        End If
        Return N
    End Function

    ''' <summary>
    ''' The raw sensor value scaled by its RDM unit prefix (for example KILO: 3 gives 3000).
    ''' </summary>
    Private Function GetPrefixValue(ByVal Prefix As RDMDefines.SENSOR_UNIT_PREFIX_DEFINES, ByVal V As Double) As Double
        Dim f As Double = 1.0
        Select Case Prefix
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_NONE : f = 1.0
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_DECI : f = 0.1
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_CENTI : f = 0.01
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_MILLI : f = 0.001
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_MICRO : f = 0.000001
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_NANO : f = 0.000000001
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_PICO : f = 1.0E-12
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_FEMPTO : f = 1.0E-15
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_ATTO : f = 1.0E-18
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_ZEPTO : f = 1.0E-21
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_YOCTO : f = 1.0E-24
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_DECA : f = 10.0
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_HECTO : f = 100.0
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_KILO : f = 1000.0
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_MEGA : f = 1000000.0
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_GIGA : f = 1000000000.0
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_TERRA : f = 1.0E+12
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_PETA : f = 1.0E+15
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_EXA : f = 1.0E+18
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_ZETTA : f = 1.0E+21
            Case RDMDefines.SENSOR_UNIT_PREFIX_DEFINES.PREFIX_YOTTA : f = 1.0E+24
        End Select
        Return V * f
    End Function

    ''' <summary>
    ''' The unit text for a sensor (with a leading space), "" for none.
    ''' </summary>
    Private Function GetUnitText(ByVal Unit As RDMDefines.SENSOR_UNIT_DEFINES) As String
        Select Case Unit
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_NONE : Return ""
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_CENTIGRADE : Return " °C"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_VOLTS_DC : Return " V DC"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_VOLTS_AC_PEAK : Return " V AC peak"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_VOLTS_AC_RMS : Return " V AC rms"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_AMPERE_DC : Return " A DC"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_AMPERE_AC_PEAK : Return " A AC peak"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_AMPERE_AC_RMS : Return " A AC rms"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_HERTZ : Return " Hz"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_OHM : Return " Ohm"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_WATT : Return " W"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_KILOGRAM : Return " kg"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_METERS : Return " m"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_METERS_SQUARED : Return " m²"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_METERS_CUBED : Return " m³"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_KILOGRAMMES_PER_METER_CUBED : Return " kg/m³"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_METERS_PER_SECOND : Return " m/s"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_METERS_PER_SECOND_SQUARED : Return " m/s²"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_NEWTON : Return " N"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_JOULE : Return " J"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_PASCAL : Return " Pa"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_SECOND : Return " s"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_DEGREE : Return " °"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_STERADIAN : Return " sr"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_CANDELA : Return " cd"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_LUMEN : Return " lm"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_LUX : Return " lx"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_IRE : Return " IRE"
            Case RDMDefines.SENSOR_UNIT_DEFINES.UNITS_BYTE : Return " Byte"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Handler of ENGINE.AfterDropRdmDevice: a device was linked to a fixture in the Topview, so
    ''' the tree shows the new link.
    ''' </summary>
    Private Sub AfterDropRdmDevice(ByVal sender As Object, ByVal mDev As RDMDevice)
        If Me.IsDisposed Then Exit Sub
        ShowAllRDMDevices()
    End Sub

    ''' <summary>
    ''' A device node is dragged to the Topview, where it is dropped on a group.
    ''' </summary>
    Private Sub TV1_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles TV1.ItemDrag
        Dim N As TreeNode = TryCast(e.Item, TreeNode)
        If N Is Nothing Then Exit Sub
        If Not TypeOf N.Tag Is RDMDevice Then Exit Sub
        TV1.DoDragDrop(N.Tag, DragDropEffects.Move Or DragDropEffects.Link)
    End Sub

    ''' <summary>
    ''' Starts the background thread that asks the controller for the sensor values of all RDM
    ''' devices in turn (about every 2 s a round). The replies are stored in the devices by
    ''' TNetwork; the tree shows them on the timer. The thread waits while PauseSensorThread is
    ''' set and ends with the form (ExitThread).
    ''' </summary>
    Private Sub StartThreadReadSensorValues()
        ExitThread = False
        Dim t As New Threading.Thread(AddressOf ReadSensorValuesLoop)
        t.IsBackground = True
        t.Name = "RDM sensor values"
        t.Start()
    End Sub

    Private Sub ReadSensorValuesLoop()
        Do
            ' A screen form is disposed without being closed (it is never shown itself), so the
            ' thread also ends with the disposed form.
            If ExitThread Or Me.IsDisposed Then Exit Do
            Try
                If Not _Pause_SensorThread AndAlso ENGINE IsNot Nothing AndAlso PROJECT IsNot Nothing Then
                    Dim Net As TNetwork = ENGINE.Network
                    If Net IsNot Nothing AndAlso Net.Connection IsNot Nothing AndAlso Net.AvaiableWECS_IP <> "" Then
                        ReadSensorInProgress = True
                        For Each Dev As RDMDevice In PROJECT.RDMDevices.ToArray
                            If ExitThread Or _Pause_SensorThread Then Exit For
                            If Dev.SensorInformations Is Nothing Then Continue For
                            For Each SEN As RDMDefines.SENSOR_DEFINITION_REQUEST In Dev.SensorInformations.ToArray
                                If ExitThread Or _Pause_SensorThread Then Exit For
                                Dim Payload As New List(Of Byte)
                                Payload.AddRange(Dev.GetUIDBytes)
                                Payload.AddRange(Dev.GetSubIDBytes)
                                Payload.Add(SEN.SensorID)
                                Net.Connection.SendMessage(Net.MyLocalIP, Net.AvaiableWECS_IP, TDradatoNetworkConnection.PaketTypeDefines.GetSensorValue, Payload, True)
                            Next
                        Next
                        ReadSensorInProgress = False
                    End If
                End If
            Catch ex As Exception
                ReadSensorInProgress = False
            End Try

            For i As Integer = 1 To 20
                If ExitThread Or Me.IsDisposed Then Exit Do
                Threading.Thread.Sleep(100)
            Next
        Loop
        ReadSensorInProgress = False
    End Sub
#End Region

End Class
