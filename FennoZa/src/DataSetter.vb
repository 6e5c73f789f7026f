''' <summary>
''' Turns user edits on a set of selected functions into programmer values on the project's
''' FadeMath, which are looked up, set and cleared by function UID. SetSelectedFunction comes first:
''' it stores the selection and derives the distinct fixtures owning those functions, and every
''' later edit acts only on that stored list. An edit reads the current item for a UID or creates a
''' new one, changes its Center and writes it back with the given MFC time; byte inputs are widened
''' to byte*257 first. Clearing removes the UID's programmer value instead.
''' </summary>
Public Class DataSetter

    ''' <summary>
    ''' Starts empty, so every edit does nothing until SetSelectedFunction is called.
    ''' </summary>
    Private AktFunctionList As New List(Of TFunction)
    Private AktFixList As New List(Of TFixture)
    
    Private _Project As TProject
    
    Public Sub New(ByVal mProject As TProject)
        _Project = mProject
    End Sub

    ''' <summary>
    ''' Replaces only the project reference; both selection lists stay as they were.
    ''' </summary>
    Public Sub RestoreProject(ByVal mProject As TProject)
        _Project = mProject
    End Sub

    Public Sub SetSelectedFunction(ByVal lstFunction As List(Of TFunction))
        ' The caller's list is stored, not copied, so later changes the caller makes to that list
        ' also change the selection.
        AktFunctionList = lstFunction
        If AktFunctionList Is Nothing Then AktFunctionList = New List(Of TFunction)

        ' Rebuilt from scratch on every call; passing Nothing empties both lists.
        AktFixList.Clear()
        If Not lstFunction Is Nothing Then
            For Each F As TFunction In lstFunction
                ' Several functions of one fixture return the same object, and the IndexOf test
                ' keeps one entry per fixture; UIDs without a fixture are skipped.
                Dim Fix As TFixture = _Project.ChannelList.Fixture(F.UID)
                If Not Fix Is Nothing Then
                    If AktFixList.IndexOf(Fix) = -1 Then AktFixList.Add(Fix)
                End If
            Next
        End If

    End Sub


    ''' <summary>
    ''' Visits every function of every patched fixture, but SetValue acts only on functions that are
    ''' also in the current selection. As a result, the selected functions lose their programmer
    ''' values and all others are left alone.
    ''' </summary>
    Public Sub Release()

        Dim Time As Double = _Project.TempAktMFCTime
        For Each Fix As TFixture In _Project.ChannelList.ListPatchedFixtures
            For Each Para As TParameter In Fix.Parameters
                For Each FNK As TFunction In Para.Functions
                    SetValue(Time, FNK, Nothing)
                Next
            Next
        Next

    End Sub

   
    ReadOnly Property CurrentSelectedFixtures() As List(Of TFixture)
        Get
            Return AktFixList
        End Get
    End Property

    ''' <summary>
    ''' Matches FNK by reference, not by UID, against the selection; a function outside the
    ''' selection is ignored. A non-Nothing item is stored as the result of its Clone, and Nothing
    ''' clears the channel.
    ''' </summary>
    Public Sub SetValue(ByVal MFCTime As Double, ByVal FNK As TFunction, ByVal DMXVal As TSceneItem)


        For Each F As TFunction In AktFunctionList
            If F Is FNK Then
                If Not DMXVal Is Nothing Then
                    'DMX-Wert vorhanden, eingeben
                    Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(F.UID)
                    If V Is Nothing Then V = New TSceneItem(F.UID)
                    V = DMXVal.Clone
                    _Project.FadeMath.Programmer_SetChannel(MFCTime, F.UID, V)
                Else
                    'kein Wert >> freigeben
                    _Project.FadeMath.Programmer_ClearChannel(F.UID)
                End If
                ' Stops at the first match, so a function listed twice is set only once.
                Exit For
            End If
        Next

    End Sub


    ''' <summary>
    ''' Prompts once, using the first selected function's value as the default, then applies the
    ''' answer to every selected function.
    ''' </summary>
    Public Sub ChangeDmxValue(ByVal MFCTime As Double)

        If AktFunctionList.Count <= 0 Then Exit Sub
        Dim DMX As DMXValue = _Project.FadeMath.Programmer_GetChannel(AktFunctionList.Item(0).UID)
        If DMX Is Nothing Then DMX = New TSceneItem(AktFunctionList.Item(0).UID)

        ' The default shown is Center divided by 256 and truncated, so a stored 65535 shows as
        ' 255.
        Dim tmp As String = InputBox("Insert DMX value (0-255)  -1=clear", , LongDMXToDMX(DMX.Center), -1, -1)
        ' An empty answer, which InputBox also returns on Cancel, changes nothing.
        If tmp = "" Then Exit Sub
        ' Answers are clamped: below -1 becomes -1, above 255 becomes 255, and -1 then becomes
        ' empty, which means clear. For example, 300 sets 255 and -7 clears. Text with no leading
        ' number reads as 0 and so sets 0.
        If Val(tmp) < -1 Then tmp = "-1"
        If Val(tmp) > 255 Then tmp = "255"
        If Val(tmp) = -1 Then tmp = ""

        For Each FNK As TFunction In AktFunctionList
            ' A non-empty answer sets each function's Center, and an empty one clears each
            ' function.
            If tmp <> "" And Not FNK Is Nothing Then
                Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                If V Is Nothing Then V = New TSceneItem(FNK.UID)

                ' An answer of 200 is stored as 200*256+200 = 51400; CByte rounds fractional
                ' answers.
                V.Center = DMXToLongDMX(CByte(Val(tmp)))

                _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
            Else
                _Project.FadeMath.Programmer_ClearChannel(FNK.UID)
            End If

        Next

        Threading.Thread.Sleep(30)
    End Sub

    ''' <summary>
    ''' Only the Pan and Tilt functions in the selection change, and the given numbers go straight
    ''' into Center, without the byte*257 widening that the other setters apply.
    ''' </summary>
    Public Sub ChangePanTilt(ByVal MFCTime As Double, ByVal lngPan As Integer, ByVal lngTilt As Integer)
        For Each FNK As TFunction In AktFunctionList
            If FNK.FunctionType = TFunctionTypes.Pan Then
                Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                If V Is Nothing Then V = New TSceneItem(FNK.UID)
                V.Center = lngPan
                _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
            ElseIf FNK.FunctionType = TFunctionTypes.Tilt Then
                Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                If V Is Nothing Then V = New TSceneItem(FNK.UID)
                V.Center = lngTilt
                _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
            End If
        Next

    End Sub

   
    ''' <summary>
    ''' Applies the same mapping as the overload below, plus amber, but only to selected functions
    ''' whose owning fixture is Fix by reference; a Fix of Nothing matches functions that have no
    ''' fixture.
    ''' </summary>
    Public Sub ChangeColorRGB(ByVal MFCTime As Double, ByVal Fix As TFixture, ByVal LightColor As TLightColorDefined)
        If AktFunctionList Is Nothing Then Exit Sub
        For Each FNK As TFunction In AktFunctionList
            If _Project.ChannelList.Fixture(FNK.UID) Is Fix Then
                If FNK.FunctionType = TFunctionTypes.Red Then
                    Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                    If V Is Nothing Then V = New TSceneItem(FNK.UID)
                    V.Center = DMXToLongDMX(LightColor.red)
                    _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
                ElseIf FNK.FunctionType = TFunctionTypes.Green Then
                    Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                    If V Is Nothing Then V = New TSceneItem(FNK.UID)
                    V.Center = DMXToLongDMX(LightColor.green)
                    _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
                ElseIf FNK.FunctionType = TFunctionTypes.Blue Then
                    Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                    If V Is Nothing Then V = New TSceneItem(FNK.UID)
                    V.Center = DMXToLongDMX(LightColor.blue)
                    _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
                ElseIf FNK.FunctionType = TFunctionTypes.Amber Then
                    Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                    If V Is Nothing Then V = New TSceneItem(FNK.UID)
                    V.Center = DMXToLongDMX(LightColor.amber)
                    _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
                ElseIf FNK.FunctionType = TFunctionTypes.Cyan Then
                    Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                    If V Is Nothing Then V = New TSceneItem(FNK.UID)
                    ' Subtractive channels take the complement of the matching additive byte: red
                    ' 55 gives cyan 200, stored as 200*257 = 51400.
                    V.Center = DMXToLongDMX(CByte(255 - LightColor.red))
                    _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
                ElseIf FNK.FunctionType = TFunctionTypes.Magenta Then
                    Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                    If V Is Nothing Then V = New TSceneItem(FNK.UID)
                    V.Center = DMXToLongDMX(CByte(255 - LightColor.green))
                    _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
                ElseIf FNK.FunctionType = TFunctionTypes.Yellow Then
                    Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                    If V Is Nothing Then V = New TSceneItem(FNK.UID)
                    V.Center = DMXToLongDMX(CByte(255 - LightColor.blue))
                    _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
                ElseIf FNK.FunctionType = TFunctionTypes.White Then
                    Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                    If V Is Nothing Then V = New TSceneItem(FNK.UID)
                    V.Center = DMXToLongDMX(LightColor.white)
                    _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
                ElseIf FNK.FunctionType = TFunctionTypes.Dimmer Then
                    Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                    If V Is Nothing Then V = New TSceneItem(FNK.UID)
                    V.Center = DMXToLongDMX(LightColor.intensity)
                    _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)

                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Applies the colour to every selected function regardless of fixture; each colour type reads
    ''' one byte, and cyan, magenta and yellow use 255 minus red, green and blue. Amber is not
    ''' handled in this overload, so selected amber functions stay unchanged here.
    ''' </summary>
    Public Sub ChangeColorRGB(ByVal MFCTime As Double, ByVal LightColor As TLightColorDefined)
        If AktFunctionList Is Nothing Then Exit Sub
        For Each FNK As TFunction In AktFunctionList

            If FNK.FunctionType = TFunctionTypes.Red Then
                Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                If V Is Nothing Then V = New TSceneItem(FNK.UID)
                V.Center = DMXToLongDMX(LightColor.red)
                _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
            ElseIf FNK.FunctionType = TFunctionTypes.Green Then
                Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                If V Is Nothing Then V = New TSceneItem(FNK.UID)
                V.Center = DMXToLongDMX(LightColor.green)
                _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
            ElseIf FNK.FunctionType = TFunctionTypes.Blue Then
                Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                If V Is Nothing Then V = New TSceneItem(FNK.UID)
                V.Center = DMXToLongDMX(LightColor.blue)
                _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
            ElseIf FNK.FunctionType = TFunctionTypes.Cyan Then
                Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                If V Is Nothing Then V = New TSceneItem(FNK.UID)
                V.Center = DMXToLongDMX(CByte(255 - LightColor.red))
                _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
            ElseIf FNK.FunctionType = TFunctionTypes.Magenta Then
                Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                If V Is Nothing Then V = New TSceneItem(FNK.UID)
                V.Center = DMXToLongDMX(CByte(255 - LightColor.green))
                _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
            ElseIf FNK.FunctionType = TFunctionTypes.Yellow Then
                Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                If V Is Nothing Then V = New TSceneItem(FNK.UID)
                V.Center = DMXToLongDMX(CByte(255 - LightColor.blue))
                _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
            ElseIf FNK.FunctionType = TFunctionTypes.White Then
                Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                If V Is Nothing Then V = New TSceneItem(FNK.UID)
                V.Center = DMXToLongDMX(LightColor.white)
                _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
            ElseIf FNK.FunctionType = TFunctionTypes.Dimmer Then
                Dim V As TSceneItem = _Project.FadeMath.Programmer_GetChannel(FNK.UID)
                If V Is Nothing Then V = New TSceneItem(FNK.UID)
                V.Center = DMXToLongDMX(LightColor.intensity)
                _Project.FadeMath.Programmer_SetChannel(MFCTime, FNK.UID, V)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Divides by 256 and truncates: 51400/256 = 200.78 gives 200. Because b*257/256 is less than
    ''' b+1, this undoes DMXToLongDMX for every byte.
    ''' </summary>
    Private Function LongDMXToDMX(ByVal lngDMX As Integer) As Byte
        Dim DMX As Byte = Int(lngDMX / 256)
        Return DMX
    End Function

    ''' <summary>
    ''' Repeats the byte in both halves, b*256+b = b*257, so 0 maps to 0 and 255 maps to 65535, the
    ''' full 16-bit span.
    ''' </summary>
    Private Function DMXToLongDMX(ByVal DMX As Byte) As Integer
        Dim LDMX As Integer = DMX * 256 + DMX
        Return LDMX
    End Function

End Class
