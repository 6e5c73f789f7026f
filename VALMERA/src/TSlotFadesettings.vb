''' <summary>
''' Holds a fade point, a delay and flags for whether center, amplitude, RpM and phase fade or are
''' used; the constructors set only FadePoint, which they narrow to Single, and DelayPoint.
''' </summary>
Public Class TSlotFadesettings

    Sub New()

    End Sub

    Sub New(ByVal mFadePoint As Double)
        Me.FadePoint = CSng(mFadePoint)
    End Sub

    Sub New(ByVal mFadePoint As Double, ByVal mDelayPoint As Double)
        Me.FadePoint = CSng(mFadePoint)
        Me.DelayPoint = mDelayPoint
    End Sub

    Public Property FadePoint As Single = 1.0!
    Public Property DelayPoint As Double = 0.0
    Public Property FadeCenter As Boolean = True
    Public Property FadeAmplitude As Boolean = True
    Public Property FadeRPM As Boolean = True
    Public Property FadePhase As Boolean = True

    Public Property UsedCender As Boolean = True
    Public Property UsedAmplitude As Boolean = True
    Public Property UsedRPM As Boolean = True
    Public Property UsedPhase As Boolean = True
End Class
