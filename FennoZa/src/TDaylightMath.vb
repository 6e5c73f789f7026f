''' <summary>
''' Exposes the shared sunrise and sunset TimeSpan fields through read-only properties:
''' ZeitSonnenAufgang returns sunrise and ZeitSonnenUntergang returns sunset.
''' </summary>
Public Class TDayLightMath
    Private Shared SunSetTime As TimeSpan
    Private Shared SunRiseTime As TimeSpan

    Public Shared ReadOnly Property ZeitSonnenAufgang As TimeSpan
        Get
            Return SunRiseTime
        End Get
    End Property

    Public Shared ReadOnly Property ZeitSonnenUntergang As TimeSpan
        Get
            Return SunSetTime
        End Get
    End Property
End Class
