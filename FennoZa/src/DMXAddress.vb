Public Class DMXAddress

    Private _LongAdr As Integer
    Private _DMXLine As Integer
    Private _DMXChan As Integer
    Private _IsValid As Boolean = False

    Public Sub New(ByVal DMXLine As Integer, ByVal DMXChannel As Integer)
        If DMXLine < 0 Or DMXLine > 127 Then
            _IsValid = False
        ElseIf DMXChannel < 1 Or DMXChannel > 512 Then
            _IsValid = False
        Else
            _DMXLine = DMXLine
            _DMXChan = DMXChannel
            _LongAdr = DMXLine * 512 + DMXChannel
            _IsValid = True
        End If
    End Sub
    Public Sub New(ByVal LongAddress As Integer)
        If LongAddress < 1 Or LongAddress > 65536 Then
            _IsValid = False
        Else
            _LongAdr = LongAddress
            _DMXLine = Int((_LongAdr - 1) / 512)
            _DMXChan = _LongAdr - (_DMXLine * 512)
            _IsValid = True
        End If
    End Sub
    ReadOnly Property DMXChannel() As Integer
        Get
            Return _DMXChan
        End Get
    End Property
    ReadOnly Property DMXLine() As Integer
        Get
            Return _DMXLine
        End Get
    End Property
    ReadOnly Property LongDMXAddress() As Integer
        Get
            Return _LongAdr
        End Get
    End Property

    ReadOnly Property IsValid() As Boolean
        Get
            Return _IsValid
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return CStr(_DMXLine + 1) & "." & Format(_DMXChan, "000")
    End Function
End Class
