' Bridges the application and the native synchroLocal.dll through pipe-delimited text commands.
' Outgoing methods build strings such as "Sync|guid|property|value" or "Delete|guid" and pass each
' one through SendToDLL. CheckChangesFromV3D polls the library for incoming commands and raises
' the shared events for control commands. For SYNC it finds the object in a TProject by TempGUID
' and writes the property through reflection. The Z value is negated when sent and when received,
' so the two sides use opposite signs on that axis. Camera state goes through the imported camera
' functions as a TCamera structure instead.
Imports System.Runtime.InteropServices

Public Class TSyncronizer

    ''' <summary>
    ''' These shared events are raised only from CheckChangesFromV3D, so handlers run synchronously
    ''' on whichever thread calls that poll.
    ''' </summary>
    Public Shared Event ShowPatch()
    Public Shared Event HidePatch()
    Public Shared Event SaveProject()
    Public Shared Event OpenProject(ByVal ProjectName As String)
    Public Shared Event ExitApplication()

    ''' <summary>
    ''' A VB Structure is laid out sequentially by default, and this one is passed to the native
    ''' camera functions as is. Reordering, adding or retyping fields changes what the library reads
    ''' and writes.
    ''' </summary>
    Public Structure TCamera
        Public Pos_X As Single
        Public Pos_Y As Single
        Public Pos_Z As Single
        Public Rot_X As Single
        Public Rot_Y As Single
        Public Rot_Z As Single
        Public IsFlyMode As Boolean
    End Structure


    ''' <summary>
    ''' Sends one Sync command per TNullObject in the list and silently skips any other item. An
    ''' empty value returns before anything is sent. The property name is passed in the caller's
    ''' casing. Only the Z check ignores case.
    ''' </summary>
    Public Shared Sub SyncMultiPropertie(ByVal ObjectList As List(Of Object), ByVal Propetiename As String, ByVal NewValue As String)
        If NewValue = "" Then Exit Sub
        Dim CMD As String

        For Each GenObj As Object In ObjectList
            If TypeOf GenObj Is TNullObject Then
                Dim TmpPad As TNullObject = CType(GenObj, TNullObject)
                Dim TmpGUID As String = TmpPad.TempGUID
                Dim SendValue As String = NewValue
                ' Negating the string converts it to a number and back, so "2.5" is sent as
                ' "-2.5". A non-numeric Z value throws here.
                If Propetiename.ToUpper = "Z" Then
                    SendValue = -NewValue
                End If
                CMD = "Sync|" & TmpGUID & "|" & Propetiename & "|" & SendValue.ToString
                SendToDLL(CMD)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Single-object form of the same command. The object must be a TNullObject for the cast to
    ''' succeed. There is no empty-value check, so a Z update needs a numeric value before it can be
    ''' negated.
    ''' </summary>
    Public Shared Sub SyncPropertie(ByVal SingleObject As Object, ByVal Propetiename As String, ByVal NewValue As String)
        Dim CMD As String
        Dim TmpPad As TNullObject = CType(SingleObject, TNullObject)
        Dim TmpGUID As String = TmpPad.TempGUID

        If Propetiename.ToUpper = "Z" Then
            NewValue = -NewValue
        End If

        CMD = "Sync|" & TmpGUID & "|" & Propetiename & "|" & NewValue.ToString
        SendToDLL(CMD)
    End Sub

    Public Shared Sub DeleteObject(ByVal SingleObject As Object)
        Dim CMD As String
        Dim TmpPad As TNullObject = CType(SingleObject, TNullObject)
        CMD = "Delete|" & TmpPad.TempGUID
        SendToDLL(CMD)
    End Sub

    ''' <summary>
    ''' Concatenating the enum with &amp; writes its underlying numeric value, not its member name,
    ''' giving a command like "SetDependencie|guid|3|12".
    ''' </summary>
    Public Shared Sub SetDependencies(ByVal FixGUID As String, ByVal DependencieID As TFunctionTypes, ByVal UID As Integer)
        Dim CMD As String
        CMD = "SetDependencie|" & FixGUID & "|" & DependencieID & "|" & UID.ToString
        SendToDLL(CMD)
    End Sub

    Public Shared Sub AddNewDependencies(ByVal FixGUID As String, ByVal DependencieID As TFunctionTypes)
        Dim CMD As String
        CMD = "AddDependencie|" & FixGUID & "|" & DependencieID
        SendToDLL(CMD)
    End Sub


    Public Shared Sub DeleteDependencies(ByVal FixGUID As String, ByVal DependencieID As TFunctionTypes)
        Dim CMD As String
        CMD = "DelDependencie|" & FixGUID & "|" & DependencieID
        SendToDLL(CMD)
    End Sub


    Public Shared Sub AddNewFixtures(ByVal FileOfNewFixtures As IO.FileInfo)
        Dim CMD As String
        CMD = "AddFixtures|" & FileOfNewFixtures.FullName
        SendToDLL(CMD)
    End Sub

    Public Shared Sub SyncFromFile(ByVal FileOfFixtures As IO.FileInfo)
        Dim CMD As String
        CMD = "SyncFromFile|" & FileOfFixtures.FullName
        SendToDLL(CMD)
    End Sub

    Public Shared Sub Send_LoadProject(ByVal ProjectName As String)
        Dim CMD As String
        CMD = "OpenProject|" & ProjectName
        SendToDLL(CMD)
    End Sub

    ''' <summary>
    ''' Removes each fixture on the native side by its GUID, pauses 100 ms, and then sends the whole
    ''' list back as one file. The delete commands therefore go out before the AddFixtures command
    ''' that re-creates the fixtures.
    ''' </summary>
    Public Shared Sub UpdateFixtures(ByVal fixList As List(Of TFixture))
        For Each Fix As TFixture In fixList
            DeleteObject(Fix)
        Next
        System.Threading.Thread.Sleep(100)

        ' GetTempFileName already returns a rooted path and creates an empty file there. Combine
        ' returns that path unchanged, and StoreFixtureList then writes into it.
        Dim FileOfNewFixtures As IO.FileInfo = New IO.FileInfo(IO.Path.Combine(IO.Path.GetTempPath.ToString, IO.Path.GetTempFileName.ToString))

        FileIO.StoreFixtureList(FileOfNewFixtures, fixList)
        AddNewFixtures(FileOfNewFixtures)
    End Sub

    Public Shared Sub SendSaveWorld()
        Dim CMD As String
        CMD = "SaveWorld"
        SendToDLL(CMD)
    End Sub

    ''' <summary>
    ''' Every outgoing command funnels through here. The Boolean result of the native call is
    ''' discarded.
    ''' </summary>
    Private Shared Sub SendToDLL(ByVal CMD As String)
        SendV3DCommandEx(CMD)
    End Sub

    ''' <summary>
    ''' Drains the native queue one command at a time until the library reports no command or
    ''' returns an empty string. Anything already queued is handled in a single call. LastIndex
    ''' lives for the whole call, so consecutive SYNC commands for neighbouring objects start their
    ''' search near the previous hit.
    ''' </summary>
    Public Shared Sub CheckChangesFromV3D(ByVal Project As TProject)
        Dim ALLCmd As String
        Dim NewData As Boolean = False
        Dim Temp() As String
        Dim StartIndex As Integer = 0
        Dim LastIndex As Integer = 0
        Do
            ALLCmd = ""
            If Not GetFirstPadCommandEx(ALLCmd) Then Exit Do
            If ALLCmd = "" Then Exit Do
            Temp = Split(ALLCmd, "|", -1)
            If Temp Is Nothing Then Exit Do
            If Temp.Length <= 0 Then Exit Do

            ' Each command runs inside its own Try. A malformed command, such as a SYNC with fewer
            ' than four fields or a value the converter rejects, is swallowed, and the loop goes
            ' on to the next command.
            Try
                Select Case Temp(0).ToUpper
                    Case "SHOWPATCH"
                        RaiseEvent ShowPatch()
                    Case "HIDEPATCH"
                        RaiseEvent HidePatch()
                    Case "SAVEPROJECT"
                        RaiseEvent SaveProject()
                    Case "OPENPROJECT"
                        If Temp.Length < 2 Then Exit Select
                        RaiseEvent OpenProject(Temp(1))
                    Case "EXITPATCH"
                        RaiseEvent ExitApplication()
                    Case "SYNC"
                        If Project Is Nothing Then Exit Select

                        Dim GUID As String = Temp(1)
                        Dim Prop As String = Temp(2).ToUpper
                        Dim Val As String = Temp(3)

                        ' The mirror of the outgoing negation: a received "-1.5" becomes "1.5"
                        ' before it is assigned.
                        If Prop = "Z" Then
                            Val = -CDbl(Val)
                        End If

                        ' Scans AllObjects from LastIndex and checks each top-level object and
                        ' then its children. A hit stores I - 1 so the next search starts one
                        ' before it. If nothing is found and the scan began above 0, it restarts
                        ' from 0 once. Example: a hit at index 5 sets LastIndex 4. The next GUID,
                        ' at index 2, is missed from 4 upward, so LastIndex resets to 0, the
                        ' rescan finds it, and LastIndex becomes 1. A hit at index 0 gives -1,
                        ' which the next pass clamps to 0.
                        Dim TmpFix As Object
                        Do
                            TmpFix = Nothing
                            If LastIndex < 0 Then LastIndex = 0
                            For I As Integer = LastIndex To Project.ChannelList.AllObjects.Count - 1
                                Dim GU As String = Project.ChannelList.AllObjects(I).TempGUID
                                If GU = GUID Then
                                    TmpFix = Project.ChannelList.AllObjects(I)
                                    LastIndex = I - 1
                                    Exit For
                                Else
                                    Dim ChildTmpFix As Object = FindObject(Project.ChannelList.AllObjects(I), GUID)
                                    If Not ChildTmpFix Is Nothing Then
                                        TmpFix = ChildTmpFix
                                        LastIndex = I - 1
                                        Exit For
                                    End If
                                End If
                            Next
                            If TmpFix IsNot Nothing Or LastIndex <= 0 Then Exit Do
                            LastIndex = 0
                        Loop

                        If TmpFix IsNot Nothing Then
                            ' Matches the property name case-insensitively and converts the text
                            ' by the property's CLR type name. A type not listed leaves the
                            ' property untouched. Only the first matching property is set.
                            Dim TmpProperties() As System.Reflection.PropertyInfo = TmpFix.GetType.GetProperties
                            For Each FoundProperty As System.Reflection.PropertyInfo In TmpProperties
                                If FoundProperty.Name.ToUpper = Prop.ToUpper Then
                                    Dim TypName As String = FoundProperty.PropertyType.Name
                                    Select Case TypName.ToLower
                                        Case "single" : FoundProperty.SetValue(TmpFix, CSng(Val), Nothing)
                                        Case "string" : FoundProperty.SetValue(TmpFix, Val, Nothing)
                                        Case "double" : FoundProperty.SetValue(TmpFix, CDbl(Val), Nothing)
                                        Case "byte" : FoundProperty.SetValue(TmpFix, CByte(Val), Nothing)
                                        Case "boolean" : FoundProperty.SetValue(TmpFix, CBool(Val), Nothing)
                                        Case "integer" : FoundProperty.SetValue(TmpFix, CInt(Val), Nothing)
                                        Case "int32" : FoundProperty.SetValue(TmpFix, CInt(Val), Nothing)
                                        Case "int16" : FoundProperty.SetValue(TmpFix, CShort(Val), Nothing)
                                        Case "short" : FoundProperty.SetValue(TmpFix, CShort(Val), Nothing)
                                        Case "uint16" : FoundProperty.SetValue(TmpFix, CUShort(Val), Nothing)
                                        Case "uint32" : FoundProperty.SetValue(TmpFix, CUInt(Val), Nothing)
                                        Case "uint64" : FoundProperty.SetValue(TmpFix, CULng(Val), Nothing)
                                        Case "uinteger" : FoundProperty.SetValue(TmpFix, CUInt(Val), Nothing)
                                        Case "long", "int64" : FoundProperty.SetValue(TmpFix, CLng(Val), Nothing)
                                    End Select
                                    Exit For
                                End If
                            Next

                        End If
                End Select
            Catch ex As Exception

            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Depth-first search through the object's Childs. It returns the first object whose TempGUID
    ''' matches, or Nothing. The TempGUID read is late-bound, and any object that does not match
    ''' must be castable to TNullObject.
    ''' </summary>
    Private Shared Function FindObject(ByVal ParentObject As Object, ByVal GUID As String) As Object
        If ParentObject.TempGUID = GUID Then
            Return ParentObject
        Else
            Dim tmpFix As TNullObject = CType(ParentObject, TNullObject)
            For Each Obj As Object In tmpFix.Childs
                Dim GenFix As Object = FindObject(Obj, GUID)
                If Not GenFix Is Nothing Then Return GenFix
            Next
        End If
        Return Nothing
    End Function


#Region "DLL IMPORT"
    ''' <summary>
    ''' The command crosses into native code as a COM BSTR. The returned Boolean is the library's
    ''' own success flag.
    ''' </summary>
    <DllImport("synchroLocal.dll")> _
    Public Shared Function SendV3DCommandEx(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal cmd As String) As Boolean
    End Function

    ''' <summary>
    ''' Polled by CheckChangesFromV3D. The next queued command comes back through the Out BSTR
    ''' parameter, and False means nothing could be read.
    ''' </summary>
    <DllImport("synchroLocal.dll")> _
    Public Shared Function GetFirstPadCommandEx(<Out(), MarshalAs(UnmanagedType.BStr)> ByRef cmd As String) As Boolean
    End Function


    ''' <summary>
    ''' The Set camera functions take TCamera by value and only pass it in. The Get functions take
    ''' it ByRef so the library can fill it in.
    ''' </summary>
    <DllImport("synchroLocal.dll")> _
    Public Shared Function SetV3DCamera(ByVal Cam As TCamera) As Boolean
    End Function

    <DllImport("synchroLocal.dll")> _
    Public Shared Function SetVPADCamera(ByVal Cam As TCamera) As Boolean
    End Function


    <DllImport("synchroLocal.dll")> _
    Public Shared Function GetVPADCamera(ByRef Cam As TCamera) As Boolean
    End Function

    <DllImport("synchroLocal.dll")> _
    Public Shared Function GetV3DCamera(ByRef Cam As TCamera) As Boolean
    End Function
#End Region


End Class
