' Edits the two actions that a node configuration assigns to each of eight digital inputs: a
' command, a parameter, a value and a hint. Assigning DATA or picking another input in
' cmbConnector loads the selected item into the controls through ShowCurrentConfig. That method
' sets the command combos first, then lets ShowAction1 and ShowAction2 enable the matching fields
' and fill the parameter lists, and only then writes parameter, value and hint text. Edits go back
' into the same item: the combos write on selection change, the text boxes on Validating. The Lock
' flag is shared by the ShowAction methods and the combo handlers.
Imports FennoZa

Public Class InputConnectorRow
    ''' <summary>
    ''' Backing field read through DATA by every handler; each handler exits early while it is
    ''' Nothing.
    ''' </summary>
    Private _Data As TWecsNodeConfig
    Public Property DATA() As TWecsNodeConfig
        Get
            Return _Data
        End Get
        Set(value As TWecsNodeConfig)
            _Data = value
            ' Refreshes the controls at once for whichever input cmbConnector currently selects.
            Me.ShowCurrentConfig()
        End Set
    End Property

    ''' <summary>
    ''' True only while ShowAction1 or ShowAction2 runs. The command and parameter handlers return
    ''' at once while it is set, so clearing and refilling the parameter lists does not write an
    ''' empty selection into Param1.
    ''' </summary>
    Private Lock As Boolean = False

    Public Sub New()

        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()

        Me.cmbConnector.Items.Clear()
        ' The list position is used directly as the index into DigitalInputs, so "Digital input 1"
        ' is index 0 and "Digital input 8" is index 7.
        For i = 0 To 7
            Me.cmbConnector.Items.Add("Digital input " & CStr(i + 1))
        Next

        ' The order here is what ShowAction1 branches on by SelectedIndex (1 = StartShow, 3 =
        ' SetFader, 4 to 9 hint only), and the item text is what gets stored as Cmd, so reordering
        ' or renaming entries changes both.
        Me.cmbCommand1.Items.Clear()
        Me.cmbCommand1.Items.Add("NoAction")
        Me.cmbCommand1.Items.Add("StartShow")
        Me.cmbCommand1.Items.Add("StopShow")
        Me.cmbCommand1.Items.Add("SetFader")
        Me.cmbCommand1.Items.Add("EmergencyRelease")
        Me.cmbCommand1.Items.Add("StopShowAndSchedulerAndReset")
        Me.cmbCommand1.Items.Add("StopShowAndScheduler")
        Me.cmbCommand1.Items.Add("EmergencyStop")
        Me.cmbCommand1.Items.Add("StartScheduler")
        Me.cmbCommand1.Items.Add("StopScheduler")
        Me.cmbCommand1.SelectedIndex = 0

        ' Same entries in the same order as cmbCommand1, because ShowAction2 uses the same index
        ' tests.
        Me.cmbCommand2.Items.Clear()
        Me.cmbCommand2.Items.Add("NoAction")
        Me.cmbCommand2.Items.Add("StartShow")
        Me.cmbCommand2.Items.Add("StopShow")
        Me.cmbCommand2.Items.Add("SetFader")
        Me.cmbCommand2.Items.Add("EmergencyRelease")
        Me.cmbCommand2.Items.Add("StopShowAndSchedulerAndReset")
        Me.cmbCommand2.Items.Add("StopShowAndScheduler")
        Me.cmbCommand2.Items.Add("EmergencyStop")
        Me.cmbCommand2.Items.Add("StartScheduler")
        Me.cmbCommand2.Items.Add("StopScheduler")
        Me.cmbCommand2.SelectedIndex = 0

        ' Set last, while DATA is still Nothing, so the selection handler returns without loading
        ' anything.
        Me.cmbConnector.SelectedIndex = 0
    End Sub

    Private Sub cmbConnector_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbConnector.SelectedIndexChanged
        ' Switching to another input reloads both actions from that input's item.
        If Me.DATA Is Nothing Then Exit Sub
        Me.ShowCurrentConfig()
    End Sub

    Private Sub cmbTrigger_SelectedIndexChanged(sender As Object, e As EventArgs)
        If Me.DATA Is Nothing Then Exit Sub
        Me.ShowCurrentConfig()
    End Sub

    Private Sub ShowCurrentConfig()
        Dim iconfig As TWecsNodeConfigItem = Me.GetCurrentConfigItem()
        If iconfig Is Nothing Then Exit Sub

        ' An empty Cmd is normalised to "NoAction" inside the stored item, so the Text below
        ' matches list entry 0 and the disabled layout is chosen.
        If iconfig.Actions(0).Cmd = "" Then iconfig.Actions(0).Cmd = "NoAction"
        If iconfig.Actions(1).Cmd = "" Then iconfig.Actions(1).Cmd = "NoAction"
        ' Setting Text selects the matching list entry, and ShowAction1 branches on that
        ' SelectedIndex. Lock is false here, so when the selection changes,
        ' cmbAction1_SelectedIndexChanged also runs and stores the same command back.
        Me.cmbCommand1.Text = iconfig.Actions(0).Cmd
        Me.cmbCommand2.Text = iconfig.Actions(1).Cmd
        ' Must come before the parameter text is set: the parameter list has to hold the show
        ' names or fader names first, so the Text below can select a matching entry.
        Me.ShowAction1()
        Me.ShowAction2()

        Me.cmbParameter1.Text = iconfig.Actions(0).Param1
        Me.cmbParameter2.Text = iconfig.Actions(1).Param1
        ' Param2 holds the loop count for StartShow or the fader value for SetFader, as labelled
        ' by ShowAction1.
        Me.txtValue1.Text = iconfig.Actions(0).Param2
        Me.txtValue2.Text = iconfig.Actions(1).Param2
        Me.txtHint1.Text = iconfig.Actions(0).Hint
        Me.txtHint2.Text = iconfig.Actions(1).Hint
    End Sub

    ''' <summary>
    ''' Returns Nothing when there is no data or no input selected. Otherwise DigitalInputs must
    ''' hold an entry for each of the eight connector indices.
    ''' </summary>
    Private Function GetCurrentConfigItem() As TWecsNodeConfigItem
        Dim myData As TWecsNodeConfig = Me.DATA
        If myData Is Nothing Then Return Nothing
        If Me.cmbConnector.SelectedIndex = -1 Then Return Nothing

        Dim iNr As Integer = Me.cmbConnector.SelectedIndex
        Dim iconfig As TWecsNodeConfigItem = myData.DigitalInputs.Item(iNr)

        Return iconfig
    End Function

    ''' <summary>
    ''' Example: StartShow (index 1) enables parameter and value, captions the value "Loops" and
    ''' lists show names. SetFader (index 3) offers Grandmaster and four submasters with the unit
    ''' "%". StopShow and indices 4 to 9 leave only the hint enabled. At index -1 no branch matches,
    ''' so the captions reset but the enabled states stay as they were.
    ''' </summary>
    Private Sub ShowAction1()
        'Enabled/Disabled initialisieren
        Lock = True

        ' Reset on every call so the "Loops" caption does not stay behind after switching away
        ' from StartShow.
        Me.lblValue1.Text = "Value"
        Me.Label2.Text = "%"

        If Me.cmbCommand1.SelectedIndex = 0 Then
            Me.txtHint1.Enabled = False
            Me.lblCaption1.Enabled = False
            Me.cmbParameter1.Enabled = False
            Me.lblParameter1.Enabled = False
            Me.txtValue1.Enabled = False
            Me.lblValue1.Enabled = False
            ' Cleared while Lock is set, so the resulting selection change in cmbParameter1 is not
            ' written into Param1.
            Me.cmbParameter1.Items.Clear()
        ElseIf Me.cmbCommand1.SelectedIndex = 1 Then
            Me.txtHint1.Enabled = True
            Me.lblCaption1.Enabled = True
            Me.cmbParameter1.Enabled = True
            Me.lblParameter1.Enabled = True
            Me.txtValue1.Enabled = True
            Me.lblValue1.Enabled = True
            Me.lblValue1.Text = "Loops"
            Me.Label2.Text = "(0=endless)"
            Me.cmbParameter1.Items.Clear()
            Me.cmbParameter1.Items.AddRange(Tools.GetListOfShownames.ToArray)
        ElseIf Me.cmbCommand1.SelectedIndex = 2 Then
            Me.txtHint1.Enabled = True
            Me.lblCaption1.Enabled = True
            Me.cmbParameter1.Enabled = False
            Me.lblParameter1.Enabled = False
            Me.txtValue1.Enabled = False
            Me.lblValue1.Enabled = False
            Me.cmbParameter1.Items.Clear()
        ElseIf Me.cmbCommand1.SelectedIndex = 3 Then
            Me.txtHint1.Enabled = True
            Me.lblCaption1.Enabled = True
            Me.cmbParameter1.Enabled = True
            Me.lblParameter1.Enabled = True
            Me.txtValue1.Enabled = True
            Me.lblValue1.Enabled = True
            Me.cmbParameter1.Items.Clear()
            Me.cmbParameter1.Items.Add("Grandmaster")
            Me.cmbParameter1.Items.Add("Submaster1")
            Me.cmbParameter1.Items.Add("Submaster2")
            Me.cmbParameter1.Items.Add("Submaster3")
            Me.cmbParameter1.Items.Add("Submaster4")
        ElseIf Me.cmbCommand1.SelectedIndex = 4 _
            Or Me.cmbCommand1.SelectedIndex = 5 _
            Or Me.cmbCommand1.SelectedIndex = 6 _
            Or Me.cmbCommand1.SelectedIndex = 7 _
            Or Me.cmbCommand1.SelectedIndex = 8 _
            Or Me.cmbCommand1.SelectedIndex = 9 Then
            Me.txtHint1.Enabled = True
            Me.lblCaption1.Enabled = True
            Me.cmbParameter1.Enabled = False
            Me.lblParameter1.Enabled = False
            Me.txtValue1.Enabled = False
            Me.lblValue1.Enabled = False
            Me.cmbParameter1.Items.Clear()
        End If
        Lock = False
    End Sub

    ''' <summary>
    ''' Mirrors ShowAction1 for the second action, using Label3, lblValue2 and cmbParameter2.
    ''' </summary>
    Private Sub ShowAction2()
        'Enabled/Disabled initialisieren
        Lock = True

        Me.lblValue2.Text = "Value"
        Me.Label3.Text = "%"

        If Me.cmbCommand2.SelectedIndex = 0 Then
            Me.txtHint2.Enabled = False
            Me.lblCaption2.Enabled = False
            Me.cmbParameter2.Enabled = False
            Me.lblParameter2.Enabled = False
            Me.txtValue2.Enabled = False
            Me.lblValue2.Enabled = False
            Me.cmbParameter2.Items.Clear()
        ElseIf Me.cmbCommand2.SelectedIndex = 1 Then
            Me.txtHint2.Enabled = True
            Me.lblCaption2.Enabled = True
            Me.cmbParameter2.Enabled = True
            Me.lblParameter2.Enabled = True
            Me.txtValue2.Enabled = True
            Me.lblValue2.Enabled = True
            Me.lblValue2.Text = "Loops"
            Me.Label3.Text = "(0=endless)"
            Me.cmbParameter2.Items.Clear()
            Me.cmbParameter2.Items.AddRange(Tools.GetListOfShownames.ToArray)
        ElseIf Me.cmbCommand2.SelectedIndex = 2 Then
            Me.txtHint2.Enabled = True
            Me.lblCaption2.Enabled = True
            Me.cmbParameter2.Enabled = False
            Me.lblParameter2.Enabled = False
            Me.txtValue2.Enabled = False
            Me.lblValue2.Enabled = False
            Me.cmbParameter2.Items.Clear()
        ElseIf Me.cmbCommand2.SelectedIndex = 3 Then
            Me.txtHint2.Enabled = True
            Me.lblCaption2.Enabled = True
            Me.cmbParameter2.Enabled = True
            Me.lblParameter2.Enabled = True
            Me.txtValue2.Enabled = True
            Me.lblValue2.Enabled = True
            Me.cmbParameter2.Items.Clear()
            Me.cmbParameter2.Items.Add("Grandmaster")
            Me.cmbParameter2.Items.Add("Submaster1")
            Me.cmbParameter2.Items.Add("Submaster2")
            Me.cmbParameter2.Items.Add("Submaster3")
            Me.cmbParameter2.Items.Add("Submaster4")
        ElseIf Me.cmbCommand2.SelectedIndex = 4 _
            Or Me.cmbCommand2.SelectedIndex = 5 _
            Or Me.cmbCommand2.SelectedIndex = 6 _
            Or Me.cmbCommand2.SelectedIndex = 7 _
            Or Me.cmbCommand2.SelectedIndex = 8 _
            Or Me.cmbCommand2.SelectedIndex = 9 Then
            Me.txtHint2.Enabled = True
            Me.lblCaption2.Enabled = True
            Me.cmbParameter2.Enabled = False
            Me.lblParameter2.Enabled = False
            Me.txtValue2.Enabled = False
            Me.lblValue2.Enabled = False
            Me.cmbParameter2.Items.Clear()
        End If
        Lock = False
    End Sub

    Private Sub cmbAction1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCommand1.SelectedIndexChanged
        If Lock = True Then Exit Sub
        ' SelectedItem is read late-bound through the Object sender and is Nothing when the
        ' selection has been cleared.
        If sender.SelectedItem Is Nothing Then Exit Sub

        Dim iconfig As TWecsNodeConfigItem = Me.GetCurrentConfigItem()
        If iconfig Is Nothing Then Exit Sub

        ' Stores the item text, for example "SetFader", which is the same string ShowCurrentConfig
        ' later puts back into Text.
        iconfig.Actions(0).Cmd = Me.cmbCommand1.SelectedItem
        ' Only the layout is rebuilt; Param1 and Param2 keep their previous values when the
        ' command changes.
        Me.ShowAction1()
    End Sub

    Private Sub cmbAction2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCommand2.SelectedIndexChanged
        If Lock = True Then Exit Sub
        If sender.SelectedItem Is Nothing Then Exit Sub

        Dim iconfig As TWecsNodeConfigItem = Me.GetCurrentConfigItem()
        If iconfig Is Nothing Then Exit Sub

        iconfig.Actions(1).Cmd = Me.cmbCommand2.SelectedItem
        Me.ShowAction2()
    End Sub

    ''' <summary>
    ''' Validating runs when focus leaves the box, so the hint is stored then and not on each
    ''' keystroke.
    ''' </summary>
    Private Sub txtHint1_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtHint1.Validating
        Dim iconfig As TWecsNodeConfigItem = Me.GetCurrentConfigItem()
        If iconfig Is Nothing Then Exit Sub

        iconfig.Actions(0).Hint = sender.text
    End Sub

    Private Sub txtHint2_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtHint2.Validating
        Dim iconfig As TWecsNodeConfigItem = Me.GetCurrentConfigItem()
        If iconfig Is Nothing Then Exit Sub

        iconfig.Actions(1).Hint = sender.text
    End Sub

    Private Sub cmbParameter1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbParameter1.SelectedIndexChanged
        If Lock = True Then Exit Sub

        Dim iconfig As TWecsNodeConfigItem = Me.GetCurrentConfigItem()
        If iconfig Is Nothing Then Exit Sub

        ' Stores the chosen show name or fader name as Param1 of the first action.
        iconfig.Actions(0).Param1 = sender.SelectedItem
    End Sub

    Private Sub cmbParameter2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbParameter2.SelectedIndexChanged
        If Lock = True Then Exit Sub

        Dim iconfig As TWecsNodeConfigItem = Me.GetCurrentConfigItem()
        If iconfig Is Nothing Then Exit Sub

        iconfig.Actions(1).Param1 = sender.SelectedItem
    End Sub

    ''' <summary>
    ''' The value is stored as typed text; nothing here checks that it is a number.
    ''' </summary>
    Private Sub txtValue1_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtValue1.Validating
        Dim iconfig As TWecsNodeConfigItem = Me.GetCurrentConfigItem()
        If iconfig Is Nothing Then Exit Sub

        iconfig.Actions(0).Param2 = sender.text
    End Sub

    Private Sub txtValue2_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtValue2.Validating
        Dim iconfig As TWecsNodeConfigItem = Me.GetCurrentConfigItem()
        If iconfig Is Nothing Then Exit Sub

        ' Same as txtValue1_Validating, but for the second action.
        iconfig.Actions(1).Param2 = sender.text
    End Sub
End Class
