' A button control that keeps its caption and checked state in the embedded DradatoButton1 and
' relays that control's mouse events under its own identity. It saves base and geometry attributes
' to XML, and Clone copies a button by round-tripping through that XML.
Imports FennoZa
Public Class LP_Button
    Inherits LP_BaseControl
    Implements ICloneable

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ControlName = "Button"
        Width = 100
        Height = 50
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' There is no backing field, so reading and writing go straight to DradatoButton1.
    ''' </summary>
    Public Property ButtonText As String
        Get
            Return DradatoButton1.ButtonText
        End Get
        Set(ByVal value As String)
            DradatoButton1.ButtonText = value
        End Set
    End Property

    ''' <summary>
    ''' Writes this control into an element of a throwaway document, then reads that element into a
    ''' new LP_Button, so the copy gets every serialized attribute. Checked is not serialized, so it
    ''' is copied by hand afterward.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim doc As New Xml.XmlDocument()
        Dim n As Xml.XmlNode = doc.AppendChild(doc.CreateElement("Button"))
        ToXML(n)
        Dim copy As New LP_Button()
        copy.FromXML(n)
        copy.Checked = Checked
        Return copy
    End Function

    ''' <summary>
    ''' Re-raises with Me as sender, so handlers receive the LP_Button rather than the inner button.
    ''' </summary>
    Private Sub DradatoButton1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DradatoButton1.MouseDown
        RaiseEvent OnUserMouseDown(Me, e)
    End Sub

    Private Sub DradatoButton1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DradatoButton1.MouseUp
        RaiseEvent OnUserMouseUp(Me, e)
    End Sub

    Public Event OnUserMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event OnUserMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    Public Property Checked As Boolean
        Get
            Return DradatoButton1.Checked
        End Get
        Set(ByVal value As Boolean)
            DradatoButton1.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Attribute names here must match FromXML exactly.
    ''' </summary>
    Friend Overrides Sub ToXML(ByVal n As Xml.XmlNode)
        MyBase.ToXML(n)
        xmlio.AddAttribute(n, "Left", Left)
        xmlio.AddAttribute(n, "Top", Top)
        xmlio.AddAttribute(n, "Width", Width)
        xmlio.AddAttribute(n, "Height", Height)
        xmlio.AddAttribute(n, "ButtonText", ButtonText)
    End Sub

    Friend Overrides Sub FromXML(ByVal n As Xml.XmlNode)
        MyBase.FromXML(n)
        xmlio.GetAttribute(n, "Left", Left)
        xmlio.GetAttribute(n, "Top", Top)
        xmlio.GetAttribute(n, "Width", Width)
        xmlio.GetAttribute(n, "Height", Height)
        xmlio.GetAttribute(n, "ButtonText", ButtonText)
    End Sub

End Class
