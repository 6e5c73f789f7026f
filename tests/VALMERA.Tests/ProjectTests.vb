<Collection("Program")>
Public Class ProjectTests

    ''' <summary>
    ''' A project patched from the shipped library (mixed-case folders and files) opens again with
    ''' no message box: each fixture file is found and imported again. It does so too when its
    ''' fixture file lies outside the library.
    ''' </summary>
    <Fact>
    Public Sub P2_NewProjectIsWrittenAndOpensAgain()
        ' The program runs under de-DE (frmMain), so the library's fixture files are read that way.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.GetCultureInfo("de-DE")
        PatchTests.NewProjectWithAssemblies("Pumps", 1)
        Dim Name As String = Common.AktProjectPath.Name
        Dim weps As String = Path.Combine(VALMERA.My.Settings.ProjectPath, Name, "project.weps")
        Assert.True(Common.Project_Save())
        Assert.True(File.Exists(weps))

        Assert.Equal(0, ProjectJobTests.CountMessageBoxes(DialogResult.OK, Sub() Assert.True(Common.Project_Open(Name))))
        Assert.Equal(Path.Combine(VALMERA.My.Settings.ProjectPath, Name), Common.AktProjectPath.FullName)
        Assert.Equal("Pump", ENGINE.CHANNELLIST.ListPatchedFixtures.Single.Name)

        ' A fixture file from outside the library is not imported again; the load goes on.
        ENGINE.CHANNELLIST.ListPatchedFixtures.Single.FullFilename = Path.Combine(Path.GetTempPath(), "Pump.snf")
        Assert.True(Common.Project_Save())
        Assert.Equal(0, ProjectJobTests.CountMessageBoxes(DialogResult.OK, Sub() Assert.True(Common.Project_Open(Name))))
    End Sub

End Class
