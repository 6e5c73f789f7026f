' Holds effect data that can be copied and written to or read from XML. The base class gives each
' new effect a fresh GUID string and an empty Name, and makes subclasses supply Clone, ToXML and
' FromXML. TEffect_Scene keeps a list of slot values with fade and delay times and writes them as
' entries under a "values" node. After loading, it rebuilds an index array that maps each slot UID
' to its position in Values.
Imports FennoZa.xmlio

Public MustInherit Class TBaseEffect

    ''' <summary>
    ''' ParentGUID is not set here, so it stays Nothing until it is assigned or loaded.
    ''' </summary>
    Protected Sub New()
        GUID = System.Guid.NewGuid.ToString
        Name = ""

    End Sub


    Public MustOverride Function Clone() As Object
    Public MustOverride Sub ToXML(ByVal N As System.Xml.XmlNode)
    Public MustOverride Sub FromXML(ByVal N As System.Xml.XmlNode)

    Public Property GUID As String
    Public Property Name As String
    Public Property ParentGUID As String

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class


Public Class TEffect_Scene
    Inherits TBaseEffect

    Public Property Values As New List(Of TSlotValue)
    Public Property FadeTime As Double = 1.0
    Public Property Delaytime As Double = 1.0

    Dim _EffectGroupGUID As String
    Dim _StartTime As Double = 0.0      ' Zeit wann der Effekt gestartet wurde
    ''' <summary>
    ''' Indexed by slot UID, so UIDs must lie in 0..65535. Each cell holds the position in Values
    ''' plus one, so 0 marks a UID that has no value.
    ''' </summary>
    Dim _BufferIndex(65535) As Integer  ' Schneller Zugriff auf angesteuerte Kanäle
    Dim _CurrentFadeTime As Double
    Dim _CurrentDelayTime As Double

    ''' <summary>
    ''' Rebuilds the index from scratch. For example, Values with UIDs 7 then 3 gives
    ''' _BufferIndex(7)=1 and _BufferIndex(3)=2, and every other cell 0. It must run whenever Values
    ''' is replaced, as FromXML does.
    ''' </summary>
    Friend Sub RestoreBufferIndex()
        ReDim _BufferIndex(65535)
        _BufferIndex = _BufferIndex

        For Each V As TSlotValue In Values
            _BufferIndex(V.UID) = Values.IndexOf(V) + 1
        Next
    End Sub

#Region "Interface implementieren"

    Public Overrides Function Clone() As Object
        Dim T As TEffect_Scene
        ' MemberwiseClone copies every field, so Values is replaced next to give the copy its own
        ' list of duplicated slot values.
        T = DirectCast(MemberwiseClone(), TEffect_Scene)
        T.Values = New List(Of TSlotValue)

        ' Alle Werte genau duplizieren
        For Each S As TSlotValue In Values
            T.Values.Add(DirectCast(S.Clone, TSlotValue))
        Next

        Return T
    End Function

    Public Overrides Sub FromXML(ByVal N As System.Xml.XmlNode)

        Dim Tmp As Object

        GetAttribute(N, "Name", Name)
        GetAttribute(N, "GUID", GUID)
        ' ParentGUID is stored under the attribute name EffectGroupGUID, the same name ToXML
        ' writes.
        GetAttribute(N, "EffectGroupGUID", ParentGUID)
        GetAttribute(N, "FadeTime", FadeTime)
        GetAttribute(N, "Delaytime", Delaytime)

        Tmp = GetNode(N, "values")
        ' Each child of the values node becomes a new TSlotValue appended to Values. Existing
        ' entries are not cleared first.
        For Each N0 As Xml.XmlNode In Tmp

            Dim S As New TSlotValue(0)
            S.FromXML(N0)
            Values.Add(S)
        Next

        RestoreBufferIndex()
    End Sub

    Public Overrides Sub ToXML(ByVal N As System.Xml.XmlNode)

        AddAttribute(N, "Name", Name)
        AddAttribute(N, "GUID", GUID)
        AddAttribute(N, "EffectGroupGUID", ParentGUID)
        AddAttribute(N, "FadeTime", FadeTime)
        AddAttribute(N, "Delaytime", Delaytime)

        ' Writes one "entry" child per slot value in list order, and FromXML reads them back in
        ' that order.
        Dim NV As Xml.XmlNode = AddNode(N, "values")

        For Each S As TSlotValue In Values
            Dim N0 As Xml.XmlNode = AddNode(NV, "entry")
            S.ToXML(N0)
        Next

    End Sub

#End Region

End Class
