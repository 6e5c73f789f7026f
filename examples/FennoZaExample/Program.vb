''' <summary>
''' Builds a small project with one patched fixture, stores it with FileIO.StoreProject, opens it
''' again with FileIO.OpenProject and prints what the opened project holds.
''' Usage: FennoZaExample.exe [folder]   (default: a new folder under the temp path)
''' </summary>
Module Program
    Function Main(args As String()) As Integer
        Dim folder As String = If(args.Length > 0, args(0), Path.Combine(Path.GetTempPath(), "FennoZaExample"))
        Dim file As New FileInfo(Path.Combine(folder, "project.weps"))

        ' One fixture on DMX line 0 at address 10: a dimmer (channel 1) and a 16-bit red (2 + 3).
        Dim prj As New TProject
        Dim fx As New TFixture With {.Name = "RGB Nozzle", .DMXLine = 0, .DMXAddress = 10}
        Dim par As New TParameter(TParameterFunction.Color)
        par.Functions.Add(New TFunction(1, TFunctionTypes.Dimmer, 0) With {.UID = 1, .Name = "Dimmer"})
        par.Functions.Add(New TFunction(2, TFunctionTypes.Red, 0) With {.UID = 2, .Name = "Red", .ChannelFine = 3})
        fx.Parameters.Add(par)
        prj.PatchObjectList.Add(fx)
        prj.ChannelList.VirtualMasterName(1) = "Grand master"

        If Not FileIO.StoreProject(file, prj) Then
            Console.WriteLine("Storing failed.")
            Return 1
        End If
        Console.WriteLine("Stored " & file.FullName)

        Dim opened As TProject = FileIO.OpenProject(file)
        If opened Is Nothing Then
            Console.WriteLine("Opening failed.")
            Return 1
        End If
        Console.WriteLine("Opened project: " & opened.PatchObjectList.Count & " fixture(s), " & opened.Layers.Count & " layer(s)")
        For Each f As TFixture In opened.PatchObjectList
            Console.WriteLine("  Fixture '" & f.Name & "' at " & New DMXAddress(f.DMXLine, f.DMXAddress).ToString)
            For Each p As TParameter In f.Parameters
                For Each fn As TFunction In p.Functions
                    Dim adr As DMXAddress = opened.ChannelList.GetDMXAddress(fn.UID)
                    Console.WriteLine("    UID " & fn.UID & " " & fn.ToString & " -> " & adr.ToString & If(fn.ChannelFine > 0, " (fine channel " & fn.ChannelFine & ")", ""))
                Next
            Next
        Next
        Console.WriteLine("  Virtual master 1: " & opened.ChannelList.VirtualMasterName(1))
        Return 0
    End Function
End Module
