' Builds an export set from the current project and delivers it either to a folder the user picks
' or by FTP to the device at the WECS address. The user checks sequence and WDS-file effects in a
' list. ExportToTempFolder is the shared step: it fills a new temp folder with project files,
' pictures, an optional TimePlaner.xml, one stream per checked sequence and each checked WDS file
' with its audio, and hands that folder back. The SD path copies the folder's files out and then
' deletes it. The network path runs on a worker thread, wraps the upload in TIMEPLANER and ABORT
' commands, and updates the progress label only through Invoke with the two delegates.
Option Strict On


Imports FennoZa
Imports System.Xml
Imports System.IO



Public Class frmExport

#Region " -- public variables -- "


    'export progress label
    Delegate Sub ShowProgressDelegate(ByVal value As Boolean)
    ''' <summary>
    ''' Both delegates let the upload thread pass label and button updates to Control.Invoke, so the
    ''' controls are changed on the thread that owns them.
    ''' </summary>
    Delegate Sub WriteProgressDelegate(ByVal msg As String)

#End Region


#Region " -- form events -- "

    Public Sub New()
        InitializeComponent()

        ' The list is filled before the form is shown, so the checked items reflect the project's
        ' effects at the time the form was created.
        FillShowList()

        chkExpTimeplan.Checked = True

        ProgressLabel.Visible = False
    End Sub


    ''' <summary>
    ''' Two passes list every sequence before any WDS-file effect, whatever their order in Effects,
    ''' and all other effect types are left out. The items are the effect objects themselves, so
    ''' WriteStreams and WriteWDSImports read them back from CheckedItems by type.
    ''' </summary>
    Private Sub FillShowList()
        For Each Eff As TBaseEffect In Common.PROJECT.Effects
            If TypeOf (Eff) Is TEffect_Sequence Then
                clbExpShows.Items.Add(Eff)
            End If
        Next

        For Each Eff As TBaseEffect In Common.PROJECT.Effects
            If TypeOf (Eff) Is TEffect_WDSFile Then
                clbExpShows.Items.Add(Eff)
            End If
        Next
    End Sub

#End Region


#Region " -- help methodes -- "

    Private Sub btnSelAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelAll.Click
        For i As Integer = 0 To clbExpShows.Items.Count - 1
            clbExpShows.SetItemChecked(i, True)
        Next
    End Sub


    Private Sub btnSelNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelNone.Click
        For i As Integer = 0 To clbExpShows.Items.Count - 1
            clbExpShows.SetItemChecked(i, False)
        Next
    End Sub

#End Region


#Region " -- WECS II Export -- "

    ' -- to wecs ---------------------------------------------------------------

    Public Sub ShowProgress(ByVal value As Boolean)
        ' While the label is visible the network button is disabled, so a second upload thread
        ' cannot start until ShowProgress(False) runs at the end of the worker.
        ProgressLabel.Visible = value
        btnExportOverNetwork.Enabled = Not (value)
    End Sub

    Public Sub WriteProgress(ByVal msg As String)
        ProgressLabel.Text = msg
    End Sub

    ''' <summary>
    ''' Runs off the UI thread, started by btnExportOverNetwork_Click. Command order is: TIMEPLANER
    ''' 0 (only if enabled), ABORT, upload all files, ftp.png last, TIMEPLANER 2, then TIMEPLANER 1
    ''' in Finally when 0 was sent, with 2-second pauses after the first two steps.
    ''' </summary>
    Private Sub ftpThreadWorker()


        Dim delegateShowProgress As ShowProgressDelegate = New ShowProgressDelegate(AddressOf ShowProgress)
        Dim delegateWriteProgress As WriteProgressDelegate = New WriteProgressDelegate(AddressOf WriteProgress)

        Dim send_timeplaner As Boolean = False

        Me.ProgressLabel.Invoke(delegateShowProgress, True)
        Me.ProgressLabel.Invoke(delegateWriteProgress, "Start Uploading...")

        'stop wecs / set timeplaner off
        Dim Params As New List(Of Byte)

        ' send_timeplaner records that the planer was switched off here, so the Finally block
        ' switches it back on only in that case.
        If Common.ENGINE.Network.WECS_TIMEPLANER_ENABLED = True Then
            send_timeplaner = True

            Params.Add(0)
            Common.ENGINE.Network.Connection.SendCommand(Common.ENGINE.Network.MyLocalIP, _
                                                         Common.ENGINE.Network.AvaiableWECS_IP, _
                                                         TDradatoNetworkConnection.CommandTypeDefines.TIMEPLANER, _
                                                         Params)
        End If

        ' A fixed 2-second wait separates the planer command from the ABORT that follows.
        System.Threading.Thread.Sleep(2000)

        Dim AbortParams As New List(Of Byte)
        ' ABORT is sent with an empty parameter list and regardless of the planer state.
        Common.ENGINE.Network.Connection.SendCommand(Common.ENGINE.Network.MyLocalIP, _
                                                     Common.ENGINE.Network.AvaiableWECS_IP, _
                                                     TDradatoNetworkConnection.CommandTypeDefines.ABORT, _
                                                     AbortParams)


        System.Threading.Thread.Sleep(2000)

        'export all
        Dim dtempFolder As DirectoryInfo = Nothing
        Dim ErrorList As New List(Of String)

        Debug.Print("DEBUG: FTP-Upload START")

        'upload to WECS II

        Try
            ' The export is rebuilt on every upload, so the files reflect the project as just
            ' saved by the click handler.
            dtempFolder = ExportToTempFolder()
            dtempFolder.Refresh()

            Dim FileList() As FileInfo = dtempFolder.GetFiles()
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            For Each fInfo As FileInfo In FileList

                ' Each file has its own Try, so one failed upload adds "name: message" to
                ' ErrorList and the loop continues with the next file.
                Try
                    Me.ProgressLabel.Invoke(delegateWriteProgress, "Uploading: " & fInfo.Name)

                    Dim ftpTransfer As New FTPTransfer
                    ftpTransfer.Upload("ftp://" & Common.ENGINE.Network.AvaiableWECS_IP.ToString & "/sdcard/" & fInfo.Name, fInfo)
                Catch ex As Exception
                    ErrorList.Add(fInfo.Name & ": " & ex.Message)
                    Me.ProgressLabel.Invoke(delegateWriteProgress, "Uploading error:" & ex.Message.ToString)
                    Debug.Print(ex.Message)
                End Try

            Next

            ' Upload FTP flag...
            Dim fSource As New FileInfo(System.IO.Path.Combine(My.Settings.DataPath, "ftp.png"))
            ' ftp.png from the data path is sent after every export file and only if it exists.
            ' Its upload is outside the per-file Try, so a failure there goes to the outer Catch.
            If fSource.Exists Then
                Me.ProgressLabel.Invoke(delegateWriteProgress, "Finish Uploading")

                Dim ftpTransfer As New FTPTransfer
                ftpTransfer.Upload("ftp://" & Common.ENGINE.Network.AvaiableWECS_IP.ToString & "/sdcard/" & fSource.Name, fSource)
            End If

            Windows.Forms.Cursor.Current = Cursors.Default

            ' AbortParams is reused as the one-byte parameter 2 for the TIMEPLANER update.
            AbortParams.Clear()
            AbortParams.Add(2)

            ' send timeplaner update
            Common.ENGINE.Network.Connection.SendCommand(Common.ENGINE.Network.MyLocalIP, _
                                                         Common.ENGINE.Network.AvaiableWECS_IP, _
                                                         TDradatoNetworkConnection.CommandTypeDefines.TIMEPLANER, _
                                                         AbortParams)


            ' A single failed file is enough to report failure. The collected messages are joined
            ' one per line into one message box.
            If (ErrorList.Count = 0) Then
                Me.ProgressLabel.Invoke(delegateWriteProgress, "Finish Uploading Ready!")
                MsgBox("Export success!", MsgBoxStyle.Information)
            Else
                Me.ProgressLabel.Invoke(delegateWriteProgress, "Upload was not successful!")

                Dim msg As String = ""
                For Each s As String In ErrorList
                    msg = msg & s & vbCrLf
                Next

                MsgBox(msg, MsgBoxStyle.Critical Or MsgBoxStyle.Information)
            End If

        Catch ex As Exception
            Windows.Forms.Cursor.Current = Cursors.Default
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            ' Finally runs after success or failure, so the planer is restored and the temp folder
            ' is deleted recursively even when the export itself threw.
            Params.Clear()

            If send_timeplaner = True Then

                Params.Add(1)

                Common.ENGINE.Network.Connection.SendCommand(Common.ENGINE.Network.MyLocalIP, _
                                                             Common.ENGINE.Network.AvaiableWECS_IP, _
                                                             TDradatoNetworkConnection.CommandTypeDefines.TIMEPLANER, _
                                                             Params)
            End If

            If dtempFolder IsNot Nothing Then dtempFolder.Delete(True)
        End Try

        'close progress bar
        Try
            ' Invoke can throw, for example when the form was closed during the upload. The error
            ' is ignored so the thread ends quietly.
            Me.ProgressLabel.Invoke(delegateShowProgress, False)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnExportOverNetwork_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportOverNetwork.Click
        ' Nothing is exported unless Project_Save returns True. The new thread is not awaited, so
        ' the click returns at once and the thread reports through the label and message boxes.
        If Common.Project_Save() = True Then
            Dim ftpThread As New System.Threading.Thread(AddressOf ftpThreadWorker)
            ftpThread.Start()
        End If
    End Sub

    ' -- to sd card -------------------------------------------------------------

    Private Sub btnExportToSD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportToSD.Click
        ' The project is saved first, as in the network path, so the exported copies come from the
        ' saved files.
        If Common.Project_Save() = True Then
            Dim dialog As New FolderBrowserDialog()

            dialog.RootFolder = Environment.SpecialFolder.MyComputer
            dialog.ShowNewFolderButton = False

            ' Cancelling the dialog ends the handler without creating a temp folder.
            If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Try

                    Windows.Forms.Cursor.Current = Cursors.WaitCursor

                    Dim tempFolder As DirectoryInfo = ExportToTempFolder()
                    Dim sdCard As New DirectoryInfo(dialog.SelectedPath)

                    Dim FileList() As FileInfo = tempFolder.GetFiles()
                    For Each f As FileInfo In FileList
                        Dim ftarget As New FileInfo(System.IO.Path.Combine(sdCard.FullName, f.Name))
                        ' Files are copied flat from the top level of the temp folder, and
                        ' same-named files already in the chosen folder are overwritten.
                        f.CopyTo(ftarget.FullName, True)
                    Next

                    ' The temp folder is removed only after all copies succeed. The form closes
                    ' only on success, so after an error the user can pick another folder.
                    tempFolder.Delete(True)


                    Windows.Forms.Cursor.Current = Cursors.Default
                    MsgBox("export success!", MsgBoxStyle.Information)

                    Me.Close()

                Catch ex As Exception
                    Windows.Forms.Cursor.Current = Cursors.Default
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End Try
            End If
        End If
    End Sub

#End Region


#Region " -- export to temp. folder -- "

    ''' <summary>
    ''' The caller owns the returned folder and must delete it. Sources that are missing are skipped
    ''' without error, so the folder may hold only some of the listed files.
    ''' </summary>
    Private Function ExportToTempFolder() As DirectoryInfo
        ' Temporäres Verzeichnis anlegen
        Dim tempFolderName As String = IO.Path.ChangeExtension(Path.GetRandomFileName, "export")
        ' GetRandomFileName's extension is replaced. For example, "k3x9q2ab.t1z" becomes
        ' "k3x9q2ab.export" under the user's temp path.
        Dim tempFolder As New DirectoryInfo(Path.Combine(Path.GetTempPath, tempFolderName))
        If tempFolder.Exists = False Then tempFolder.Create()

        Dim fSource As FileInfo
        Dim fTarget As FileInfo

        'copy project.weps in tempfolder
        fSource = New FileInfo(System.IO.Path.Combine(Common.AktProjectPath.FullName, "project.weps"))
        fTarget = New FileInfo(System.IO.Path.Combine(tempFolder.FullName, "project.weps"))
        If fSource.Exists Then fSource.CopyTo(fTarget.FullName, True)

        'copy wecs_config.xml in tempfolder
        fSource = New FileInfo(System.IO.Path.Combine(Common.AktProjectPath.FullName, "wecs_config.xml"))
        fTarget = New FileInfo(System.IO.Path.Combine(tempFolder.FullName, "wecs_config.xml"))
        If fSource.Exists Then fSource.CopyTo(fTarget.FullName, True)

        'project controls (pic, audio)
        'background picture
        If Common.PROJECT.Backgroundimage_Filename <> "" Then
            ' Here fBkTrg is the file read from the project folder and fBkSrc is the copy written
            ' into the temp folder.
            Dim fBkTrg As New FileInfo(System.IO.Path.Combine(Common.AktProjectPath.FullName, Common.PROJECT.Backgroundimage_Filename))
            Dim fBkSrc As New FileInfo(System.IO.Path.Combine(tempFolder.FullName, Common.PROJECT.Backgroundimage_Filename))
            If fBkTrg.Exists Then fBkTrg.CopyTo(fBkSrc.FullName, True)
        End If


        'copy controls
        For Each Cont As TLivePanelBaseControl In Common.PROJECT.LivePanelControls
            If TypeOf (Cont) Is TLivePanelPicture Then
                Dim pic As TLivePanelPicture = CType(Cont, TLivePanelPicture)

                ' Only the file name of PictureFilename is used, and the picture is looked up in
                ' the project folder. For example, C:\pics\logo.png is read as <project>\logo.png.
                Dim fpic As New FileInfo(pic.PictureFilename)
                Dim cpic As New FileInfo(System.IO.Path.Combine(Common.AktProjectPath.FullName, fpic.Name))

                If cpic.Exists Then
                    Dim ctarget As New FileInfo(System.IO.Path.Combine(tempFolder.FullName, cpic.Name))
                    cpic.CopyTo(ctarget.FullName, True)
                End If

            End If
        Next


        'write all timeplans, export in temp folder
        If chkExpTimeplan.Checked = True Then
            ' TimePlaner.xml is written only when the checkbox is set, which is its default from
            ' the constructor.
            WriteTimePlaner(tempFolder)
        End If


        'write streams in temp folder
        WriteStreams(tempFolder)

        'write WDS- Imports in temp folder
        WriteWDSImports(tempFolder)

        'write wecs_script.txt in tempfolder
        fSource = New FileInfo(System.IO.Path.Combine(Common.AktProjectPath.FullName, "wecs_script.txt"))
        fTarget = New FileInfo(System.IO.Path.Combine(tempFolder.FullName, fSource.Name))
        If fSource.Exists Then
            fSource.CopyTo(fTarget.FullName, True)
        End If

        ' Later copies with overwrite set replace earlier files of the same name, while
        ' WriteWDSImports keeps a file already present.
        Return tempFolder
    End Function

    Private Sub WriteStreams(ByVal ToFolder As DirectoryInfo)

        ' One exporter instance serves all checked sequences in list order.
        Dim expStream As New TExportShowStream(Common.ENGINE)

        For Each check As Object In clbExpShows.CheckedItems
            If TypeOf (check) Is TEffect_Sequence Then
                Dim SeqEff As TEffect_Sequence = CType(check, TEffect_Sequence)
                ' Each sequence becomes "<Name>.wds" in the folder. Two checked sequences with the
                ' same name target the same file.
                Dim fTarget As New FileInfo(System.IO.Path.Combine(ToFolder.FullName, SeqEff.Name & ".wds"))
                Dim AudioFolder As DirectoryInfo = Nothing
                ' An empty AudioFilename passes Nothing as the audio folder. Otherwise the folder
                ' is the directory part of the audio path.
                If SeqEff.AudioFilename <> "" Then
                    AudioFolder = New DirectoryInfo(New FileInfo(SeqEff.AudioFilename).DirectoryName)
                End If

                expStream.BeginExport(SeqEff, SeqEff.GetAudioObject, fTarget, AudioFolder)


            End If
        Next

        expStream = Nothing
    End Sub


    Private Sub WriteWDSImports(ByVal ToFolder As DirectoryInfo)
        'copy wds files
        For Each check As Object In clbExpShows.CheckedItems

            If TypeOf (check) Is TEffect_WDSFile Then
                Dim WDSEff As TEffect_WDSFile = CType(check, TEffect_WDSFile)
                Dim ftarget As New FileInfo(System.IO.Path.Combine(ToFolder.FullName, IO.Path.GetFileName(WDSEff.Filename)))
                ' The WDS file name is used as a search pattern in the top level of the project
                ' folder, and only the first match is copied.
                Dim source As FileInfo() = Common.AktProjectPath.GetFiles(IO.Path.GetFileName(WDSEff.Filename))

                If source.Count > 0 Then
                    ' An existing target, such as one written by WriteStreams under the same name,
                    ' is kept and not replaced.
                    If Not File.Exists(ftarget.FullName) Then
                        source(0).CopyTo(ftarget.FullName, True)
                    End If
                End If

                ' The stream is read from the temp-folder copy to find the name of its audio file.
                Dim stream As New TImportStreamWECS(ftarget)

                Dim Audiosource As FileInfo() = Nothing

                Dim found_AudioFile As Boolean = False
                If Trim$(stream.AudioFileTitle) <> "" Then
                    Dim AudioTarget As New FileInfo(System.IO.Path.Combine(ToFolder.FullName, System.IO.Path.GetFileName(stream.AudioFileTitle)))
                    ' The audio title is also used as a search pattern in the project folder. A
                    ' blank title or no match copies no audio.
                    Audiosource = Common.AktProjectPath.GetFiles(stream.AudioFileTitle)
                    found_AudioFile = True

                    If Audiosource.Length > 0 Then
                        If Not File.Exists(AudioTarget.FullName) Then
                            Audiosource(0).CopyTo(AudioTarget.FullName, True)
                        End If
                    End If
                End If




            End If
        Next

    End Sub

    Private Sub WriteTimePlaner(ByVal ToFolder As DirectoryInfo)
        Dim xmlDoc As New XmlDocument

        Try


            ' Each export writes a new GUID and sets both dates to now, so the file differs on
            ' every export even when the plans did not change.
            Dim xmlele As XmlNode = xmlio.CreateFirstNode(xmlDoc, "Rentelin_Timeplanerfile_V1.0")
            xmlio.AddAttribute(xmlele, "GUID", System.Guid.NewGuid.ToString)
            xmlio.AddAttribute(xmlele, "CreateDate", Now.ToString)
            xmlio.AddAttribute(xmlele, "LastUpdate", Now.ToString)
            xmlio.AddAttribute(xmlele, "PlanName", "Unnamed Plan")

            ' The three container nodes are always written, even when the project has no plan of
            ' that kind.
            Dim xmldays As XmlNode = xmlio.AddNode(xmlele, "Dayplans")
            Dim xmlweeks As XmlNode = xmlio.AddNode(xmlele, "Weekplans")
            Dim xmlyears As XmlNode = xmlio.AddNode(xmlele, "Yearplans")

            For Each Eff As TBaseEffect In Common.PROJECT.Effects

                If TypeOf (Eff) Is TDayplan Then
                    Dim Day As TDayplan = CType(Eff, TDayplan)
                    Dim daynode As XmlNode = xmlio.AddNode(xmldays, "Day")
                    ' Each plan writes itself into its own child node through ToXML, in the order
                    ' the plans appear in Effects.
                    Day.ToXML(daynode)
                ElseIf TypeOf (Eff) Is TWeekplan Then
                    Dim Week As TWeekplan = CType(Eff, TWeekplan)
                    Dim weeknode As XmlNode = xmlio.AddNode(xmlweeks, "Week")
                    Week.ToXML(weeknode)
                ElseIf TypeOf (Eff) Is TYearplan Then
                    Dim Year As TYearplan = CType(Eff, TYearplan)
                    Dim yearnode As XmlNode = xmlio.AddNode(xmlyears, "Year")
                    Year.ToXML(yearnode)
                End If
            Next

            ' The root is appended only after all plans are added, and then saved as
            ' TimePlaner.xml.
            xmlDoc.AppendChild(xmlele)

            Dim ftarget As New FileInfo(System.IO.Path.Combine(ToFolder.FullName, "TimePlaner.xml"))
            xmlDoc.Save(ftarget.FullName)

        Catch ex As Exception
            ' Errors are shown and not rethrown, so the export goes on, possibly without
            ' TimePlaner.xml.
            MsgBox(ex.Message)
        Finally
            xmlDoc = Nothing
        End Try
    End Sub

#End Region

End Class
