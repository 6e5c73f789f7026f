''' <summary>
''' Settings for a water-effect preset. All setters store values as given and perform no range or
''' consistency checks.
''' </summary>
Public Class TWaterPresetSettings

    ''' <summary>
    ''' Each field's default stays in place until its property is set, so a new instance has an
    ''' effect height of 100 and fade and delay times of 0.
    ''' </summary>
    Private _EffectHeight As Single = 100
    Private _EffectInFadeTime As Double = 0
    Private _EffectInDelayTime As Double = 0

    ''' <summary>
    ''' A new preset has a speed of 0 and a speed fade time of 0.
    ''' </summary>
    Private _MoveSpeed_RPM As Single = 0
    Private _MoveSpeed_FadeTime As Double = 0

    ''' <summary>
    ''' The default of 360 degrees is one full turn.
    ''' </summary>
    Private _PhaseDeg As Single = 360
    ''' <summary>
    ''' This fade time is Single, while the other fade times are Double, so PhaseFadeTime reads and
    ''' writes a Single.
    ''' </summary>
    Private _PhaseFadeTime As Single = 0

    ''' <summary>
    ''' StartOffset starts at 0 and Direction starts at TDirection.Forward.
    ''' </summary>
    Private _StartOffset As Single = 0
    Private _Direction As TDirection = TDirection.Forward
    ''' <summary>
    ''' By default the bounce limits run from 0 to 100. Nothing enforces that LeftBounce stays at or
    ''' below RightBounde.
    ''' </summary>
    Private _LeftBounce As Single = 0
    ''' <summary>
    ''' RightBounde has this spelling in both the field and its property, so any code that uses it
    ''' must match that spelling.
    ''' </summary>
    Private _RightBounde As Single = 100

    ''' <summary>
    ''' Each property below only passes its value through to its backing field: the getter returns
    ''' the stored value and the setter overwrites it, so a read after a set returns exactly what
    ''' was assigned.
    ''' </summary>
    Public Property EffectHeight() As Single
        Get
            Return _EffectHeight
        End Get
        Set(ByVal value As Single)
            _EffectHeight = value
        End Set
    End Property

    Public Property EffectInFadeTime() As Double
        Get
            Return _EffectInFadeTime
        End Get
        Set(ByVal value As Double)
            _EffectInFadeTime = value
        End Set
    End Property

    Public Property EffectInDelayTime() As Double
        Get
            Return _EffectInDelayTime
        End Get
        Set(ByVal value As Double)
            _EffectInDelayTime = value
        End Set
    End Property

    Public Property MoveSpeed_RPM() As Single
        Get
            Return _MoveSpeed_RPM
        End Get
        Set(ByVal value As Single)
            _MoveSpeed_RPM = value
        End Set
    End Property

    Public Property MoveSpeed_FadeTime() As Double
        Get
            Return _MoveSpeed_FadeTime
        End Get
        Set(ByVal value As Double)
            _MoveSpeed_FadeTime = value
        End Set
    End Property

    Public Property PhaseDeg() As Single
        Get
            Return _PhaseDeg
        End Get
        Set(ByVal value As Single)
            _PhaseDeg = value
        End Set
    End Property

    ''' <summary>
    ''' A Double value taken from another fade-time property needs a narrowing conversion to be
    ''' assigned here, and it may lose precision.
    ''' </summary>
    Public Property PhaseFadeTime() As Single
        Get
            Return _PhaseFadeTime
        End Get
        Set(ByVal value As Single)
            _PhaseFadeTime = value
        End Set
    End Property

    Public Property StartOffset() As Single
        Get
            Return _StartOffset
        End Get
        Set(ByVal value As Single)
            _StartOffset = value
        End Set
    End Property

    Public Property Direction() As TDirection
        Get
            Return _Direction
        End Get
        Set(ByVal value As TDirection)
            _Direction = value
        End Set
    End Property

    ''' <summary>
    ''' Each bounce limit is set on its own, and changing one leaves the other as it was.
    ''' </summary>
    Public Property LeftBounce() As Single
        Get
            Return _LeftBounce
        End Get
        Set(ByVal value As Single)
            _LeftBounce = value
        End Set
    End Property

    Public Property RightBounde() As Single
        Get
            Return _RightBounde
        End Get
        Set(ByVal value As Single)
            _RightBounde = value
        End Set
    End Property

End Class
