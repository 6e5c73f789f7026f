' MIDI status bytes with channel nibble zero, that is, channel 1.
Namespace MIDIControl
Public Enum MidiMessageTypes As Byte
  NoteOn = &H90
  NoteOff = &H80
  Controller = &HB0
End Enum
End Namespace
