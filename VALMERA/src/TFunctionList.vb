''' <summary>
''' One entry of the programmer's function buttons: a function name (name plus parameter index)
''' found in the focused groups, how often it occurs, and the UID of the first such function.
''' </summary>
Public Class TFunctionList
    Public Property FunktionName As String = ""
    Public Property Count As Integer = 0
    Public Property UID As Integer = 0

    Public Overrides Function ToString() As String
        Return FunktionName
    End Function
End Class
