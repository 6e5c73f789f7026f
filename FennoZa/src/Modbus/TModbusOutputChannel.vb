Namespace Modbus
    ''' <summary>
    ''' Sends the value of channel UID to word Word (bit Bit for QX) of unit UnitID.
    ''' </summary>
    Public Class TModbusOutputChannel
        Public Property UnitID As Integer = 1
        Public Property UID As Integer = 0
        Public Property OP As TModbusOutputOperators = TModbusOutputOperators.None
        Public Property Word As Integer = 0
        Public Property Bit As Integer = 0
    End Class
End Namespace
