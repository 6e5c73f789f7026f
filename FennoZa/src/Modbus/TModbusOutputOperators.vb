Namespace Modbus
''' <summary>
''' Values 1 to 3 follow the data width: bit, word, doubleword. 0 means no operator.
''' </summary>
Public Enum TModbusOutputOperators As Byte
  [None] = 0
  'Boolean QX, 1 Bit
  QX = 1
  'Word QW, 2 Byte
  QW = 2
  'Doubleword QD, 4 Byte
  QD = 3
End Enum
End Namespace
