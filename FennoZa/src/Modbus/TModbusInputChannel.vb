Namespace Modbus
    ''' <summary>
    ''' Reads word Word (bit Bit for IX) of unit UnitID into DMX input address
    ''' DestDMXLine/DestDMXChan.
    ''' </summary>
    Public Class TModbusInputChannel
        Public Property Text As String = ""
        Public Property UnitID As Integer = 1
        Public Property OP As TModbusInputOperators = TModbusInputOperators.None
        Public Property Word As Integer = 0
        Public Property Bit As Integer = 0
        Public Property DestDMXLine As Integer = 0
        Public Property DestDMXChan As Integer = 1
    End Class
End Namespace
