''' <summary>
''' A dependency of a fixture on a channel (UID) of another function: colour and dimmer
''' dependencies are faded by the power and valve dependencies (ACD, see TTransformer.ComputeACD).
''' UID 0 means not assigned.
''' </summary>
Public Class TDependencies
    Public Property DependencieType As TFunctionTypes = TFunctionTypes.Unknow
    Public Property UID As Integer = 0
    Public Property Index As Integer = 0
    Public Property InvertDependencieValue As Boolean = False

    Public Sub New()
    End Sub

    Public Function Clone() As Object
        Return MemberwiseClone()
    End Function
End Class
