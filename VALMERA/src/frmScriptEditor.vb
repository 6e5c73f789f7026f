''' <summary>
''' Edits the project's wecs_script.txt (the controller script the export copies to the
''' controller).
''' </summary>
Public Class frmScriptEditor

    ''' <summary>
    ''' ScriptFile looks for this file name in the project folder.
    ''' </summary>
    Public Const SCRIPT_FILENAME As String = "wecs_script.txt"

    ''' <summary>
    ''' Becomes True on any edit after loading or saving. FormClosing asks about saving only when it
    ''' is True.
    ''' </summary>
    Private _Changed As Boolean = False

    ''' <summary>
    ''' The script file of the open project, Nothing without one.
    ''' </summary>
    Public Shared Function ScriptFile() As IO.FileInfo
        ' Without an open project this returns Nothing. Load then disables editing, and SaveScript
        ' returns False.
        If Common.AktProjectPath Is Nothing Then Return Nothing
        Return New IO.FileInfo(IO.Path.Combine(Common.AktProjectPath.FullName, SCRIPT_FILENAME))
    End Function

    Private Sub frmScriptEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim fi As IO.FileInfo = ScriptFile()
        If fi Is Nothing Then
            lblFile.Text = "No project open."
            txtScript.Enabled = False
            btnSave.Enabled = False
            Exit Sub
        End If
        lblFile.Text = fi.FullName
        ' A missing file opens as an empty script and is created by the first save.
        If fi.Exists Then
            txtScript.Text = IO.File.ReadAllText(fi.FullName)
        Else
            txtScript.Text = ""
        End If
        txtScript.SelectionStart = 0
        txtScript.SelectionLength = 0
        ' Reset after filling the box, because setting Text raises TextChanged and would mark the
        ' freshly loaded script as changed.
        _Changed = False
    End Sub

    Private Sub txtScript_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtScript.TextChanged
        _Changed = True
    End Sub

    ''' <summary>
    ''' Writes the text to wecs_script.txt.
    ''' </summary>
    Public Function SaveScript() As Boolean
        Dim fi As IO.FileInfo = ScriptFile()
        If fi Is Nothing Then Return False
        Try
            IO.File.WriteAllText(fi.FullName, txtScript.Text)
            _Changed = False
            Return True
        Catch ex As Exception
            ' The error is shown here and reported as False, so FormClosing can keep the form
            ' open.
            MsgBox("Script not saved: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        SaveScript()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub frmScriptEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not _Changed Then Exit Sub
        Dim res As MsgBoxResult = MsgBox("Save changed script?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question)
        If res = MsgBoxResult.Yes Then
            ' Yes with a failed save cancels closing, so the edits stay in the box. No closes
            ' without saving.
            If Not SaveScript() Then e.Cancel = True
        ElseIf res = MsgBoxResult.Cancel Then
            e.Cancel = True
        End If
    End Sub
End Class
