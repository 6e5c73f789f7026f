' Stand-in for a Modbus/TCP unit (a PLC or I/O module on the network). It listens on one
' address (loopback only in runs and tests), answers function 3 (read holding registers),
' 6 (write single register) and 16 (write multiple registers) for every unit identifier, and
' keeps the registers it is sent, one set of 65536 words per unit identifier. Other functions
' get exception 1 (illegal function).

''' <summary>A Modbus/TCP server that keeps the registers written to it.</summary>
Public Class ModbusUnitServer
    Private ReadOnly _Listener As TcpListener
    Private ReadOnly _Registers As New Dictionary(Of Byte, UInt16())
    Private _Running As Boolean

    Public Sub New(ByVal Address As String, Optional ByVal Port As Integer = 502)
        _Listener = New TcpListener(IPAddress.Parse(Address), Port)
        _Listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        _Listener.Start()
        _Running = True
        Dim T As New Threading.Thread(AddressOf AcceptLoop) With {.IsBackground = True, .Name = "ModbusUnit " & Address}
        T.Start()
    End Sub

    ''' <summary>Register Address of unit UnitID (as the unit holds it).</summary>
    Public Property Register(ByVal UnitID As Byte, ByVal Address As Integer) As UInt16
        Get
            SyncLock _Registers
                Return Words(UnitID)(Address)
            End SyncLock
        End Get
        Set(ByVal value As UInt16)
            SyncLock _Registers
                Words(UnitID)(Address) = value
            End SyncLock
        End Set
    End Property

    ''' <summary>Number of requests answered so far.</summary>
    Public ReadOnly Property Requests As Integer
        Get
            Return _Requests
        End Get
    End Property
    Private _Requests As Integer

    Public Sub [Stop]()
        _Running = False
        _Listener.Stop()
    End Sub

    Private Function Words(ByVal UnitID As Byte) As UInt16()
        If Not _Registers.ContainsKey(UnitID) Then _Registers(UnitID) = New UInt16(65535) {}
        Return _Registers(UnitID)
    End Function

    Private Sub AcceptLoop()
        Try
            While _Running
                Dim C As TcpClient = _Listener.AcceptTcpClient()
                Dim T As New Threading.Thread(Sub() Serve(C)) With {.IsBackground = True}
                T.Start()
            End While
        Catch
        End Try
    End Sub

    Private Sub Serve(ByVal C As TcpClient)
        Try
            Using C
                Dim S As NetworkStream = C.GetStream()
                While _Running
                    Dim Head() As Byte = ReadBytes(S, 7)
                    If Head Is Nothing Then Exit While
                    Dim Pdu() As Byte = ReadBytes(S, Head(4) * 256 + Head(5) - 1)
                    If Pdu Is Nothing Then Exit While
                    Dim Reply As List(Of Byte) = Answer(Head(6), Pdu)
                    Dim Frame As New List(Of Byte) From {Head(0), Head(1), 0, 0, CByte((Reply.Count + 1) >> 8), CByte((Reply.Count + 1) And 255), Head(6)}
                    Frame.AddRange(Reply)
                    S.Write(Frame.ToArray(), 0, Frame.Count)
                    Threading.Interlocked.Increment(_Requests)
                End While
            End Using
        Catch
        End Try
    End Sub

    Private Function Answer(ByVal UnitID As Byte, ByVal Pdu() As Byte) As List(Of Byte)
        Dim Fc As Byte = Pdu(0)
        Dim Adr As Integer = Pdu(1) * 256 + Pdu(2)
        SyncLock _Registers
            Dim W() As UInt16 = Words(UnitID)
            Select Case Fc
                Case 3
                    ' The quantity is not checked. A Modbus unit accepts 1 to 125 registers and
                    ' answers exception 3 or 2 otherwise. Here a quantity above 127 overflows the
                    ' byte count, and a read past register 65535 runs off the array; either one
                    ' ends the connection through the catch in Serve, with no reply.
                    Dim N As Integer = Pdu(3) * 256 + Pdu(4)
                    Dim R As New List(Of Byte) From {3, CByte(N * 2)}
                    For K As Integer = 0 To N - 1
                        R.Add(CByte(W(Adr + K) >> 8))
                        R.Add(CByte(W(Adr + K) And 255))
                    Next
                    Return R
                Case 6
                    W(Adr) = CUShort(Pdu(3) * 256 + Pdu(4))
                    Return New List(Of Byte)(Pdu)
                Case 16
                    ' Unlike a Modbus unit, this does not compare the byte count in Pdu(5) with
                    ' the quantity, and it does not limit the quantity.
                    Dim N As Integer = Pdu(3) * 256 + Pdu(4)
                    For K As Integer = 0 To N - 1
                        W(Adr + K) = CUShort(Pdu(6 + 2 * K) * 256 + Pdu(7 + 2 * K))
                    Next
                    Return New List(Of Byte) From {16, Pdu(1), Pdu(2), Pdu(3), Pdu(4)}
            End Select
        End SyncLock
        Return New List(Of Byte) From {CByte(Fc Or &H80), 1}
    End Function

    Private Shared Function ReadBytes(ByVal S As NetworkStream, ByVal Count As Integer) As Byte()
        Dim B(Count - 1) As Byte
        Dim Got As Integer = 0
        While Got < Count
            Dim N As Integer = S.Read(B, Got, Count - Got)
            If N <= 0 Then Return Nothing
            Got += N
        End While
        Return B
    End Function
End Class
