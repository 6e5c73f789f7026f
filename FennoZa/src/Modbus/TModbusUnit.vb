Namespace Modbus
    ''' <summary>
    ''' One Modbus/TCP unit. OutStart..OutEnd and InpStart..InpEnd are the word registers it
    ''' serves for outputs and inputs; IsMerker marks a unit whose registers are flags (markers).
    ''' </summary>
    Public Class TModbusUnit
        Public Property UnitID As Integer = 1
        Public Property Name As String = "Unit"
        Public Property IP As String = "127.0.0.1"
        Public Property Enabled As Boolean = True
        Public Property OutStart As Integer = 0
        Public Property OutEnd As Integer = 0
        Public Property InpStart As Integer = 0
        Public Property InpEnd As Integer = 0
        Public Property IsMerker As Boolean = False

        ''' <summary>
        ''' Register images, word OutStart (InpStart) at index 0. Built by TModBus.Reorg.
        ''' </summary>
        Friend OutputWords() As UInt16
        Friend InputWords() As UInt16
        ''' <summary>
        ''' The Modbus/TCP link to the unit (opened on the first exchange), the output words the
        ''' unit has confirmed (-1: not yet), and the earliest time of the next connect after a failed one.
        ''' </summary>
        Friend Link As Net.Sockets.TcpClient
        Friend UnitWords() As Integer
        Friend NextConnect As Date
    End Class
End Namespace
