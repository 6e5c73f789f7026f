' Holds the placement and content binding shared by every LP_ panel control, and writes them to or
' reads them from attributes of one XML node. Derived controls override ToXML and FromXML, call
' the base first, then add their own geometry.
Imports FennoZa
Public Class LP_BaseControl

    Property OnPage As Integer = 0
    Property ControlName As String
    Property ContentGUID As String

    Enum ContentTypes
        None
        Sequence
        AllShowStop
        RunSchedule
        EndSchedule
    End Enum

    Property ContentType As ContentTypes = ContentTypes.None

    Property Selected As Boolean = False

    ''' <summary>
    ''' Selected is not written, so it does not survive a save or a clone.
    ''' </summary>
    Friend Overridable Sub ToXML(ByVal n As Xml.XmlNode)
        xmlio.AddAttribute(n, "OnPage", OnPage)
        xmlio.AddAttribute(n, "ControlName", ControlName)
        xmlio.AddAttribute(n, "ContentGUID", ContentGUID)
        xmlio.AddAttribute(n, "ContentType", ContentType)
    End Sub

    Friend Overridable Sub FromXML(ByVal n As Xml.XmlNode)
        xmlio.GetAttribute(n, "OnPage", OnPage)
        xmlio.GetAttribute(n, "ControlName", ControlName)
        xmlio.GetAttribute(n, "ContentGUID", ContentGUID)
        xmlio.GetAttribute(n, "ContentType", ContentType)
    End Sub

    Private Sub LP_BaseControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub LP_BaseControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

    End Sub

End Class
