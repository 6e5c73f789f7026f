''' <summary>Shared helpers: a small fixture and a fresh temp folder.</summary>
Friend Module Fx

    ''' <summary>A fixture at line/address with a dimmer on channel 1 and a red with fine channel 2/3.</summary>
    Function MakeFixture(name As String, line As Integer, adr As Integer, uid1 As Integer, uid2 As Integer) As TFixture
        Dim f As New TFixture With {.Name = name, .DMXLine = line, .DMXAddress = adr}
        Dim p As New TParameter(TParameterFunction.Other)
        p.Functions.Add(New TFunction(1, TFunctionTypes.Dimmer, 0) With {.UID = uid1})
        p.Functions.Add(New TFunction(2, TFunctionTypes.Red, 0) With {.UID = uid2, .ChannelFine = 3})
        f.Parameters.Add(p)
        Return f
    End Function

    Function TempDir() As DirectoryInfo
        Dim d As New DirectoryInfo(Path.Combine(Path.GetTempPath(), "fz_test_" & Guid.NewGuid.ToString("N")))
        d.Create()
        Return d
    End Function

    Function DataFile(name As String) As FileInfo
        Return New FileInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name))
    End Function
End Module
