''' <summary>
''' Routing table for four connectors, indexed 0 to 3, kept in three parallel arrays. The default
''' indexer gives each connector's output and starts as the identity (connector n maps to n). The
''' input flags start False, and the merge targets start at -1. Only the ConnectorIsInput getter
''' checks the range and returns False outside 0 to 3; every other accessor indexes its array
''' directly.
''' </summary>
Public Class TOutputRouting
  'Zuweisung der Art der Verbindung
  Default Public Property OutputConnectorOnDMXLine(ByVal ConnectorID As Integer) As Integer
    Get
      Return OutCon(ConnectorID)
    End Get
    Set(ByVal value As Integer)
      OutCon(ConnectorID) = value
    End Set
  End Property
  Private OutCon(3) As Integer

  Public Property ConnectorIsInput(ByVal ConnectorID As Integer) As Boolean
    Get
      If ConnectorID < 0 Or ConnectorID > 3 Then Return False
      Return IsInput(ConnectorID)
    End Get
    Set(ByVal value As Boolean)
      IsInput(ConnectorID) = value
    End Set
  End Property
  Private IsInput(3) As Boolean

  Public Property MergeToConnetor(ByVal ConnectorID As Integer) As Integer
    Get
      Return _MergeToConnector(ConnectorID)
    End Get
    Set(ByVal value As Integer)
      _MergeToConnector(ConnectorID) = value
    End Set
  End Property
  Private _MergeToConnector(3) As Integer

  Public Sub New()
    OutCon(0) = 0
    OutCon(1) = 1
    OutCon(2) = 2
    OutCon(3) = 3

    IsInput(0) = False
    IsInput(1) = False
    IsInput(2) = False
    IsInput(3) = False

    _MergeToConnector(0) = -1
    _MergeToConnector(1) = -1
    _MergeToConnector(2) = -1
    _MergeToConnector(3) = -1
  End Sub

End Class
