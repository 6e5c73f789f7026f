''' <summary>
''' Holds one set of fade settings: which of center, amplitude, phase and RpM fade and which are
''' used, the in and out fade rates, and the fade path type; Clone returns a shallow copy.
''' </summary>
Public Class TFadeOptions
	''' <summary>
	''' By default only the center fades, while all four values below are marked as used.
	''' </summary>
	Private _FadeCenter As Boolean = True
	Private _FadeAmplitude As Boolean = False

	Private _FadePhase As Boolean = False
	Private _FadeRpM As Boolean = False

	Private _UsedCenter As Boolean = True
	Private _UsedAmplitude As Boolean = True
	Private _UsedPhase As Boolean = True
	Private _UsedRpM As Boolean = True

	''' <summary>
	''' Both rates start at 100 and are stored as given, with no range check.
	''' </summary>
	Private _InFadeRate As Single = 100.0F
	Private _OutFadeRate As Single = 100.0F
	Private _FadeType As TSceneItem.TFadePathType = TSceneItem.TFadePathType.Linear

	Public Sub New()
	End Sub

	Public Property FadeCenter() As Boolean
		Get
			Return _FadeCenter
		End Get
		Set(ByVal value As Boolean)
			_FadeCenter = value
		End Set
	End Property

	Public Property FadeAmplitude() As Boolean
		Get
			Return _FadeAmplitude
		End Get
		Set(ByVal value As Boolean)
			_FadeAmplitude = value
		End Set
	End Property

	Public Property FadePhase() As Boolean
		Get
			Return _FadePhase
		End Get
		Set(ByVal value As Boolean)
			_FadePhase = value
		End Set
	End Property

	Public Property FadeRpM() As Boolean
		Get
			Return _FadeRpM
		End Get
		Set(ByVal value As Boolean)
			_FadeRpM = value
		End Set
	End Property

	Public Property UsedCenter() As Boolean
		Get
			Return _UsedCenter
		End Get
		Set(ByVal value As Boolean)
			_UsedCenter = value
		End Set
	End Property

	Public Property UsedAmplitude() As Boolean
		Get
			Return _UsedAmplitude
		End Get
		Set(ByVal value As Boolean)
			_UsedAmplitude = value
		End Set
	End Property

	Public Property UsedPhase() As Boolean
		Get
			Return _UsedPhase
		End Get
		Set(ByVal value As Boolean)
			_UsedPhase = value
		End Set
	End Property

	Public Property UsedRpM() As Boolean
		Get
			Return _UsedRpM
		End Get
		Set(ByVal value As Boolean)
			_UsedRpM = value
		End Set
	End Property


	Public Property InFadeRate() As Single
		Get
			Return _InFadeRate
		End Get
		Set(ByVal value As Single)
			_InFadeRate = value
		End Set
	End Property

	Public Property OutFadeRate() As Single
		Get
			Return _OutFadeRate
		End Get
		Set(ByVal value As Single)
			_OutFadeRate = value
		End Set
	End Property

	Public Property FadeType() As TSceneItem.TFadePathType
		Get
			Return _FadeType
		End Get
		Set(ByVal value As TSceneItem.TFadePathType)
			_FadeType = value
		End Set
	End Property

	''' <summary>
	''' MemberwiseClone copies each field, so the Boolean and Single settings of the copy can be
	''' changed without touching this instance.
	''' </summary>
	Function Clone() As Object

		Return Me.MemberwiseClone

	End Function
End Class
