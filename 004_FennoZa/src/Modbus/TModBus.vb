Namespace Modbus
    ''' <summary>
    ''' The Modbus I/O of a project: its units and the output and input channels. Write puts a
    ''' channel value into the output registers of its unit, Read takes an input register value
    ''' for a DMX input address. The register images are what is exchanged with the units.
    ''' </summary>
    Public Class TModBus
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
            Next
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
            Select Case I.OP
                Case TModbusInputOperators.IX
                    If (U.InputWords(W) And CUShort(1 << (I.Bit And 15))) <> 0 Then Return 255 Else Return 0
                Case TModbusInputOperators.IW, TModbusInputOperators.ID
                    Return CByte(Math.Min(255, CInt(U.InputWords(W))))
            End Select
            Return 0
        End Function

        ''' <summary>
        ''' Stops the exchange: the register images are dropped until the next Reorg.
        ''' </summary>
        Public Sub Close()
            For Each U As TModbusUnit In Units
                U.OutputWords = Nothing
                U.InputWords = Nothing
            Next
        End Sub
    End Class
End Namespace
