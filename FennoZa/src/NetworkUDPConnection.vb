' Wraps one IPv4 UDP socket bound to a given local address and port, used for unicast and
' broadcast sends. Unless the object is output-only, a background thread polls the socket and
' raises DataReceives with each datagram it reads. The constructor tries to bind up to six times
' and starts the receive thread whatever the result, and IsConnected reports only whether binding
' worked. BeginReceive polls the same socket directly, so it competes with the receive thread for
' data when both are in use. Close signals the thread through _Destroy, waits briefly, then shuts
' the socket down.
Imports System.Text

Public Class NetworkUDPConnection
    Dim NetClient As Net.Sockets.Socket

    Public Event DataReceives(ByVal Data() As Byte)
    Public Event DataReceiveError()

    Dim _SendOnly As Boolean = False
    Dim _ClientName As String
    Dim _LocalIP As Net.IPAddress
    Dim _Port As Integer = 0

    Dim MyReceiveThread As Threading.Thread
    ''' <summary>
    ''' Set by Close so the receive loop leaves on its next pass.
    ''' </summary>
    Dim _Destroy As Boolean = False
    Dim _AbortThread As Boolean = False
    Public IsConnected As Boolean = False

    Public Sub New(ByVal BindOnLocalIP As Net.IPAddress, ByVal ClientName As String, ByVal PortNumber As Integer, ByVal OutputOnly As Boolean)
        _ClientName = ClientName
        _SendOnly = OutputOnly
        _LocalIP = BindOnLocalIP
        _Port = PortNumber
        IsConnected = False

        Try

            ' Without an available network nothing is bound, no thread starts and IsConnected
            ' stays False.
            If My.Computer.Network.IsAvailable Then

                'wenn Network da ist
                ' Create Net Client Connection ...
                Dim succesConnected As Boolean = False
                ' bind okay then exit
                Dim Cnt As Integer = 0

                ' Cnt counts failed binds and the loop ends once it passes 5, giving at most six
                ' attempts.
                Do
                    succesConnected = Bind()
                    If succesConnected Then Exit Do
                    Cnt += 1
                Loop Until Cnt > 5

                ' The receive thread starts regardless of whether any bind succeeded.
                If _SendOnly = False Then

                    MyReceiveThread = New Threading.Thread(AddressOf StartReceive)
                    MyReceiveThread.Name = "Network UDP " & ClientName
                    ' A background thread does not keep the process alive at exit.
                    MyReceiveThread.IsBackground = True
                    _AbortThread = False
                    _Destroy = False
                    MyReceiveThread.Start()

                End If


                If succesConnected Then
                    IsConnected = True
                End If

            End If
        Catch ex As Exception
            IsConnected = False
        End Try

    End Sub

    ''' <summary>
    ''' Creates a fresh socket on each attempt and reports any failure as False, so the constructor
    ''' can retry.
    ''' </summary>
    Private Function Bind() As Boolean
        Try
            NetClient = Nothing
            NetClient = New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Dgram, Net.Sockets.ProtocolType.Udp)

            ' Bind Local Port to socket.
            Dim ipLocalEndPoint As New Net.IPEndPoint(_LocalIP, _Port)

            ' bind the Socket to local port.
            NetClient.Bind(ipLocalEndPoint)
            NetClient.SendBufferSize = 8192
            NetClient.ReceiveBufferSize = 8192
            NetClient.DontFragment = True

            ' Non-blocking, so socket calls return at once instead of waiting for data.
            NetClient.Blocking = False
            NetClient.EnableBroadcast = False
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub Close()
        ' Lets every later step run even if an earlier one throws, for example Shutdown on a
        ' socket that is already closed.
        On Error Resume Next

        _Destroy = True
        _AbortThread = False
        ' Gives the receive loop, which sleeps 5 ms when idle, time to see _Destroy before the
        ' socket is closed underneath it.
        Threading.Thread.Sleep(100)
        MyReceiveThread = Nothing

        If Not NetClient Is Nothing Then
            NetClient.Shutdown(Net.Sockets.SocketShutdown.Both)
            NetClient.Close()
            NetClient = Nothing
        End If
    End Sub

    Sub SendWithPort(ByVal Data() As Byte, ByVal OverPort As Integer)
        ' Broadcast is enabled only here; the byte-array Send turns it off again before its own
        ' send.
        If Not NetClient Is Nothing Then NetClient.EnableBroadcast = True
        Me.SendData(System.Net.IPAddress.Broadcast.ToString, Data, OverPort)
    End Sub

    Sub Send(ByVal Data As String, ByVal IPAddress As String, ByVal OverPort As Integer)
        ' ASCII encoding turns characters outside 0 to 127 into question marks.
        Dim b As Byte() = System.Text.Encoding.ASCII.GetBytes(Data)
        SendData(IPAddress, b, OverPort)
    End Sub

    Sub Send(ByVal Data() As Byte, ByVal IPAddress As String, ByVal OverPort As Integer)
        ' Sends to the unspecified or loopback address are ignored without error.
        If IPAddress = "0.0.0.0" Then Exit Sub
        If IPAddress = "127.0.0.1" Then Exit Sub

        If NetClient Is Nothing Then Exit Sub

        Dim clientEP As Net.IPEndPoint
        ' Parse sits outside the Try, so an invalid address string throws to the caller.
        Dim i As System.Net.IPAddress = Net.IPAddress.Parse(IPAddress)
        clientEP = New Net.IPEndPoint(i, OverPort)

        Try
            NetClient.EnableBroadcast = False
            NetClient.SendBufferSize = 65536
            ' Allows IP fragmentation, so datagrams larger than one packet can go out despite the
            ' DontFragment setting made in Bind.
            NetClient.DontFragment = False

            If Not NetClient Is Nothing Then NetClient.SendTo(Data, Data.Length, System.Net.Sockets.SocketFlags.None, clientEP)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Used for broadcast. Unlike Send, it leaves the socket options as they are and does not skip
    ''' loopback.
    ''' </summary>
    Private Sub SendData(ByVal IPString As String, ByVal data As Byte(), ByVal overPort As Integer)
        Dim clientEP As Net.IPEndPoint
        If IPString = "0.0.0.0" Then Exit Sub

        Dim i As System.Net.IPAddress = Net.IPAddress.Parse(IPString)
        clientEP = New Net.IPEndPoint(i, overPort)

        Try
            If Not (NetClient Is Nothing) Then NetClient.SendTo(data, data.Length, System.Net.Sockets.SocketFlags.None, clientEP)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Busy-polls without sleeping until data arrives or TimeOut seconds pass. It returns Nothing
    ''' on timeout or when there is no socket.
    ''' </summary>
    Public Function BeginReceive(ByVal TimeOut As Double) As Byte()
        Dim b() As Byte
        Dim StartTime As Date = Now
        Dim StartTickTime As New TimeSpan(StartTime.Ticks)

        ' Siehe ob Daten vorhanden sind
        If NetClient Is Nothing Then Return Nothing
        Do
            If NetClient.Available > 0 Then
                ReDim b(NetClient.Available - 1)
                NetClient.Receive(b)
                Return b
            End If
            Dim NowTime As Date = Now
            Dim NowTickTime As New TimeSpan(NowTime.Ticks)

            ' Compares elapsed seconds derived from tick counts. With TimeOut 0.5, Nothing is
            ' returned on the first check more than half a second after the start.
            If NowTickTime.TotalSeconds > StartTickTime.TotalSeconds + TimeOut Then
                Return Nothing
            End If

        Loop
    End Function

    Private Sub StartReceive()

        ' init thread settings, set culture for this thread
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")

        ' Replaced by a new array sized to the pending data before each read.
        Dim buffer(1024) As Byte

        Dim args As New Net.Sockets.SocketAsyncEventArgs
        args.AcceptSocket = NetClient
        ' Placeholder endpoint that ReceiveFrom overwrites with the sender's endpoint through its
        ' by-reference argument.
        args.RemoteEndPoint = New Net.IPEndPoint(Net.IPAddress.Any, _Port)

        'Data buffer for incoming data.
        args.SetBuffer(buffer, 0, buffer.Length)


        Do
            Try
                If Not _Destroy Then
                    Dim Available As Integer = NetClient.Available

                    ' Caps each read at 8192 bytes, the receive buffer size set in Bind.
                    If Available > 8192 Then Available = 8192

                    If Available > 0 Then
                        ' A new array is created for each datagram, so a handler can keep the one
                        ' it receives.
                        ReDim buffer(Available - 1)

                        args.SetBuffer(buffer, 0, buffer.Length)

                        If Available > 0 Then
                            ' ReceiveFrom returns a byte count, which converts to True when
                            ' nonzero, so an empty datagram raises no event.
                            If NetClient.ReceiveFrom(buffer, 0, buffer.Length, 0, args.RemoteEndPoint) Then

                                Dim ad As New BytesDelegate(AddressOf OutData)
                                ' Invoked synchronously, so DataReceives handlers run on the
                                ' receive thread.
                                ad.Invoke(buffer)

                            End If
                        End If

                    Else
                        ' Sleeps 5 ms when the socket is idle, so the loop does not spin.
                        Threading.Thread.Sleep(5)
                    End If

                Else
                    Exit Do
                End If

            Catch ex As Exception

            End Try
            ' Exceptions, such as those after Close disposes the socket, are swallowed, and the
            ' loop runs until one of the flags ends it.
            If _AbortThread Then Exit Do
        Loop

        _AbortThread = False


    End Sub

    Private Sub OutData(ByVal b() As Byte)
        RaiseEvent DataReceives(b)
    End Sub

    Private Delegate Sub BytesDelegate(ByVal Data As Byte())


End Class
