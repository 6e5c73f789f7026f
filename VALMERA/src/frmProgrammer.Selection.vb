' Keeps the programmer form's ten channel buttons in step with the engine's aggregate selection.
' When the engine reports a new selection, the selection is copied and the working set is rebuilt:
' either every selected aggregate or only the one in focus. That working set gets the engine's
' focus, its functions are merged into one paged list, and the buttons, current values and
' movement panel are redrawn. The engine event handlers attached in the constructor are detached
' again when the form closes.
Imports FennoZa

Partial Public Class frmProgrammer
    Inherits System.Windows.Forms.Form

#Region "Control Declarations"
#End Region

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        'zunächst werden alle Kanalbuttons in eine Liste übertragen
        lstChannelButton = New List(Of ChannelPresetButton)(New ChannelPresetButton() {P1, P2, P3, P4, P5, P6, P7, P8, P9, P10})

        ' The buttons are held in a fixed order, so a button's position in the list times the page
        ' number gives the function it shows.
        For Each p As ChannelPresetButton In lstChannelButton
            AddHandler p.MouseUp, AddressOf ChannelPresetButton_MouseUp
        Next

        ' The engine raises these events into this form, so the handlers must be removed in
        ' FormClosing, or the engine keeps calling a closed form.
        AddHandler Common.ENGINE.AfterSelectAggregats, AddressOf AfterSelectAggregats
        AddHandler Common.ENGINE.AfterEditScene, AddressOf Event_AfterEditScene

        ' Clearing DataSource first makes the combo rebind to the enum names, and index 0 selects
        ' the first effect type.
        cmbFX.DataSource = Nothing
        cmbFX.DataSource = [Enum].GetNames(GetType(TSlotEffect.TSlotEffectType))
        cmbFX.SelectedIndex = 0
    End Sub

    Private Sub frmProgrammer_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        RemoveHandler Common.ENGINE.AfterSelectAggregats, AddressOf AfterSelectAggregats
        RemoveHandler Common.ENGINE.AfterEditScene, AddressOf Event_AfterEditScene
        ' The lists are set to Nothing after the handlers are gone, so no engine event can reach
        ' them here.
        lstChannelButton.Clear()
        lstChannelButton = Nothing
        SelectedAgg = Nothing
        lstEditAggregats = Nothing
    End Sub

    Private Sub AfterSelectAggregats(ByVal sender As Object)
        Dim lstTemp As List(Of TWPSAggregat)
        lstTemp = Common.ENGINE.GetSelectedAggregatsOrderBySelection
        ' A new selection always starts with every aggregate in focus (index 0) and the first
        ' button page.
        AktFocusIndex = 0
        AktPage = 0

        SelectedAgg.Clear()
        SelectedAgg.AddRange(lstTemp)
        CreateSingleSelection()
    End Sub

    ''' <summary>
    ''' After a scene is opened for editing, the record button changes to an update button and
    ''' UpdateMode is set.
    ''' </summary>
    Private Sub Event_AfterEditScene(ByVal sender As Object, ByVal Scene As TEffect_Scene)
        btnRecordScene.Text = "Update Scene"
        UpdateMode = True
    End Sub

#Region "Lists and Routines"
#Region "Lists Initialization"
    Private SelectedAgg As New List(Of TWPSAggregat)
    ''' <summary>
    ''' Zero means all selected aggregates; a value n focuses SelectedAgg(n - 1) alone.
    ''' </summary>
    Private AktFocusIndex As Integer = 0
    Private lstEditAggregats As New List(Of TWPSAggregat)
    Private AktPage As Integer = 0
    Private LockCombo As Boolean = False
    Private UpdateMode As Boolean = False
    Private AktFunctionTypes As New List(Of TFunctionList)
    Private _AbsoluteValues As Boolean = False
    Private _LockPan As Boolean = False
    Private _LockTilt As Boolean = False
    Private _SwapPT As Boolean = False
    Private _InvPan As Boolean = False
    Private _InvTilt As Boolean = False
    Private _FineMode As Boolean = False
    Private FixtureOnPanTilt As New List(Of TFixture)
#End Region

#Region "Routines"
    Private Sub CreateSingleSelection()
        ' The engine's focus is cleared first, so only aggregates in the new working set end up
        ' with HasFocus set.
        lstEditAggregats.Clear()
        Common.ENGINE.ClearAggFocus()
        If AktFocusIndex = 0 Then
            'alle aggregate markieren
            lstEditAggregats.AddRange(SelectedAgg.ToArray)
        Else
            ' If the index is past the end of the selection, the working set stays empty and the
            ' buttons show no functions.
            If AktFocusIndex <= SelectedAgg.Count Then
                lstEditAggregats.Clear()
                lstEditAggregats.Add(SelectedAgg(AktFocusIndex - 1))
            End If
        End If

        For Each temp As TWPSAggregat In lstEditAggregats
            temp.HasFocus = True
        Next

        AktFunctionTypes = FilterFunctionTypes()
        ' The function list is new objects, so the remembered selection is replaced by the entry
        ' with the same name; if no entry matches, the old object stays.
        If AktSelectedFunction IsNot Nothing Then
            For Each ftyp As TFunctionList In AktFunctionTypes
                If ftyp.FunktionName = AktSelectedFunction.FunktionName Then
                    AktSelectedFunction = ftyp
                    Exit For
                End If
            Next
        End If

        ShowFunctionButtons()
        ShowCurrentValues()
        ExtractPanTiltFixtures()
        pMovement.Refresh()
    End Sub

    Private Function FilterFunctionTypes() As List(Of TFunctionList)
        Dim ret As New List(Of TFunctionList)
        Dim fname As String

        For Each temp As TWPSAggregat In lstEditAggregats
            For Each fix As TFixture In temp.TempListFixtures
                For Each para As TParameter In fix.Parameters
                    For Each f As TFunction In para.Functions
                        ' The key is the function name plus the parameter index. Two fixtures with
                        ' "Dimmer" on parameter 1 become one entry "Dimmer1" with Count 2.
                        fname = f.Name & para.ParameterIndex
                        Dim e As Boolean = False
                        For Each tfunc As TFunctionList In ret
                            If tfunc.FunktionName = fname Then
                                tfunc.Count += 1
                                e = True
                                Exit For
                            End If
                        Next
                        If Not e Then
                            Dim tfunc As New TFunctionList
                            tfunc.FunktionName = fname
                            tfunc.Count = 1
                            ' Only the UID of the first function with this key is kept, and its
                            ' slot value then stands for the whole group.
                            tfunc.UID = f.UID
                            ret.Add(tfunc)
                        End If
                    Next
                Next
            Next
        Next

        Return ret
    End Function

    Private Sub ShowFunctionButtons()
        For Each p As ChannelPresetButton In lstChannelButton
            Dim index As Integer = lstChannelButton.IndexOf(p)
            ' With ten buttons, P3 (index 2) on page 1 shows function 12; buttons past the end of
            ' the list are disabled and show "---".
            Dim realindex As Integer = index + AktPage * lstChannelButton.Count

            If realindex <= AktFunctionTypes.Count - 1 Then
                p.Text1 = AktFunctionTypes(realindex).FunktionName
                p.Enabled = True
                'Werte hier eintragen

                Dim slot As TSlotValue
                slot = Common.ENGINE.CHASER.Programmer_GetSlot(AktFunctionTypes(realindex).UID)
                If slot IsNot Nothing Then
                    ' Text2 changes only if one of the two display modes is checked; otherwise it
                    ' keeps its previous text.
                    If rbPercent.Checked Then
                        p.Text2 = Format(slot.ToPercent, "0.0")
                    End If
                    If rbDMX.Checked Then
                        p.Text2 = CStr(slot.ToDMX)
                    End If

                    p.Checked = slot.Selected
                    p.Selected = False

                    Dim fkt As TFunction = Common.ENGINE.CHANNELLIST.PFunction(AktFunctionTypes(realindex).UID)
                    If fkt IsNot Nothing Then 'nur bei masterslider nicht immer nothing!
                        If AktSelectedFunction IsNot Nothing Then
                            Dim para As TParameter = Common.ENGINE.CHANNELLIST.Parameter(fkt.UID)
                            ' The button is marked as selected when its function matches the
                            ' remembered function by the same name-plus-index key.
                            If AktSelectedFunction.FunktionName = fkt.Name & para.ParameterIndex Then
                                p.Selected = True
                            End If
                        End If

                        ' The preset image is found from the slot's current DMX value.
                        Dim preset As TPreset = fkt.GetPreset(slot.ToDMX)
                        If preset IsNot Nothing Then
                            p.PresetImage = preset.ContentImage
                        Else
                            p.PresetImage = Nothing
                        End If
                    Else
                        p.PresetImage = Nothing
                    End If
                Else
                    ' Without a programmer slot, the button still shows the function name, but its
                    ' check, selection and image are reset.
                    p.Checked = False
                    p.PresetImage = Nothing
                    p.Selected = False
                End If
            Else
                p.Text1 = ""
                p.Text2 = "---"
                p.Enabled = False
                p.Checked = False
                p.Selected = False
                p.PresetImage = Nothing
            End If
        Next

    End Sub

#End Region
#End Region

End Class
