''' <summary>
''' A text label with a position, a colour that defaults to white, a font, a Freeze flag and
''' selection state.
''' </summary>
Public Class TTextObject
    Public Property Text As String
    Public Property Left As Single
    Public Property Top As Single
    Public Property ColorText As Color = Color.White
    Public Property FontText As Font
    Public Property Freeze As Boolean
    Public Selected As Boolean
End Class
