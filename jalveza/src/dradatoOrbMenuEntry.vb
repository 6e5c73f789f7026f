''' <summary>
''' Holds one menu row: a text row with an optional icon, or a splitter line. Key is the string the
''' menu reports on click, and IsHightLitet is set by the menu's hover handling.
''' </summary>
Public Class dradatoOrbMenuEntry

    Public Enum dradatoOrbMenuEntryTypes
        Text = 0
        Splitter = 1
    End Enum

    Public Property Text As String = ""
    Public Property Type As dradatoOrbMenuEntryTypes = dradatoOrbMenuEntryTypes.Text
    Public Property Image As Image = Nothing
    Public Property Key As String = ""
    Public IsHightLitet As Boolean = False

    Public Sub New()
    End Sub

    Public Sub New(ByVal mText As String, ByVal mImage As Image, ByVal mKey As String, ByVal mType As dradatoOrbMenuEntryTypes)
        Me.Text = mText
        Me.Image = mImage
        Me.Type = mType
        Me.Key = mKey
    End Sub

End Class
