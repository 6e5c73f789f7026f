''' <summary>
''' A control named "Label", 80 by 20 by default, that stores its position and size as XML
''' attributes next to what the base class saves.
''' </summary>
Public Class LP_Label
    Inherits LP_BaseControl

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ControlName = "Label"
        Me.Width = 80
        Me.Height = 20
    End Sub

    Friend Overrides Sub ToXML(ByVal n As System.Xml.XmlNode)
        MyBase.ToXML(n)
        FennoZa.xmlio.AddAttribute(n, "Left", Left)
        FennoZa.xmlio.AddAttribute(n, "Top", Top)
        FennoZa.xmlio.AddAttribute(n, "Width", Width)
        FennoZa.xmlio.AddAttribute(n, "Height", Height)
    End Sub
    ''' <summary>
    ''' Uses the same four attribute names that ToXML writes, so the two must be renamed together or
    ''' saved bounds will no longer be read back.
    ''' </summary>
    Friend Overrides Sub FromXML(ByVal n As System.Xml.XmlNode)
        MyBase.FromXML(n)
        FennoZa.xmlio.GetAttribute(n, "Left", Left)
        FennoZa.xmlio.GetAttribute(n, "Top", Top)
        FennoZa.xmlio.GetAttribute(n, "Width", Width)
        FennoZa.xmlio.GetAttribute(n, "Height", Height)
    End Sub

    Private Sub LP_Label_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
End Class
