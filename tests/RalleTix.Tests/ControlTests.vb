Public Class ControlTests

    <Fact>
    Public Sub VirtualMasterFader_ShowsKnobImage()
        Dim rm As New System.Resources.ResourceManager("RalleTix.Resources", GetType(RalleTix.xFaderVertical).Assembly)
        Dim b = rm.GetObject("btn_mg_pressed_cyan")
        Assert.IsType(Of Bitmap)(b)
        Assert.Equal(27, CType(b, Bitmap).Width)
    End Sub

End Class
