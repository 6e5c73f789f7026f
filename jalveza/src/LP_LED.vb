''' <summary>
''' A control named "LED", 30 by 30 by default, that writes its Left, Top, Width and Height as XML
''' attributes after the base class's data and reads them back in that same order.
''' </summary>
Public Class LP_LED
    Inherits LP_BaseControl

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ControlName = "LED"
        ' Set after InitializeComponent so these defaults replace any size it assigns.
        Me.Width = 30
        Me.Height = 30

    End Sub

    Friend Overrides Sub ToXML(ByVal n As System.Xml.XmlNode)
        MyBase.ToXML(n)
        FennoZa.xmlio.AddAttribute(n, "Left", Left)
        FennoZa.xmlio.AddAttribute(n, "Top", Top)
        FennoZa.xmlio.AddAttribute(n, "Width", Width)
        FennoZa.xmlio.AddAttribute(n, "Height", Height)
    End Sub
    Friend Overrides Sub FromXML(ByVal n As System.Xml.XmlNode)
        MyBase.FromXML(n)
        FennoZa.xmlio.GetAttribute(n, "Left", Left)
        FennoZa.xmlio.GetAttribute(n, "Top", Top)
        FennoZa.xmlio.GetAttribute(n, "Width", Width)
        FennoZa.xmlio.GetAttribute(n, "Height", Height)
    End Sub

    Private Sub LP_LED_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
