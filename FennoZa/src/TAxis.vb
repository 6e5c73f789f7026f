''' <summary>
''' Byte-sized axis selector; aX, aY and aZ are 0, 1 and 2.
''' </summary>
Public Enum TAxis As Byte
  aX '0
  aY '1
  aZ '2
End Enum
