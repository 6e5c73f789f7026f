' Keeps a current slot and a pending slot for each channel UID in two arrays and turns them into a
' faded, effect-shaped output value. FadeTo queues a pending slot under a lock on Next_Slots.
' GetValue creates a default slot when needed and calls CheckNextSlot to promote a pending slot
' that is due. It then interpolates linearly from ValueStart to ValueEnd and passes the result
' through the slot's Effect. The Programmer methods edit Akt_Slots directly, and
' Programmer_UpdateScene does nothing until Programmer_SetEditSceneToEdit has stored a scene.
Imports FennoZa

Public Class TWPSChaser
    ''' <summary>
    ''' Both arrays cover indexes 0 to 65535, so every UID passed in must lie in that range or the
    ''' array access throws.
    ''' </summary>
    Private Akt_Slots(65535) As TSlotValue
    Private Next_Slots(65535) As TSlotValue
    Private _Engine As TEngine

    Public Sub New(ByVal mEngine As TEngine)
        _Engine = mEngine
    End Sub

#Region "SetRecorder Werte"
    ''' <summary>
    ''' The fade length is FadeTime * InFadePoint. For example, ValueStart 0, ValueEnd 1, FadeTime
    ''' 2000 and InFadePoint 0.5 give a length of 1000, so 250 time units after StartTime ValueNow
    ''' is 0.25.
    ''' </summary>
    Public Function GetValue(ByVal UID As Integer, ByVal DefaultHome As Single, ByVal CurrentTime As Double, ByVal IsSnap As Boolean) As Single

        If Akt_Slots(UID) Is Nothing Then
            Akt_Slots(UID) = New TSlotValue(UID)
            Akt_Slots(UID).ValueNow = DefaultHome
            Akt_Slots(UID).ValueStart = DefaultHome
            Akt_Slots(UID).ValueEnd = DefaultHome
            Akt_Slots(UID).StartTime = CurrentTime
        End If

        CheckNextSlot(UID, CurrentTime)
        If Akt_Slots(UID) Is Nothing Then Return 0

        With Akt_Slots(UID)
            Dim FadeTime As Double = Akt_Slots(UID).FadeTime
            ' A snap makes DifferenceInTime 0, so the else branch sets ValueNow straight to
            ' ValueEnd.
            If IsSnap = True Then FadeTime = 0.0

            Dim DifferenceInTime As Double = FadeTime * .InFadePoint 'Zeitdauer zwischen Start und Ende festlegen
            If DifferenceInTime <= 0 Then DifferenceInTime = 0
            Dim StartTime As Double = .StartTime
            If CurrentTime < StartTime Then Return 0 'Abbruch, da Startzeit noch nicht erreicht.

            Dim TimeBetweenStart As Double = CurrentTime - StartTime 'Zeitdifferenz berechnen
            ' Clamping the elapsed time keeps the interpolation from overshooting ValueEnd once
            ' the fade is over.
            If TimeBetweenStart > DifferenceInTime Then TimeBetweenStart = DifferenceInTime 'Maximum begrenzen

            If DifferenceInTime > 0 And TimeBetweenStart < DifferenceInTime Then 'Obere Begrenzung 
                .ValueNow = (.ValueEnd - .ValueStart) / DifferenceInTime * TimeBetweenStart + .ValueStart 'An Position nach Zeit den neuen Fadewert berechnen
            Else
                .ValueNow = .ValueEnd
            End If

            ' While fading in, the effect start follows the slot's StartTime; an outfade leaves
            ' the earlier EffectStartTime unchanged.
            If .IsOutfade = False Then
                .EffectStartTime = StartTime

            Else

            End If

            Dim Value As Single = .ValueNow
            ' The caller receives the effect's output, not ValueNow, so this line needs .Effect to
            ' be set.
            Dim FXValue As Single = .Effect.GetCurrentValue(StartTime, CurrentTime, DifferenceInTime, Value, .SelectionOrder, .IsOutfade, .EffectStartTime)

            Return FXValue
        End With
    End Function

    ''' <summary>
    ''' Faded zu einem neuen Wert
    ''' </summary>
    ''' <param name="UID"></param>
    ''' <param name="v">Der neue Wert</param>
    ''' <param name="StartTime">Zeit, zu welchem Zeitpunkt das Signal umgestellt werden soll. Gewöhnlich die aktuelle SystemTime</param>
    ''' <param name="FadeTime">Überblendzeit in Millisekunden.</param>
    ''' <remarks></remarks>
    Public Sub FadeTo(ByVal UID As Integer, ByVal v As TSlotValue, ByVal StartTime As Double, ByVal FadeTime As Double)
        ' CheckNextSlot reads and clears entries under the same lock. A second call for the same
        ' UID before the first is due replaces the queued slot.
        SyncLock Next_Slots
            Next_Slots(UID) = v.Clone
            Next_Slots(UID).StartTime = StartTime
            Next_Slots(UID).FadeTime = FadeTime
        End SyncLock
    End Sub

    ''' <summary>
    ''' Promotion happens only once CurrentTime reaches the pending StartTime; until then the
    ''' current slot keeps running.
    ''' </summary>
    Private Sub CheckNextSlot(ByVal UID As Integer, ByVal CurrentTime As Double)
        SyncLock Next_Slots

            If Next_Slots(UID) Is Nothing Then Exit Sub
            If CurrentTime >= Next_Slots(UID).StartTime Then
                'Zeit ist erreicht!
                Dim ValueNow As Single = Akt_Slots(UID).ValueNow

                If Akt_Slots(UID) Is Nothing Then Akt_Slots(UID) = New TSlotValue(UID)
                Dim EffectStartTime As Double = Akt_Slots(UID).EffectStartTime
                ' The existing effect object is carried over, and only its parameters that differ
                ' are copied from the pending effect below.
                Dim OldEff As TSlotEffect = Akt_Slots(UID).Effect
                Akt_Slots(UID) = Next_Slots(UID).Clone
                Akt_Slots(UID).Effect = OldEff

                'Effekte durchsehen, ob sich irgendwas geändert hat. Wenn ja, übernehmen
                If Next_Slots(UID).Effect IsNot Nothing And OldEff IsNot Nothing Then
                    With Akt_Slots(UID).Effect
                        Dim N As TSlotEffect = Next_Slots(UID).Effect

                        If Not .NumWaves = N.NumWaves Then .NumWaves = N.NumWaves
                        If Not .Phase = N.Phase Then .Phase = N.Phase
                        If Not .RpM = N.RpM Then .RpM = N.RpM
                        If Not .Offset = N.Offset Then .Offset = N.Offset
                        If Not .Amplitude = N.Amplitude Then .Amplitude = N.Amplitude

                        ' The effect start time is taken from the pending slot only when the
                        ' effect type changes; otherwise the running effect keeps its phase.
                        If Not .FXType = N.FXType Then
                            .FXType = N.FXType
                            EffectStartTime = Next_Slots(UID).EffectStartTime
                        End If
                        Akt_Slots(UID).EffectStartTime = EffectStartTime
                    End With
                End If

                ' The new fade starts from the level already reached, so switching mid-fade causes
                ' no jump.
                Akt_Slots(UID).ValueStart = ValueNow
                Next_Slots(UID) = Nothing
            End If
        End SyncLock
    End Sub

#End Region


#Region "Programmer / Scene Edit"
    ''' <summary>
    ''' With no current slot, a fresh slot is built from the channel's Home scaled by 1/255 (Home
    ''' 255 gives 1.0, Home 128 gives about 0.502). It is not stored, and Nothing comes back if the
    ''' channel list has no function for the UID.
    ''' </summary>
    Public Function Programmer_GetSlot(ByVal UID As Integer) As TSlotValue
        If Akt_Slots(UID) Is Nothing Then
            Dim f As TFunction = _Engine.CHANNELLIST.PFunction(UID)
            If f Is Nothing Then Return Nothing

            Dim t As New TSlotValue(UID)
            t.SetProgrammerValue(1 / 255 * f.Home)
            t.DataChanged = False

            Return t
        Else
            Return Akt_Slots(UID)
        End If

    End Function

    Private Edit_MemOriginalScene As TEffect_Scene
    Private Edit_MemCloneScene As TEffect_Scene

    ''' <summary>
    ''' The original scene is kept for write-back while a clone is loaded into the programmer. The
    ''' aggregate index is rebuilt from SelectionOrder, so 0.5 gives 180.
    ''' </summary>
    Public Sub Programmer_SetEditSceneToEdit(ByVal SceneToEdit As TEffect_Scene)
        Edit_MemOriginalScene = SceneToEdit
        Edit_MemCloneScene = SceneToEdit.Clone

        For Each s As TSlotValue In Edit_MemCloneScene.Values
            'Slot in Programmer puschen
            Common.ENGINE.CHASER.Programmer_SetSlot(s)
            Common.ENGINE.CHASER.Programmer_SelectSlot(s.UID, True)

            'Selectionsindex zurückersetzen
            Dim Aggr As TWPSAggregat = Tools.FindAggregatByFunction(s.UID)
            If Aggr IsNot Nothing Then
                Aggr.Selected = True
                Aggr.SelectedIndex = Int(360 * s.SelectionOrder)
            End If
        Next
        Common.ENGINE.Raise_AfterEditScene(Me, Edit_MemCloneScene)
    End Sub

    ''' <summary>
    ''' The values are replaced inside the original scene object, so holders of that reference see
    ''' the edit.
    ''' </summary>
    Public Sub Programmer_UpdateScene()
        If Edit_MemOriginalScene Is Nothing Then Exit Sub
        Dim temp As TEffect_Scene = Programmer_CreateScene()

        Edit_MemOriginalScene.Values.Clear()
        For Each v As TSlotValue In temp.Values
            Edit_MemOriginalScene.Values.Add(v.Clone)
        Next
    End Sub

    ''' <summary>
    ''' The given object itself becomes the current slot, and its timing restarts at the engine's
    ''' system time.
    ''' </summary>
    Public Sub Programmer_SetSlot(ByVal s As TSlotValue)
        Dim UID As Integer = s.UID
        Akt_Slots(UID) = s
        Akt_Slots(UID).StartTime = _Engine.SYSTIME
    End Sub

    Public Sub Programmer_ReleaseSlot(ByVal UID As Integer)
        Akt_Slots(UID) = Nothing

        ' Clearing first makes Programmer_GetSlot return a new home-value slot, or Nothing when
        ' the channel has no function.
        Akt_Slots(UID) = Programmer_GetSlot(UID)
    End Sub

    ''' <summary>
    ''' The first pass finds the largest SelectedIndex among aggregates of selected slots. The
    ''' second pass scales each slot's index by it, so indexes 90 and 180 give SelectionOrder 0.5
    ''' and 1.0.
    ''' </summary>
    Public Function Programmer_CreateScene() As TBaseEffect
        Dim gSelAggregats As New List(Of TWPSAggregat)
        Dim maxSel As Integer = 0

        For x% = 0 To 65535
            If Akt_Slots(x) IsNot Nothing Then
                If Akt_Slots(x).Selected = True Then
                    Dim Aggr As TWPSAggregat = Tools.FindAggregatByFunction(x)
                    If Aggr IsNot Nothing Then
                        If gSelAggregats.IndexOf(Aggr) = -1 Then gSelAggregats.Add(Aggr)
                        If Aggr.SelectedIndex > maxSel Then maxSel = Aggr.SelectedIndex
                    End If
                End If
            End If
        Next
        ' This avoids a division by zero when every index is 0; all SelectionOrder values are then
        ' 0.
        If maxSel = 0 Then maxSel = 1

        Dim s As New TEffect_Scene


        For x As Integer = 0 To 65535
            If Akt_Slots(x) IsNot Nothing Then
                If Akt_Slots(x).Selected = True Then
                    Dim Aggr As TWPSAggregat = Tools.FindAggregatByFunction(Akt_Slots(x).UID)
                    If Aggr IsNot Nothing Then
                        Dim sl As TSlotValue = CType(Akt_Slots(x).Clone, TSlotValue)
                        ' Selected slots with no aggregate are left out of the scene.
                        sl.SelectionOrder = 1 / maxSel * Aggr.SelectedIndex
                        s.Values.Add(sl)
                    End If
                End If
            End If
        Next

        s.RestoreBufferIndex()
        s.Delaytime = 1
        Return s
    End Function

    Public Sub Programmer_SelectSlot(ByVal UID As Integer, ByVal selected As Boolean)
        Dim s As TSlotValue = Programmer_GetSlot(UID)
        If s Is Nothing = True Then Exit Sub
        ' Storing the generated home slot lets the selection flag persist; otherwise it would be
        ' set on a temporary object.
        If Akt_Slots(UID) Is Nothing Then Akt_Slots(UID) = s
        s.Selected = selected
    End Sub

    Public Function Programmer_IsSlotSelected(ByVal UID As Integer) As Boolean
        ' For a UID with no current slot, the answer is the Selected value of a freshly built
        ' slot.
        Dim s As TSlotValue = Programmer_GetSlot(UID)
        If s Is Nothing Then Return False
        Return s.Selected
    End Function

    Public Sub Programmer_ClearAll()
        'Alle Slots löschen
        For sl% = 0 To 65535
            ' Only existing slots are reset to home values. Channels without a function end up as
            ' Nothing.
            If Akt_Slots(sl) IsNot Nothing Then
                Akt_Slots(sl) = Nothing

                Akt_Slots(sl) = Programmer_GetSlot(sl)
            End If
        Next
    End Sub

    Public Sub Programmer_SyncAll()
        Dim SysTime As Double = _Engine.SYSTIME

        For x As Integer = 0 To 65535
            ' Giving every slot the same start time restarts all fades and effects in step.
            If Akt_Slots(x) IsNot Nothing Then Akt_Slots(x).StartTime = SysTime
        Next
    End Sub
#End Region
End Class
