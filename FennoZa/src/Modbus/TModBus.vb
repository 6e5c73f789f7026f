Imports System.Net.Sockets

Namespace Modbus
    ''' <summary>
    ''' The Modbus I/O of a project: its units and the output and input channels. Write puts a
    ''' channel value into the output registers of its unit, Read takes an input register value
    ''' for a DMX input address. The register images are what is exchanged with the units over
    ''' Modbus/TCP (port 502, unit identifier UnitID): output words are written to the unit's
    ''' holding registers with function 16, input words read with function 3. Bits (QX, IX) are
    ''' bits of those words, so a bit output writes its whole word.
    ''' </summary>
    Public Class TModBus
        Public Const ModbusTcpPort As Integer = 502
        Public Property ModbusOutputEnabled As Boolean = False
        Public Property ModbusInputEnabled As Boolean = False
        Public Property Units As New List(Of TModbusUnit)
        Public Property Outputs As New List(Of TModbusOutputChannel)
        Public Property Inputs As New List(Of TModbusInputChannel)

        Private _OutputsByUID As New Dictionary(Of Integer, List(Of TModbusOutputChannel))
        Private _InputsByAddress As New Dictionary(Of Integer, TModbusInputChannel)
        Private _UnitsByID As New Dictionary(Of Integer, TModbusUnit)

        ''' <summary>
        ''' Rebuilds the look-up tables and the register images after Units, Outputs or Inputs
        ''' changed. The first unit with an ID wins, the last input on an address wins.
        ''' </summary>
        Public Sub Reorg()
            _UnitsByID = New Dictionary(Of Integer, TModbusUnit)
            For Each U As TModbusUnit In Units
                If Not _UnitsByID.ContainsKey(U.UnitID) Then _UnitsByID.Add(U.UnitID, U)
                ReDim U.OutputWords(Math.Max(0, U.OutEnd - U.OutStart))
                ReDim U.InputWords(Math.Max(0, U.InpEnd - U.InpStart))
                U.UnitWords = Enumerable.Repeat(-1, U.OutputWords.Length).ToArray
                Disconnect(U)
            Next
            _OutputsByUID = New Dictionary(Of Integer, List(Of TModbusOutputChannel))
            For Each O As TModbusOutputChannel In Outputs
                If Not _OutputsByUID.ContainsKey(O.UID) Then _OutputsByUID.Add(O.UID, New List(Of TModbusOutputChannel))
                _OutputsByUID(O.UID).Add(O)
            Next
            _InputsByAddress = New Dictionary(Of Integer, TModbusInputChannel)
            For Each I As TModbusInputChannel In Inputs
                Dim Adr As New DMXAddress(I.DestDMXLine, I.DestDMXChan)
                If Adr.IsValid Then _InputsByAddress(Adr.LongDMXAddress) = I
            Next
        End Sub

        ''' <summary>
        ''' Puts Value of channel UID into every output mapped to it. QX sets the bit when Value is
        ''' above 0, QW writes the value to the word, QD to the low word and clears the high word.
        ''' Nothing happens while outputs are disabled or for words outside the unit's range.
        ''' A changed word is written to the unit at once.
        ''' </summary>
        Public Sub Write(ByVal UID As Integer, ByVal Value As Byte)
            If Not ModbusOutputEnabled Then Exit Sub
            Dim Lst As List(Of TModbusOutputChannel) = Nothing
            If Not _OutputsByUID.TryGetValue(UID, Lst) Then Exit Sub
            For Each O As TModbusOutputChannel In Lst
                Dim U As TModbusUnit = Nothing
                If Not _UnitsByID.TryGetValue(O.UnitID, U) OrElse Not U.Enabled OrElse U.OutputWords Is Nothing Then Continue For
                Dim W As Integer = O.Word - U.OutStart
                If W < 0 Or W > U.OutputWords.Length - 1 Then Continue For
                Select Case O.OP
                    Case TModbusOutputOperators.QX
                        Dim Mask As UInt16 = CUShort(1 << (O.Bit And 15))
                        If Value > 0 Then U.OutputWords(W) = U.OutputWords(W) Or Mask Else U.OutputWords(W) = U.OutputWords(W) And Not Mask
                    Case TModbusOutputOperators.QW
                        U.OutputWords(W) = Value
                    Case TModbusOutputOperators.QD
                        U.OutputWords(W) = Value
                        If W + 1 <= U.OutputWords.Length - 1 Then U.OutputWords(W + 1) = 0
                End Select
                SendWords(U, W, If(O.OP = TModbusOutputOperators.QD, Math.Min(2, U.OutputWords.Length - W), 1))
            Next
        End Sub

        ''' <summary>
        ''' Writes image words W..W+Count-1 to the unit (function 16) unless the unit already
        ''' confirmed these values.
        ''' </summary>
        Private Sub SendWords(ByVal U As TModbusUnit, ByVal W As Integer, ByVal Count As Integer)
            Dim Changed As Boolean = False
            Dim Pdu As New List(Of Byte) From {16, CByte((U.OutStart + W) >> 8 And 255), CByte((U.OutStart + W) And 255), 0, CByte(Count), CByte(Count * 2)}
            For K As Integer = W To W + Count - 1
                If U.UnitWords(K) <> U.OutputWords(K) Then Changed = True
                Pdu.AddRange({CByte(U.OutputWords(K) >> 8), CByte(U.OutputWords(K) And 255)})
            Next
            If Not Changed OrElse Exchange(U, Pdu.ToArray) Is Nothing Then Exit Sub
            For K As Integer = W To W + Count - 1
                U.UnitWords(K) = U.OutputWords(K)
            Next
        End Sub

        ''' <summary>
        ''' Sends one request PDU to the unit in an MBAP frame and returns the reply PDU, or
        ''' Nothing when the unit cannot be reached or answers with an exception. A failed
        ''' connect is retried at the earliest one second later.
        ''' </summary>
        Private Function Exchange(ByVal U As TModbusUnit, ByVal Pdu() As Byte) As Byte()
            SyncLock U
                Try
                    If U.Link Is Nothing Then
                        If Now < U.NextConnect Then Return Nothing
                        Dim C As New TcpClient()
                        If Not C.ConnectAsync(U.IP, ModbusTcpPort).Wait(200) Then
                            C.Close()
                            U.NextConnect = Now.AddSeconds(1)
                            Return Nothing
                        End If
                        C.NoDelay = True
                        C.ReceiveTimeout = 1000
                        U.Link = C
                    End If
                    _TransactionID = (_TransactionID + 1) And &HFFFF
                    Dim Frame As New List(Of Byte) From {CByte(_TransactionID >> 8), CByte(_TransactionID And 255), 0, 0, CByte((Pdu.Length + 1) >> 8), CByte((Pdu.Length + 1) And 255), CByte(U.UnitID And 255)}
                    Frame.AddRange(Pdu)
                    Dim S As NetworkStream = U.Link.GetStream()
                    S.Write(Frame.ToArray, 0, Frame.Count)
                    Dim Head() As Byte = ReadExactly(S, 7)
                    Dim Reply() As Byte = ReadExactly(S, (Head(4) * 256 + Head(5)) - 1)
                    If Reply(0) <> Pdu(0) Then Return Nothing
                    Return Reply
                Catch
                    Disconnect(U)
                    U.NextConnect = Now.AddSeconds(1)
                    Return Nothing
                End Try
            End SyncLock
        End Function
        Private _TransactionID As Integer = 0

        Private Shared Function ReadExactly(ByVal S As NetworkStream, ByVal Count As Integer) As Byte()
            Dim B(Count - 1) As Byte
            Dim Got As Integer = 0
            While Got < Count
                Dim N As Integer = S.Read(B, Got, Count - Got)
                If N <= 0 Then Throw New IO.EndOfStreamException()
                Got += N
            End While
            Return B
        End Function

        Private Shared Sub Disconnect(ByVal U As TModbusUnit)
            SyncLock U
                If U.Link IsNot Nothing Then U.Link.Close()
                U.Link = Nothing
            End SyncLock
        End Sub

        ''' <summary>
        ''' The input value for DMX address Adr: IX gives 255 or 0 for the bit, IW and ID the
        ''' (low) word limited to 255. 0 when inputs are disabled or nothing is mapped there.
        ''' </summary>
        Public Function Read(ByVal Adr As DMXAddress) As Byte
            If Not ModbusInputEnabled Or Adr Is Nothing Then Return 0
            Dim I As TModbusInputChannel = Nothing
            If Not _InputsByAddress.TryGetValue(Adr.LongDMXAddress, I) Then Return 0
            Dim U As TModbusUnit = Nothing
            If Not _UnitsByID.TryGetValue(I.UnitID, U) OrElse Not U.Enabled OrElse U.InputWords Is Nothing Then Return 0
            Dim W As Integer = I.Word - U.InpStart
            If W < 0 Or W > U.InputWords.Length - 1 Then Return 0
            ' The word is read from the unit (function 3); without a reply the last value read stays.
            Dim Reply() As Byte = Exchange(U, New Byte() {3, CByte(I.Word >> 8 And 255), CByte(I.Word And 255), 0, 1})
            If Reply IsNot Nothing AndAlso Reply.Length >= 4 Then U.InputWords(W) = CUShort(Reply(2) * 256 + Reply(3))
            Select Case I.OP
                Case TModbusInputOperators.IX
                    If (U.InputWords(W) And CUShort(1 << (I.Bit And 15))) <> 0 Then Return 255 Else Return 0
                Case TModbusInputOperators.IW, TModbusInputOperators.ID
                    Return CByte(Math.Min(255, CInt(U.InputWords(W))))
            End Select
            Return 0
        End Function

        ''' <summary>
        ''' Stops the exchange: the links to the units are closed and the register images are
        ''' dropped until the next Reorg.
        ''' </summary>
        Public Sub Close()
            For Each U As TModbusUnit In Units
                Disconnect(U)
                U.OutputWords = Nothing
                U.InputWords = Nothing
            Next
        End Sub
    End Class
End Namespace
