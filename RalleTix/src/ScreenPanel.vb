''' <summary>
''' Panel whose empty OnMouseWheel override swallows wheel input, so the base panel never scrolls or
''' raises MouseWheel.
''' </summary>
Public Class ScreenPanel : Inherits System.Windows.Forms.Panel

    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Disable mouse wheel.
    End Sub
End Class
