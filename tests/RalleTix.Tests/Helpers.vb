Imports RalleTix

''' <summary>Shared helpers: paint a control as its form would, and drive its mouse handlers.</summary>
Friend Module Ui

    ''' <summary>Paints the control into a bitmap of its own size (OnPaintBackground + OnPaint).</summary>
    Function Shot(c As Control) As Bitmap
        Dim b As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(b, New Rectangle(0, 0, c.Width, c.Height))
        Return b
    End Function

    Function Mouse(x As Integer, y As Integer, Optional delta As Integer = 0) As MouseEventArgs
        Return New MouseEventArgs(MouseButtons.Left, 1, x, y, delta)
    End Function

    Function FindAll(Of T As Control)(parent As Control) As List(Of T)
        Dim r As New List(Of T)
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then r.Add(CType(c, T))
            r.AddRange(FindAll(Of T)(c))
        Next
        Return r
    End Function

    ''' <summary>For a child control that a test cannot subclass (the fader inside VirtualMasterFader).</summary>
    Sub RaiseProtected(c As Control, method As String, e As EventArgs)
        GetType(Control).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
    End Sub

End Module

' Small subclasses that let a test drive the protected mouse handlers the way a form does.
Friend Class TFader : Inherits xFaderVertical
    Sub Down(e As MouseEventArgs)
        OnMouseDown(e)
    End Sub
    Sub Drag(e As MouseEventArgs)
        OnMouseMove(e)
    End Sub
    Sub Wheel(e As MouseEventArgs)
        OnMouseWheel(e)
    End Sub
End Class

Friend Class TDreh : Inherits xDrehCoder
    Sub Drag(e As MouseEventArgs)
        OnMouseMove(e)
    End Sub
End Class

Friend Class TEncoder : Inherits EncoderRad
    Sub Down(e As MouseEventArgs)
        OnMouseDown(e)
    End Sub
    Sub Drag(e As MouseEventArgs)
        OnMouseMove(e)
    End Sub
End Class

Friend Class TButton : Inherits xButton
    Sub Tap(e As MouseEventArgs)
        OnMouseDown(e)
        OnMouseUp(e)
    End Sub
End Class

Friend Class TExButton : Inherits exButton
    Sub Down(e As MouseEventArgs)
        OnMouseDown(e)
    End Sub
    Sub Up(e As MouseEventArgs)
        OnMouseUp(e)
    End Sub
End Class

Friend Class TScreen : Inherits ScreenPanel
    Sub Wheel(e As MouseEventArgs)
        OnMouseWheel(e)
    End Sub
End Class
