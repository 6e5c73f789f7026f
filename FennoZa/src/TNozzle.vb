Imports Engine.Types
Imports System.ComponentModel

''' <summary>
''' Water or flame nozzle. Only the Category-tagged members are edited in the property grid.
''' </summary>
Public Class TNozzle
  Inherits TNullObject

  <Browsable(False)> Public Property Enabled() As Boolean
  <Browsable(False)> Public Property Threaded() As Boolean
  <Browsable(False)> Public Property TimeBased() As Boolean
  <Browsable(False)> Public Property Bypass() As Boolean
  <Browsable(False)> Public Property Valve() As Boolean

  ' Spray angle
  ' OpenTK
  ' SprayX und SprayZ
  ' SprayY= -1 bis 1
  '      0 = circle
  '      1 = front
  '     -1 = back
  '      0.5 = 1/4 Front, 1/4 back
  '      0.25 = back

  <Category("Look"), DisplayName("Spray X"), Description("Spray angle X in degree")> Public Property SprayX() As Single = 0.5
  <Category("Look"), DisplayName("Spray Y"), Description("Spray angle Z in degree")> Public Property SprayZ() As Single = 0.5
  <Category("Look"), Description("Nozzle diameter in cm")> Public Property Diameter() As Single = 1
  <Category("Look"), DisplayName("Random spray (factor)"), Description("Random Spray factor (0 to 1)")> Public Property RandomSpray() As Single = 0.05
  <Category("Look"), DisplayName("Splash height (cm)"), Description("Water Splash height in cm")> Public Property SplashHeight() As Single = 0
  <Category("Look"), Description("Particle drop bounce")> Public Property Bounce() As Boolean = True
  <Category("Look"), Description("Pipe Roughness for diffuse Water")> Public Property Roughness() As Single = 0
  <Category("Look"), DisplayName("Water fog intensity"), Description("Defines when the Particle goes to Fog")> Public Property FogWeight() As Single = 0.5
  <Category("Look"), Description("Particle brightness Factor"), DisplayName("Particle intensity")> Public Property ParticleIntensity() As Single = 1

  <Category("Flame jets"), DisplayName("Is flame fountain"), Description("Set True to enable Nozzle emited Fire particles")> Public Property FireFountain() As Boolean = False
  <Category("Type"), DisplayName("Particle emitter count"), Description("Count of emited Particles per Frame")> Public Property EmitterCount() As Integer = 5

  ' Is flame, not used anymore
  <Browsable(False), Category("Type"), DisplayName("Is pyro fire flame")> Public Property IsFire() As Boolean = False

  <Browsable(False), DisplayName("Zoom nozzle power factor")> Public Property ZoomPowerFactor() As Single = 1
  <Category("Flame jets"), DisplayName("Fire up lift (factor)"), Description("Flamejets Feature")> Public Property FireUplift() As Single = 0.1

  <Browsable(False)> Public Property MaxPower() As Single
    Get
      Return _MaxPower
    End Get
    Set(ByVal value As Single)
      _MaxPower = value
    End Set
  End Property
  ''' <summary>
  ''' Derived from _MaxPower only; _NozzleHeight is never read. With az = 0.01 the height in
  ''' metres is n*(n/az+1)/2/100. For example, MaxPower 2 gives 2*(200+1)/2/100 = 2.01.
  ''' </summary>
  <Category("Type"), DisplayName("Nozzle height")> Public Property NozzleHeight() As Single
    Get
      Dim az As Single = 0.01
      'Ergebnis soll MaxPower
      'Variable ist NozzleHeight
      'Sn = Größe von n, n ist diesmal so oft der 0.1m Parameter vor dem Punkt
      'bsp: h=0.52 ; n=5
      'S5=(n*(n/a+1))/2
      'Ergebnis des Pascal Dreiecks (Gaus Formel)
      'MaxPower= NozzleHeight / az
      Return Math.Round(CSng((_MaxPower * ((_MaxPower / az) + 1)) / 2 / 100), 2)
    End Get
    Set(ByVal value As Single)
      'Ergebnis soll NozzleHeight
      'Variable ist MaxPower
      'pq-Formel mit einschub 2.Binom
      'Sn = Größe von n, n ist diesmal so oft der 0.1m Parameter vor dem Punkt
      'bsp: h=0.52 ; n=5
      'Sn=(a/2)*n+a*n^2/2
      'Sn=h
      '0=(n/2)/a+n^2/2-h
      'p=(n/2)/a; q=-h
      'n=-p/2+Wurzel(p^2/4-q) :n muss mind 0 sein und max 10 (1m wäre test, so wird es sehr unrealistisch, aber nicht falsch, wie das Echte)
      'n=-(a/2)+(a^2/4+2*a*h)^(1/2)
      _NozzleHeight = value * 100
      ' Inverse of the getter: solves 100n² + n = 2h for n, with h in cm. For example, value
      ' 2.01 gives h = 201 and -0.005 + Sqrt(0.000025 + 4.02) = 2.0. Heights below -0.00125 cm
      ' make the root argument negative, and MaxPower becomes NaN.
      Dim az As Single = 0.01
      _MaxPower = -az / 2 + Math.Sqrt(az ^ 2 / 4 + 2 * az * _NozzleHeight)
    End Set
  End Property
  ''' <summary>
  ''' _MaxPower is the stored state behind both MaxPower and NozzleHeight.
  ''' </summary>
  Private _MaxPower As Single = 3
  Private _NozzleHeight As Single = 1

#Region "ICloneable Members"

  ''' <summary>
  ''' Shadows the base Clone, so TempGUID is copied, not renewed. Children are recloned late-bound
  ''' into a new list.
  ''' </summary>
  Public Overloads Function Clone() As Object
    Dim item As Object
    Dim obj As TNozzle = MemberwiseClone()

    obj.Childs = New List(Of Object)
    For Each item In Me.Childs
      obj.Childs.Add(item.clone)
    Next

    Return obj
  End Function

#End Region

  Public Sub New()
    MyBase.ObjectType = TObjectType.Nozzle
    MyBase.Name = "Nozzle"
  End Sub

  ''' <summary>
  ''' Always returns "Nozzle", whatever Name holds.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return "Nozzle"
  End Function

End Class
