''' <summary>
''' Plain holder for an effect fade's fade time, delay time and to-home flag.
''' </summary>
Public Class TEffectFadeSettings
    Public Sub New()

    End Sub

    ''' <summary>
    ''' DelayTime stays 0 and FadeToHome stays False here.
    ''' </summary>
    Public Sub New(ByVal mFadeTime As Double)
        FadeTime = mFadeTime
    End Sub

    Public Sub New(ByVal mFadeTime As Double, ByVal mDelayTime As Double)
        FadeTime = mFadeTime
        DelayTime = mDelayTime
    End Sub


    Property FadeTime As Double
    Property DelayTime As Double
    Property FadeToHome As Boolean
End Class
