Imports FennoZa.xmlio

''' <summary>
''' A ready-made controller show file (.wds) imported into the project folder. Saved in
''' project.weps as element TEffect_WDSFile.
''' </summary>
Public Class TEffect_WDSFile
    Inherits TBaseEffect

    ''' <summary>
    ''' Full path of the .wds file in the project folder.
    ''' </summary>
    Public Property Filename As String = ""

    ''' <summary>
    ''' Length of the show in seconds, from the file's header.
    ''' </summary>
    Public Property Lenght As Double = 0

    Public Overrides Function Clone() As Object
        Return DirectCast(MemberwiseClone(), TEffect_WDSFile)
    End Function

    Public Overrides Sub FromXML(ByVal N As System.Xml.XmlNode)
        GetAttribute(N, "Name", Name)
        GetAttribute(N, "GUID", GUID)
        GetAttribute(N, "EffectGroupGUID", ParentGUID)
        GetAttribute(N, "Filename", Filename)
        GetAttribute(N, "Lenght", Lenght)
    End Sub

    Public Overrides Sub ToXML(ByVal N As System.Xml.XmlNode)
        AddAttribute(N, "Name", Name)
        AddAttribute(N, "GUID", GUID)
        AddAttribute(N, "EffectGroupGUID", ParentGUID)
        AddAttribute(N, "Filename", Filename)
        AddAttribute(N, "Lenght", Lenght)
    End Sub
End Class
