Imports FennoZa

''' <summary>
''' Helpers of the program: work folder, folder copy, patch rules and lookups over the project.
''' </summary>
Module Tools

    ''' <summary>
    ''' Registry key of the program under HKEY_CURRENT_USER. The value WorkPath holds the work folder.
    ''' </summary>
    Public Const REGISTRY_KEY As String = "Software\WEPS"
    Public Const REGISTRY_VALUE_WORKPATH As String = "WorkPath"

#Region "Work folder"
    ''' <summary>
    ''' Reads the work folder from the registry (HKCU\Software\WEPS, value WorkPath). When the key
    ''' or the value is absent or empty, the default folder WEPS in the user's documents folder is
    ''' returned. The folder itself is not created here.
    ''' </summary>
    Public Function GetRegistryPath_WorkPath() As IO.DirectoryInfo
        Dim wp As String = ""
        Try
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(REGISTRY_KEY, False)
                If key IsNot Nothing Then
                    Dim v As Object = key.GetValue(REGISTRY_VALUE_WORKPATH, "")
                    If v IsNot Nothing Then wp = CStr(v)
                End If
            End Using
        Catch ex As Exception
            wp = ""
        End Try

        If Trim(wp) = "" Then
            Dim docs As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            If docs = "" Then docs = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
            wp = IO.Path.Combine(docs, "WEPS")
        End If

        Return New IO.DirectoryInfo(wp)
    End Function
#End Region

#Region "Folder"
    ''' <summary>
    ''' Copies all files and subfolders of Source into Target. Target is created if missing, and
    ''' files already there are overwritten.
    ''' </summary>
    Public Sub CopyFolder(ByVal Source As IO.DirectoryInfo, ByVal Target As IO.DirectoryInfo)
        If Not Target.Exists Then Target.Create()

        For Each fi As IO.FileInfo In Source.GetFiles()
            fi.CopyTo(IO.Path.Combine(Target.FullName, fi.Name), True)
        Next

        For Each di As IO.DirectoryInfo In Source.GetDirectories()
            CopyFolder(di, New IO.DirectoryInfo(IO.Path.Combine(Target.FullName, di.Name)))
        Next
    End Sub
#End Region

#Region "Patch"
    ''' <summary>
    ''' Is any channel of StartChannel .. StartChannel + Range - 1 on DMXLine used by a patched fixture?
    ''' </summary>
    Private Function IsRangeUsed(ByVal DMXLine As Integer, ByVal StartChannel As Integer, ByVal Range As Integer) As Boolean
        Dim EndChannel As Integer = StartChannel + Range - 1
        For Each F As TFixture In Common.ENGINE.CHANNELLIST.ListPatchedFixtures
            If F.UnpachedFixture Then Continue For
            If F.DMXLine <> DMXLine Then Continue For
            Dim fr As Integer = F.GetRange
            If fr <= 0 Then Continue For
            Dim FStart As Integer = F.DMXAddress
            Dim FEnd As Integer = F.DMXAddress + fr - 1
            ' Two ranges overlap when each starts before the other ends.
            If StartChannel <= FEnd And FStart <= EndChannel Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the first address on DMXLine at or after StartChannel where Range channels in a row
    ''' are free of every patched fixture. The range must end on the line (channel 512 at most).
    ''' An invalid address (IsValid False) is returned when no such place exists.
    ''' </summary>
    Public Function GetNextFreeAddress(ByVal DMXLine As Integer, ByVal StartChannel As Integer, ByVal Range As Integer) As DMXAddress
        If Range < 1 Then Range = 1
        If StartChannel < 1 Then StartChannel = 1

        For ch As Integer = StartChannel To 512 - Range + 1
            If Not IsRangeUsed(DMXLine, ch, Range) Then
                Return New DMXAddress(DMXLine, ch)
            End If
        Next

        Return New DMXAddress(-1, 0)
    End Function

    ''' <summary>
    ''' The next patch id: one above the highest PatchID of all patched fixtures (1 for an empty patch).
    ''' </summary>
    Public Function GetNextStartByPatchID() As Integer
        Dim maxID As Integer = 0
        For Each F As TFixture In Common.ENGINE.CHANNELLIST.ListPatchedFixtures
            If F.PatchID > maxID Then maxID = F.PatchID
        Next
        Return maxID + 1
    End Function

    ''' <summary>
    ''' The aggregat (assembly) of the project that holds the function with this UID, or Nothing.
    ''' </summary>
    Public Function FindAggregatByFunction(ByVal UID As Integer) As TWPSAggregat
        If Common.PROJECT Is Nothing Then Return Nothing
        For Each Agg As TWPSAggregat In Common.PROJECT.Aggregats
            For Each Fix As TFixture In Agg.TempListFixtures
                For Each Param As TParameter In Fix.Parameters
                    For Each Func As TFunction In Param.Functions
                        If Func.UID = UID Then Return Agg
                    Next
                Next
            Next
        Next
        Return Nothing
    End Function
#End Region

#Region "Shows"
    ''' <summary>
    ''' The show file names the controller knows: one "&lt;name&gt;.wds" per sequence (as the export
    ''' writes it) and the file name of every imported WDS show.
    ''' </summary>
    Public Function GetListOfShownames() As List(Of String)
        Dim ret As New List(Of String)
        If Common.PROJECT Is Nothing Then Return ret

        For Each Eff As TBaseEffect In Common.PROJECT.Effects
            Dim n As String = ""
            If TypeOf Eff Is TEffect_Sequence Then
                n = IO.Path.GetFileNameWithoutExtension(Eff.Name) & ".wds"
            ElseIf TypeOf Eff Is TEffect_WDSFile Then
                Dim w As TEffect_WDSFile = DirectCast(Eff, TEffect_WDSFile)
                If w.Filename <> "" Then
                    n = IO.Path.GetFileName(w.Filename)
                Else
                    n = IO.Path.GetFileNameWithoutExtension(Eff.Name) & ".wds"
                End If
            End If
            If n <> "" AndAlso ret.IndexOf(n) = -1 Then ret.Add(n)
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Sends every patched function back to its home value at once. Running waveform effects are
    ''' ended, because the home slot carries no effect.
    ''' </summary>
    Public Sub HomeAll()
        If Common.ENGINE Is Nothing Then Exit Sub
        If Common.ENGINE.CHASER Is Nothing Then Exit Sub

        Dim T As Double = Common.ENGINE.SYSTIME
        For Each F As TFixture In Common.ENGINE.CHANNELLIST.ListPatchedFixtures
            For Each P As TParameter In F.Parameters
                For Each FN As TFunction In P.Functions
                    Dim s As New TSlotValue(FN.UID)
                    s.SetProgrammerValue(CSng(1.0F / 255 * FN.Home))
                    s.DataChanged = False
                    Common.ENGINE.CHASER.FadeTo(FN.UID, s, T, 0)
                Next
            Next
        Next
    End Sub
#End Region

End Module
