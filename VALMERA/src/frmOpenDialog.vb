''' <summary>
''' The project manager: lists the projects under My.Settings.ProjectPath and the recently opened
''' ones (LastLoad1-6), creates a project by name (Common.Project_New) or opens one
''' (Common.Project_Open). ShowDialog returns OK when a project is open.
''' </summary>
Public Class frmOpenDialog

    Private Sub frmOpenDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lblProjectPath.Text = My.Settings.ProjectPath
        ShowProjects()
        ShowRecent()
    End Sub

    ''' <summary>
    ''' Every folder under the project path that holds a project.weps.
    ''' </summary>
    Public Shared Function GetProjectNames() As List(Of String)
        Dim ret As New List(Of String)
        Dim di As New IO.DirectoryInfo(My.Settings.ProjectPath)
        ' A missing project folder gives an empty list instead of an exception from
        ' GetDirectories.
        If Not di.Exists Then Return ret
        For Each sd As IO.DirectoryInfo In di.GetDirectories()
            ' A folder counts only when project.weps lies directly inside it; deeper folders are
            ' not searched.
            If IO.File.Exists(IO.Path.Combine(sd.FullName, "project.weps")) Then ret.Add(sd.Name)
        Next
        ret.Sort()
        Return ret
    End Function

    ''' <summary>
    ''' The names in LastLoad1..LastLoad6, most recent first, empty ones left out.
    ''' </summary>
    Public Shared Function GetRecentNames() As List(Of String)
        Dim ret As New List(Of String)
        For Each s As String In New String() {My.Settings.LastLoad1, My.Settings.LastLoad2, My.Settings.LastLoad3, _
                                              My.Settings.LastLoad4, My.Settings.LastLoad5, My.Settings.LastLoad6}
            ' Mono writes an empty setting as white space, hence the Trim.
            If s IsNot Nothing Then s = Trim(s)
            ' The first occurrence wins, so a name stored twice keeps its most recent place.
            ' Entries that are Nothing or blank are skipped.
            If s IsNot Nothing AndAlso s <> "" AndAlso ret.IndexOf(s) = -1 Then ret.Add(s)
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Puts the name first in LastLoad1..LastLoad6 (once) and saves the settings.
    ''' </summary>
    Public Shared Sub RememberProject(ByVal Name As String)
        Dim lst As List(Of String) = GetRecentNames()
        ' Remove then Insert leaves the name once at the front: recent A, B, C and remembering B
        ' give B, A, C.
        lst.Remove(Name)
        lst.Insert(0, Name)
        ' Empty strings clear the unused slots. With six stored names and a new one, the seventh
        ' name is dropped because only entries 0 to 5 are written.
        Do While lst.Count < 6
            lst.Add("")
        Loop
        My.Settings.LastLoad1 = lst(0)
        My.Settings.LastLoad2 = lst(1)
        My.Settings.LastLoad3 = lst(2)
        My.Settings.LastLoad4 = lst(3)
        My.Settings.LastLoad5 = lst(4)
        My.Settings.LastLoad6 = lst(5)
        ' Saved at once, so the recent list survives even if the application ends abnormally.
        My.Settings.Save()
    End Sub

    Private Sub ShowProjects()
        lstProjects.Items.Clear()
        For Each s As String In GetProjectNames()
            lstProjects.Items.Add(s)
        Next
    End Sub

    Private Sub ShowRecent()
        lstRecent.Items.Clear()
        ' Recent names whose folder no longer holds project.weps are hidden here but stay in the
        ' settings.
        Dim existing As List(Of String) = GetProjectNames()
        For Each s As String In GetRecentNames()
            If existing.IndexOf(s) >= 0 Then lstRecent.Items.Add(s)
        Next
    End Sub

    Private Sub OpenProject(ByVal Name As String)
        If Name Is Nothing OrElse Name = "" Then Exit Sub
        ' Only a successful open is remembered and closes the dialog; on failure it stays open.
        If Common.Project_Open(Name) Then
            RememberProject(Name)
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        Dim Name As String = ""
        ' The all-projects list wins, though the SelectedIndexChanged handlers already keep at
        ' most one list selected.
        If lstProjects.SelectedItem IsNot Nothing Then
            Name = CStr(lstProjects.SelectedItem)
        ElseIf lstRecent.SelectedItem IsNot Nothing Then
            Name = CStr(lstRecent.SelectedItem)
        End If
        If Name = "" Then
            MsgBox("Please select a project.", MsgBoxStyle.Information)
            Exit Sub
        End If
        OpenProject(Name)
    End Sub

    Private Sub lstProjects_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstProjects.DoubleClick
        If lstProjects.SelectedItem IsNot Nothing Then OpenProject(CStr(lstProjects.SelectedItem))
    End Sub

    Private Sub lstRecent_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRecent.DoubleClick
        If lstRecent.SelectedItem IsNot Nothing Then OpenProject(CStr(lstRecent.SelectedItem))
    End Sub

    Private Sub lstProjects_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstProjects.SelectedIndexChanged
        ' ClearSelected raises the other list's SelectedIndexChanged with index -1, which that
        ' handler ignores, so the two never loop.
        If lstProjects.SelectedIndex >= 0 Then lstRecent.ClearSelected()
    End Sub

    Private Sub lstRecent_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRecent.SelectedIndexChanged
        If lstRecent.SelectedIndex >= 0 Then lstProjects.ClearSelected()
    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        ' The trimmed name is what is created and remembered, so leading or trailing spaces never
        ' reach a folder name.
        Dim Name As String = Trim(txtNewName.Text)
        If Name = "" Then
            MsgBox("Please insert a projectname.", MsgBoxStyle.Information)
            Exit Sub
        End If
        If Common.Project_New(Name) Then
            RememberProject(Name)
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub txtNewName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtNewName.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Suppressing the key stops the text box from handling Enter itself, for example with
            ' a beep.
            e.SuppressKeyPress = True
            ' Nothing is passed for sender and e, which btnNew_Click does not read.
            btnNew_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
