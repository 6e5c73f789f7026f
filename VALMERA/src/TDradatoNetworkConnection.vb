' Sends and receives a UDP datagram protocol on port 5959, where each packet is a 20-byte header
' followed by a payload. The header holds four fixed marker bytes, the sender and recipient IPv4
' octets, a transaction number, a 16-bit packet type, a 32-bit payload length and a zero byte.
' OpenNetwork binds the socket and starts a background thread that reads datagrams, decodes them
' in ReceiveData and raises ReplyData. SendMessage builds packets with CreateHeader and records
' requests that expect an answer in a shared pending list; the receive thread raises ReplyTimeout
' for entries left unanswered for more than five seconds. OpenNetwork must succeed before anything
' is sent, and CloseNetwork ends the background thread.
Imports System.Net.Sockets
Imports System.Net

Public Class TDradatoNetworkConnection

    ''' <summary>
    ''' One outstanding request awaiting a reply; OnTime is the send time in seconds, which the
    ''' receive thread compares with the current time to detect the five-second timeout.
    ''' </summary>
    Private Class TMessages

        Public OnTime As Double
        Public EmpfängerIP As String
        Public PaketType As PaketTypeDefines
        Public TransmissionNummer As Byte
    End Class
    ''' <summary>
    ''' MemberwiseClone is shallow, so a clone shares the same Data list with the original.
    ''' </summary>
    Public Class TMessageResponce
        Implements ICloneable

        Public SenderIP As String
        Public PaketType As PaketTypeDefines
        Public TransmissionNummer As Byte

        Public Data As New List(Of Byte)

        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return Me.MemberwiseClone
        End Function
    End Class

    ''' <summary>
    ''' Each reply code equals its request code with the low byte set to FF (Command 2200 becomes
    ''' CommandReply 22FF); ReceiveData relies on this to match replies to pending requests.
    ''' </summary>
    Public Enum PaketTypeDefines As Short
        Poll = &H1000
        PollReply = &H10FF
        SendDMX = &H1100
        ReceiveDMX = &H1200
        DMXReply = &H12FF
        DIState = &H1300
        DIStateReply = &H13FF
        DOState = &H1400
        DOStateReply = &H14FF
        DiscState = &H1700
        DiscStateReply = &H17FF
        Discovery = &H1800
        DiscoveryReply = &H18FF
        RDM = &H1900
        RDMReply = &H19FF
        VISU = &H2000
        DUMP = &H2100
        Command = &H2200
        CommandReply = &H22FF
        Setup = &H2300
        DiscShortMessage = &H2400
        DiscShortMessageReply = &H24FF
        GetSensorDefinition = &H2500
        GetSensorDefinitionReply = &H25FF
        GetSensorValue = &H2600
        GetSensorValueReply = &H26FF
        Identify = &H2700
        IdentifyReply = &H27FF
    End Enum

    Public Enum CommandTypeDefines As Short
        'Suchbefehle/Suchantworten
        LISTCOUNT = &H10S
        LISTENTRY = &H11S
        'Jetzt kommen die Befehle
        RUN = &H12S
        ABORT = &H13S
        TIMEPLANER = &H14S
        SETFADER = &H15S
        GETCURRENTSHOW = &H16S
        GETCURRENTPLAYTIME = &H17S
        GETVOLUME = &H18S
        SETVOLUME = &H19S
        GETTIMEPLANERSTATE = &H1AS
    End Enum

    ''' <summary>
    ''' Shared between the calling thread and the background receive thread, so every access is
    ''' wrapped in SyncLock on the list itself.
    ''' </summary>
    Dim lstMessages As New List(Of TMessages)

    ''' <summary>
    ''' Incremented before each send and reset when it reaches 255, so sent values run 1 to 254 and
    ''' then 0; 255 is never sent.
    ''' </summary>
    Dim AktTransNumber As Byte = 0

    Private Port As Integer = 5959
    Private UDP As UdpClient
    ''' <summary>
    ''' Set True by the receive thread when a pending request times out and cleared by the sending
    ''' side; WaitOnReply polls it.
    ''' </summary>
    Private WaitState As Boolean = False
    Public Event ReplyData(ByVal FromIP As String, ByVal Type As PaketTypeDefines, ByVal Data As List(Of Byte))
    Public Event ReplyTimeout(ByVal FromIP As String, ByVal Type As PaketTypeDefines)

    Private MessageReply As TMessageResponce = Nothing

    ''' <summary>
    ''' Returns False without creating a socket if no network is available. Disabling exclusive use
    ''' and enabling ReuseAddress lets other sockets bind the same port. Any exception shows a
    ''' message box and returns False.
    ''' </summary>
    Public Function OpenNetwork(ByVal MyLocalIP As System.Net.IPAddress) As Boolean
        Try
            If My.Computer.Network.IsAvailable = False Then
                Return False
            End If

            UDP = New UdpClient(System.Net.Sockets.AddressFamily.InterNetwork)
            UDP.DontFragment = False

            UDP.Client.SendBufferSize = 65535
            UDP.Client.ReceiveBufferSize = 65535


            UDP.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ExclusiveAddressUse, False)
            UDP.Client.SetSocketOption(System.Net.Sockets.SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1)

            UDP.Client.Bind(New IPEndPoint(MyLocalIP, Port))
            StartReceive()

            Return True

        Catch ex As Exception
            MsgBox("Network open failed")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Setting UDP to Nothing makes the receive thread leave its loop on its next pass.
    ''' </summary>
    Public Sub CloseNetwork()
        If UDP IsNot Nothing Then
            UDP.Client.Shutdown(SocketShutdown.Both)
            UDP.Close()
        End If
        UDP = Nothing

    End Sub

    Private Sub StartReceive()
        Dim childref As New System.Threading.ThreadStart(AddressOf ReceiveInputData)
        Dim child As New System.Threading.Thread(childref)
        child.Name = "Netzwerk empfang"
        ' A background thread does not keep the process alive once the foreground threads end.
        child.IsBackground = True
        child.Start()
    End Sub

    Public Function SendMessage(ByVal AbsenderIP As String, ByVal EmpfängerIP As String, ByVal MsgType As PaketTypeDefines, ByVal Data As List(Of Byte), Optional ByVal Syncron As Boolean = False) As Boolean
        If UDP Is Nothing Then
            Return False
        End If

        AktTransNumber += 1

        If AktTransNumber = 255 Then
            AktTransNumber = 0
        End If
        ' Only requests that expect a reply enter the pending list; SendDMX, DOState, VISU, DUMP
        ' and Setup are sent without waiting, and every other type waits.
        Dim WaitForReply As Boolean = True


        ' WENN SENDDMX WIRD KEINE ANTWOT ERWARTET(UDP) <<< Das bläht die kommunikation auf und behindert den Ablauf
        If MsgType = PaketTypeDefines.SendDMX Then WaitForReply = False
        If MsgType = PaketTypeDefines.DOState Then WaitForReply = False
        If MsgType = PaketTypeDefines.VISU Then WaitForReply = False
        If MsgType = PaketTypeDefines.DUMP Then WaitForReply = False
        If MsgType = PaketTypeDefines.Setup Then WaitForReply = False
        If MsgType = PaketTypeDefines.Command Then WaitForReply = True
        If MsgType = PaketTypeDefines.Identify Then WaitForReply = True

        Dim SendData As List(Of Byte)
        SendData = CreateHeader(AbsenderIP, EmpfängerIP, AktTransNumber, MsgType)

        ' CreateHeader yields 15 bytes; the four length bytes and one zero byte complete the
        ' 20-byte header. Without a payload the length is four zero bytes.
        If Data Is Nothing Then


            SendData.AddRange(New Byte() {0, 0, 0, 0}) 'So lange wie der Text ist
            SendData.Add(0)

        Else

            Dim Length As Integer = Data.Count ' Zum header hinzufügen
            ' BitConverter writes the length in the machine's byte order, matching ToInt32 in
            ' GetHeaderInformation; a 3-byte payload gives a 23-byte datagram.
            SendData.AddRange(BitConverter.GetBytes(Length))
            SendData.Add(0)
            SendData.AddRange(Data.ToArray)

        End If


        Try

            If EmpfängerIP <> "" And EmpfängerIP <> "127.0.0.1" Then
                Dim EndP As New IPEndPoint(System.Net.IPAddress.Parse(EmpfängerIP), Port)
                If WaitForReply Then
                    ' The entry is added before the send, so a fast reply always finds it to
                    ' remove.
                    SyncLock lstMessages
                        lstMessages.Add(New TMessages With {.OnTime = New TimeSpan(Now.Ticks).TotalSeconds, .EmpfängerIP = EmpfängerIP, .PaketType = MsgType, .TransmissionNummer = AktTransNumber})
                    End SyncLock
                End If
                UDP.Send(SendData.ToArray, SendData.Count, EndP)
                WaitState = False


                ' Syncron also reads replies on the calling thread for up to one second through
                ' ReceiveAsync, alongside the background thread.
                If Syncron = True Then
                    ReceiveAsync()
                End If


                Return True
            Else
                Return False
            End If



        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Pumps window messages every 30 ms until WaitState is set or half a second has passed, then
    ''' leaves WaitState False.
    ''' </summary>
    Private Sub WaitOnReply()
        Dim Startzeit As Double = New TimeSpan(Now.Ticks).TotalSeconds

        Do

            Application.DoEvents()
            Threading.Thread.Sleep(30)

            If WaitState = True Then
                WaitState = False
                Exit Do
            End If

            Dim ZeitDiff As Double = New TimeSpan(Now.Ticks).TotalSeconds - Startzeit

            If ZeitDiff > 0.5 Then
                WaitState = False
                Debug.Print("TIMEOUT ON WAITREPLY")
                Exit Do
            End If
        Loop

    End Sub


    ''' <summary>
    ''' Prepends the command byte and a zero byte to the parameters, changing the caller's list in
    ''' place; SETVOLUME with {50} is sent as a Command payload {&amp;H19, 0, 50}.
    ''' </summary>
    Public Function SendCommand(ByVal AbsenderIP As String, ByVal EmpfängerIP As String, ByVal CommandType As CommandTypeDefines, ByVal Parameter As List(Of Byte)) As TMessageResponce

        'Sendkommando Zusammenbauen
        If Parameter Is Nothing Then
            Parameter = New List(Of Byte)
        End If

        Parameter.Insert(0, CommandType)
        Parameter.Insert(1, 0)
        MessageReply = Nothing
        If SendMessage(AbsenderIP, EmpfängerIP, PaketTypeDefines.Command, Parameter) = True Then
            Dim startzeit As Double = New TimeSpan(Now.Ticks).TotalSeconds


        Else
            Return Nothing
        End If
        Return Nothing

    End Function


    ''' <summary>
    ''' Polls every 20 ms and returns once a datagram has been handled and nothing more is queued,
    ''' or after one second.
    ''' </summary>
    Private Sub ReceiveAsync()
        Dim Startzeit As Double = New TimeSpan(Now.Ticks).TotalSeconds
        Do

            System.Threading.Thread.Sleep(20)
            If UDP.Available > 0 Then

                Dim inData(UDP.Available) As Byte
                Dim Endpoint As IPEndPoint = Nothing
                ' Receive returns a new array sized to the datagram, replacing the preallocated
                ' one; the sender address used later comes from the header, not from Endpoint.
                inData = UDP.Receive(Endpoint)
                If Not inData Is Nothing Then
                    If inData.Length > 0 Then
                        ReceiveData(inData)

                    End If
                    System.Threading.Thread.Sleep(1)
                    If UDP.Available = 0 Then
                        Exit Sub
                    End If

                End If
            End If
            Dim Zeit As Double = New TimeSpan(Now.Ticks).TotalSeconds
            Dim TimeDiff As Double = Zeit - Startzeit
            If TimeDiff > 1 Then
                Exit Sub
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Loops until UDP becomes Nothing; exceptions, such as those from a closed socket, are
    ''' swallowed with a 1 ms pause so the loop keeps running.
    ''' </summary>
    Private Sub ReceiveInputData()

        While True


            Try


                If UDP Is Nothing Then
                    Exit While
                End If

                If UDP.Available > 0 Then

                    Dim inData(UDP.Available) As Byte
                    Dim Endpoint As IPEndPoint = Nothing

                    inData = UDP.Receive(Endpoint)
                    If Not inData Is Nothing Then
                        If inData.Length > 0 Then
                            ReceiveData(inData)

                        End If
                    End If
                Else

                    ' The timeout scan runs only when no data is waiting, so a steady stream of
                    ' input delays timeouts.
                    System.Threading.Thread.Sleep(1)
                    Dim Zeit As Double = New TimeSpan(Now.Ticks).TotalSeconds

                    'Timeoutmap erstellen
                    Dim DeleteList As New List(Of TMessages)
                    Dim Pending() As TMessages
                    SyncLock lstMessages
                        ' A snapshot is taken under the lock so the events below are raised
                        ' without holding it; removal follows in a second lock.
                        Pending = lstMessages.ToArray
                    End SyncLock
                    For Each Test As TMessages In Pending

                        Dim TimeDiff As Double = Zeit - Test.OnTime
                        If TimeDiff > 5 Then
                            Debug.Print("TIMEOUT IN RECEIVEINPUTDATA")

                            DeleteList.Add(Test)
                            ' Poll timeouts are dropped silently; ReplyTimeout handlers run on
                            ' this background thread.
                            If Test.PaketType <> PaketTypeDefines.Poll Then

                                RaiseEvent ReplyTimeout(Test.EmpfängerIP, Test.PaketType)
                            End If
                            WaitState = True

                        End If
                    Next

                    SyncLock lstMessages
                        For Each Test As TMessages In DeleteList
                            lstMessages.Remove(Test)
                        Next
                    End SyncLock

                End If

            Catch ex As Exception

                System.Threading.Thread.Sleep(1)
            End Try

        End While

    End Sub


    ''' <summary>
    ''' Packets with an invalid header are ignored; any exception while decoding or inside ReplyData
    ''' handlers is swallowed.
    ''' </summary>
    Private Sub ReceiveData(ByVal Buffer As Byte())

        Try


            Dim AbsenderIP As String = ""
            Dim EmpfängerIP As String = ""
            Dim TransNumber As Byte = 0
            Dim PaketType As PaketTypeDefines

            Dim DataLenght As Integer = 0


            If GetHeaderInformation(Buffer, AbsenderIP, EmpfängerIP, TransNumber, PaketType, DataLenght) = False Then
                Exit Sub

            End If

            SyncLock lstMessages
                lstMessages.RemoveAll(Function(m) m.EmpfängerIP = AbsenderIP AndAlso (m.PaketType Or &HFF) = PaketType)
            End SyncLock


            Dim Data As New List(Of Byte)
            ' The payload is everything from offset 20 to the end of the buffer; the declared
            ' length only decides whether anything is copied.
            If DataLenght > 0 Then

                For pos As Integer = 20 To Buffer.Length - 1
                Data.Add(Buffer(pos))
                Next

            End If


            RaiseEvent ReplyData(AbsenderIP, PaketType, Data)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Offsets: marker 0-3, sender 4-7, recipient 8-11, transaction 12, type 13-14, length 15-18;
    ''' byte 19 is not read. Buffers shorter than 20 bytes or with a different marker return False.
    ''' </summary>
    Private Function GetHeaderInformation(ByVal Buffer As Byte(), ByRef AbsenderIP As String, ByRef EmpfängerIP As String, ByRef TransNumber As Byte, ByRef PaketType As PaketTypeDefines, ByRef DataLenght As Integer) As Boolean

        If Buffer.Length < 20 Then
            Return False
        End If

        If Buffer(0) <> 83 Then
            Return False
        End If

        If Buffer(1) <> 78 Then
            Return False
        End If

        If Buffer(2) <> 79 Then
            Return False
        End If

        If Buffer(3) <> 65 Then
            Return False
        End If

        AbsenderIP = Buffer(4) & "." & Buffer(5) & "." & Buffer(6) & "." & Buffer(7)
        EmpfängerIP = Buffer(8) & "." & Buffer(9) & "." & Buffer(10) & "." & Buffer(11)
        TransNumber = Buffer(12)

        PaketType = BitConverter.ToInt16(Buffer, 13)
        DataLenght = BitConverter.ToInt32(Buffer, 15)

        Return True
    End Function

    ''' <summary>
    ''' Returns an empty list for an empty recipient, otherwise 15 bytes. Addresses are split on
    ''' dots and each part converted with Val, so an address with fewer than four parts throws, and
    ''' SendMessage calls this outside its Try.
    ''' </summary>
    Private Function CreateHeader(ByVal AbsenderIP As String, ByVal EmpfängerIP As String, ByVal TransNumber As Byte, ByVal PaketType As PaketTypeDefines) As List(Of Byte)
        Dim Data As New List(Of Byte)
        If EmpfängerIP = "" Then
            Return Data

        End If
        Data.AddRange(New Byte() {83, 78, 79, 65})


        Dim am() As String = Split(AbsenderIP, ".")
        Dim em() As String = Split(EmpfängerIP, ".")
        Data.AddRange(New Byte() {Val(am(0)), Val(am(1)), Val(am(2)), Val(am(3))})
        Data.AddRange(New Byte() {Val(em(0)), Val(em(1)), Val(em(2)), Val(em(3))})

        Data.Add(TransNumber)
        ' The Short packet type is written as two bytes in the machine's byte order, read back by
        ' ToInt16 at offset 13.
        Data.AddRange(BitConverter.GetBytes(PaketType))

        Return Data

    End Function

End Class
