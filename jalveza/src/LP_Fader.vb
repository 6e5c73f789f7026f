' A fader panel control that adds its position and size to the base attributes when saved to or
' loaded from an XML node. New instances start 25 wide and 120 tall, named Fader.
Imports FennoZa
Public Class LP_Fader
    Inherits LP_BaseControl

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ControlName = "Fader"
        Width = 25
        Height = 120
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Friend Overrides Sub ToXML(ByVal n As Xml.XmlNode)
        MyBase.ToXML(n)
        xmlio.AddAttribute(n, "Left", Left)
        xmlio.AddAttribute(n, "Top", Top)
        xmlio.AddAttribute(n, "Width", Width)
        xmlio.AddAttribute(n, "Height", Height)
    End Sub

    ''' <summary>
    ''' Reads the base attributes first, then the geometry, in the same order ToXML writes them.
    ''' </summary>
    Friend Overrides Sub FromXML(ByVal n As Xml.XmlNode)
        MyBase.FromXML(n)
        xmlio.GetAttribute(n, "Left", Left)
        xmlio.GetAttribute(n, "Top", Top)
        xmlio.GetAttribute(n, "Width", Width)
        xmlio.GetAttribute(n, "Height", Height)
    End Sub

    Private Sub LP_Fader_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
