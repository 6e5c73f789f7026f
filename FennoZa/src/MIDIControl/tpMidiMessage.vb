' Holds a three-byte MIDI message: status byte, then two data bytes.
Namespace MIDIControl
Public Structure tpMidiMessage
  Public Msg As Byte
  Public Ctrl As Byte
  Public Velocity As Byte
End Structure
End Namespace
