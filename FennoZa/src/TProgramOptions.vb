''' <summary>
''' Program settings with defaults: autosave every 5 minutes but switched off, zero fade times, and
''' a preset resolution of 100.
''' </summary>
Public Class TProgramOptions
    Public Property AutoStoreIntervallMinute As Double = 5
    Public Property AutoStoreEnabled As Boolean = False

    Public Property DefaultInFadeTime As Double = 0
    Public Property DefaultOutFadeTime As Double = 0

    Public Property FXPresetResolution As Integer = 100
    Public Property ExportVServerStreams As Boolean = False

    Public LastStoreTime As Double = 0
End Class
