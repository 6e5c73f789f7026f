' Lets the user build and fill the library under the current group AktGroup. It creates groups,
' scenes, sequences and day, week and year plans, imports audio and show files, and copies and
' pastes items. Each creation or import adds an object whose ParentGUID is AktGroup's GUID and
' then calls ShowItems to redraw. The constructor sets up the image lists, subscribes to ENGINE
' events, and starts the sensor thread and Timer1. Closing the form sets ExitThread and
' unsubscribes from those events. Paste clones the Tag objects of the ListViewItems kept by Copy,
' giving each clone a new GUID, and copies group contents recursively.
Imports FennoZa

Partial Public Class frmShowLibrary
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Form-local clipboard that holds references to the selected ListViewItems, not copies, so
    ''' paste clones whatever their Tag objects contain at paste time; it is separate from the
    ''' Windows clipboard.
    ''' </summary>
    Private Clipboard_Item As New List(Of ListViewItem)

    Dim OneOrMoreInIdentify As Boolean = False
    Public _Pause_SensorThread As Boolean = False 'for other forms (RDMDEvicesettings) the stop sensor thread is required.

    Private Locked As Boolean = False
    Private ExitThread As Boolean = False
    Private ReadSensorInProgress As Boolean = False
    Private LastFunctionName As String = ""

    Private lstSensorNodes As New List(Of TreeNode)

    Private TimerLOCK As Boolean = False

    Private VisibleDMXLine As Integer = 0

    Private FixtureCounter As Integer = 0

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' The keys added here are the names items use to pick an icon; for example, a new group
        ' stores "folder" as its ImageRessourceName. The image lists are assigned to the views
        ' before ShowItems runs.
        _ImageList = New ImageList
        _ImageList.ColorDepth = ColorDepth.Depth32Bit
        _ImageList.ImageSize = New Size(24, 24)
        With _ImageList
            .Images.Add("folder", My.Resources.folder)
            .Images.Add("scene", My.Resources.scene)
            .Images.Add("sequence", My.Resources.sequence)
            .Images.Add("music", My.Resources.music)
            .Images.Add("settings", My.Resources.settings)
            .Images.Add("dayplan", My.Resources.dayplan)
            .Images.Add("weekplan", My.Resources.weekplan)
            .Images.Add("yearplan", My.Resources.yearplan)
            .Images.Add("assesories", My.Resources.ticket)
        End With

        _ImageListTreeView = New ImageList
        _ImageListTreeView.ColorDepth = ColorDepth.Depth32Bit
        _ImageListTreeView.ImageSize = New Size(16, 16)

        With _ImageListTreeView
            .Images.Add("red_caro", My.Resources.red_caro)
            .Images.Add("green_caro", My.Resources.green_caro)
            .Images.Add("yellow_caro", My.Resources.yellow_caro)
            .Images.Add("blue_caro", My.Resources.blue_caro)
        End With

        TV1.StateImageList = _ImageListTreeView

        ListView1.StateImageList = _ImageList
        ListView1.LargeImageList = _ImageList
        ListView1.SmallImageList = _ImageList

        ListView2.StateImageList = _ImageList
        ListView2.LargeImageList = _ImageList
        ListView2.SmallImageList = _ImageList

        ' Needs at least one entry in PROJECT.EffectGroups; the first group is the starting
        ' AktGroup, which every create, import and paste handler uses as the parent.
        AktGroup = PROJECT.EffectGroups.Item(0)

        AddHandler ENGINE.AfterSelectAggregats, AddressOf AfterSelectionChange

        ShowItems()
        ShowAllRDMDevices()

        AddHandler ENGINE.RefreshAllViews, AddressOf Event_RefreshAllViews
        AddHandler ENGINE.CreateScene, AddressOf FromEvent_CreateScene
        AddHandler ENGINE.AfterDropRdmDevice, AddressOf AfterDropRdmDevice

        InputConnectorRow1.DATA = ENGINE.DigitalInputs

        StartThreadReadSensorValues()
        Timer1.Enabled = True

    End Sub

    Private Sub frmShowLibrary_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' ExitThread acts as the stop flag. The 500 ms sleep below blocks the closing UI thread
        ' for that long before the form goes away.
        ExitThread = True
        RemoveHandler ENGINE.RefreshAllViews, AddressOf Event_RefreshAllViews
        RemoveHandler ENGINE.CreateScene, AddressOf FromEvent_CreateScene
        RemoveHandler ENGINE.AfterDropRdmDevice, AddressOf AfterDropRdmDevice
        RemoveHandler ENGINE.AfterSelectAggregats, AddressOf AfterSelectionChange
        Threading.Thread.Sleep(500)
    End Sub

    Private Sub frmShowLibrary_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' The same handlers are removed on FormClosing as well; removing an event handler that is
        ' no longer attached does nothing, so the second removal is harmless.
        RemoveHandler ENGINE.RefreshAllViews, AddressOf Event_RefreshAllViews
        RemoveHandler ENGINE.CreateScene, AddressOf FromEvent_CreateScene
        RemoveHandler ENGINE.AfterDropRdmDevice, AddressOf AfterDropRdmDevice
        RemoveHandler ENGINE.AfterSelectAggregats, AddressOf AfterSelectionChange
    End Sub

    Private Sub Event_RefreshAllViews(ByVal sender As Object)
        ShowItems()
        ShowAllRDMDevices()
    End Sub

    ''' <summary>
    ''' Write-only switch for other forms. Setting True also blocks the caller for 200 ms, while
    ''' setting False returns at once.
    ''' </summary>
    Public WriteOnly Property PauseSensorThread As Boolean
        Set(value As Boolean)
            _Pause_SensorThread = value
            If value = True Then Threading.Thread.Sleep(200)
        End Set
    End Property

    Private Sub CreateNewGroupToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateNewGroupToolStripMenuItem.Click
        ' An empty answer is taken as cancel, so no group is created.
        Dim AskValue1 As String = InputBox("Insert new Groupname", True, "", "")
        If AskValue1 = "" Then Exit Sub
        Dim Group As New TWPSEffectGroups
        Group.Name = AskValue1
        Group.ImageRessourceName = "folder"
        ' The new group is linked both ways: Parent points up to AktGroup, and
        ' AktGroup.ChildGroups holds the new group.
        Group.Parent = AktGroup
        AktGroup.ChildGroups.Add(Group)
        ShowItems()
    End Sub

    Private Sub FromEvent_CreateScene(sender As Object)
        ' Lets the engine trigger the same path as the menu item; the Click handler does not read
        ' sender or e, so passing Nothing is fine.
        CreateSceneToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    Private Sub CreateSceneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateSceneToolStripMenuItem.Click
        ' The scene is taken from the chaser's programmer; if it holds no values, nothing is
        ' stored and no name is asked for.
        Dim Scene As TEffect_Scene = ENGINE.CHASER.Programmer_CreateScene
        If Not Scene.Values.Count > 0 Then
            MsgBox("There is nothing to store.", MsgBoxStyle.Information)
            Exit Sub
        End If

        Dim Scenename As String = InputBox("Insert Scenename", True, "", "")
        If Scenename = "" Then Exit Sub

        Scene.Name = Scenename
        Scene.ParentGUID = AktGroup.GUID
        PROJECT.Effects.Add(Scene)

        ShowItems()
    End Sub

    Private Sub CreateSequenceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateSequenceToolStripMenuItem.Click
        Dim Chaser As New TEffect_Sequence
        Dim Sequencename As String = InputBox("Insert Sequencename", False, "", "")
        If Sequencename = "" Then Exit Sub

        Chaser.Name = Sequencename
        Chaser.ParentGUID = AktGroup.GUID
        PROJECT.Effects.Add(Chaser)

        ShowItems()
    End Sub

    Private Sub ImportAudiofileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportAudiofileToolStripMenuItem.Click

        Dim FileOpen As New OpenFileDialog
        ' Only .mp3 files are offered.
        FileOpen.Filter = "All Audioformats |*.mp3"
        If Not FileOpen.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then Exit Sub

        Dim Copyfiles As New IO.FileInfo(FileOpen.FileName)
        Dim FI As New IO.FileInfo(IO.Path.Combine(AktProjectPath.FullName, Copyfiles.Name))

        Dim Newfilename As String = Copyfiles.Name
        ' Same rule as TrimFileLenght: a 44-character name made of a 40-character base and ".mp3"
        ' keeps its first 36 characters, giving a 40-character name.
        If Copyfiles.Name.Length >= 36 Then
            Newfilename = Microsoft.VisualBasic.Left(Copyfiles.Name, 36) & (Copyfiles.Extension)
        End If

        Try
            FI = New IO.FileInfo(IO.Path.Combine(AktProjectPath.FullName, Newfilename))
            ' If the copy throws, the error is reported and no audio effect is added.
            If Copyfiles.FullName <> FI.FullName Then Copyfiles.CopyTo(FI.FullName, True)
        Catch ex As Exception
            'File is in use or File are not found
            MsgBox("The audio file could not be copied: " & ex.Message, MsgBoxStyle.Exclamation)
            Exit Sub
        End Try


        Dim Audio As New TEffect_Audio
        ' The effect is named after the copied, possibly shortened, file, not the source file.
        Audio.Name = FI.Name
        Audio.AudioFilename = FI.FullName
        Audio.ParentGUID = AktGroup.GUID
        PROJECT.Effects.Add(Audio)

        ShowItems()
    End Sub

    Private Sub ImportWdsFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportWdsFileToolStripMenuItem.Click

        Dim FileOpen As New OpenFileDialog
        FileOpen.Filter = "wecs data stream show file *.wds|*.wds"
        If Not FileOpen.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then Exit Sub

        Dim SourceFile As New IO.FileInfo(FileOpen.FileName)
        Dim SourceFolder As New IO.DirectoryInfo(SourceFile.DirectoryName)

        ' Reads the chosen show file; its AudioFileTitle and ShowLenght feed the steps below.
        Dim WdsInfo As New TImportStreamWECS(SourceFile)

        Dim AudioFile As IO.FileInfo() = Nothing
        Dim AudiofilAvible As Boolean = False

        If Not Trim(WdsInfo.AudioFileTitle) = "" Then
            Dim AudioFile1 As String = IO.Path.Combine(SourceFolder.FullName, WdsInfo.AudioFileTitle)
            ' The title is used as a search pattern, so zero, one or several files in the show's
            ' folder can match; each match is imported below.
            AudioFile = SourceFolder.GetFiles(WdsInfo.AudioFileTitle)
            AudiofilAvible = True
        End If

        Dim DestFile As IO.FileInfo = TrimFileLenght(New IO.FileInfo(IO.Path.Combine(AktProjectPath.FullName, SourceFile.Name)))

        Try
            ' If the show file cannot be copied, the handler leaves before any audio is imported.
            SourceFile.CopyTo(DestFile.FullName, True)

            Dim WgsEff As New TEffect_WDSFile
            WgsEff.Filename = DestFile.FullName
            WgsEff.Name = DestFile.Name
            WgsEff.ParentGUID = AktGroup.GUID
            WgsEff.Lenght = WdsInfo.ShowLenght

            PROJECT.Effects.Add(WgsEff)

        Catch ex As Exception
            'error
            MsgBox("The show file could not be copied: " & ex.Message, MsgBoxStyle.Exclamation)
            Exit Sub
        End Try


        If AudiofilAvible Then
            ' Each audio file has its own Try, so one failed copy is reported and the loop carries
            ' on with the next file.
            For Each Audiofile1 As IO.FileInfo In AudioFile
                Dim DestAudioFile As IO.FileInfo = TrimFileLenght(New IO.FileInfo(IO.Path.Combine(AktProjectPath.FullName, Audiofile1.Name)))

                Try

                    ' The copy runs first, so a failed copy adds no audio effect.
                    Audiofile1.CopyTo(DestAudioFile.FullName, True)

                    ' Add Audioeffect to Project
                    Dim Audio As New TEffect_Audio
                    Audio.Name = DestAudioFile.Name
                    Audio.AudioFilename = DestAudioFile.FullName
                    Audio.ParentGUID = AktGroup.GUID
                    PROJECT.Effects.Add(Audio)

                Catch ex As Exception
                    MsgBox("The audio file could not be copied: " & ex.Message, MsgBoxStyle.Exclamation)
                End Try
            Next
        End If

        ShowItems()
    End Sub

    ''' <summary>
    ''' Returns a FileInfo in the same folder whose name is cut to its first 36 characters with the
    ''' extension appended again; names shorter than 36 characters are left unchanged. The file
    ''' itself is not renamed.
    ''' </summary>
    Private Function TrimFileLenght(ByVal File As IO.FileInfo) As IO.FileInfo
        Dim Newfilename As String = File.Name
        If Newfilename.Length >= 36 Then
            Newfilename = Microsoft.VisualBasic.Left(Newfilename, 36) & (File.Extension)
        End If
        Dim NewFile As New IO.FileInfo(IO.Path.Combine(File.DirectoryName, Newfilename))
        Return NewFile
    End Function

    Private Sub CreateDayplanToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateDayplanToolStripMenuItem.Click

        Dim Dayplanname As String = InputBox("Insert Dayplanname", False, "", "")
        If Dayplanname = "" Then Exit Sub

        Dim Dayplan As New TDayplan
        Dayplan.Name = Dayplanname
        Dayplan.ParentGUID = AktGroup.GUID
        PROJECT.Effects.Add(Dayplan)

        ShowItems()
    End Sub

    Private Sub CreateWeekplanToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateWeekplanToolStripMenuItem.Click

        Dim Weekplanname As String = InputBox("Insert Weekplanname", False, "", "")
        If Weekplanname = "" Then Exit Sub

        Dim Weekplan As New TWeekplan
        Weekplan.Name = Weekplanname
        Weekplan.ParentGUID = AktGroup.GUID
        PROJECT.Effects.Add(Weekplan)

        ShowItems()
    End Sub

    Private Sub CreateYearplanToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateYearplanToolStripMenuItem.Click

        ' An empty answer cancels the yearplan.
        Dim Yearplanname As String = InputBox("Insert Yearnumber YYYY", False, "", CStr(Now.Year))
        If Yearplanname = "" Then Exit Sub

        ' Val reads the leading number, so "2013" passes, while "1999" or "abc" (which reads as 0)
        ' fall outside 2000 to 2100 and are rejected.
        If Val(Yearplanname) < 2000 Or Val(Yearplanname) > 2100 Then
            MsgBox("wrong format plase insert YYYY  (example 2013)", MsgBoxStyle.Information)
            Exit Sub
        End If

        Dim YearExists As Boolean = False
        ' Searches every effect in the project, not only AktGroup, so a given year can have at
        ' most one yearplan in the whole project.
        For Each Eff As TBaseEffect In PROJECT.Effects
            If TypeOf Eff Is TYearplan Then
                Dim Y As TYearplan = Eff
                If Y.Yearnumber = Val(Yearplanname) Then
                    YearExists = True
                    Exit For 'One Yearplan Exists
                End If
            End If
        Next
        If YearExists Then
            MsgBox("One Yearplan with Year " & Yearplanname & " is allready exist.", MsgBoxStyle.Information)
            Exit Sub
        End If

        Dim Yearplan As New TYearplan
        Yearplan.Name = Yearplanname
        Yearplan.Yearnumber = CInt(Val(Yearplanname))
        Yearplan.ParentGUID = AktGroup.GUID
        PROJECT.Effects.Add(Yearplan)

        ShowItems()
    End Sub

    Private Sub CutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub CopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToolStripMenuItem.Click

        ' Copy runs only when LastItem is set. It then replaces the earlier clipboard contents,
        ' even when no items are selected.
        If LastItem Is Nothing Then Exit Sub

        Clipboard_Item.Clear()

        For Each LVitem As ListViewItem In ListView1.SelectedItems

            Clipboard_Item.Add(LVitem)

        Next

        PasteToolStripMenuItem.Enabled = True
    End Sub

    Private Sub PasteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteToolStripMenuItem.Click

        If Clipboard_Item Is Nothing Then Exit Sub

        For Each LVItem As ListViewItem In Clipboard_Item

            ' A group clone is added both under AktGroup and to PROJECT.EffectGroups. It gets a
            ' new GUID, so CloneGroupItems has to find the source's effects through
            ' TempGUIDbevoreClone.
            If TypeOf LVItem.Tag Is TWPSEffectGroups Then
                Dim ItemClone2 As TWPSEffectGroups = LVItem.Tag
                Dim GroupClone As TWPSEffectGroups = (ItemClone2).Clone
                GroupClone.Name = "copy of " & ItemClone2.Name
                GroupClone.GUID = Guid.NewGuid.ToString
                GroupClone.Parent = AktGroup
                AktGroup.ChildGroups.Add(GroupClone)
                PROJECT.EffectGroups.Add(GroupClone)
                CloneGroupItems(GroupClone)
                ShowItems()

            Else
                ' Anything that is not a group is treated as a TBaseEffect; the clone gets a new
                ' GUID and is placed in AktGroup under a "copy of" name.
                Dim ItemClone As TBaseEffect = LVItem.Tag

                If Not TypeOf ItemClone Is TYearplan Then  'you are only allow one Yearplan. so don´t copy the Yearplan

                    Dim Clone As TBaseEffect = CType(ItemClone, TBaseEffect).Clone()
                    Clone.Name = "copy of " & CType(ItemClone, TBaseEffect).Name
                    Clone.ParentGUID = AktGroup.GUID

                    Clone.GUID = Guid.NewGuid.ToString
                    PROJECT.Effects.Add(Clone)

                End If

            End If

        Next

        ShowItems()
    End Sub

    ''' <summary>
    ''' Copies every effect, except yearplans, whose ParentGUID equals G.TempGUIDbevoreClone, and
    ''' reparents each copy to G's new GUID. It then repeats this for each child group of G.
    ''' </summary>
    Private Sub CloneGroupItems(ByVal G As TWPSEffectGroups)
        ' Clones are collected first and added after the loop, so PROJECT.Effects is not changed
        ' while For Each is walking it.
        Dim Items2Add As New List(Of TBaseEffect)

        For Each E As TBaseEffect In PROJECT.Effects
            If E.ParentGUID = G.TempGUIDbevoreClone Then

                If Not TypeOf E Is TYearplan Then  'you are only allow one Yearplan. so don´t copy the Yearplan
                    Dim Clone2 As TBaseEffect = E.Clone()
                    Clone2.GUID = Guid.NewGuid.ToString
                    Clone2.ParentGUID = G.GUID
                    Items2Add.Add(Clone2)
                End If

            End If
        Next

        PROJECT.Effects.AddRange(Items2Add.ToArray)

        ' Recursion goes through G's ChildGroups, so nested groups get their effects copied as
        ' well, one level per call.
        For Each childGroup As TWPSEffectGroups In G.ChildGroups
            CloneGroupItems(childGroup)
        Next
    End Sub

End Class
