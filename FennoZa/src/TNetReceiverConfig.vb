''' <summary>
''' One receiver entry: universe, base address and session flag.
''' </summary>
Public Class TNetReceiverConfig
    Public Property Universe As Integer = 0 ' 0-X Universe immer beginnend bei 0
    Public Property IPAddress As String = "168.0.0.0" ' immer mit .0 enden bei der letzten Zahl
    Public Property Used As Boolean = True ' Wird in dieser Session verwendet
End Class
