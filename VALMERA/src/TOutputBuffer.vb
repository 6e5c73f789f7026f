Imports FennoZa

''' <summary>
''' The values last put out by the engine: per DMX address (1..65536, value 0..1 as sent) and per
''' function UID (0..65535, value 0..1 before the output transform).
''' </summary>
Public Class TOutputBuffer
    Private _ByAddress(65536) As Single
    Private _ByUID(65535) As Single

    ''' <summary>
    ''' The value on a DMX address. An invalid address reads 0 and is not written.
    ''' </summary>
    Default Public Property Item(ByVal Adr As DMXAddress) As Single
        Get
            If Adr Is Nothing Then Return 0
            If Not Adr.IsValid Then Return 0
            Return _ByAddress(Adr.LongDMXAddress)
        End Get
        Set(ByVal value As Single)
            If Adr Is Nothing Then Exit Property
            If Not Adr.IsValid Then Exit Property
            _ByAddress(Adr.LongDMXAddress) = value
        End Set
    End Property

    ''' <summary>
    ''' Same as Item, read only; Nothing reads 0.
    ''' </summary>
    Public ReadOnly Property Value(ByVal Adr As DMXAddress) As Single
        Get
            Return Item(Adr)
        End Get
    End Property

    Public Property ValueByUID(ByVal UID As Integer) As Single
        Get
            If UID < 0 Or UID > _ByUID.Length - 1 Then Return 0
            Return _ByUID(UID)
        End Get
        Set(ByVal value As Single)
            If UID < 0 Or UID > _ByUID.Length - 1 Then Exit Property
            _ByUID(UID) = value
        End Set
    End Property

    ''' <summary>
    ''' Clears all values, so every channel counts as changed on the next clock and is sent again.
    ''' </summary>
    Public Sub Reset()
        Array.Clear(_ByAddress, 0, _ByAddress.Length)
        Array.Clear(_ByUID, 0, _ByUID.Length)
    End Sub
End Class
