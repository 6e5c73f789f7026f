Imports FennoZa.xmlio

''' <summary>
''' An audio file (mp3) imported into the project folder. Saved in project.weps as element
''' TEffect_Audio.
''' </summary>
Public Class TEffect_Audio
    Inherits TBaseEffect

    ''' <summary>
    ''' Full path of the audio file in the project folder.
    ''' </summary>
    Public Property AudioFilename As String = ""

    Public Overrides Function Clone() As Object
        Return DirectCast(MemberwiseClone(), TEffect_Audio)
    End Function

    Public Overrides Sub FromXML(ByVal N As System.Xml.XmlNode)
        GetAttribute(N, "Name", Name)
        GetAttribute(N, "GUID", GUID)
        GetAttribute(N, "EffectGroupGUID", ParentGUID)
        GetAttribute(N, "AudioFilename", AudioFilename)
    End Sub

    Public Overrides Sub ToXML(ByVal N As System.Xml.XmlNode)
        AddAttribute(N, "Name", Name)
        AddAttribute(N, "GUID", GUID)
        AddAttribute(N, "EffectGroupGUID", ParentGUID)
        AddAttribute(N, "AudioFilename", AudioFilename)
    End Sub
End Class
