' Holds one week's day-plan choices, and the time planner reads Items by weekday index, Monday as
' 0 through Sunday as 6.
Imports System
Public Class TWeekplan
    Public Property GUID As String = System.Guid.NewGuid.ToString()
    Public Property Name As String = "Unnamed Weekplan"
    Public Property Items As New List(Of TWeekplanItem)
    Public Function Clone() As Object
        Dim X As TWeekplan = MemberwiseClone()
        ' The copy gets a fresh list of cloned items, so its edits leave the original untouched.
        X.Items = New List(Of TWeekplanItem)
        For Each xItem In Me.Items
            X.Items.Add(xItem.Clone)
        Next
        Return X
    End Function
    Public Overrides Function ToString() As String
        Return Me.Name
    End Function

End Class
