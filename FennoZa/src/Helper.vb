''' <summary>
''' Builds RDM request packets as byte lists and converts UIDs between dotted hex strings and bytes.
''' Command lays out start code, sub-start, length, both UIDs, a transaction number, port,
''' subdevice, command, PID, data length and data, then appends a checksum.
''' </summary>
Public Class Helper

  Public Shared Function Command(ByVal SourceUID As String, ByVal DestUID As String, ByVal subdevice As Int32, ByVal cmd As RDMDefines.RDM_COMMAND, ByVal pid As RDMDefines.PARAMETER_ID, ByVal send_data() As Byte) As List(Of Byte)

    ' Static, so it is shared by all calls; the values sent run 0..254 and then wrap to 0.
    Static sendSequence As Byte = 0

    Dim ret As New List(Of Byte)
    ret.Add(&HCC) 'start
    ret.Add(1)    'subcode

    ret.Add(0)    'length of this command (will be changed later)

    ret.AddRange(UID_To_Bytes(DestUID).ToArray) 'Dest UID
    ret.AddRange(UID_To_Bytes(SourceUID).ToArray) 'Source UID

    ret.Add(sendSequence) 'transanction Nr

    ret.Add(1) 'port ID
    ret.Add(0)

    'subdevice
    ret.Add(Int(subdevice / 256))
    ' Subdevice and PID are stored high byte first, e.g. 300 gives 1, 44.
    ret.Add(subdevice - Int(subdevice / 256) * 256)

    ret.Add(cmd)

    'pid
    ret.Add(Int(pid / 256))
    ret.Add(pid - Int(pid / 256) * 256)

    Dim length As Int32
    If send_data IsNot Nothing Then
      length = send_data.Length
      ret.Add(length)

      ret.AddRange(send_data)
    Else
      length = 0
      ret.Add(length)
    End If

    ' The length covers everything before the checksum; with no data it is 24.
    ret(2) = ret.Count 'length

    ' A plain sum of the bytes, stored high byte first; e.g. a sum of 1000 appends 3, 232.
    Dim checksum As Int32 = 0
    For Each item As Byte In ret
      checksum = checksum + item
    Next

    Dim cHI As Int32 = Int(checksum / 256)
    Dim cLO As Int32 = checksum - (cHI * 256)
    ret.Add(cHI)
    ret.Add(cLO)

    sendSequence += 1
    If sendSequence > &HFE Then sendSequence = 0

    Return ret
  End Function

  Public Shared Function UID_To_Bytes(ByVal UID As String) As List(Of Byte)

    ' Each dot-separated part is parsed as hex and must fit a byte: "01.FF" gives 1, 255, while
    ' "1FF" throws.
    If UID = "" Then Return Nothing

    Dim anteile() As String
    Dim item As String
    Dim byteVal As Int32

    anteile = Split(UID, ".")

    Dim ret As New List(Of Byte)
    For Each item In anteile
      byteVal = Convert.ToInt32(item, 16)
      ret.Add(CByte(byteVal))
    Next

    Return ret
  End Function

  Public Shared Function BytesToUID(ByVal bb() As Byte) As String

    ' Uses the first six bytes as two uppercase hex digits each, so 1, 171, 0, 0, 0, 2 gives
    ' 01.AB.00.00.00.02.
    Dim bb1 As String = Hex(bb(0))
    If bb1.Length = 1 Then bb1 = "0" & bb1
    Dim bb2 As String = Hex(bb(1))
    If bb2.Length = 1 Then bb2 = "0" & bb2
    Dim bb3 As String = Hex(bb(2))
    If bb3.Length = 1 Then bb3 = "0" & bb3
    Dim bb4 As String = Hex(bb(3))
    If bb4.Length = 1 Then bb4 = "0" & bb4
    Dim bb5 As String = Hex(bb(4))
    If bb5.Length = 1 Then bb5 = "0" & bb5
    Dim bb6 As String = Hex(bb(5))
    If bb6.Length = 1 Then bb6 = "0" & bb6

    Return bb1 & "." & bb2 & "." & bb3 & "." & bb4 & "." & bb5 & "." & bb6

  End Function

End Class
