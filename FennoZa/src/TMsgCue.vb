' Holds one cue's settings: the action to run (CueType) plus parameters for every kind of target.
' These cover virtual master values, network address and port, serial port framing, log file,
' message text, MIDI channel, control and value, and a common start time.
Imports System.IO.Ports

Public Class TMsgCue
    '
    Public Property GUID As String = System.Guid.NewGuid.ToString
    Public Property Name As String =""
    Public Property CueType As TMsgCueTypes = TMsgCueTypes.SetVirtualMaster
    '
    ' Variables Master
    '
    Public Property VirtualMasterID As Integer = 1
    Public Property VirtualMasterValue As Integer = 0
    '
    ' Telnet
    '
    Public Property IPAddress As String = "127.0.0.1"
    Public Property NetPort As Integer= "5000"
    Public Property OverTCP As Boolean = False
    '
    ' Seriel
    '
    Public Property PortName As String = ""
    Public Property Boudrate As Integer = 9600
    Public Property StartBits As Integer = 8
    Public Property StopBits As Integer = 1
    Public Property ParityBits As Parity = Parity.None
    Public Property AddCR As Boolean = false
    Public Property AddLF As Boolean = false
    Public Property EncodingType As Integer = 0
    '
    ' LogFile
    '
    Public Property LogFilename As String = "ShowInfo.log"
    '
    ' Message
    '
    Public Property Message As String = ""
    '
    ' MidiMessage
    '
    Public Property MidiChannel As Integer = 1
    Public Property MidiControl As Integer = 0
    Public Property MidiValue As Integer = 0
    '
    ' Common
    '
    Public Property StartAt As Double = 0.0

    ''' <summary>
    ''' A shallow MemberwiseClone is enough because every property is a value type, enum or
    ''' immutable string. The copy keeps the source's GUID.
    ''' </summary>
    Public Function Clone()
        Return MemberwiseClone()
    End Function

  
End Class
