''' <summary>
''' Init stores the given project in shared state, replacing any earlier one.
''' </summary>
Public Class TScriptEngine
    Private Shared mProject As TProject
    Private Shared mFunctionList As New List(Of TFunction)

    Public Shared Sub Init(ByVal CurrentProject As TProject)
        mProject = Nothing
        mProject = CurrentProject

    End Sub
End Class
