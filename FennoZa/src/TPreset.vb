''' <summary>
''' A named value range with a default, optional images and an optional second condition on another
''' channel.
''' </summary>
Public Class TPreset
    Private _Name As String
    ''' <summary>
    ''' DefaultValue, MaxValue and MinValue are Bytes, so each lies between 0 and 255. The setters
    ''' below do not check them against each other, so a default outside MinValue to MaxValue is
    ''' possible.
    ''' </summary>
    Private _DefaultValue As Byte
    Private _MaxValue As Byte
    Private _MinValue As Byte
    Private _ControlByBits As Boolean = False
    Private _PresetType As TPresetType
    Private _CustomValue As Integer
    Private _ImageFile As String = ""
    Private _Invert As Boolean = False
    ''' <summary>
    ''' This field has no initializer, so AggSceneGUID reads Nothing until it is assigned.
    ''' </summary>
    Private _AggSceneGUID As String

    ''' <summary>
    ''' Neither constructor sets the two images. They stay Nothing until a caller assigns them.
    ''' </summary>
    Private _TypeImage As Image
    Private _ContentImage As Image

    ''' <summary>
    ''' The second condition is off by default. Its range covers the full byte, 0 to 255, on channel
    ''' 0.
    ''' </summary>
    Private _SecondCondition As Boolean = False
    Private _SecondConditionMin As Byte = 0
    Private _SecondConditionMax As Byte = &HFF
    Private _SecondConditionChannel As Integer = 0

    ''' <summary>
    ''' Name and AggSceneGUID are left Nothing, and the three Byte values are left at 0. Only the
    ''' fields with initializers have values other than their type defaults.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each value is stored through its property setter. The setters only store the value, so the
    ''' order of assignment does not change the result.
    ''' </summary>
    Public Sub New(ByVal mName As String, ByVal mType As TPresetType, ByVal mImageName As String, ByVal min As Byte, ByVal max As Byte)
        Name = mName
        PresetType = mType
        ImageFile = mImageName
        MinValue = min
        MaxValue = max
        ' The default is the floored midpoint. For min 10 and max 255, that is 245 / 2 + 10 =
        ' 132.5, giving 132. The subtraction is done in Byte, so max must not be below min or the
        ' constructor throws.
        DefaultValue = Int(((max - min) / 2) + min)
    End Sub

    ''' <summary>
    ''' This overload leaves ImageFile at its empty default.
    ''' </summary>
    Public Sub New(ByVal mName As String, ByVal mType As TPresetType, ByVal min As Byte, ByVal max As Byte)
        ' The default is derived the same way as in the other overload. For min 0 and max 255, 255
        ' / 2 is 127.5, and Int floors that to 127. For equal min and max, the default equals
        ' both.
        Name = mName
        PresetType = mType
        MinValue = min
        MaxValue = max
        DefaultValue = Int(((max - min) / 2) + min)
    End Sub

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    ''' <summary>
    ''' Any Byte is accepted here, even one outside MinValue to MaxValue, and it overrides the
    ''' midpoint computed by the constructors.
    ''' </summary>
    Public Property DefaultValue() As Byte
        Get
            Return _DefaultValue
        End Get
        Set(ByVal value As Byte)
            _DefaultValue = value
        End Set
    End Property

    Public Property MaxValue() As Byte
        Get
            Return _MaxValue
        End Get
        Set(ByVal value As Byte)
            _MaxValue = value
        End Set
    End Property

    Public Property MinValue() As Byte
        Get
            Return _MinValue
        End Get
        Set(ByVal value As Byte)
            _MinValue = value
        End Set
    End Property

    Public Property ControlByBits() As Boolean
        Get
            Return _ControlByBits
        End Get
        Set(ByVal value As Boolean)
            _ControlByBits = value
        End Set
    End Property

    Public Property PresetType() As TPresetType
        Get
            Return _PresetType
        End Get
        Set(ByVal value As TPresetType)
            _PresetType = value
        End Set
    End Property

    ''' <summary>
    ''' CustomValue is an Integer with no range check, so unlike the Byte values it can be negative
    ''' or above 255.
    ''' </summary>
    Public Property CustomValue() As Integer
        Get
            Return _CustomValue
        End Get
        Set(ByVal value As Integer)
            _CustomValue = value
        End Set
    End Property

    Public Property ImageFile() As String
        Get
            Return _ImageFile
        End Get
        Set(ByVal value As String)
            _ImageFile = value
        End Set
    End Property

    Public Property Invert() As Boolean
        Get
            Return _Invert
        End Get
        Set(ByVal value As Boolean)
            _Invert = value
        End Set
    End Property

    Public Property AggSceneGUID() As String
        Get
            Return _AggSceneGUID
        End Get
        Set(ByVal value As String)
            _AggSceneGUID = value
        End Set
    End Property

    Public Property TypeImage() As Image
        Get
            Return _TypeImage
        End Get
        Set(ByVal value As Image)
            _TypeImage = value
        End Set
    End Property

    Public Property ContentImage() As Image
        Get
            Return _ContentImage
        End Get
        Set(ByVal value As Image)
            _ContentImage = value
        End Set
    End Property

    ''' <summary>
    ''' Turning this flag off does not reset the second range or channel. Those values are kept and
    ''' become active again when the flag is set.
    ''' </summary>
    Public Property SecondCondition() As Boolean
        Get
            Return _SecondCondition
        End Get
        Set(ByVal value As Boolean)
            _SecondCondition = value
        End Set
    End Property

    Public Property SecondConditionMin() As Byte
        Get
            Return _SecondConditionMin
        End Get
        Set(ByVal value As Byte)
            _SecondConditionMin = value
        End Set
    End Property

    Public Property SecondConditionMax() As Byte
        Get
            Return _SecondConditionMax
        End Get
        Set(ByVal value As Byte)
            _SecondConditionMax = value
        End Set
    End Property

    ''' <summary>
    ''' The channel is an Integer with no bounds check. Callers must ensure it is a valid channel
    ''' index.
    ''' </summary>
    Public Property SecondConditionChannel() As Integer
        Get
            Return _SecondConditionChannel
        End Get
        Set(ByVal value As Integer)
            _SecondConditionChannel = value
        End Set
    End Property

    ''' <summary>
    ''' These auto-properties start as Nothing. Clone shares these references with the copy instead
    ''' of duplicating them.
    ''' </summary>
    Public Property tmpParameter As TParameter
    Public Property tmpFunction As TFunction

    ''' <summary>
    ''' Returning Name lets a preset show its name when it is placed in a list or converted to text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' The result is typed as Object, so callers must cast it back to TPreset.
    ''' </summary>
    Public Function Clone() As Object
        ' This is a shallow copy. TypeImage, ContentImage, tmpParameter and tmpFunction are shared
        ' with the original, so disposing or changing them affects both.
        Return MemberwiseClone()
    End Function

End Class
