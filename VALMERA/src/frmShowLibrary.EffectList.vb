' Browses a library of effects arranged as a tree of groups and edits the selected fixtures'
' function list. ShowItems rebuilds ListView1 from the current group AktGroup: first its child
' groups, then every effect in PROJECT.Effects whose ParentGUID equals that group's GUID.
' Double-click, btnUp and drag-drop change AktGroup or ParentGUID and then call ShowItems.
' LastItem is set by the mouse handlers and read by the context-menu and keyboard actions.
' AfterSelectionChange fills ListView2 with function names and keeps LastFunctionName, which the
' selection handler updates.
Imports FennoZa

Partial Public Class frmShowLibrary
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Asks once, then handles every selected item. A group is detached from its parent, and the
    ''' effects directly under it are removed. An effect is removed from the library and from all
    ''' sequence blocks, and for audio, WDS-file and sequence effects the backing file may be
    ''' deleted. ShowItems rebuilds the list at the end.
    ''' </summary>
    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem.Click
        Dim IsError As Boolean = False
        ' LastItem comes from MouseDown or the right-click handler and is Nothing when the click
        ' hit empty space.
        If LastItem Is Nothing Then Exit Sub

        If MsgBox("Delete selected Item?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub

        For Each it As ListViewItem In ListView1.SelectedItems
            If TypeOf (it.Tag) Is TWPSEffectGroups Then
                Dim CurrentG As TWPSEffectGroups = it.Tag

                ' A group counts as non-empty when HasGroupAnyEffect reports effects in it or it
                ' has at least one subgroup.
                If HasGroupAnyEffect(CurrentG) Or CurrentG.ChildGroups.Count > 0 Then
                    If MsgBox("The group folder is not empty! Please delete the content first.", MsgBoxStyle.Question) <> MsgBoxResult.Yes Then Exit Sub
                End If

                ' Unlinking from the parent's ChildGroups removes the group from the tree that
                ' ShowItems, btnUp and FindGroupFromEffect walk.
                Dim newParent As TWPSEffectGroups = CurrentG.Parent
                newParent.ChildGroups.Remove(CurrentG)
                'Effekt löschen
                Dim lstEffectsToRemove = New List(Of TBaseEffect)
                For Each effect In PROJECT.Effects
                    If effect.ParentGUID = CurrentG.GUID Then
                        lstEffectsToRemove.Add(effect)
                    End If
                Next
                For Each effect In lstEffectsToRemove
                    PROJECT.Effects.Remove(effect)
                Next
            Else
                ' Any tag that is not a group is treated as an effect from here on.
                Dim CurrentE As TBaseEffect = it.Tag
                Dim IsSuccess As Boolean = True
                ' The check compares object references in sequence blocks. Answering No only skips
                ' this effect, and the loop goes on with the next selected item.
                If CheckEffectInExistSequence(CurrentE) Then
                    If MsgBox("This effect is existing in one or more sequences. Delete from library and all sequences?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                        IsSuccess = False
                    End If
                End If

                If IsSuccess Then
                    ' DeleteEffect removes the effect from PROJECT.Effects and from every
                    ' sequence, then raises the refresh.
                    DeleteEffect(CurrentE)
                    ListView1.Items.Remove(LastItem)
                    LastItem = Nothing
                    'Musikdatei weg?
                    Try
                        If TypeOf (CurrentE) Is TEffect_Audio Then
                            ' A file is deleted and the project saved only when
                            ' checkIfEffectHasACopy finds no other object linked to the same file.
                            If Not checkIfEffectHasACopy(CurrentE) Then
                                Dim audioEffect As TEffect_Audio = CurrentE
                                MsgBox("Audio file removed! Project is updated.", MsgBoxStyle.Question)
                                IO.File.Delete(audioEffect.AudioFilename)
                                Common.Project_Save()
                            Else
                                If MsgBox("One other object is also linked to the audio file. The audio file will not deleted!", MsgBoxStyle.Question) <> MsgBoxResult.Yes Then
                                    IsSuccess = False
                                End If
                            End If
                        End If

                        If TypeOf (CurrentE) Is TEffect_WDSFile Then
                            If Not checkIfEffectHasACopy(CurrentE) Then
                                Dim wdsEffect As TEffect_WDSFile = CurrentE
                                MsgBox("WDS-File file removed! Project is updated.", MsgBoxStyle.Question)
                                IO.File.Delete(wdsEffect.Filename)
                                Common.Project_Save()
                            Else
                                If MsgBox("One other object is also linked to the wds file. The wds file will not deleted!", MsgBoxStyle.Question) <> MsgBoxResult.Yes Then
                                    IsSuccess = False
                                End If
                            End If
                        End If

                        If TypeOf (CurrentE) Is TEffect_Sequence Then
                            If Not checkIfEffectHasACopy(CurrentE) Then
                                Dim seq As TEffect_Sequence = CurrentE
                                ' The path is the project folder, a separator, the sequence name
                                ' and ".wds". For example, folder Show and name Intro give
                                ' Show\Intro.wds on Windows. Unlike the audio and WDS branches,
                                ' this branch does not call Project_Save.
                                Dim FN As String = IO.Path.GetFullPath(ENGINE.CurrentProjectPath.FullName) & IO.Path.DirectorySeparatorChar & seq.Name & ".wds"
                                IO.File.Delete(FN)
                            End If
                        End If

                    Catch ex As Exception

                    End Try
                End If
            End If
        Next

        ShowItems()
    End Sub

    ''' <summary>
    ''' Scans only the TEffect_Sequence entries of PROJECT.Effects and returns True at the first
    ''' block whose Effect is the very same object as FF. Returns False when there are no sequences
    ''' or no such block.
    ''' </summary>
    Private Function CheckEffectInExistSequence(ByVal FF As TBaseEffect) As Boolean
        For Each effect In PROJECT.Effects
            If TypeOf (effect) Is TEffect_Sequence Then
                Dim seq As TEffect_Sequence = effect

                For Each block In seq.Blocks
                    If block.Effect Is FF Then
                        Return True
                    End If
                Next
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Removes the effect from the project list, then strips every block that references it from
    ''' each sequence. A sequence holding the effect several times loses all those blocks. Blocks
    ''' are gathered in lstToDelete before removal so that seq.Blocks is not changed while it is
    ''' being enumerated.
    ''' </summary>
    Private Sub DeleteEffect(EffectToDelete As TBaseEffect)
        PROJECT.Effects.Remove(EffectToDelete)
        For Each effect In PROJECT.Effects
            If TypeOf (effect) Is TEffect_Sequence Then
                Dim seq As TEffect_Sequence = effect
                Dim lstToDelete As New List(Of TEffect_Sequence.TBlock)
                For Each block In seq.Blocks
                    If block.Effect Is EffectToDelete Then
                        lstToDelete.Add(block)
                    End If
                Next
                For Each item In lstToDelete
                    seq.Blocks.Remove(item)
                Next
            End If
        Next

        ' Raised once, after all sequences are updated, with this form as the sender.
        ENGINE.Raise_RefreshAllViews(Me)
    End Sub

    ''' <summary>
    ''' Renames the item under LastItem. Groups are renamed directly, year plans are left alone, and
    ''' other effects go through InputBox with CAN_EDIT set to False for audio and sequence effects
    ''' and True otherwise.
    ''' </summary>
    Private Sub RenameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RenameToolStripMenuItem.Click
        If LastItem Is Nothing Then Exit Sub

        If TypeOf (LastItem.Tag) Is TWPSEffectGroups Then 'Ablegemine
            Dim CurrentG As TWPSEffectGroups = LastItem.Tag
            Dim a As String = InputBox("Insert new Name", True, "", CurrentG.Name)
            ' An empty answer aborts, so a group name is never set to "".
            If a = "" Then Exit Sub
            CurrentG.Name = a
            LastItem.Text = a

        ElseIf TypeOf (LastItem.Tag) Is TYearplan Then
            'NIX
        Else
            Dim CurrentE As TBaseEffect = LastItem.Tag
            Dim CAN_EDIT As Boolean = True

            If TypeOf (CurrentE) Is TEffect_Audio Then
                CAN_EDIT = False
            End If

            If TypeOf (CurrentE) Is TEffect_Sequence Then
                CAN_EDIT = False
            End If

            Dim a As String = InputBox("Insert new Name", CAN_EDIT, "", CurrentE.Name)
            ' An empty answer leaves the effect's name and the list text unchanged.
            If a = "" Then Exit Sub
            CurrentE.Name = a
            LastItem.Text = a
        End If
    End Sub

    ''' <summary>
    ''' Only scenes are passed to the programmer for editing. The after-select and refresh events
    ''' are raised for every non-empty LastItem, whatever its type.
    ''' </summary>
    Private Sub EditToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditToolStripMenuItem.Click
        If LastItem Is Nothing Then Exit Sub
        If TypeOf (LastItem.Tag) Is TEffect_Scene Then
            Dim ES As TEffect_Scene = LastItem.Tag
            ENGINE.CHASER.Programmer_SetEditSceneToEdit(ES)
        End If

        ENGINE.Raise_AfterSelect(Me)
        ENGINE.Raise_RefreshAllViews(Me)
    End Sub

    ''' <summary>
    ''' Depth-first search that checks StartGroup before its children, in their list order, and
    ''' returns the first group whose GUID matches. Returns Nothing when nothing in the subtree
    ''' matches.
    ''' </summary>
    Private Function FindGroupFromEffect(ByVal EffectGroupGUID As String, ByVal StartGroup As TWPSEffectGroups) As TWPSEffectGroups
        If StartGroup.GUID = EffectGroupGUID Then Return StartGroup
        For Each g In StartGroup.ChildGroups
            Dim newG = FindGroupFromEffect(EffectGroupGUID, g)
            If Not newG Is Nothing Then Return newG
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Clears both the items and the columns, then adds one "Name" column as wide as the list. With
    ''' no current group the list stays empty. Groups are added before effects, so they appear first
    ''' unless column sorting has been switched on.
    ''' </summary>
    Private Sub ShowItems()
        ListView1.Items.Clear()
        ListView1.Columns.Clear()
        ListView1.Columns.Add("Name", ListView1.Width)
        If AktGroup Is Nothing Then Exit Sub

        For Each grp In AktGroup.ChildGroups
            ' The second argument of Items.Add is an image key, and each group supplies its own
            ' ImageRessourceName.
            Dim a = ListView1.Items.Add(grp.Name, grp.ImageRessourceName)
            a.Tag = grp
        Next

        For Each Effect In PROJECT.Effects
            If Effect.ParentGUID = AktGroup.GUID Then
                ' The icon key is picked by type. Each later If overwrites an earlier one, so an
                ' object matching several checks gets the last key, and an unmatched type keeps ""
                ' and has no image.
                Dim NAME As String = ""

                If TypeOf (Effect) Is TEffect_Scene Then NAME = "scene"
                If TypeOf (Effect) Is TEffect_Sequence Then NAME = "sequence"
                If TypeOf (Effect) Is TEffect_Audio Then NAME = "music"

                If TypeOf (Effect) Is TDayplan Then NAME = "dayplan"
                If TypeOf (Effect) Is TWeekplan Then NAME = "weekplan"
                If TypeOf (Effect) Is TYearplan Then NAME = "yearplan"
                If TypeOf (Effect) Is TEffect_WDSFile Then NAME = "assesories"

                Dim a = ListView1.Items.Add(Effect.Name, NAME)
                a.Tag = Effect
            End If
        Next
    End Sub


    Private Sub IconsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IconsToolStripMenuItem.Click
        ListView1.View = View.LargeIcon
    End Sub

    Private Sub ListToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListToolStripMenuItem.Click
        ListView1.View = View.Details
    End Sub

    ''' <summary>
    ''' Each column click moves the sort order through the cycle Ascending, Descending, None, then
    ''' back to Ascending.
    ''' </summary>
    Private Sub ListView1_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView1.ColumnClick
        If ListView1.Sorting = SortOrder.Ascending Then
            ListView1.Sorting = SortOrder.Descending
        ElseIf ListView1.Sorting = SortOrder.Descending Then
            ListView1.Sorting = SortOrder.None
        ElseIf ListView1.Sorting = SortOrder.None Then
            ListView1.Sorting = SortOrder.Ascending
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking a group makes it the current group and redraws the list. Double-clicking a
    ''' scene runs it at ENGINE.SYSTIME, and other item types do nothing.
    ''' </summary>
    Private Sub ListView1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseDoubleClick
        Dim li = ListView1.GetItemAt(e.X, e.Y)
        If Not li Is Nothing Then
            If TypeOf (li.Tag) Is TWPSEffectGroups Then
                AktGroup = li.Tag
                ShowItems()
            ElseIf TypeOf (li.Tag) Is TEffect_Scene Then
                ENGINE.Effect_Execute(ENGINE.SYSTIME, li.Tag)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the press point as the origin that MouseMove measures from, and stores the item under
    ''' the pointer, or Nothing, as LastItem.
    ''' </summary>
    Private Sub ListView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseDown
        memX = e.X
        memY = e.Y

        Dim li = ListView1.GetItemAt(e.X, e.Y)
        LastItem = li
    End Sub

    ''' <summary>
    ''' A drag starts only while the left button is held over an item that is not a group and the
    ''' pointer has moved more than 5 pixels from the press point. For example, a move of 3 right
    ''' and 4 down gives sqrt(9+16) = 5, which does not start a drag, while 4 and 4 gives about
    ''' 5.66, which does.
    ''' </summary>
    Private Sub ListView1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseMove
        If (e.Button = Windows.Forms.MouseButtons.Left And Not LastItem Is Nothing) Then
            Dim diff_X As Integer = e.X - memX
            Dim diff_Y As Integer = e.Y - memY

            Dim MovingValue As Single = Math.Sqrt(diff_X ^ 2 + diff_Y ^ 2)

            If MovingValue > 5 And Not TypeOf (LastItem.Tag) Is TWPSEffectGroups Then
                ' The ListViewItem itself is the drag payload that DragEnter, DragOver and
                ' DragDrop test for with GetDataPresent(GetType(ListViewItem)).
                Me.ListView1.DoDragDrop(LastItem, DragDropEffects.Move Or DragDropEffects.Copy)
            End If
        End If
    End Sub

    ''' <summary>
    ''' On a right click, the menu entries are set for what lies under the pointer, then LastItem is
    ''' updated and CM1 is shown. Empty space allows creating scenes and groups, and allows paste
    ''' only when Clipboard_Item is set. An item allows delete and rename, allows copy unless it is
    ''' a year plan, and allows edit only for scenes.
    ''' </summary>
    Private Sub ListView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim LI = ListView1.GetItemAt(e.X, e.Y)

            If LI Is Nothing Then
                CopyToolStripMenuItem.Enabled = False
                DeleteToolStripMenuItem.Enabled = False
                RenameToolStripMenuItem.Enabled = False
                EditToolStripMenuItem.Enabled = False
                CreateSceneToolStripMenuItem.Enabled = True
                CreateNewGroupToolStripMenuItem.Enabled = True
                EffectStartToolStripMenuItem.Enabled = False
                EffectStopToolStripMenuItem.Enabled = False

                If Clipboard_Item IsNot Nothing Then
                    PasteToolStripMenuItem.Enabled = True
                Else
                    PasteToolStripMenuItem.Enabled = False
                End If

            Else

                If Not TypeOf (LI.Tag) Is TYearplan Then
                    CopyToolStripMenuItem.Enabled = True

                Else
                    CopyToolStripMenuItem.Enabled = False
                End If
                DeleteToolStripMenuItem.Enabled = True
                RenameToolStripMenuItem.Enabled = True
                If TypeOf (LI.Tag) Is TEffect_Scene Then
                    EditToolStripMenuItem.Enabled = True
                Else
                    EditToolStripMenuItem.Enabled = False
                End If

                CreateSceneToolStripMenuItem.Enabled = False
                CreateNewGroupToolStripMenuItem.Enabled = False
                EffectStartToolStripMenuItem.Enabled = True
                EffectStopToolStripMenuItem.Enabled = True

                PasteToolStripMenuItem.Enabled = False

                ' Groups switch edit, start and stop off again after the general item settings
                ' above.
                Dim X = LI.Tag
                If TypeOf (X) Is TWPSEffectGroups Then
                    EditToolStripMenuItem.Enabled = False
                    EffectStartToolStripMenuItem.Enabled = False
                    EffectStopToolStripMenuItem.Enabled = False
                End If

            End If

            LastItem = LI
            CM1.Show(MousePosition)
        End If
    End Sub

    ''' <summary>
    ''' Only drags that carry a ListViewItem get a Move effect on entry. Other data leaves e.Effect
    ''' untouched.
    ''' </summary>
    Private Sub ListView1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListView1.DragEnter
        If e.Data.GetDataPresent(GetType(ListViewItem)) Then
            If (e.AllowedEffect And DragDropEffects.Move = DragDropEffects.Move) Then
                e.Effect = DragDropEffects.Move
            End If
        End If
    End Sub

    ''' <summary>
    ''' Event coordinates are screen-based, so they are converted to client coordinates before the
    ''' hit test. A drop is allowed only over a group item, and empty space or an effect item gives
    ''' None.
    ''' </summary>
    Private Sub ListView1_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListView1.DragOver
        If e.Data.GetDataPresent(GetType(ListViewItem)) Then
            Dim pnt As Point = ListView1.PointToClient(New Point(e.X, e.Y))
            Dim NewParent = ListView1.GetItemAt(pnt.X, pnt.Y)
            If Not NewParent Is Nothing Then
                Dim X = NewParent.Tag
                If TypeOf (X) Is TWPSEffectGroups Then
                    If (e.AllowedEffect And DragDropEffects.Move = DragDropEffects.Move) Then
                        e.Effect = DragDropEffects.Move
                    Else
                        e.Effect = DragDropEffects.None
                    End If
                Else
                    e.Effect = DragDropEffects.None
                End If
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    ''' <summary>
    ''' Dropping onto a group changes only the ParentGUID of each selected tag that is a
    ''' TBaseEffect. Nothing in PROJECT.Effects is reordered. ShowItems runs even when the drop
    ''' missed, so moved effects disappear from the current view.
    ''' </summary>
    Private Sub ListView1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListView1.DragDrop
        If e.Data.GetDataPresent(GetType(ListViewItem)) Then
            Dim pnt As Point = ListView1.PointToClient(New Point(e.X, e.Y))
            Dim NewParent = ListView1.GetItemAt(pnt.X, pnt.Y)
            If Not NewParent Is Nothing Then
                Dim X = NewParent.Tag
                If TypeOf (X) Is TWPSEffectGroups Then
                    Dim newP As TWPSEffectGroups = X

                    For Each li As ListViewItem In ListView1.SelectedItems
                        If Not li.Tag Is Nothing Then
                            If TypeOf (li.Tag) Is TBaseEffect Then
                                Dim eff As TBaseEffect = li.Tag
                                eff.ParentGUID = newP.GUID
                            End If
                        End If
                    Next
                End If

            End If
        End If

        ShowItems()
    End Sub

    ''' <summary>
    ''' The root group has Parent Nothing, so going up stops there. AktGroup itself must already be
    ''' set.
    ''' </summary>
    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        If Not AktGroup.Parent Is Nothing Then
            AktGroup = AktGroup.Parent
            ShowItems()
        End If
    End Sub

    ''' <summary>
    ''' Runs the item at the engine's current time. It relies on LastItem, which the right-click
    ''' handler sets before the menu opens.
    ''' </summary>
    Private Sub EffectStartToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EffectStartToolStripMenuItem.Click
        If TypeOf (LastItem.Tag) Is TBaseEffect Then
            ENGINE.Effect_Execute(ENGINE.SYSTIME, LastItem.Tag)
        End If
    End Sub

    ''' <summary>
    ''' Ctrl+C, Ctrl+V and Delete call the menu handlers with Nothing arguments. Those handlers use
    ''' only LastItem and the current selection, not their parameters.
    ''' </summary>
    Private Sub ListView1_KeyDown(sender As Object, e As KeyEventArgs) Handles ListView1.KeyDown
        If My.Computer.Keyboard.CtrlKeyDown And e.KeyCode = Keys.C Then
            Debug.Print("Copy")
            CopyToolStripMenuItem_Click(Nothing, Nothing)
        ElseIf My.Computer.Keyboard.CtrlKeyDown And e.KeyCode = Keys.V Then
            Debug.Print("Paste")
            PasteToolStripMenuItem_Click(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Delete) Then
            DeleteToolStripMenuItem_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the function list for the engine's current aggregate selection after dropping
    ''' digital-output aggregates. Both group boxes stay disabled until a function is selected in
    ''' ListView2.
    ''' </summary>
    Private Sub AfterSelectionChange(sender As Object)
        'Suche Aggregate aus Funktionen für Masters
        Dim AggregatsInEffect = ENGINE.GetSelectedAggregatsOrderBySelection()

        Dim lstAggregatToRemove As New List(Of TWPSAggregat)
        'Wenn ein digitaler Aggregat dabei ist, den physikalischen Aggregat suchen
        For Each A In AggregatsInEffect
            If A.IsDigitalOutput Then
                'Füge Aggregat to remove funktion
                lstAggregatToRemove.Add(A)
            End If
        Next
        ' Removal happens in a separate loop so the list is not changed while it is being
        ' enumerated.
        For Each A In lstAggregatToRemove
            'Entferne die digitalAggregate aus der liste um eine doppelte funktion im Masters zu verhindern
            AggregatsInEffect.Remove(A)
        Next

        GroupBox1.Enabled = False
        GroupBox3.Enabled = False
        Dim ListFunctionName As List(Of String) = CreateFunctionList(AggregatsInEffect)
        ShowNamesInListView(ListFunctionName)
        ShowMasters()
    End Sub

    ''' <summary>
    ''' Fills ListView2 with one item per name, with the name as both text and tag. For example,
    ''' with Dimmer1 and Pan1 listed: if LastFunctionName is Pan1, Pan1 is reselected; if it is
    ''' Tilt1, it is cleared and Dimmer1 is selected.
    ''' </summary>
    Private Sub ShowNamesInListView(ByVal fnNames As List(Of String))
        ListView2.Items.Clear()
        For Each name As String In fnNames
            Dim newLI As ListViewItem = ListView2.Items.Add(name, "settings")
            newLI.Tag = name
        Next

        Dim DidFoundName As Boolean = False

        If ListView2.Items.Count = 0 Then
            Exit Sub
        End If

        If LastFunctionName <> "" Then
            For Each li As ListViewItem In ListView2.Items
                If li.Tag IsNot Nothing Then
                    Dim tagName As String = li.Tag
                    If tagName = LastFunctionName Then
                        li.Selected = True
                        ' The selection handler is called directly so that the masters and group
                        ' boxes follow the restored selection.
                        ListView2_SelectedIndexChanged(Nothing, Nothing)
                        DidFoundName = True
                    End If
                End If
            Next
        End If

        If Not DidFoundName Then
            LastFunctionName = ""
        End If

        If ListView2.Items.Count > 0 Then
            If ListView2.SelectedItems.Count <= 0 Then
                ' The first item is the fallback when neither a restored name nor an earlier
                ' selection exists.
                ListView2.Items(0).Selected = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds each name as the function's Name followed by its parameter's ParameterIndex plus one,
    ''' so "Dimmer" at index 0 gives "Dimmer1" and at index 1 gives "Dimmer2". Names keep the order
    ''' of first occurrence, and the IndexOf check collapses duplicates across fixtures and
    ''' aggregates.
    ''' </summary>
    Private Function CreateFunctionList(ByVal lstAgg As List(Of TWPSAggregat)) As List(Of String)
        Dim L = New List(Of String)

        For Each A In lstAgg
            For Each F In A.TempListFixtures
                For Each TPar In F.Parameters
                    For Each TFn In TPar.Functions
                        Dim fnName = TFn.Name & (TPar.ParameterIndex + 1)
                        If L.IndexOf(fnName) = -1 Then
                            L.Add(fnName)
                        End If
                    Next
                Next
            Next
        Next

        Return L
    End Function

    ''' <summary>
    ''' Uses the same naming as CreateFunctionList, so any change to one must be made in the other
    ''' or selected names will find nothing. Every matching TFunction is returned, one per fixture,
    ''' and "*" matches all of them.
    ''' </summary>
    Private Function GetFunctionsFromName(ByVal lstAgg As List(Of TWPSAggregat), ByVal fnName As String) As List(Of TFunction)
        Dim L = New List(Of TFunction)

        For Each A In lstAgg
            For Each F In A.TempListFixtures
                For Each TPar In F.Parameters
                    For Each TFn In TPar.Functions
                        Dim name = TFn.Name & (TPar.ParameterIndex + 1)
                        If name = fnName Or (fnName = "*") Then
                            L.Add(TFn)
                        End If
                    Next
                Next
            Next
        Next

        Return L
    End Function

    ''' <summary>
    ''' Looks up the functions for the selected name in the engine's current selection, which here
    ''' still includes digital outputs. It remembers the name for the next rebuild and enables both
    ''' group boxes. With nothing selected, the group boxes are disabled and LastFunctionName is
    ''' kept.
    ''' </summary>
    Private Sub ListView2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView2.SelectedIndexChanged
        If ListView2.SelectedItems.Count > 0 Then
            Dim li As ListViewItem = ListView2.SelectedItems(0)
            Dim functionName As String = li.Tag

            Dim selectedAggregats As List(Of TWPSAggregat) = ENGINE.GetSelectedAggregatsOrderBySelection()

            Dim fnList As List(Of TFunction) = GetFunctionsFromName(selectedAggregats, functionName)
            Dim ShowFunction As TFunction = Nothing
            If fnList.Count > 0 Then
                ShowFunction = fnList(0)
            End If
            ShowMasters()
            LastFunctionName = functionName
            GroupBox1.Enabled = True
            GroupBox3.Enabled = True
        Else
            GroupBox1.Enabled = False
            GroupBox3.Enabled = False
        End If
    End Sub
End Class
