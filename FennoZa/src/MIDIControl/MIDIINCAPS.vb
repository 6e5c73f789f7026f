' Sequential layout mirroring the Win32 MIDIINCAPS structure, so field order and sizes must stay
' as declared; Label marshals as a fixed 32-character inline buffer.
Imports System.Runtime.InteropServices

Namespace MIDIControl
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
Public Structure MIDIINCAPS
  Public ManufacturerID As Short
  Public ProductID As Short
  Public DriverVersion As Integer
  <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> _
  Public Label As String
  Public Support As Integer
End Structure
End Namespace
