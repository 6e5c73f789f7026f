' Holds the whole state of one project: the patch, layers, groups, scenes, cue lists, effects, I/O
' settings and their helper objects, all created when a TProject is constructed. The constructor
' adds a starting layer. Clone gives a copy whose main content lists are independent, while other
' members are still shared. Dispose tears the helpers down and clears the lists, so the instance
' is not meant to be used afterwards. Two pairs of helpers turn stored strings into values: a hex
' string into license fields, and the team number list into a letter string and back.
Imports Microsoft.DirectX


Public Class TProject
    ''' <summary>
    ''' A new GUID is made for each constructed project, but Clone copies this string as it is, so a
    ''' clone has the same PatchGUID as its source.
    ''' </summary>
    Public Property PatchGUID As String = Guid.NewGuid.ToString
    Public ProjectProperties As New TProjectProperties

    Public Property States As New TStates
    Public Property ChannelList As New TChannelList
    ''' <summary>
    ''' FadeMath and DataSet are given this instance while it is being built, so they hold a
    ''' reference back to the project that created them.
    ''' </summary>
    Public Property FadeMath As New TFadeMath(Me)

    Public Property Transformer As New TTransformer

    Public Property DataSet As New DataSetter(Me)


    Public Property ModbusIO As New FennoZa.Modbus.TModBus

    Public Property OutputRouting As New TOutputRouting
    Public Property ServerControl3DView As Boolean = False
    Public Property ServerControl3DViewIPAddress As String = "0.0.0.0"
    Public Property NumActiveFrames As Integer = 1
    ' Highest DMX universe index (universes 0 to mAnzUniv), the 128 lines of the output.
    Public Property mAnzUniv As Integer = 127

    Public Property PatchObjectList As New List(Of Object)   'of TFixture
    Public Property Layers As New List(Of TLayer)            'of TLayer 
    Public Property Groups As New List(Of TGroup)            'of Tgroup
    Public Property DRADATOAggregats As New List(Of TWPSOld)     'Wechselplatzschalter
    Public Property SceneGroups As New List(Of TLayer)       'of TLayer 
    Public Property ScenesLib As New List(Of TScene)         'of TScene 
    Public Property Patterns As New List(Of TScene)          'of TScene 

    Public Property CueLists As New List(Of TCueList)        'of TCueList
    Public Property SelectionOrders As New List(Of TSelectionOrder)

    ''' <summary>
    ''' Browsable(False) hides these properties from a PropertyGrid; it has no effect on code
    ''' access.
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public Property pp As Boolean = False

    <ComponentModel.Browsable(False)>
    Public Property ProjectMain As Integer = 13
    <ComponentModel.Browsable(False)>
    Public Property PatchFixInfo As String = ""
    <ComponentModel.Browsable(False)>
    Public Property FixturePatchType As String = "000"
    <ComponentModel.Browsable(False)>
    Public Property SerialNumber As String
    Public Property UserEffects As New List(Of TUserEffect)
    Public Property TimePlaner As New TTimePlaner

    Public Property LivePanels As New List(Of LivePanel.TLivePanelPage)
    Public Property Profiles As New List(Of TProfile)
    Public Property NetReceiver As New List(Of TNetReceiverConfig)
    Public Property InputEvents As New List(Of TInputEvent)


    Public Property DayLight_Longitude As Single = 8.5
    Public Property DayLight_Latitude As Single = 50
    Public Property DayLight_VirtualMasterID As Integer = 15
    Public Property DayLight_UseSummertime As Boolean = True
    Public Property DayLight_SunriseOffset As Double = 0.0
    Public Property DayLight_Enabled As Boolean = False


    Public Property DMX_IO_MATRIX As New TDMXMatrix

    Public Property EditorBackground As New TEditorBackground

    Public Property FXPresets As New List(Of DMXEffectValue)
    Public Property TextObjects As New List(Of TTextObject)
    Public Property Shapes As New List(Of TShapesX)

    Public Property AllRDMDevices As New List(Of RDMDevice)

    Public TempAktMFCTime As Double = 0

    Public Property BridgedVirtualMasterIDs As New List(Of Integer)

    Public Property ControlPage As New TControlPage

    Public Property lstTeamNumbers As New List(Of UInt16)

    ''' <summary>
    ''' Property initializers run before this body, so Layers already exists and "Terrain" becomes
    ''' its first entry.
    ''' </summary>
    Sub New()
        Dim layer As New TLayer
        layer.Name = "Terrain"
        Layers.Add(layer)
    End Sub

    ''' <summary>
    ''' Disposes the helpers before setting their references to Nothing. After this, Clone, REORG
    ''' and the other list users would throw NullReferenceException.
    ''' </summary>
    Sub Dispose()

        Transformer.Dispose()
        FadeMath.Dispose()
        ChannelList.Dispose()
        EditorBackground.BackgroundBitmap = Nothing
        FadeMath = Nothing 'mathcontrol
        ModbusIO.Close()
        ModbusIO = Nothing
        ChannelList = Nothing
        Transformer = Nothing
        PatchObjectList = Nothing
        Layers = Nothing
        Groups = Nothing
        SceneGroups = Nothing
        ScenesLib = Nothing
        UserEffects = Nothing
        FXPresets = Nothing
        TimePlaner = Nothing

        GC.Collect()
    End Sub

    Public Property AktLayer As TLayer
    Public Property MasterSequence As TBaseSequence

    Public Function Clone() As Object
        ' MemberwiseClone is shallow, so each list below is replaced with item-by-item clones.
        ' Lists not handled here, such as CueLists, Profiles and LivePanels, and helpers such as
        ' FadeMath, stay shared with the source.
        Dim newProject As TProject = CType(MemberwiseClone(), TProject)

        newProject.PatchObjectList = New List(Of Object)
        For Each obj As Object In PatchObjectList
            ' The list is typed Object, so clone() is resolved late at run time and each entry
            ' must have a Clone method.
            newProject.PatchObjectList.Add(obj.clone())
        Next

        newProject.Layers = New List(Of TLayer)
        For Each layer As TLayer In Layers
            newProject.Layers.Add(CType(layer.Clone(), TLayer))
        Next

        newProject.Groups = New List(Of TGroup)
        For Each grp As TGroup In Groups
            newProject.Groups.Add(CType(grp.Clone(), TGroup))
        Next

        newProject.SceneGroups = New List(Of TLayer)
        For Each sceneGroup As TLayer In SceneGroups
            newProject.SceneGroups.Add(CType(sceneGroup.Clone(), TLayer))
        Next

        newProject.ScenesLib = New List(Of TScene)
        For Each scene As TScene In ScenesLib
            newProject.ScenesLib.Add(CType(scene.Clone(), TScene))
        Next

        newProject.UserEffects = New List(Of TUserEffect)
        For Each effect As TUserEffect In UserEffects
            newProject.UserEffects.Add(CType(effect.Clone(), TUserEffect))
        Next

        newProject.Patterns = New List(Of TScene)
        For Each pattern As TScene In Patterns
            newProject.Patterns.Add(CType(pattern.Clone(), TScene))
        Next

        newProject.ChannelList = New TChannelList
        newProject.ChannelList = CType(ChannelList.Clone(), TChannelList)
        newProject.ControlPage = New TControlPage
        newProject.ControlPage = CType(ControlPage.Clone(), TControlPage)

        Return newProject
    End Function

    Public Sub REORG()
        ' Each entry is cast to TFixture, so any other object in PatchObjectList throws
        ' InvalidCastException.
        For Each fixture As TFixture In PatchObjectList
            fixture.TempGUID = Guid.NewGuid.ToString
        Next
    End Sub

    Structure tpProjectLicenseInfo
        Dim CustomerNumber As Integer
        Dim CustomerSubNumber As Integer
        Dim ProjectDongelType As MTXDongle.Dongle_Lizenztype
    End Structure

    Public Function GetProjectLicenseInfo() As tpProjectLicenseInfo
        Dim ret As New tpProjectLicenseInfo

        ' An empty PatchFixInfo returns a zeroed structure.
        Select Case PatchFixInfo
            Case ""
            Case Else
                Dim BIN(8) As Byte
                Dim cnt As Integer = 0
                ' Reads two hex characters at a time, starting at character 1, into BIN. Because
                ' the loop stops at Length-2, the final pair of an even-length string is not read.
                For n = 1 To PatchFixInfo.Length - 2 Step 2
                    Dim s As String = Mid(PatchFixInfo, n, 2)

                    Dim intV As Int16 = Convert.ToInt16(s, 16)
                    BIN(cnt) = CByte(intV)
                    cnt = cnt + 1
                Next
                ret.ProjectDongelType = CType(BIN(1), MTXDongle.Dongle_Lizenztype)
                ret.CustomerSubNumber = Val(BIN(6))
                ' Bytes 3 and 4 are combined low byte first, e.g. 0x10 and 0x02 give 16 + 2*256 =
                ' 528.
                ret.CustomerNumber = BIN(3) + BIN(4) * 256
        End Select


        Return ret
    End Function


    ''' <summary>
    ''' Writes each team number in decimal and maps every digit d to the letter Chr(65+d), e.g. {12,
    ''' 7} becomes "BC;H". Any exception returns an empty string.
    ''' </summary>
    Friend Function GetTeamProjectString() As String
        Try
            Dim ss As String = ""

            For n = 0 To Me.lstTeamNumbers.Count - 1
                Dim s As String = CType(Me.lstTeamNumbers.Item(n), UInteger)
                Dim ss1 As String = ""
                For nn = 1 To s.Length
                    Dim sv As String = Mid(s, nn, 1)
                    Dim byv As Byte = CByte(sv)

                    ss1 += Chr(65 + byv)
                Next
                ss += ss1 & ";"
            Next
            If ss.Length > 1 Then
                ' Drops the trailing ";" that the loop always appends after the last number.
                Return Left(ss, ss.Length - 1)
            Else
                Return ""

            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reverses GetTeamProjectString by appending to lstTeamNumbers without clearing it first, e.g.
    ''' "BC;H" adds 12 and then 7. Characters below "A" are skipped.
    ''' </summary>
    Friend Sub SetTeamProjectString(ByVal ss As String)
        Try
            Dim ssTarget As String = ""
            For n = 1 To ss.Length
                Dim s As String = Mid(ss, n, 1)
                If s = ";" Then
                    ' Val of an empty segment is 0, so ";;" adds a 0 entry.
                    Dim intV As Integer = Val(ssTarget)
                    lstTeamNumbers.Add(CUShort(intV))
                    ssTarget = ""
                Else
                    If Asc(s) >= 65 Then
                        Dim byv As Byte = Asc(s) - 65
                        ssTarget &= byv
                        ' The last segment has no closing ";", so it is added when the final
                        ' character is read. The string is converted implicitly to UShort.
                        If n = ss.Length Then
                            lstTeamNumbers.Add(ssTarget)
                        End If

                    End If
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub


End Class
