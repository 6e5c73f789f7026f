' Stores the settings of a light object: colour and intensity values, light type, spot distances
' and beam angles, attenuation, laser flags, a four-corner geometry correction with UV offset and
' scale, and a video mask image string. Apart from LightColorFilter, every property just reads or
' writes its backing field. The attributes decide how each property appears in a property grid,
' and Browsable(False) hides the raw colour, filter and geometry values. LightColorFilter is
' computed: it converts between the 0 to 1 Filter values and a 0 to 255 Color and passes each new
' filter value to TSyncronizer.SyncPropertie. Clone copies the light and then clones each child
' into a new list.
Imports System.ComponentModel

''' <summary>
''' The class uses Childs and ObjectType from TNullObject and adds light-specific state on top of
''' them.
''' </summary>
<AttributeUsage(AttributeTargets.All)> _
Public Class TLight
    Inherits TNullObject
   
#Region "Klassenvariablen"
    ''' <summary>
    ''' The colour components start at 1, and these LightColor values are separate from the Filter
    ''' values, which LightColorFilter exposes.
    ''' </summary>
    Private _LightColor_Blue As Single = 1
    Private _LightColor_Green As Single = 1
    Private _LightColor_Red As Single = 1

    ''' <summary>
    ''' Intensity and Zoom also start at 1 and are hidden from the property grid.
    ''' </summary>
    Private _Intensity As Single = 1
    Private _Zoom As Single = 1
    ' Codesys Variablen

    Private _Enabled As Boolean = False
    ''' <summary>
    ''' A new light starts disabled and as a point light, and the Spot values stay stored whatever
    ''' LightType holds.
    ''' </summary>
    Private _LightType As TLightType = TLightType.PointLight
    ''' <summary>
    ''' Per their display names these distances are in centimetres: 200 cm outer distance and 0 near
    ''' clipping.
    ''' </summary>
    Private _OuterDistance As Single = 200
    Private _NearClipping As Single = 0
    Private _LuxAt5m As Integer = 1000
    Private _LenseFocal As Single = 0
    Private _Shadow As Boolean = True
    Private _LinearAtt As Single = 0.2
    Private _QuadricAtt As Single = 0.2

    ''' <summary>
    ''' The setters store each angle independently, so nothing ties BeamAngle to MinBeamAngle.
    ''' </summary>
    Private _BeamAngle As Single = 30
    Private _MinBeamAngle As Single = 5
    Private _UseSpotBeamRes2 As Boolean = False

    ''' <summary>
    ''' Filter factors of 1 map to 255 in every channel through LightColorFilter, so a new light
    ''' reports white there.
    ''' </summary>
    Private _Filter_Blue As Single = 1
    Private _Filter_Green As Single = 1
    Private _Filter_Red As Single = 1

    Private _IsSingleLaserBeam As Boolean = False
    Private _LineLaserBeam As Boolean = False

    ''' <summary>
    ''' The correction corners start at (-1,-1), (1,-1), (1,1) and (-1,1), a square spanning -1 to 1
    ''' on both axes. The UV offsets start at 0, the scales at 1 and both inversions off, and
    ''' GeoCorrectionActive starts False.
    ''' </summary>
    Private _Geo_p1_x As Single = -1
    Private _Geo_p1_y As Single = -1
    Private _Geo_p2_x As Single = 1
    Private _Geo_p2_y As Single = -1
    Private _Geo_p3_x As Single = 1
    Private _Geo_p3_y As Single = 1
    Private _Geo_p4_x As Single = -1
    Private _Geo_p4_y As Single = 1
    Private _Geo_Uoff As Single = 0
    Private _Geo_VOff As Single = 0
    Private _Geo_UScale As Single = 1
    Private _Geo_VScale As Single = 1
    Private _Geo_InvertH As Boolean = False
    Private _Geo_InvertV As Boolean = False
    Private _GeoCorrectionActive As Boolean = False

    Private _VideoMaskImage As String = ""

#End Region

    ''' <summary>
    ''' Browsable(False) keeps a property out of a PropertyGrid, but it stays public and usable from
    ''' code.
    ''' </summary>
    <Browsable(False)> _
    Property LightColor_Blue() As Single
        Get
            Return _LightColor_Blue
        End Get
        Set(ByVal value As Single)
            _LightColor_Blue = value
        End Set
    End Property

    <Browsable(False)> _
    Property LightColor_Green() As Single
        Get
            Return _LightColor_Green
        End Get
        Set(ByVal value As Single)
            _LightColor_Green = value
        End Set
    End Property

    <Browsable(False)> _
    Property LightColor_Red() As Single
        Get
            Return _LightColor_Red
        End Get
        Set(ByVal value As Single)
            _LightColor_Red = value
        End Set
    End Property

    <Browsable(False)> _
    Property Intensity() As Single
        Get
            Return _Intensity
        End Get
        Set(ByVal value As Single)
            _Intensity = value
        End Set
    End Property

    <Browsable(False)> _
    Property Zoom() As Single
        Get
            Return _Zoom
        End Get
        Set(ByVal value As Single)
            _Zoom = value
        End Set
    End Property

    'CodeSys Variablen ############################################
    <Category("Base")> _
    <DisplayName("Enable real lighting in V3D")> _
    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal value As Boolean)
            _Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Category and DisplayName only group and label properties in a PropertyGrid, so changing a
    ''' DisplayName changes the shown label and not the name code uses.
    ''' </summary>
    <Category("Base")> _
    <DisplayName("Light type")> _
    Public Property LightType() As TLightType
        Get
            Return _LightType
        End Get
        Set(ByVal value As TLightType)
            _LightType = value
        End Set
    End Property

    <DisplayName("Outer distance (cm)")> _
    <Category("Spot")> _
    Public Property OuterDistance() As Single
        Get
            Return _OuterDistance
        End Get
        Set(ByVal value As Single)
            _OuterDistance = value
        End Set
    End Property

    <Category("Spot")> _
    <DisplayName("Near clipping (cm)")> _
    Public Property NearClipping() As Single
        Get
            Return _NearClipping
        End Get
        Set(ByVal value As Single)
            _NearClipping = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other Spot values, this one is an Integer, so it cannot store fractions.
    ''' </summary>
    <DisplayName("Power Lux at 5m")> _
    <Category("Spot")> _
    Public Property LuxAt5m() As Integer
        Get
            Return _LuxAt5m
        End Get
        Set(ByVal value As Integer)
            _LuxAt5m = value
        End Set
    End Property

    <DisplayName("Lense focal")> _
    <Category("Spot")> _
    Public Property LenseFocal() As Single
        Get
            Return _LenseFocal
        End Get
        Set(ByVal value As Single)
            _LenseFocal = value
        End Set
    End Property

    <Category("Spot")> _
    <DisplayName("Cast shadow")> _
    Public Property Shadow() As Boolean
        Get
            Return _Shadow
        End Get
        Set(ByVal value As Boolean)
            _Shadow = value
        End Set
    End Property

    <Category("Attenutation")> _
    <DisplayName("Linear attenutation")> _
    Public Property LinearAtt() As Single
        Get
            Return _LinearAtt
        End Get
        Set(ByVal value As Single)
            _LinearAtt = value
        End Set
    End Property

    <Category("Attenutation")> _
    <DisplayName("Quadric attenutation")> _
    Public Property QuadricAtt() As Single
        Get
            Return _QuadricAtt
        End Get
        Set(ByVal value As Single)
            _QuadricAtt = value
        End Set
    End Property

    <Category("Spot")> _
    <DisplayName("Beam angle")> _
    Public Property BeamAngle() As Single
        Get
            Return _BeamAngle
        End Get
        Set(ByVal value As Single)
            _BeamAngle = value
        End Set
    End Property

    <DisplayName("Minimum beam angle")> _
    <Category("Spot")> _
    Public Property MinBeamAngle() As Single
        Get
            Return _MinBeamAngle
        End Get
        Set(ByVal value As Single)
            _MinBeamAngle = value
        End Set
    End Property

    <Browsable(False)> _
    Property UseSpotBeamRes2() As Boolean
        Get
            Return _UseSpotBeamRes2
        End Get
        Set(ByVal value As Boolean)
            _UseSpotBeamRes2 = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Filter_Blue() As Single
        Get
            Return _Filter_Blue
        End Get
        Set(ByVal value As Single)
            _Filter_Blue = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Filter_Green() As Single
        Get
            Return _Filter_Green
        End Get
        Set(ByVal value As Single)
            _Filter_Green = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Filter_Red() As Single
        Get
            Return _Filter_Red
        End Get
        Set(ByVal value As Single)
            _Filter_Red = value
        End Set
    End Property

    <Category("Laser")> _
    <DisplayName("Is single laser beam")> _
    Public Property IsSingleLaserBeam() As Boolean
        Get
            Return _IsSingleLaserBeam
        End Get
        Set(ByVal value As Boolean)
            _IsSingleLaserBeam = value
        End Set
    End Property

    <Category("Laser")> _
    <DisplayName("Line laser beam")> _
    Public Property LineLaserBeam() As Boolean
        Get
            Return _LineLaserBeam
        End Get
        Set(ByVal value As Boolean)
            _LineLaserBeam = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Geo_p1_x() As Single
        Get
            Return _Geo_p1_x
        End Get
        Set(ByVal value As Single)
            _Geo_p1_x = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Geo_p1_y() As Single
        Get
            Return _Geo_p1_y
        End Get
        Set(ByVal value As Single)
            _Geo_p1_y = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Geo_p2_x() As Single
        Get
            Return _Geo_p2_x
        End Get
        Set(ByVal value As Single)
            _Geo_p2_x = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Geo_p2_y() As Single
        Get
            Return _Geo_p2_y
        End Get
        Set(ByVal value As Single)
            _Geo_p2_y = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Geo_p3_x() As Single
        Get
            Return _Geo_p3_x
        End Get
        Set(ByVal value As Single)
            _Geo_p3_x = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Geo_p3_y() As Single
        Get
            Return _Geo_p3_y
        End Get
        Set(ByVal value As Single)
            _Geo_p3_y = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Geo_p4_x() As Single
        Get
            Return _Geo_p4_x
        End Get
        Set(ByVal value As Single)
            _Geo_p4_x = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Geo_p4_y() As Single
        Get
            Return _Geo_p4_y
        End Get
        Set(ByVal value As Single)
            _Geo_p4_y = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Geo_Uoff() As Single
        Get
            Return _Geo_Uoff
        End Get
        Set(ByVal value As Single)
            _Geo_Uoff = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Geo_VOff() As Single
        Get
            Return _Geo_VOff
        End Get
        Set(ByVal value As Single)
            _Geo_VOff = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Geo_UScale() As Single
        Get
            Return _Geo_UScale
        End Get
        Set(ByVal value As Single)
            _Geo_UScale = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Geo_VScale() As Single
        Get
            Return _Geo_VScale
        End Get
        Set(ByVal value As Single)
            _Geo_VScale = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Geo_InvertH() As Boolean
        Get
            Return _Geo_InvertH
        End Get
        Set(ByVal value As Boolean)
            _Geo_InvertH = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Geo_InvertV() As Boolean
        Get
            Return _Geo_InvertV
        End Get
        Set(ByVal value As Boolean)
            _Geo_InvertV = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property GeoCorrectionActive() As Boolean
        Get
            Return _GeoCorrectionActive
        End Get
        Set(ByVal value As Boolean)
            _GeoCorrectionActive = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property VideoMaskImage() As String
        Get
            Return _VideoMaskImage
        End Get
        Set(ByVal value As String)
            _VideoMaskImage = value
        End Set
    End Property

    ''' <summary>
    ''' MyBase.New runs before this body, so the ObjectType set here replaces whatever the base
    ''' constructor left. The three colour assignments repeat the field defaults of 1.
    ''' </summary>
    Public Sub New()
        Me.ObjectType = TObjectType.Lights
        Me.LightColor_Red = 1
        Me.LightColor_Green = 1
        Me.LightColor_Blue = 1
    End Sub

    ''' <summary>
    ''' This property has no field of its own: every read derives it from Filter_Red, Filter_Green
    ''' and Filter_Blue, and every write stores into them.
    ''' </summary>
    <DisplayName("Static light color filter")> _
    <Category("Beam")> _
    Public Property LightColorFilter() As Color
        Get
            ' Each factor is scaled by 255, clamped to 0 to 255, and implicitly converted to
            ' Integer with round-half-to-even. For example, Filter_Red 1.2 gives 306, clamped to
            ' 255; Filter_Green -0.1 gives -25.5, clamped to 0; Filter_Blue 0.5 gives 127.5, which
            ' becomes 128. The three-argument FromArgb gives alpha 255.
            Dim _Blue, _Green, _Red As Single
            _Red = 255 * Filter_Red
            _Green = 255 * Filter_Green
            _Blue = 255 * Filter_Blue

            ' The clamping matters because Color.FromArgb throws ArgumentException for a component
            ' outside 0 to 255, and the Filter setters store any Single.
            If _Red < 0 Then _Red = 0
            If _Red > 255 Then _Red = 255
            If _Green < 0 Then _Green = 0
            If _Green > 255 Then _Green = 255
            If _Blue < 0 Then _Blue = 0
            If _Blue > 255 Then _Blue = 255

            Return Color.FromArgb(_Red, _Green, _Blue)
        End Get
        Set(ByVal value As Color)
            ' Dividing each byte by 255 makes the round trip inexact: a Filter_Blue of 0.5 reads
            ' as 128, and writing that colour back stores 128/255, about 0.502. The alpha of the
            ' assigned colour is ignored.
            Dim _Blue, _Green, _Red As Single

            _Red = value.R / 255
            _Green = value.G / 255
            _Blue = value.B / 255

            ' The Filter values are stored before the sync calls, so each SyncPropertie call
            ' receives the value just written, in red, green, blue order. Writing Filter_Red,
            ' Filter_Green or Filter_Blue directly makes no such call.
            Me.Filter_Red = _Red
            Me.Filter_Green = _Green
            Me.Filter_Blue = _Blue

            TSyncronizer.SyncPropertie(Me, "Filter_Red", Me.Filter_Red)
            TSyncronizer.SyncPropertie(Me, "Filter_Green", Me.Filter_Green)
            TSyncronizer.SyncPropertie(Me, "Filter_Blue", Me.Filter_Blue)
        End Set
    End Property

    ''' <summary>
    ''' Shadows hides the base Clone only for calls through a TLight-typed reference, so a call
    ''' through a TNullObject-typed variable reaches the base method. MemberwiseClone alone would
    ''' leave both lights sharing one Childs list, so a new list is built from each child's clone.
    ''' </summary>
    Public Shadows Function Clone() As Object
        Dim tmpLight As TLight
        tmpLight = MemberwiseClone()
        tmpLight.Childs = New List(Of Object)
        Dim tmpObject As Object
        For Each tmpObject In Me.Childs
            ' tmpObject is typed Object, so clone is a late-bound call resolved at run time. A
            ' child without a Clone member throws MissingMemberException, and whatever each
            ' child's Clone returns is added unchanged.
            tmpLight.Childs.Add(tmpObject.clone)
        Next
        Return tmpLight

    End Function

End Class
