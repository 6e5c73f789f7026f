''' <summary>
''' Holds the settings of a repeating effect (wave counts, amplitude, phase, speed, direction,
''' toggle angles) together with scratch values such as TempPause, TempWinkelCounter and LastTime,
''' all as plain get/set properties without checks. The abstract DMXValue adds an identifier, a base
''' Center value, the value after the effect and its previous value, timing fields, and in/out delay
''' and fade settings. DMXValueTimeing adds a release flag. Clone makes a shallow copy, so the
''' Effect object stays shared between a copy and its original.
''' </summary>
Public Class DMXEffectValue

    ''' <summary>
    ''' Both wave counts start at 1 rather than 0, and because they are Double they can hold
    ''' fractional counts.
    ''' </summary>
    Private _NumWaves As Double = 1
    ' #Waves in Fade
    Public Property NumWaves() As Double
        Get
            Return _NumWaves
        End Get
        Set(ByVal value As Double)
            _NumWaves = value
        End Set
    End Property
    Private _VisibleWaves As Double = 1
    ' # Waves That pave the effect circle
    Public Property VisibleWaves() As Double
        Get
            Return _VisibleWaves
        End Get
        Set(ByVal value As Double)
            _VisibleWaves = value
        End Set
    End Property

    Private _Amplitude As Integer = 0
    'Drücken hoch/runter
    Public Property Amplitude() As Integer
        Get
            Return _Amplitude
        End Get
        Set(ByVal value As Integer)
            _Amplitude = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text next to the Effect object; the setters do not link the two, so changing one
    ''' leaves the other as it was.
    ''' </summary>
    Private _EffectGUID As String = ""
    ' Type der Waveform
    Public Property EffectGUID() As String
        Get
            Return _EffectGUID
        End Get
        Set(ByVal value As String)
            _EffectGUID = value
        End Set
    End Property


    ''' <summary>
    ''' Starts as Nothing and is filled only through the setter.
    ''' </summary>
    Private _Effect As TUserEffect = Nothing
    Public Property Effect() As TUserEffect
        Get
            Return _Effect
        End Get
        Set(ByVal value As TUserEffect)
            _Effect = value
        End Set
    End Property

    Private _MaxPhase As Single = 0
    Public Property MaxPhase() As Single
        Get
            Return _MaxPhase
        End Get
        Set(ByVal value As Single)
            _MaxPhase = value
        End Set
    End Property

    Private _Phase As Single = 0
    ' Start-Phasenverschiebung
    Public Property Phase() As Single
        Get
            Return _Phase
        End Get
        Set(ByVal value As Single)
            _Phase = value
        End Set
    End Property


    Private _Offset As Single = 0
    Public Property Offset() As Single
        Get
            Return _Offset
        End Get
        Set(ByVal value As Single)
            _Offset = value
        End Set
    End Property

    Private _RpM As Single = 0
    ' per minute
    Public Property RpM() As Single
        Get
            Return _RpM
        End Get
        Set(ByVal value As Single)
            _RpM = value
        End Set
    End Property

    Private _GoOut As Single = 0
    Public Property GoOut() As Single
        Get
            Return _GoOut
        End Get
        Set(ByVal value As Single)
            _GoOut = value
        End Set
    End Property


    Private _Direction As TDirection = TDirection.Forward
    Public Property Direction() As TDirection
        Get
            Return _Direction
        End Get
        Set(ByVal value As TDirection)
            _Direction = value
        End Set
    End Property

    ''' <summary>
    ''' Starts Forward like Direction, but it is a separate field: setting one does not update the
    ''' other.
    ''' </summary>
    Private _AktDirection As TDirection = TDirection.Forward
    Public Property AktDirection() As TDirection
        Get
            Return _AktDirection
        End Get
        Set(ByVal value As TDirection)
            _AktDirection = value
        End Set
    End Property

    ''' <summary>
    ''' Left starts at 0 and right at 360, so the default range spans 0..360; nothing here checks
    ''' that left stays below right.
    ''' </summary>
    Private _TogleWinkelLeft As Double = 0
    Public Property TogleWinkelLeft() As Double
        Get
            Return _TogleWinkelLeft
        End Get
        Set(ByVal value As Double)
            _TogleWinkelLeft = value
        End Set
    End Property

    Private _TogleWinkelRight As Double = 360
    Public Property TogleWinkelRight() As Double
        Get
            Return _TogleWinkelRight
        End Get
        Set(ByVal value As Double)
            _TogleWinkelRight = value
        End Set
    End Property

    Private _BNC_StartReverse As Boolean = False
    Public Property BNC_StartReverse() As Boolean
        Get
            Return _BNC_StartReverse
        End Get
        Set(ByVal value As Boolean)
            _BNC_StartReverse = value
        End Set
    End Property

    'Property from FXPreset
    Private _FXPresetCenter As Integer
    Public Property FXPresetCenter() As Integer
        Get
            Return _FXPresetCenter
        End Get
        Set(ByVal value As Integer)
            _FXPresetCenter = value
        End Set
    End Property
    ''' <summary>
    ''' Has no initializer and so starts as Nothing, unlike the other string fields, which start as
    ''' an empty string.
    ''' </summary>
    Private _FXPresetFunctionName As String
    Public Property FXPresetFunctionName() As String
        Get
            Return _FXPresetFunctionName
        End Get
        Set(ByVal value As String)
            _FXPresetFunctionName = value
        End Set
    End Property

    ''' <summary>
    ''' Scratch state lives on the object itself, so a copy made with Clone carries the current
    ''' pause flag, angle counter and center along with it.
    ''' </summary>
    Private _TempPause As Boolean = False
    Public Property TempPause() As Boolean
        Get
            Return _TempPause
        End Get
        Set(ByVal value As Boolean)
            _TempPause = value
        End Set
    End Property

    Private _TempWinkelCounter As Double = 0
    Public Property TempWinkelCounter() As Double
        Get
            Return _TempWinkelCounter
        End Get
        Set(ByVal value As Double)
            _TempWinkelCounter = value
        End Set
    End Property

    Private _TempCenter As Integer = 0
    Public Property TempCenter() As Integer
        Get
            Return _TempCenter
        End Get
        Set(ByVal value As Integer)
            _TempCenter = value
        End Set
    End Property


    Private _TempName As String = "" 'only in memory
    Public Property TempName() As String
        Get
            Return _TempName
        End Get
        Set(ByVal value As String)
            _TempName = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 0 and changes only through the setter; this class never advances it by itself.
    ''' </summary>
    Private _LastTime As Double = 0
    Public Property LastTime() As Double
        Get
            Return _LastTime
        End Get
        Set(ByVal value As Double)
            _LastTime = value
        End Set
    End Property

    Private _TempPhase As Single
    Public Property TempPhase() As Single
        Get
            Return _TempPhase
        End Get
        Set(ByVal value As Single)
            _TempPhase = value
        End Set
    End Property


    ''' <summary>
    ''' MemberwiseClone copies every field of the runtime type, including DMXValue's fields when
    ''' called on a subclass; Effect is a reference, so both copies point to the same TUserEffect.
    ''' </summary>
    Public Function Clone() As Object
        Return Me.MemberwiseClone
    End Function

    ''' <summary>
    ''' Shows TempName, so an object whose name was never set displays as an empty string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return TempName
    End Function
End Class

    ''' <summary>
    ''' Abstract DmxValue
    ''' </summary>
    ''' <remarks></remarks>
Public MustInherit Class DMXValue
    Inherits DMXEffectValue

    Private _UID As Integer = 0
    Public Property UID() As Integer
        Get
            Return _UID
        End Get
        Set(ByVal value As Integer)
            _UID = value
        End Set
    End Property

    ''' <summary>
    ''' DataSetter writes Center in a 16-bit form, byte*257, so 255 becomes 65535 and reads back as
    ''' 255 after dividing by 256.
    ''' </summary>
    Private _Center As Integer = 0 
    Public Property Center() As Integer
        Get
            Return _Center
        End Get
        Set(ByVal value As Integer)
            _Center = value
        End Set
    End Property

    Private _AfterFXValue As Integer = 0
    Public Property AfterFXValue() As Integer
        Get
            Return _AfterFXValue
        End Get
        Set(ByVal value As Integer)
            _AfterFXValue = value
        End Set
    End Property

    ''' <summary>
    ''' Kept beside AfterFXValue so that a caller can compare the newest and the previous value;
    ''' nothing here copies one into the other.
    ''' </summary>
    Private _OldAfterFXValue As Integer = 0
    Public Property OldAfterFXValue() As Integer
        Get
            Return _OldAfterFXValue
        End Get
        Set(ByVal value As Integer)
            _OldAfterFXValue = value
        End Set
    End Property

    'Zeitpar.
    Friend StartTime As Double = 0
    ''' <summary>
    ''' Public, unlike the Friend timing fields around it, so code outside the assembly can set it;
    ''' none of these timing fields has a property wrapper.
    ''' </summary>
    Public FXStartTime As Double = 0
    Friend FadeTime As Double = 0 'only in Memory
    Friend ResetAfterFade As Boolean = False
    ''' <summary>
    ''' Public field with no initializer, so it starts at 0 and any code holding the object can
    ''' change it directly.
    ''' </summary>
    Public AktWinkel As Double ' sehr wichtig...
    ' Live Parameters
    Private _ACD_Enabled As Boolean
    ''' <summary>
    ''' The ACD settings have no initializers, so they start as False and 0; nothing here requires
    ''' delays or fades to be non-negative.
    ''' </summary>
    Public Property ACD_Enabled() As Boolean
        Get
            Return _ACD_Enabled
        End Get
        Set(ByVal value As Boolean)
            _ACD_Enabled = value
        End Set
    End Property

    Private _ACD_InDelay As Double
    Public Property ACD_InDelay() As Double
        Get
            Return _ACD_InDelay
        End Get
        Set(ByVal value As Double)
            _ACD_InDelay = value
        End Set
    End Property

    Private _ACD_InFade As Double
    Public Property ACD_InFade() As Double
        Get
            Return _ACD_InFade
        End Get
        Set(ByVal value As Double)
            _ACD_InFade = value
        End Set
    End Property

    Private _ACD_OutDelay As Double
    Public Property ACD_OutDelay() As Double
        Get
            Return _ACD_OutDelay
        End Get
        Set(ByVal value As Double)
            _ACD_OutDelay = value
        End Set
    End Property

    Private _ACD_OutFade As Double
    Public Property ACD_OutFade() As Double
        Get
            Return _ACD_OutFade
        End Get
        Set(ByVal value As Double)
            _ACD_OutFade = value
        End Set
    End Property

End Class

Public Class DMXValueTimeing
    Inherits DMXValue

    ''' <summary>
    ''' The only member this subclass adds to the inherited settings; it starts False.
    ''' </summary>
    Private _ReleaseOnEnd As Boolean = False
    Public Property ReleaseOnEnd() As Boolean
        Get
            Return _ReleaseOnEnd
        End Get
        Set(ByVal value As Boolean)
            _ReleaseOnEnd = value
        End Set
    End Property
End Class
