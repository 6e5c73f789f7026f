' Names a day plan and owns its items, and the time planner matches the GUID against week and year
' plan entries.
Imports System
Public Class TDayplan
    Public Property GUID As String = System.Guid.NewGuid.ToString()
    Public Property Name As String = "Unnamed Dayplan"
    Public Property Items As New List(Of TDayPlanItem)
    Public Function Clone() As Object
        Dim X As TDayplan = MemberwiseClone()
        ' The copy gets its own list of cloned items, so edits to it never reach the original.
        X.Items = New List(Of TDayPlanItem)
        For Each xItem In Me.Items
            X.Items.Add(xItem.Clone)
        Next
        Return X
    End Function
    Public Overrides Function ToString() As String
        Return Me.Name
    End Function
End Class
