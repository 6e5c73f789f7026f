Imports FennoZa

''' <summary>
''' Ein WEPS Layer, auf welchem Slots und Shows aufliegen, welche sich gegenseitig beeinflussen können
''' </summary>
''' <remarks></remarks>
Public Class TWPSLayer
    Public Sub New()
        ' Each new layer gets its own GUID.
        Me.GUID = System.Guid.NewGuid.ToString
        Me.Name = "UnnamedLayer"
    End Sub
    Public Property GUID As String
    Public Property Name As String

    ''' <summary>
    ''' List controls display the layer by its Name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.Name
    End Function

    ''' <summary>
    ''' Only GUID and Name are saved.
    ''' </summary>
    Public Sub ToXML(ByVal n As Xml.XmlNode)
        xmlio.AddAttribute(n, "GUID", Me.GUID)
        xmlio.AddAttribute(n, "Name", Me.Name)
    End Sub

    Public Sub FromXml(ByVal n As Xml.XmlNode)
        xmlio.GetAttribute(n, "GUID", Me.GUID)
        xmlio.GetAttribute(n, "Name", Me.Name)
    End Sub
End Class
