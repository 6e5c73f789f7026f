''' <summary>
''' Holds a named point in time plus a selection flag. ToString returns Name, so list controls
''' display the marker by its name. Clone is a plain MemberwiseClone; since every field is a number,
''' flag or string, the copy shares no mutable object with the source.
''' </summary>
Public Class TSequenceMarker

    Private _OnTime As Double
    Private _Name As String
    Private _Selected As Boolean = False

    Public Property OnTime() As Double
        Get
            OnTime = _OnTime
        End Get
        Set(ByVal value As Double)
            _OnTime = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return _Selected
        End Get
        Set(ByVal value As Boolean)
            _Selected = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return (Me.Name)
    End Function

    Public Function Clone() As Object

        Return Me.MemberwiseClone()

    End Function

End Class
