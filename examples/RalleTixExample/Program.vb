''' <summary>Starts the example: one form with each of the eleven RalleTix controls.</summary>
Module Program
    Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New DemoForm())
    End Sub
End Module
