''' <summary>
''' Holds the program-wide state: the main form, the loaded project, the engine and the folder of
''' the open project. It also holds the workflow that sets this state. InitAfterStart must run once
''' the main form's handle exists. It derives the data, library and projects folders from the work
''' path returned by Tools.GetRegistryPath_WorkPath, creates any that are missing, then initialises
''' audio, preset images, the fixture library and finally the engine. Project_New, Project_Open and
''' Project_SaveAs each resolve a folder under the projects folder, hand loading and saving to
''' Datei, and rebuild the four-area screen layout. After an open, RemoveOldEffects looks for
''' effects that no longer hang under the first effect group and can delete them together with their
''' files.
''' </summary>
Module Common

    Public Const VERSION As String = "V1.1 Build 20171130-2"
    Public Const DEBUG_MODE As Boolean = False

    Public MainForm As frmMain
    Public PROJECT As TWPSProject
    ''' <summary>
    ''' ENGINE is only created at the end of InitAfterStart, and the project functions below
    ''' dereference it, so they need InitAfterStart to have run first.
    ''' </summary>
    Public ENGINE As TEngine
    ''' <summary>
    ''' Pfad einer evtl. geladenen Show
    ''' </summary>
    ''' <remarks></remarks>
    Public AktProjectPath As IO.DirectoryInfo

#Region "Programmstart"
    ''' <summary>
    ''' Sub muss nach dem Formload ausgeführt werden, sobald die Handle existiert...
    ''' </summary>
    Public Sub InitAfterStart(ByVal frm As Form)
        ' MainForm is stored first because later steps rely on it: BassAudio initialisation takes
        ' its Handle, and the dialogs in this module use it as their owner.
        MainForm = frm

        ' All three settings paths come from this one folder: a work folder W gives W\library and
        ' W\projects.
        Dim wp As IO.DirectoryInfo = Tools.GetRegistryPath_WorkPath()

        My.Settings.DataPath = wp.FullName
        My.Settings.LibPath = IO.Path.Combine(wp.FullName, "library")
        My.Settings.ProjectPath = IO.Path.Combine(wp.FullName, "projects")

        Dim diD As New IO.DirectoryInfo(My.Settings.DataPath)
        Dim diL As New IO.DirectoryInfo(My.Settings.LibPath)
        Dim diP As New IO.DirectoryInfo(My.Settings.ProjectPath)
        ' Each folder is created only when it is missing, so existing data survives a restart.
        If Not diD.Exists Then
            diD.Create()
        End If
        If Not diL.Exists Then
            diL.Create()
            ' A new library starts with the fixtures shipped in the program's library folder.
            Dim diShipped As New IO.DirectoryInfo(IO.Path.Combine(Application.StartupPath, "library"))
            If diShipped.Exists Then Tools.CopyFolder(diShipped, diL)
        End If
        If Not diP.Exists Then
            diP.Create()
        End If
        ' The export uploads ftp.png last as its completion flag; a one-pixel picture is enough.
        Dim ftpFlag As String = IO.Path.Combine(My.Settings.DataPath, "ftp.png")
        ' The picture is written only when no file of that name exists, so an existing ftp.png is
        ' never overwritten.
        If Not IO.File.Exists(ftpFlag) Then
            Using bmp As New Bitmap(1, 1)
                bmp.Save(ftpFlag, Imaging.ImageFormat.Png)
            End Using
        End If

        ' Persists the derived paths, so later reads of My.Settings see them. This includes the
        ' library-relative fixture paths in Datei.
        My.Settings.Save()

        'Init Audiolib:
        FennoZa.BassAudio.Initialize(MainForm.Handle)

        'Bitmaps laden:
        FennoZa.FileIO.LoadPresetImages(New IO.DirectoryInfo(Application.StartupPath))

        ' At this point LibPath exists and, if it was just created, already holds the shipped
        ' fixtures copied above.
        FixtureLibrary.Init(My.Settings.LibPath)

        ENGINE = New TEngine
    End Sub

#End Region

    ''' <summary>
    ''' Returns True only when the dialog closes with OK; this function itself neither opens nor
    ''' creates a project.
    ''' </summary>
    Public Function Project_OpenAndNew() As Boolean
        Dim frmOpen As frmOpenDialog = New frmOpenDialog()
        If Not frmOpen.ShowDialog(MainForm) = DialogResult.OK Then Return False
        Return True
    End Function


    ''' <summary>
    ''' FolderName is relative to the projects folder. An existing folder is accepted only when it
    ''' holds no files at its top level, since GetFiles does not look into subfolders. A missing
    ''' folder is created.
    ''' </summary>
    Public Function Project_New(ByVal FolderName As String) As Boolean
        Dim fld As FolderBrowserDialog = New FolderBrowserDialog()

        fld.RootFolder = Environment.SpecialFolder.Personal
        fld.SelectedPath = My.Settings.ProjectPath

        Dim di As New IO.DirectoryInfo(IO.Path.Combine(My.Settings.ProjectPath, FolderName))
        If di.Exists Then
            If di.GetFiles().Count > 0 Then
                MsgBox("This folder already exists. Please create a new folder.", MsgBoxStyle.Critical)
                Return False
            End If
        Else
            di.Create()
        End If
        AktProjectPath = Nothing

        Screens.DisposeScreens()

        AktProjectPath = New IO.DirectoryInfo(di.FullName)
        PROJECT = ENGINE.Project_New

        ENGINE.CurrentProjectPath = di

        InitScreensAfterNew()
        ' Saving right away writes project.weps into the new folder, so Project_Open can find it
        ' later. It works only because AktProjectPath was set above; otherwise Project_Save
        ' returns False without writing.
        Project_Save()
        Return True
    End Function

    Public Function Project_Open(ByVal FolderName As String) As Boolean
        Dim di As New IO.DirectoryInfo(IO.Path.Combine(My.Settings.ProjectPath, FolderName))
        If Not di.Exists Then
            MsgBox("Project not found!", MsgBoxStyle.Information)
            Return False
        End If


        ' GetFiles with an exact file name returns either an empty array or the one match, so the
        ' Length check below is what detects a missing project file.
        Dim fi() As IO.FileInfo = di.GetFiles("project.weps")
        If fi Is Nothing Then
            MsgBox("Wrong Projectpath", MsgBoxStyle.Information)
            Return False
        End If
        If fi.Length <= 0 Then
            MsgBox("Projectfile not exist!")
            Return False
        End If

        Cursor.Current = Cursors.WaitCursor
        ' The old project's screens are disposed before loading replaces PROJECT, and
        ' InitScreensAfterNew builds new ones afterwards.
        Screens.DisposeScreens()
        Datei.Project_Load(di, ENGINE)
        ENGINE.CurrentProjectPath = di

        Cursor.Current = Cursors.Default
        ' PROJECT is assigned only inside Datei.Project_Load, which leaves it unchanged when the
        ' load exits early.
        If Not PROJECT Is Nothing Then
            Cursor.Current = Cursors.WaitCursor

            InitScreensAfterNew()

            AktProjectPath = di
            ENGINE.ReloadBackgroundImage(AktProjectPath)

            ' Blocks the UI thread for two seconds while the wait cursor is shown.
            Threading.Thread.Sleep(2000)

            Cursor.Current = Cursors.Default

            RemoveOldEffects()

            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Unused effects are first gathered into a separate list because PROJECT.Effects cannot be
    ''' changed while For Each enumerates it. An effect counts as unused when hasParentSomewhere
    ''' finds no group under EffectGroups(0), searched recursively, naming it as parent. This
    ''' requires the project to have at least one effect group.
    ''' </summary>
    Public Function RemoveOldEffects()

        Debug.Print("REMOVING: START")
        Dim counter As Integer = 0
        Dim RemovalList As New List(Of TBaseEffect)
        For Each fx As TBaseEffect In PROJECT.Effects

            If Not hasParentSomewhere(fx, PROJECT.EffectGroups(0)) Then

                Debug.Print("REMOVING: Entferne Object:" & fx.Name)

                RemovalList.Add(fx)
                counter = counter + 1
            End If
        Next

        If counter > 0 Then
            If MsgBox("Old unused objects found! Delete all unused objects?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                For Each fx As TBaseEffect In RemovalList
                    ' Each removal has its own Try, so an exception for one effect does not stop
                    ' the others; the Catch discards it.
                    Try
                        PROJECT.Effects.Remove(fx)
                        If TypeOf (fx) Is TEffect_Audio Then
                            ' The copy check scans PROJECT.Effects. fx has just been removed from
                            ' it, while effects later in RemovalList are still present and
                            ' therefore count as copies.
                            If Not checkIfEffectHasACopy(fx) Then
                                Dim fxaudio As TEffect_Audio = CType(fx, TEffect_Audio)
                                IO.File.Delete(fxaudio.AudioFilename)
                            End If
                        End If
                        If TypeOf (fx) Is TEffect_WDSFile Then
                            If Not checkIfEffectHasACopy(fx) Then
                                Dim fxAudio As TEffect_WDSFile = CType(fx, TEffect_WDSFile)
                                IO.File.Delete(fxAudio.Filename)
                            End If
                        End If
                        If TypeOf (fx) Is TEffect_Sequence Then
                            If Not checkIfEffectHasACopy(fx) Then
                                Dim fxAudio As TEffect_Sequence = CType(fx, TEffect_Sequence)
                                ' A sequence's file is derived from its name: a sequence "Intro"
                                ' in project folder P maps to P\Intro.wds.
                                Dim fname As String = IO.Path.GetFullPath(ENGINE.CurrentProjectPath.FullName) & IO.Path.DirectorySeparatorChar & fxAudio.Name & ".wds"
                                IO.File.Delete(fname)
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                Next
                MsgBox("Objects removed.", MsgBoxStyle.Information)
            End If
        End If
        Debug.Print("REMOVING: ENDE," & counter.ToString & "Objekte entfernt von " & (PROJECT.Effects.Count + RemovalList.Count).ToString & " Objekten")
    End Function

    ''' <summary>
    ''' True when any effect names this group directly as its parent; unlike hasParentSomewhere,
    ''' child groups are not searched.
    ''' </summary>
    Public Function HasGroupAnyEffect(ByVal eg As TWPSEffectGroups)

        For Each fx As TBaseEffect In PROJECT.Effects
            If fx.ParentGUID = eg.GUID Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Compares checkEffect with every other effect (different GUID) of the same type. Sequences
    ''' and WDS files match on Name, audio effects match on AudioFilename. Any other type never
    ''' matches, so the result is False.
    ''' </summary>
    Public Function checkIfEffectHasACopy(ByVal checkEffect As TBaseEffect)

        Dim HasThisEffectACopy As Boolean = False
        Dim sx As String = ""
        For Each fx As TBaseEffect In PROJECT.Effects
            If Not fx.GUID = checkEffect.GUID Then
                If TypeOf fx Is TEffect_Sequence And TypeOf checkEffect Is TEffect_Sequence Then
                    Dim fseq As TEffect_Sequence = CType(fx, TEffect_Sequence)
                    Dim fseq2 As TEffect_Sequence = CType(checkEffect, TEffect_Sequence)
                    If fseq2.Name = fseq.Name Then HasThisEffectACopy = True
                End If
                If TypeOf fx Is TEffect_Audio And TypeOf checkEffect Is TEffect_Audio Then
                    Dim fAudio As TEffect_Audio = CType(fx, TEffect_Audio)
                    Dim fAudio2 As TEffect_Audio = CType(checkEffect, TEffect_Audio)
                    If fAudio2.AudioFilename = fAudio.AudioFilename Then HasThisEffectACopy = True
                End If
                If TypeOf fx Is TEffect_WDSFile And TypeOf checkEffect Is TEffect_WDSFile Then
                    Dim fwds As TEffect_WDSFile = CType(fx, TEffect_WDSFile)
                    Dim fwds2 As TEffect_WDSFile = CType(checkEffect, TEffect_WDSFile)
                    If fwds2.Name = fwds.Name Then HasThisEffectACopy = True
                End If
            End If
        Next
        Return HasThisEffectACopy
    End Function
    ''' <summary>
    ''' Only the seven listed types are checked; every other effect type returns True and so is
    ''' never treated as unused. A checked effect is found when its ParentGUID equals grps or any
    ''' descendant group; for example, a parent that is a grandchild of grps is found two recursion
    ''' levels down.
    ''' </summary>
    Public Function hasParentSomewhere(ByVal fx As TBaseEffect, grps As TWPSEffectGroups)
        Dim checked As Boolean = False
        If TypeOf fx Is TEffect_Scene Then checked = True
        If TypeOf fx Is TEffect_Sequence Then checked = True
        If TypeOf fx Is TEffect_Audio Then checked = True
        If TypeOf fx Is TDayplan Then checked = True
        If TypeOf fx Is TWeekplan Then checked = True
        If TypeOf fx Is TYearplan Then checked = True
        If TypeOf fx Is TEffect_WDSFile Then checked = True
        If checked Then
            If fx.ParentGUID = grps.GUID Then
                Return True
            Else
                If grps.ChildGroups.Count > 0 Then
                    Dim hasParent As Boolean = False
                    For Each grp As TWPSEffectGroups In grps.ChildGroups
                        ' Every child group is visited even after a match; the result is True if
                        ' any subtree matched.
                        If hasParentSomewhere(fx, grp) Then hasParent = True
                    Next
                    Return hasParent
                Else
                    Return False
                End If
            End If
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns False without writing when no project folder is set; otherwise returns True, because
    ''' Datei.Project_Save reports its own errors in a message box.
    ''' </summary>
    Public Function Project_Save() As Boolean
        If AktProjectPath Is Nothing Then Return False
        Cursor.Current = Cursors.WaitCursor
        Datei.Project_Save(AktProjectPath, ENGINE)
        Cursor.Current = Cursors.Default
        Return True
    End Function

    Public Function Project_SaveAs() As Boolean
        If AktProjectPath Is Nothing Then Return False
        ' Calls this module's InputBox, not the VB one; a cancelled dialog returns "", which
        ' aborts.
        Dim pfn As String = InputBox("Insert new Projectname", False)
        If pfn = "" Then Return False

        ' The current project folder is copied to the new name with Tools.CopyFolder. The
        ' in-memory project is then saved over the copy, so the new folder reflects the current
        ' state.
        Dim di As New IO.DirectoryInfo(IO.Path.Combine(My.Settings.ProjectPath, pfn))
        If di.Exists Then
            MsgBox("This projectname is allready exist!" & vbNewLine & "Please insert a new projectname.", MsgBoxStyle.Critical)
            Return False
        Else
            'Ordner kopieren:
            Tools.CopyFolder(AktProjectPath, di)
        End If

        AktProjectPath = Nothing
        AktProjectPath = di

        Cursor.Current = Cursors.WaitCursor
        Datei.Project_Save(AktProjectPath, ENGINE)
        Cursor.Current = Cursors.Default
        Return True
    End Function

    ''' <summary>
    ''' Used after both New and Open: programmer bottom-left, sequencer bottom-right, show library
    ''' top-right, top view top-left.
    ''' </summary>
    Private Sub InitScreensAfterNew()
        Screens.InitScreens()
        Screens.ShowScreen(Screens.GetArea(Screens.ScreenAreas.BottomLeft), Screens.GetScreen(Screens.ScreenTypes.Programmer))
        Screens.ShowScreen(Screens.GetArea(Screens.ScreenAreas.BottomRight), Screens.GetScreen(Screens.ScreenTypes.Sequencer))
        Screens.ShowScreen(Screens.GetArea(Screens.ScreenAreas.TopRight), Screens.GetScreen(Screens.ScreenTypes.ShowLib))
        Screens.ShowScreen(Screens.GetArea(Screens.ScreenAreas.TopLeft), Screens.GetScreen(Screens.ScreenTypes.TopView))
    End Sub

    ''' <summary>
    ''' Inside this module it shadows VB's InputBox. An empty Title becomes "WEPS". Cancel returns
    ''' "", so callers cannot tell a cancelled dialog from an empty entry. Using disposes the form
    ''' on both return paths.
    ''' </summary>
    Public Function InputBox(ByVal Prompt As String, ByVal AllowFullInput As Boolean, Optional ByVal Title As String = "", Optional ByVal DefaultText As String = "") As String
        Using frmInput As New frmInputBox()
        frmInput.Textbox1.AllowFullInput = AllowFullInput
        frmInput.Label1.Text = Prompt
        If Title = "" Then
            Title = "WEPS"
        End If
        frmInput.Text = Title
        frmInput.Textbox1.Text = DefaultText
        If Not frmInput.ShowDialog(MainForm) = DialogResult.OK Then
            Return ""
        End If
        Return frmInput.Textbox1.Text
        End Using
    End Function



End Module
