Public Class TArtNetNodeConfig
    Private _Description As String = "Unknow"
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Private _InterDMXLine As Integer = 1
    Public Property InterDMXLine() As Integer
        Get
            Return _InterDMXLine
        End Get
        Set(ByVal value As Integer)
            _InterDMXLine = value
        End Set
    End Property

    Private _ArtNetUniverse As Integer = 0
    Public Property ArtNetUniverse() As Integer
        Get
            Return _ArtNetUniverse
        End Get
        Set(ByVal value As Integer)
            _ArtNetUniverse = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as text; nothing here parses or checks it.
    ''' </summary>
    Private _IPAddress As String = "127.0.0.1"
    Public Property IPAddress() As String
        Get
            Return _IPAddress
        End Get
        Set(ByVal value As String)
            _IPAddress = value
        End Set
    End Property

    Private _Enable As Boolean = True
    Public Property Enable() As Boolean
        Get
            Return _Enable
        End Get
        Set(ByVal value As Boolean)
            _Enable = value
        End Set
    End Property

    Private _MergeInput As Boolean = False
    Public Property MergeInput() As Boolean
        Get
            Return _MergeInput
        End Get
        Set(ByVal value As Boolean)
            _MergeInput = value
        End Set
    End Property

   
End Class
