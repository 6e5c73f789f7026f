<Collection("Program")>
Public Class ProjectTests

    <Fact>
    Public Sub P2_NewProjectIsWrittenAndOpensAgain()
        Program.Start()
        Dim Name As String = Program.NewName("p2")
        Assert.True(Common.Project_New(Name))
        Dim weps As String = Path.Combine(VALMERA.My.Settings.ProjectPath, Name, "project.weps")
        Assert.True(File.Exists(weps))

        Assert.True(Common.Project_Open(Name))
        Assert.NotNull(PROJECT)
        Assert.Equal(Path.Combine(VALMERA.My.Settings.ProjectPath, Name), Common.AktProjectPath.FullName)
    End Sub

End Class
