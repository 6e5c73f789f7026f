Imports FennoZa

''' <summary>
''' Lists an RDM device's personalities (read through the controller) and sets the chosen one
''' (RDM SET DMX_PERSONALITY); the device information is read again afterwards.
''' </summary>
Public Class frmChangePersonality

    ''' <summary>
    ''' Its network routes the device's RDM commands while a read or write runs.
    ''' </summary>
    Private _Engine As TEngine
    ''' <summary>
    ''' Set by the ShowDialog overload before the form loads; a plain ShowDialog leaves it Nothing
    ''' and Load exits early.
    ''' </summary>
    Private _Device As RDMDevice

    Public Sub New(ByVal Engine As TEngine)
        InitializeComponent()
        _Engine = Engine
    End Sub

    Overloads Function ShowDialog(ByVal owner As Form, ByVal Device As RDMDevice) As DialogResult
        _Device = Device
        Return MyBase.ShowDialog(owner)
    End Function

    Private Sub frmChangePersonality_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If _Device Is Nothing Then Exit Sub
        lblDevice.Text = _Device.ToString
        ShowPersonalities()
    End Sub

    ''' <summary>
    ''' The current personality number from DMXPersonality ("current/count"), 0 when unknown.
    ''' </summary>
    Public Shared Function CurrentPersonality(ByVal Device As RDMDevice) As Integer
        If Device.DeviceInformations Is Nothing Then Return 0
        ' The & "" turns Nothing into an empty string so Split always gets a string. "3/8" gives
        ' 3; text without exactly one slash gives 0, and Val of a non-numeric part also gives 0.
        Dim PP() As String = Split(Device.DeviceInformations.DMXPersonality & "", "/")
        If PP.Length <> 2 Then Return 0
        Return CInt(Val(PP(0)))
    End Function

    Private Sub ShowPersonalities()
        Cursor.Current = Cursors.WaitCursor
        lstPersonalities.Items.Clear()
        Dim lst As List(Of RDMDefines.PERSONALITY_REQUEST) = Nothing
        ' The routing handler is attached only for this request and removed in Finally, so an
        ' exception does not leave the device's commands routed after the call.
        AddHandler _Device.RDM_COMMAND, AddressOf _Engine.Network.RouteRDMCommand
        Try
            lst = _Device.GetAllPersonalityDescriptions(_Device.FoundOnDMXLine, TNetwork.CONTROLLER_UID)
        Finally
            RemoveHandler _Device.RDM_COMMAND, AddressOf _Engine.Network.RouteRDMCommand
        End Try
        Cursor.Current = Cursors.Default

        If lst IsNot Nothing Then
            For Each P As RDMDefines.PERSONALITY_REQUEST In lst
                lstPersonalities.Items.Add(P)
            Next
        End If

        Dim cur As Integer = CurrentPersonality(_Device)
        lblCurrent.Text = "Current personality: " & _Device.DeviceInformations.DMXPersonality
        ' Personality numbers count from 1, list indices from 0: current 3 selects index 2. A
        ' number outside the list leaves nothing selected.
        If cur >= 1 And cur <= lstPersonalities.Items.Count Then lstPersonalities.SelectedIndex = cur - 1
        btnOK.Enabled = lstPersonalities.Items.Count > 0
    End Sub

    ''' <summary>
    ''' Sets personality Number (1-based) on the device and reads its information again.
    ''' </summary>
    Public Function SetPersonality(ByVal Number As Integer) As Boolean
        ' Describes DMX_PERSONALITY as get/set with one unsigned byte; the number itself is passed
        ' as text to WriteParameterValue.
        Dim PI As New RDMDefines.PARAMETER_INFO_DESCRIPTION(RDMDefines.PARAMETER_ID.DMX_PERSONALITY, "DMX_PERSONALITY", RDMDefines.COMMAND_CLASS_DEFINES.CC_GET_SET, RDMDefines.DATA_TYPE_DEFINES.DS_UNSIGNED_BYTE)
        Dim ok As Boolean
        AddHandler _Device.RDM_COMMAND, AddressOf _Engine.Network.RouteRDMCommand
        Try
            ok = _Device.WriteParameterValue(_Device.FoundOnDMXLine, TNetwork.CONTROLLER_UID, PI, CStr(Number))
            ' The device information is read again only after a successful write, while the
            ' routing handler is still attached.
            If ok Then _Device.Start_ReadDeviceInfo(_Device.FoundOnDMXLine, TNetwork.CONTROLLER_UID)
        Finally
            RemoveHandler _Device.RDM_COMMAND, AddressOf _Engine.Network.RouteRDMCommand
        End Try
        Return ok
    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If lstPersonalities.SelectedIndex < 0 Then Exit Sub
        Cursor.Current = Cursors.WaitCursor
        ' List position i is sent as personality i + 1, the same mapping used to preselect the
        ' current one.
        Dim ok As Boolean = SetPersonality(lstPersonalities.SelectedIndex + 1)
        Cursor.Current = Cursors.Default
        If Not ok Then
            ' On failure the dialog stays open so another personality or a retry can be chosen.
            MsgBox("Error on write personality to field! Please check connections.", MsgBoxStyle.Critical)
            Exit Sub
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' No DialogResult is set; closing a modal form this way returns Cancel.
        Me.Close()
    End Sub
End Class
