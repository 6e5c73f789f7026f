Imports System.Xml

''' <summary>
''' The control page of a project, stored in the project file as node "controlpage". Its
''' attributes and child nodes are kept as read and written back unchanged.
''' </summary>
Public Class TControlPage
    Private _Attributes As New List(Of KeyValuePair(Of String, String))
    Private _InnerXml As String = ""

    Public Sub New()
    End Sub

    Public Sub ToXML(ByVal n As XmlNode)
        For Each A As KeyValuePair(Of String, String) In _Attributes
            AddAttribute(n, A.Key, A.Value)
        Next
        If _InnerXml <> "" Then n.InnerXml = _InnerXml
    End Sub

    Public Sub FromXML(ByVal n As XmlNode)
        _Attributes.Clear()
        If n.Attributes IsNot Nothing Then
            For Each A As XmlAttribute In n.Attributes
                _Attributes.Add(New KeyValuePair(Of String, String)(A.Name, A.Value))
            Next
        End If
        _InnerXml = n.InnerXml
    End Sub

    Public Function Clone() As Object
        Dim CP As New TControlPage
        CP._Attributes = New List(Of KeyValuePair(Of String, String))(_Attributes)
        CP._InnerXml = _InnerXml
        Return CP
    End Function
End Class
