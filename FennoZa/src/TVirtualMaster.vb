''' <summary>
''' Holds a named level that defaults to "VM" with a value of 255, plus the ID of the grand master
''' it belongs to, which defaults to 1. Nothing is validated, so any name or integer is accepted.
''' </summary>
Public Class TVirtualMaster
    Private _Name As String = "VM"
    Private _OnGrandMasterID As Integer = 1
    Private _Value As Integer = 255

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property OnGrandMasterID() As Integer
        Get
            Return _OnGrandMasterID
        End Get
        Set(ByVal value As Integer)
            _OnGrandMasterID = value
        End Set
    End Property

    Public Property Value() As Integer
        Get
            Return _Value
        End Get
        Set(ByVal value As Integer)
            _Value = value
        End Set
    End Property

End Class
