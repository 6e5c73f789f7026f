' A gauge panel control that saves and loads its position and size alongside the base attributes
' in one XML node. New instances start 30 wide and 100 tall, named Gauge.
Imports FennoZa
Public Class LP_Gauge
    Inherits LP_BaseControl

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ControlName = "Gauge"
        Width = 30
        Height = 100
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Calls the base first, so the shared attributes sit on the same node as Left, Top, Width and
    ''' Height.
    ''' </summary>
    Friend Overrides Sub ToXML(ByVal n As Xml.XmlNode)
        MyBase.ToXML(n)
        xmlio.AddAttribute(n, "Left", Left)
        xmlio.AddAttribute(n, "Top", Top)
        xmlio.AddAttribute(n, "Width", Width)
        xmlio.AddAttribute(n, "Height", Height)
    End Sub

    Friend Overrides Sub FromXML(ByVal n As Xml.XmlNode)
        MyBase.FromXML(n)
        xmlio.GetAttribute(n, "Left", Left)
        xmlio.GetAttribute(n, "Top", Top)
        xmlio.GetAttribute(n, "Width", Width)
        xmlio.GetAttribute(n, "Height", Height)
    End Sub

    Private Sub LP_Gauge_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
