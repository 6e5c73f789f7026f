' Lists value sources, from None (0) through MIDI (4).
Namespace LivePanel
Public Enum TDataSource

  None

  DMXOutput

  DMXInput

  VirtualMaster

  MIDI

End Enum
End Namespace
