' Rebuilds a TProject from its XML node, and writes the editor background and patch-object trees
' back out as XML. ProjectFromXml first copies the scalar attributes of the root node. It then
' reads each optional child section and appends the results to the project's collections. Next it
' relinks loaded profiles into fixture functions by GUID, and finally builds the channel list and
' restores addresses. The order matters: objects and modules must be in PatchObjectList before
' profiles are linked and channels registered. ObjectToXML walks the object tree recursively,
' choosing the element name from the runtime type.
Imports System.Xml
Imports System.IO
Imports FennoZa.SolleTro


Partial Public Class FileIO

    ''' <summary>
    ''' Returns the new project through the function name. ContentPath is used only when building
    ''' live panels.
    ''' </summary>
    Private Shared Function ProjectFromXml(ByVal n As XmlNode, ByVal ContentPath As DirectoryInfo) As TProject
        ProjectFromXml = New TProject
        ' From here on, any exception jumps to the next statement, so a bad attribute or section
        ' leaves that part at its default and the remaining sections still load; the caller gets a
        ' partly filled project instead of an exception.
        On Error Resume Next
        ' Each call is given the field it should fill from the named attribute on the root node.
        GetAttribute(n, "ProjectName", ProjectFromXml.ProjectProperties.ProjectName)
        GetAttribute(n, "PatchGUID", ProjectFromXml.PatchGUID)
        GetAttribute(n, "SerialNumber", ProjectFromXml.SerialNumber)
        GetAttribute(n, "Builder", ProjectFromXml.ProjectProperties.Builder)
        GetAttribute(n, "CreateDate", ProjectFromXml.ProjectProperties.CreateDate)
        GetAttribute(n, "ProjectMain", ProjectFromXml.ProjectMain)
        GetAttribute(n, "LastUpdate", ProjectFromXml.ProjectProperties.LastUpdate)
        GetAttribute(n, "Version", ProjectFromXml.ProjectProperties.Version)
        GetAttribute(n, "Revision", ProjectFromXml.ProjectProperties.Revision)
        GetAttribute(n, "Director", ProjectFromXml.ProjectProperties.Director)
        GetAttribute(n, "Producer", ProjectFromXml.ProjectProperties.Producer)
        GetAttribute(n, "Project_Country", ProjectFromXml.ProjectProperties.Project_Country)
        GetAttribute(n, "Project_OpeningDate", ProjectFromXml.ProjectProperties.Project_OpeningDate)
        GetAttribute(n, "Project_Manufacturer", ProjectFromXml.ProjectProperties.Project_Manufacturer)
        GetAttribute(n, "Project_Town", ProjectFromXml.ProjectProperties.Project_Town)
        GetAttribute(n, "Regie", ProjectFromXml.ProjectProperties.Regie)
        GetAttribute(n, "Designer3D", ProjectFromXml.ProjectProperties.Designer3D)
        GetAttribute(n, "PatchFixInfo", ProjectFromXml.PatchFixInfo)
        GetAttribute(n, "pp", ProjectFromXml.pp)
        GetAttribute(n, "ServerControl3DView", ProjectFromXml.ServerControl3DView)
        GetAttribute(n, "ServerControl3DViewIPAddress", ProjectFromXml.ServerControl3DViewIPAddress)
        GetAttribute(n, "DayLight_Latitude", ProjectFromXml.DayLight_Latitude)
        GetAttribute(n, "DayLight_Longitude", ProjectFromXml.DayLight_Longitude)
        GetAttribute(n, "DayLight_VirtualMasterID", ProjectFromXml.DayLight_VirtualMasterID)
        GetAttribute(n, "DayLight_UseSummertime", ProjectFromXml.DayLight_UseSummertime)
        GetAttribute(n, "DayLight_SunriseOffset", ProjectFromXml.DayLight_SunriseOffset)
        GetAttribute(n, "DayLight_Enabled", ProjectFromXml.DayLight_Enabled)
        GetAttribute(n, "FixturePatchType", ProjectFromXml.FixturePatchType)
        ' ScenePatchType is not stored directly: it is read into a local string and handed to
        ' SetTeamProjectString, which decides how the project uses it.
        Dim mScenePatchType As String = ""
        GetAttribute(n, "ScenePatchType", mScenePatchType)
        ProjectFromXml.SetTeamProjectString(mScenePatchType)
        ' Every section lookup may yield Nothing, and each block below is skipped in that case.
        ' Some element names differ from their targets: "scenelibrary" feeds ScenesLib,
        ' "externcontrol" feeds InputEvents and "aggpatterns" feeds Patterns.
        Dim Objects As XmlNode = GetNode(n, "objects")
        Dim Layers As XmlNode = GetNode(n, "layers")
        Dim Profiles As XmlNode = GetNode(n, "profiles")
        Dim Groups As XmlNode = GetNode(n, "groups")
        Dim Scenegroups As XmlNode = GetNode(n, "scenegroups")
        Dim ScenePresets As XmlNode = GetNode(n, "scenelibrary")
        Dim UserEffects As XmlNode = GetNode(n, "usereffects")
        Dim MatrixPlanes As XmlNode = GetNode(n, "matrixplanes")
        Dim EffectPresets As XmlNode = GetNode(n, "effectpresets")
        Dim ModbusConfig As XmlNode = GetNode(n, "modbusconfig")
        Dim LivePanels As XmlNode = GetNode(n, "livepanels")
        Dim NetReceiverNode As XmlNode = GetNode(n, "netreceiver")
        Dim OutputRoute As XmlNode = GetNode(n, "outputroute")
        Dim InputEvents As XmlNode = GetNode(n, "externcontrol")
        Dim AggList As XmlNode = GetNode(n, "aggnames")
        Dim AggPatternList As XmlNode = GetNode(n, "aggpatterns")
        Dim BackGroundInfo As XmlNode = GetNode(n, "editorback")
        Dim TextObjects As XmlNode = GetNode(n, "editortext")
        Dim VMNames As XmlNode = GetNode(n, "vmnames")
        Dim Shapes As XmlNode = GetNode(n, "shape")
        Dim ModList As XmlNode = GetNode(n, "modules")
        Dim DRADATOAggregats As XmlNode = GetNode(n, "DRADATOAggregats")
        Dim ControlPage As XmlNode = GetNode(n, "controlpage")

        Dim NewObject As Object
        Dim NewModul As TFixtureModul
        Dim NewLayer As TLayer
        Dim LNode As XmlNode
        Dim PresetNode As XmlNode
        Dim PreLayer As TLayer
        Dim mProfile As TProfile
        Dim FunctionFound As Boolean
        Dim mScene As TScene

        Dim tmpEffect As DMXEffectValue
        Dim tmpEffectNode As XmlNode
        Dim mSceneNode As XmlNode
        Dim newPatchpresets As TScene

        RaiseEvent ShowMessage("Reading objects.")

        If Not Objects Is Nothing Then
            For Each Item As XmlNode In Objects
                ' Reset before each call, so if ObjectFromXML raises, the assignment is skipped,
                ' the value stays Nothing and no earlier object is added a second time.
                NewObject = Nothing
                NewObject = ObjectFromXML(Item, 0)
                If Not NewObject Is Nothing Then ProjectFromXml.PatchObjectList.Add(NewObject)
            Next
        End If

        If Not ModList Is Nothing Then
            For Each NItem As XmlNode In ModList
                ' Modules get the base object data first and then the fixture data, and land in
                ' the same PatchObjectList as the objects read above, so the later passes see them
                ' too.
                NewModul = New TFixtureModul(0, 0, 0)
                NullObjectFromXML(NItem, NewModul)
                FixtureFromXML(NItem, NewModul, 0)
                ProjectFromXml.PatchObjectList.Add(NewModul)
            Next
        End If

        If Not Layers Is Nothing Then
            ' Layers are cleared only when the section exists; without it, the layers created by
            ' New TProject are kept.
            ProjectFromXml.Layers.Clear()
            For Each LNode In Layers
                NewLayer = New TLayer()
                LayerFromXML(LNode, NewLayer)
                ProjectFromXml.Layers.Add(NewLayer)
            Next
        End If

        If Not Profiles Is Nothing Then
            RaiseEvent ShowMessage("Reading profiles.")
            ' For every loaded profile, each fixture function whose pre, post or simulation
            ' profile carries the same GUID is pointed at this instance, so all functions share
            ' the objects held in Profiles. For example, a function whose PreProfile has GUID G
            ' ends up referencing the entry for G that was just added.
            For Each LNode In Profiles
                mProfile = New TProfile()
                ProfileFromXML(LNode, mProfile)
                ProjectFromXml.Profiles.Add(mProfile)
                'Funktion einbinden
                FunctionFound = False
                ' The loop variable is typed TNullObject, so every entry in PatchObjectList must
                ' be one. The TFixture conversion relies on ObjectType being FixtureObject.
                For Each tmpObject As TNullObject In ProjectFromXml.PatchObjectList
                    If tmpObject.ObjectType = TObjectType.FixtureObject Then
                        Dim tmpFix As TFixture = tmpObject
                        For Each para As TParameter In tmpFix.Parameters
                            For Each Fu As TFunction In para.Functions
                                If Fu.PreProfile.GUID = mProfile.GUID Then
                                    Fu.PreProfile = mProfile
                                    FunctionFound = True
                                End If
                                If Fu.PostProfile.GUID = mProfile.GUID Then
                                    Fu.PostProfile = mProfile
                                    FunctionFound = True
                                End If
                                If Fu.SimulationProfile.GUID = mProfile.GUID Then
                                    Fu.SimulationProfile = mProfile
                                    FunctionFound = True
                                End If
                            Next
                        Next
                    End If
                Next
            Next
        End If


        ' This message is raised even when no groups section exists, unlike the profiles message,
        ' which is raised only inside its block.
        RaiseEvent ShowMessage("Reading groups.")
        If Not Groups Is Nothing Then
            For Each LNode In Groups
                Dim mGroup As New TGroup
                GroupFromXML(LNode, mGroup)
                ProjectFromXml.Groups.Add(mGroup)
            Next
        End If
        If Not Scenegroups Is Nothing Then
            ' Scene groups are cleared and rebuilt the same way as layers, and each entry is read
            ' with LayerFromXML as a TLayer.
            ProjectFromXml.SceneGroups.Clear()
            For Each LNode In Scenegroups
                PreLayer = New TLayer()
                LayerFromXML(LNode, PreLayer)
                ProjectFromXml.SceneGroups.Add(PreLayer)
            Next
        End If
        ' Scene library entries and pattern entries below are both parsed by SceneFromXML but go
        ' to different lists.
        If Not ScenePresets Is Nothing Then
            For Each PresetNode In ScenePresets
                mScene = SceneFromXML(PresetNode)
                ProjectFromXml.ScenesLib.Add(mScene)
            Next
        End If


        RaiseEvent ShowMessage("Reading effects.")
        If Not UserEffects Is Nothing Then
            For Each LNode In UserEffects
                Dim ue As New TUserEffect
                UserEffectFromXML(LNode, ue)
                ProjectFromXml.UserEffects.Add(ue)
            Next
        End If
        If Not EffectPresets Is Nothing Then
            For Each tmpEffectNode In EffectPresets
                tmpEffect = EffectPresetFromXML(tmpEffectNode)
                ProjectFromXml.FXPresets.Add(tmpEffect)
            Next
        End If
        If Not ModbusConfig Is Nothing Then
            ' ModbusIO, OutputRouting and EditorBackground are replaced as whole objects, while
            ' the list sections are appended to.
            ProjectFromXml.ModbusIO = ModBusFromXML(ModbusConfig)
        End If
        If Not OutputRoute Is Nothing Then
            ProjectFromXml.OutputRouting = OutputRouteFromXML(OutputRoute)
        End If
        If Not LivePanels Is Nothing Then
            For Each LNode In LivePanels
                ProjectFromXml.LivePanels.Add(LivePanelFromXML(LNode, ContentPath))
            Next
        End If
        If Not NetReceiverNode Is Nothing Then
            For Each tmpList As XmlNode In NetReceiverNode
                ProjectFromXml.NetReceiver.Add(NetConfigFromXML(tmpList))
            Next
        End If
        If Not InputEvents Is Nothing Then
            For Each LNode In InputEvents
                ProjectFromXml.InputEvents.Add(InputEventFromXML(LNode))
            Next
        End If
        If Not AggPatternList Is Nothing Then
            For Each mSceneNode In AggPatternList
                newPatchpresets = SceneFromXML(mSceneNode)
                ProjectFromXml.Patterns.Add(newPatchpresets)
            Next
        End If
        If Not BackGroundInfo Is Nothing Then
            ProjectFromXml.EditorBackground = BackGroundInfoFromXML(BackGroundInfo)
        End If
        If Not TextObjects Is Nothing Then
            For Each LNode In TextObjects
                Dim tmpText As TTextObject = TextObjectFromXML(LNode)
                ProjectFromXml.TextObjects.Add(tmpText)
            Next
        End If
        If Not VMNames Is Nothing Then
            ' Reads the 256 virtual master names, indices 0 to 255. The local name is preloaded
            ' with the fallback text, so for i = 7 the attribute "VM7" is looked up and "VM-7" is
            ' what the code has prepared when the attribute supplies nothing.
            For i As Integer = 0 To 255
                Dim VMName As String = "VM" & CStr(i)
                Dim VMTextName As String = "VM-" & CStr(i)
                GetAttribute(VMNames, VMName, VMTextName)
                ProjectFromXml.ChannelList.VirtualMasterName(i) = VMTextName
            Next
        End If
        RaiseEvent ShowMessage("Reading shapes.")
        If Not Shapes Is Nothing Then
            For Each LNode In Shapes
                ProjectFromXml.Shapes.Add(ShapeFromXML(LNode))
            Next
        End If
        If Not DRADATOAggregats Is Nothing Then
            For Each LNode In DRADATOAggregats
                ProjectFromXml.DRADATOAggregats.Add(DRADATOAggreagtFromXML(LNode))
            Next
        End If
        If Not ControlPage Is Nothing Then
            ' The control page is not replaced: the existing object fills itself from the node.
            ProjectFromXml.ControlPage.FromXML(ControlPage)
        End If

        RaiseEvent ShowMessage("Create channel lists.")
        ' First pass: registers each function of each fixture in the channel list under its stored
        ' UID. Fixtures without parameters are registered as passive fixtures instead.
        For Each mObject As TNullObject In ProjectFromXml.PatchObjectList
            If mObject.ObjectType = TObjectType.FixtureObject Then
                Dim mFixture As TFixture = mObject
                If mFixture.Parameters.Count > 0 Then

                    For Each tmpFPara As TParameter In mFixture.Parameters
                        For Each tmpFunction As TFunction In tmpFPara.Functions
                            ProjectFromXml.ChannelList.SetInfo(tmpFunction.UID, mFixture, tmpFPara, tmpFunction)

                        Next
                    Next
                Else
                    'Passives Fixture einbinden
                    ProjectFromXml.ChannelList.SetInfoPassiveFixture(mFixture)
                End If
            End If
        Next

        ' Second pass: a function with a fine channel (ChannelFine > 0) but no fine UID (UID_Fine
        ' = 0) gets a new UID from CreateUID and is registered under it. Because this runs only
        ' after the first pass, CreateUID is called after all stored UIDs are already in the
        ' channel list.
        For Each mObject As TNullObject In ProjectFromXml.PatchObjectList
            If mObject.ObjectType = TObjectType.FixtureObject Then
                Dim mFixture As TFixture = mObject
                If mFixture.Parameters.Count > 0 Then
                    For Each tmpFPara As TParameter In mFixture.Parameters
                        For Each tmpFunction As TFunction In tmpFPara.Functions
                            If tmpFunction.ChannelFine > 0 Then
                                If tmpFunction.UID_Fine = 0 Then
                                    Dim UID As Integer = ProjectFromXml.ChannelList.CreateUID
                                    tmpFunction.UID_Fine = UID
                                    ProjectFromXml.ChannelList.SetInfo(tmpFunction.UID_Fine, mFixture, tmpFPara, tmpFunction)
                                End If
                            End If
                        Next
                    Next
                End If
            End If
        Next
        RaiseEvent ShowMessage("Create address lists.")
        ' Runs last, once every coarse and fine UID has been registered.
        ProjectFromXml.ChannelList.RestoreAddressList()
    End Function

    ''' <summary>
    ''' Writes the same eight attribute names that BackGroundInfoFromXML reads, so a rename in one
    ''' must be mirrored in the other.
    ''' </summary>
    Private Shared Sub BackGroundInfoToXML(ByVal n As XmlNode, ByVal vData As TEditorBackground)
        AddAttribute(n, "BackgroundBitmapName", vData.BackgroundBitmapName)
        AddAttribute(n, "BackMap_Height", vData.BackMap_Height)
        AddAttribute(n, "BackMap_Invert", vData.BackMap_Invert)
        AddAttribute(n, "BackMap_Left", vData.BackMap_Left)
        AddAttribute(n, "BackMap_Top", vData.BackMap_Top)
        AddAttribute(n, "BackMap_Width", vData.BackMap_Width)
        AddAttribute(n, "Transparency", vData.Transparency)
        AddAttribute(n, "Aspect", vData.Aspect)
    End Sub
    ''' <summary>
    ''' Creates a fresh background and fills each field from the matching attribute name.
    ''' </summary>
    Private Shared Function BackGroundInfoFromXML(ByVal n As XmlNode) As TEditorBackground
        BackGroundInfoFromXML = New TEditorBackground()
        GetAttribute(n, "BackgroundBitmapName", BackGroundInfoFromXML.BackgroundBitmapName)
        GetAttribute(n, "BackMap_Height", BackGroundInfoFromXML.BackMap_Height)
        GetAttribute(n, "BackMap_Invert", BackGroundInfoFromXML.BackMap_Invert)
        GetAttribute(n, "BackMap_Left", BackGroundInfoFromXML.BackMap_Left)
        GetAttribute(n, "BackMap_Top", BackGroundInfoFromXML.BackMap_Top)
        GetAttribute(n, "BackMap_Width", BackGroundInfoFromXML.BackMap_Width)
        GetAttribute(n, "Transparency", BackGroundInfoFromXML.Transparency)
        GetAttribute(n, "Aspect", BackGroundInfoFromXML.Aspect)
    End Function

    ''' <summary>
    ''' The type tests run in order and the first match wins. Because vData is declared TNullObject,
    ''' the final branch matches any remaining object, so more specific types must stay above it.
    ''' </summary>
    Public Shared Sub ObjectToXML(ByVal n As XmlNode, ByVal vData As TNullObject, ByVal AddFixtureNode As Boolean)
        Dim newNode As XmlNode = Nothing
        If TypeOf vData Is TFixture Then
            Dim FNode As XmlNode
            ' With AddFixtureNode True, a fixture gets its own "fixture" child element. With
            ' False, its data goes straight into n, and its children then nest under n itself. The
            ' flag is passed down the recursion, so child fixtures are treated the same way.
            If AddFixtureNode = True Then
                FNode = AddNode(n, "fixture")
                FixtureToXML(FNode, vData)
                newNode = FNode
            Else
                FixtureToXML(n, CType(vData, TFixture))
                newNode = n
            End If
        ElseIf TypeOf vData Is TFountainObject Then
            Dim fountNode As XmlNode = AddNode(n, "fountain")
            FountainObjectToXML(fountNode, CType(vData, TFountainObject))
            newNode = fountNode
        ElseIf TypeOf vData Is TMotorObject Then
            Dim moto As XmlNode = AddNode(n, "motorobject")
            MotorObjectToXML(moto, vData)
            newNode = moto
        ElseIf TypeOf vData Is TObject3D Then
            Dim o3d As XmlNode = AddNode(n, "object3d")
            Object3DToXML(o3d, vData)
            newNode = o3d
        ElseIf TypeOf vData Is TNozzle Then
            Dim noz3d As XmlNode = AddNode(n, "nozzle")
            NozzleObjectToXML(noz3d, vData)
            newNode = noz3d
        ElseIf TypeOf vData Is TLight Then
            Dim ln As XmlNode = AddNode(n, "light")
            LightObjectToXML(ln, vData)
            newNode = ln
        ElseIf TypeOf vData Is TNullObject Then
            Dim ob As XmlNode = AddNode(n, "object")
            NullObjectToXML(ob, vData)
            newNode = ob
        End If
        Dim mChild As Object
        ' Each child is written under the element just created for its parent, so the XML nesting
        ' mirrors the Childs tree to any depth.
        For Each mChild In vData.Childs
            If Not newNode Is Nothing Then
                ObjectToXML(newNode, CType(mChild, TNullObject), AddFixtureNode)
            End If
        Next
    End Sub


End Class
