' Models one patchable fixture in a scene tree, extending TNullObject with DMX channel data, a
' list of parameters and their functions, dependencies, and metadata shown in a property grid. The
' constructor picks a random patch colour. The lookup methods scan Parameters and each parameter's
' Functions from the start, and the recursive helpers walk the Childs tree to collect fountain,
' motor, 3D and light objects. Position and rotation setters ignore writes while ModuleGUID is
' set, unless ChangePropertyFromModule is True or the instance is a TFixtureModul, so code moving
' a module member must raise that flag first. Clone builds new Parameters, Dependencies and Childs
' lists filled with cloned items, and gives the copy an empty RDM device list.
Imports System.Drawing

Public Class TFixture
    Inherits TNullObject
    Public TempPointX As Single
    Public TempPointY As Single
    Public ParentModule As TFixtureModul ' might be Nothing. the parent fixturemodule

    ''' <summary>
    ''' Each new fixture gets its own patch colour. Every channel is kept in a middle band, so the
    ''' colour is never near black or near full white.
    ''' </summary>
    Sub New()
        Dim r, g, b As Integer
        ObjectType = TObjectType.FixtureObject
        ' The random generator is reseeded from Timer, the seconds since midnight, on every
        ' construction, so the colour depends on the moment the fixture is created.
        Randomize(Timer)
        ' Rnd() is in [0,1), so 131*Rnd()+50 is in [50,181) and Int gives 50 to 180. For example,
        ' Rnd()=0.5 gives 65.5+50=115.5, which becomes 115.
        r = CInt(Int((131 * Rnd()) + 50))
        g = CInt(Int((131 * Rnd()) + 50))
        b = CInt(Int((131 * Rnd()) + 50))
        PatchColor = Color.FromArgb(r, g, b)
    End Sub
    ''' <summary>
    ''' Returns the highest channel number used by any function, coarse or fine. For functions with
    ''' Channel 1/ChannelFine 2 and Channel 5/ChannelFine 0, the result is 5. With no parameters or
    ''' functions it stays 0.
    ''' </summary>
    Function GetRange() As Integer
        Dim range As Integer = &H0
        For Each Par As TParameter In Me.Parameters
            With Par
                For Each fu As TFunction In .Functions
                    If fu.Channel > range Then range = fu.Channel
                    If fu.ChannelFine > range Then range = fu.ChannelFine
                Next
            End With
        Next
        Return range
    End Function

    ''' <summary>
    ''' Collects every parameter of the given type in list order. It returns an empty list, not
    ''' Nothing, when none match.
    ''' </summary>
    Function GetParameter(ByVal Type As TParameterFunction) As List(Of TParameter)
        Dim lst As New List(Of TParameter)
        For Each param As TParameter In Parameters
            If param.ParameterType = Type Then lst.Add(param)
        Next
        Return lst
    End Function

    ''' <summary>
    ''' Returns the first function of the given type inside a parameter whose ParameterIndex
    ''' matches. If a matching parameter lacks that type, the search goes on to later parameters
    ''' with the same index, and it returns Nothing when none is found.
    ''' </summary>
    Function GetFunction(ByVal ParameterID As Integer, ByVal FNType As TFunctionTypes) As TFunction
        For Each param As TParameter In Parameters
            If param.ParameterIndex = ParameterID Then
                For Each func As TFunction In param.Functions
                    If func.FunctionType = FNType Then Return func
                Next
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first dependency with a matching DependencieType, or Nothing, so callers must
    ''' check for Nothing before use.
    ''' </summary>
    Function GetDependencie(ByVal Type As TFunctionTypes) As TDependencies
        For Each func As TDependencies In Dependencies
            If func.DependencieType = Type Then Return func
        Next
        Return Nothing
    End Function

    Public Overrides Property X() As Single
        Get
            Return MyBase.X
        End Get
        Set(ByVal value As Single)
            ' The write is silently dropped, without an error, when the fixture belongs to a
            ' module (ModuleGUID not empty), the module flag is off, and the object is not itself
            ' a module. The same guard is repeated in the Y, Z and rotation setters. And is used
            ' rather than AndAlso, so all three conditions are evaluated every time.
            If ModuleGUID <> "" And ChangePropertyFromModule = False And TypeOf Me Is TFixtureModul = False Then Exit Property
            MyBase.X = value
        End Set
    End Property

    Public Overrides Property Y() As Single
        Get
            Return MyBase.Y
        End Get
        Set(ByVal value As Single)
            If ModuleGUID <> "" And ChangePropertyFromModule = False And TypeOf Me Is TFixtureModul = False Then Exit Property
            MyBase.Y = value
        End Set
    End Property

    Public Overrides Property Z() As Single
        Get
            Return MyBase.Z
        End Get
        Set(ByVal value As Single)
            If ModuleGUID <> "" And ChangePropertyFromModule = False And TypeOf Me Is TFixtureModul = False Then Exit Property
            MyBase.Z = value
        End Set
    End Property

    Public Overrides Property RotX() As Single
        Get
            Return MyBase.RotX
        End Get
        Set(ByVal value As Single)
            If ModuleGUID <> "" And ChangePropertyFromModule = False And TypeOf Me Is TFixtureModul = False Then Exit Property
            MyBase.RotX = value
        End Set
    End Property

    Public Overrides Property RotY() As Single
        Get
            Return MyBase.RotY
        End Get
        Set(ByVal value As Single)
            If ModuleGUID <> "" And ChangePropertyFromModule = False And TypeOf Me Is TFixtureModul = False Then Exit Property
            MyBase.RotY = value
        End Set
    End Property

    Public Overrides Property RotZ() As Single
        Get
            Return MyBase.RotZ
        End Get
        Set(ByVal value As Single)
            If ModuleGUID <> "" And ChangePropertyFromModule = False And TypeOf Me Is TFixtureModul = False Then Exit Property
            MyBase.RotZ = value
        End Set
    End Property


    ''' <summary>
    ''' Shows the patch number before the name. For example, PatchID 12 and Name "Spot" give "12
    ''' Spot".
    ''' </summary>
    Overrides Function ToString() As String
        Return PatchID & " " & Name
    End Function

    ''' <summary>
    ''' Every match overwrites tmpL, so the result is the last Beam, CMY or RGB parameter in list
    ''' order, not chosen by type. For a list [RGB, Beam] it returns the Beam parameter. It returns
    ''' Nothing if there is none.
    ''' </summary>
    Function GetLightParameter() As TParameter
        Dim tmpL As TParameter = Nothing
        For Each param As TParameter In Parameters
            If param.ParameterType = TParameterFunction.Beam Then tmpL = param
            If param.ParameterType = TParameterFunction.CMY Then tmpL = param
            If param.ParameterType = TParameterFunction.RGB Then tmpL = param
        Next
        Return tmpL
    End Function
    ''' <summary>
    ''' Works the same way as GetLightParameter: the last pump or valve parameter in list order
    ''' wins, and Nothing is returned if there is neither.
    ''' </summary>
    Function GetWaterParameter() As TParameter
        Dim tmpL As TParameter = Nothing
        For Each param As TParameter In Parameters
            If param.ParameterType = TParameterFunction.PumpControl Then tmpL = param
            If param.ParameterType = TParameterFunction.ValveControl Then tmpL = param
        Next
        Return tmpL
    End Function

    Function GetFountainAttachments() As List(Of TFountainObject)
        Return FindFountainAttachment(Me)
    End Function

    ''' <summary>
    ''' Each fountain found anywhere under this fixture is removed from its parent's Childs and
    ''' replaced by a separate clone of NewFountain. The clone is appended, so it moves to the end
    ''' of the child list. The parent links used here are the ones FindFountainAttachment has just
    ''' set.
    ''' </summary>
    Sub ChangeFountainAttachment(ByVal NewFountain As TFountainObject)
        Dim Attachments As List(Of TFountainObject) = FindFountainAttachment(Me)
        If Attachments Is Nothing = True Then Exit Sub
        For Each fnt As TFountainObject In Attachments
            Dim P As TNullObject = fnt.Parent
            ' The list being changed is the parent's Childs, not Attachments, so this loop can
            ' change the tree while it iterates over the earlier result.
            P.Childs.Remove(fnt)
            P.Childs.Add(NewFountain.Clone)
        Next
    End Sub

    ''' <summary>
    ''' Walks the tree depth-first and collects fountains at any depth, including fountains nested
    ''' under other fountains. As a side effect it sets Parent on every descendant, fountain or not.
    ''' Child access is late-bound through Object, so each node must expose a childs member at
    ''' runtime.
    ''' </summary>
    Private Function FindFountainAttachment(ByVal StartBaseObject As Object) As List(Of TFountainObject)
        Dim lst2 As List(Of TFountainObject)
        Dim NO As TNullObject
        Dim tmplst As New List(Of TFountainObject)

        For Each NO In StartBaseObject.childs
            ' Resets the back-link so each child points to the node it was actually found in.
            ' ChangeFountainAttachment depends on this link.
            NO.Parent = StartBaseObject
            If TypeOf NO Is TFountainObject Then tmplst.Add(NO)
            lst2 = FindFountainAttachment(NO)
            If lst2.Count > 0 Then tmplst.AddRange(lst2)
        Next
        Return tmplst
    End Function

    ''' <summary>
    ''' FindMotorObjects builds its array from a List(Of TMotorObject), so at runtime the array
    ''' really is a TMotorObject array, and the conversion from Object() succeeds.
    ''' </summary>
    Function GetMotorObjects() As TMotorObject()
        Return FindMotorObjects(Me)
    End Function

    ''' <summary>
    ''' Each level is tested once. The start object is tested by the first check, its direct
    ''' children in the loop, and grandchildren by the recursive call, which tests its own start
    ''' object. So a motor three levels down is still found, and it is not added twice.
    ''' </summary>
    Private Function FindMotorObjects(ByVal StartBaseObject As Object) As Object()
        Dim tmplst As New List(Of TMotorObject)
        If TypeOf StartBaseObject Is TMotorObject Then tmplst.Add(StartBaseObject)

        Dim NO As TNullObject
        Dim NO2 As TNullObject

        For Each NO In StartBaseObject.childs
            If TypeOf NO Is TMotorObject Then tmplst.Add(NO)

            For Each NO2 In NO.Childs
                tmplst.AddRange(FindMotorObjects(NO2))
            Next
        Next
        Return tmplst.ToArray
    End Function

    Function Get3DObjects() As List(Of TObject3D)
        Return Find3DObjects(Me)
    End Function

    ''' <summary>
    ''' Uses the same one-test-per-level walk as FindMotorObjects, and returns every TObject3D at or
    ''' below the start object in depth-first order.
    ''' </summary>
    Private Function Find3DObjects(ByVal StartBaseObject As Object) As List(Of TObject3D)
        Dim tmplst As New List(Of TObject3D)
        If TypeOf StartBaseObject Is TObject3D Then tmplst.Add(StartBaseObject)

        Dim NO As TNullObject
        Dim NO2 As TNullObject

        For Each NO In StartBaseObject.childs
            If TypeOf NO Is TObject3D Then tmplst.Add(NO)

            For Each NO2 In NO.Childs
                tmplst.AddRange(Find3DObjects(NO2))
            Next
        Next
        Return tmplst
    End Function

    Function GetLightObjects() As List(Of TLight)
        Return FindLightObjects(Me)
    End Function

    ''' <summary>
    ''' Uses the same walk again for TLight objects, and includes the start object itself if it is a
    ''' light.
    ''' </summary>
    Private Function FindLightObjects(ByVal StartBaseObject As Object) As List(Of TLight)
        Dim tmplst As New List(Of TLight)
        If TypeOf StartBaseObject Is TLight Then tmplst.Add(StartBaseObject)

        Dim NO As TNullObject
        Dim NO2 As TNullObject

        For Each NO In StartBaseObject.childs
            If TypeOf NO Is TLight Then tmplst.Add(NO)

            For Each NO2 In NO.Childs
                tmplst.AddRange(FindLightObjects(NO2))
            Next
        Next
        Return tmplst
    End Function

#Region "Baseobject clone"
    ''' <summary>
    ''' The base clone supplies the copied fields. The lists replaced here get new list instances,
    ''' so changes to the copy's parameters, dependencies or children do not reach the original.
    ''' RDM_Devices is reset to empty rather than copied.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim NO2 As TFixture = MyBase.Clone
        NO2.RDM_Devices = New List(Of RDMDevice)
        NO2.Parameters = New List(Of TParameter)
        For Each param As TParameter In Parameters
            NO2.Parameters.Add(param.Clone)
        Next
        NO2.Dependencies = New List(Of TDependencies)
        For Each func As TDependencies In Dependencies
            NO2.Dependencies.Add(func.Clone)
        Next
        NO2.Childs = New List(Of Object)
        For Each NO As Object In Childs
            ' Clone is called late-bound on each child, so every object placed in Childs must
            ' provide a Clone member.
            NO2.Childs.Add(NO.clone)
        Next
        Return NO2
    End Function
#End Region

#Region "Declarations"

    <System.ComponentModel.Browsable(False)> _
    Public Property FullFilename As String = ""
    <System.ComponentModel.Browsable(False)> _
    Public Property Parameters As New List(Of TParameter)
    <System.ComponentModel.Browsable(False)> _
    Public Property Dependencies As New List(Of TDependencies)
    <System.ComponentModel.Browsable(False)> _
    Public Property FixGUID As String = System.Guid.NewGuid.ToString
    <System.ComponentModel.Browsable(False)> _
    Public Property ModuleGUID As String = ""
    <System.ComponentModel.Browsable(False)> _
    Public Property AggregatTypeGUID As String = ""
    <System.ComponentModel.Browsable(False)> _
    Public Property AggregatGUID As String = ""
    <System.ComponentModel.Browsable(False)> _
    Public Property IsAggregat As Boolean = False
    <System.ComponentModel.Browsable(False)> _
    Public Property IsPatched As Boolean = True
    <System.ComponentModel.Browsable(False)> _
    Public Property GlueGUID As String = ""
    <System.ComponentModel.Browsable(False)> _
    Public Property FixtureRessourceFile As String = ""
    <System.ComponentModel.Browsable(False)> _
    Public Property FixtureImage As String = ""
    <System.ComponentModel.Browsable(False)> _
    Public Property Thumbnail As String = ""
    <System.ComponentModel.Browsable(False)> _
    Public Property LayerGUID As String = ""
    <System.ComponentModel.Browsable(False)> _
    Public Property LibGUID As String = System.Guid.NewGuid.ToString
    <System.ComponentModel.Browsable(False)> _
    Public Property IncludeMatrixGUID As String = ""
    <System.ComponentModel.Browsable(False)> _
    Public Property ToDelete As Boolean = False
    <System.ComponentModel.Browsable(False)> _
    Public Property ManufacturerDate As DateTime = Now
    <System.ComponentModel.Browsable(False)> _
    Public Property LightCount As Integer = 0
    <System.ComponentModel.Browsable(False)> _
    Public Property LightSpeed As Single
    <System.ComponentModel.Browsable(False)> _
    Public Property Lumen As Integer
    <System.ComponentModel.Browsable(False)> _
    Public Property MoveSpeed As Single
    <System.ComponentModel.Browsable(False)> _
    Public Property FixtureModes As New List(Of String)

    <System.ComponentModel.Category("Laser"), _
    System.ComponentModel.ReadOnly(False)> _
    Public Property DSPDeviceNumber As Integer = -1 'laser

    <System.ComponentModel.Category("Laser"), _
    System.ComponentModel.ReadOnly(False)> _
    Public Property LaserRepeat As Integer = 0

    <System.ComponentModel.Category("DMXData"), _
    System.ComponentModel.ReadOnly(True), _
    System.ComponentModel.DisplayName("DMX Line"), _
    System.ComponentModel.Description("Fixture DMX-Line")> _
    Public Property DMXLine As Integer

    ''' <summary>
    ''' The description gives a range of 1 to 512, but nothing in this class enforces it.
    ''' </summary>
    <System.ComponentModel.Category("DMXData"), _
    System.ComponentModel.ReadOnly(True), _
    System.ComponentModel.DisplayName("DMX Address"), _
    System.ComponentModel.Description("Fixture DMX-Channel (1-512)")> _
    Public Property DMXAddress As Integer

    <System.ComponentModel.Category("Devicedata"), _
    System.ComponentModel.ReadOnly(True), _
    System.ComponentModel.DisplayName("Fixture Type"), _
    System.ComponentModel.Description("Type of Fixture")> _
    Public Property FixType As TFixtureType

    <System.ComponentModel.Category("Devicedata"), _
    System.ComponentModel.ReadOnly(True), _
    System.ComponentModel.Description("Fixture Manufacturer")> _
    Public Property Manufacturer As String = ""

    <System.ComponentModel.Category("Devicedata"), _
    System.ComponentModel.ReadOnly(True), _
    System.ComponentModel.DisplayName("Patch ID No."), _
    System.ComponentModel.Description("Fixture unique Patch ident number")> _
    Public Property PatchID As Integer

    <System.ComponentModel.Category("Devicedata"), _
    System.ComponentModel.ReadOnly(True), _
    System.ComponentModel.Description("Fixture Manufacturer revision number")> _
    Public Property Revision As Integer = 1

    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.Category("Devicedata"), _
    System.ComponentModel.DisplayName("Is unpatched fixture")> _
    Public Property UnpachedFixture As Boolean = False

    <System.ComponentModel.Category("Devicedata")> _
    Public Property SerialNo As String

    <System.ComponentModel.Category("Devicedata")> _
    Public Property SerialNo2 As String

    <System.ComponentModel.Category("Devicedata")> _
    Public Property SerialNo3 As String

    <System.ComponentModel.Category("Devicedata")> _
    Public Property SerialNo4 As String

    <System.ComponentModel.Category("Devicedata"), _
    System.ComponentModel.DisplayName("Manufacturer order number")> _
    Public Property OrderNo As String

    <System.ComponentModel.Category("Devicedata")> _
    Public Property Weight As Single = 0
    <System.ComponentModel.Category("Devicedata")> _
    Public Property WebLink As String = "http://"

    <System.ComponentModel.Category("Look"), _
    System.ComponentModel.Description("Fixture description")> _
    Public Property Description As String

    <System.ComponentModel.Category("Look"), _
    System.ComponentModel.Description("Fixture location")> _
    Public Property Location As String

    <System.ComponentModel.Category("Look"), _
    System.ComponentModel.Description("Fixture section")> _
    Public Property Section As String

    <System.ComponentModel.Category("Look"), _
    System.ComponentModel.Description("Waterpattern / Waterpicture"), _
    System.ComponentModel.DisplayName("Water picture number")> _
    Public Property WaterPicture As String

    <System.ComponentModel.Category("Look"), _
    System.ComponentModel.Description("Patching symbol color"), _
    System.ComponentModel.DisplayName("Patch color")> _
    Public Property PatchColor As System.Drawing.Color

    <System.ComponentModel.Category("Electrical"), _
    System.ComponentModel.DisplayName("Current permanent")> _
    Public Property CurrentDef As Single

    <System.ComponentModel.Category("Electrical"), _
    System.ComponentModel.DisplayName("Current peak")> _
    Public Property CurrentPeak As Single

    <System.ComponentModel.Category("Electrical")> _
    Public Property Voltage As Integer

    <System.ComponentModel.Category("Electrical")> _
    Public Property Wattage As Integer

    <System.ComponentModel.Category("View2D")> _
    Public Property Width As Single = 30

    <System.ComponentModel.Category("View2D")> _
    Public Property Height As Single = 30

    <System.ComponentModel.Category("View2D")> _
    Public Property Freeze As Boolean = False

    <System.ComponentModel.Category("View2D")> _
    Public Property Hide As Boolean = False

    <System.ComponentModel.Category("View2D"), _
    System.ComponentModel.DisplayName("Flip thumbnail horizontal")> _
    Public Property ThumbnailFlipH As Boolean

    <System.ComponentModel.Category("View2D"), _
    System.ComponentModel.DisplayName("Flip thumbnail vertical")> _
    Public Property ThumbnailFlipV As Boolean

    <System.ComponentModel.Category("Identity")> _
    <System.ComponentModel.DisplayName("Ident manufacturer ID")> _
    Public Property IdentManufID As Integer

    <System.ComponentModel.Category("Identity")> _
    <System.ComponentModel.DisplayName("Ident version")> _
    Public Property IdentVersion As Integer

    <System.ComponentModel.Category("Identity")> _
    <System.ComponentModel.DisplayName("Ident mode")> _
    Public Property IdentMode As Integer

    <System.ComponentModel.Browsable(False)> _
    Public Property MediaSourceNTC As Boolean = False
    ''' <summary>
    ''' These four cell settings default to the image, pan/tilt, colour wheel and gobo wheel views.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property VP_Cell_TL As TVisibleProperties = TVisibleProperties.FixtureImage
    <System.ComponentModel.Browsable(False)> _
    Public Property VP_Cell_TR As TVisibleProperties = TVisibleProperties.PanTilt
    <System.ComponentModel.Browsable(False)> _
    Public Property VP_Cell_BL As TVisibleProperties = TVisibleProperties.ColorWheel
    <System.ComponentModel.Browsable(False)> _
    Public Property VP_Cell_BR As TVisibleProperties = TVisibleProperties.GoboWheel

    <System.ComponentModel.Browsable(False)> _
    Public Overridable Property Selected As Boolean
    <System.ComponentModel.Browsable(False)> _
    Public Property SelectionIndex As Integer
    <System.ComponentModel.Browsable(False)> _
    Public Property TempImage As Image = Nothing
    <System.ComponentModel.Browsable(False)> _
    Public Property TempInScene As Boolean = False
    <System.ComponentModel.Browsable(False)> _
    Public Property TempGroupGUID As String = ""

    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.Category("Special Water Properties"), _
    System.ComponentModel.DisplayName("Valve delay hold milliseconds"), _
    System.ComponentModel.Description("Time in milliseconds for hold the function after switch on. For valve.")> _
    Public Property HoldValveDelay As Integer

    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.Category("Special Water Properties"), _
    System.ComponentModel.DisplayName("Pump delay hold milliseconds"), _
    System.ComponentModel.Description("Time in milliseconds for hold the function after switch on. For Pumps.")> _
    Public Property HoldPumpDelay As Integer

    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.Category("Shooter"), _
    System.ComponentModel.DisplayName("Shooter charge time in seconds"), _
    System.ComponentModel.Description("Outtime in seconds will waiting for the next shoot")> _
    Public Property Timeout As Single = 0

    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.Category("Shooter"), _
    System.ComponentModel.DisplayName("Shooter discharge time in seconds"), _
    System.ComponentModel.Description("Holdtime in seconds for water comming out.")> _
    Public Property AutoShutdown As Single = 0

    'rdm
    Public Changed As Boolean = False
    Public TempGhostChannel As Integer
    Public Checked As Boolean

    <System.ComponentModel.Browsable(False)> _
    Public Property RDM_Devices As New List(Of RDMDevice)
    <System.ComponentModel.Browsable(False)> _
    Public Property RDMDeviceInfo As New List(Of TRDMDevInfo)


    Public Temp_BlockAddressList As Boolean = False
    Public Temp_Area As String = ""
    Public TempMemChannel As Integer
    Public TempSubDeviceID As Integer

    Public IsHightLighted As Boolean = False

    <System.ComponentModel.Browsable(False)> _
    Public Property TempPreviewImage As Image = Nothing
    <System.ComponentModel.Browsable(False)> _
    Public Property TempThumbImage As Image = Nothing

    ''' <summary>
    ''' Must be set to True before code changes X, Y, Z or the rotations of a fixture that has a
    ''' ModuleGUID; otherwise those setters drop the value. Being Friend, it can be set only from
    ''' inside this assembly.
    ''' </summary>
    Friend Property ChangePropertyFromModule As Boolean = False

#End Region
End Class
