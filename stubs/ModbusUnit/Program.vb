' Stand-in for a Modbus/TCP unit: runs ModbusUnitServer on the address given (a loopback
' address such as 127.0.0.4; port 502 by default) until Enter is pressed.
' Usage: mono ModbusUnit.exe 127.0.0.4 [port]

Module Program
    Sub Main(ByVal Args() As String)
        Dim Address As String = If(Args.Length > 0, Args(0), "127.0.0.4")
        Dim Port As Integer = If(Args.Length > 1, CInt(Args(1)), 502)
        Dim Server As New ModbusUnitServer(Address, Port)
        Console.WriteLine("Modbus/TCP unit stand-in on " & Address & ":" & Port & " - Enter ends it.")
        Console.ReadLine()
        Server.Stop()
    End Sub
End Module
