Namespace Modbus
''' <summary>
''' Numbered like the output operators, so IX, IW and ID share values with QX, QW and QD.
''' </summary>
Public Enum TModbusInputOperators As Byte
  [None] = 0
  'Boolean IX, 1 Bit
  IX = 1
  'Word IW, 2 Byte
  IW = 2
  'Doubleword ID, 4 Byte
  ID = 3
End Enum
End Namespace
