' Wraps the Windows multimedia (winmm.dll) MIDI functions for sending and receiving short MIDI
' messages. MIDIOutputPort opens a device in its constructor, packs a status byte and two data
' bytes into one integer for midiOutShortMsg, and releases the handle in CloseDevice.
' MIDIInputPort opens an input device with a callback delegate and starts it. It turns each
' incoming message into a shared event and a cached last message, with a flag that a poller can
' read and clear. Win32API holds the P/Invoke declarations that both classes call.
Imports System.Runtime.InteropServices


Namespace MIDIControl

Public Class MIDIOutputPort
#Region "API and constants"

    ''' <summary>
    ''' Handle filled by midiOutOpen. Zero means no device is open, and SendMsg and CloseDevice test
    ''' for that before calling the API.
    ''' </summary>
    Dim hDev As Integer

    Public Info As MIDIOUTCAPS
    Public Opened As Boolean


    ''' <summary>Creates an object used to play sounds.
    ''' </summary>
    ''' <param name="DevID">Device ID or -1 for "MIDI out mapper", which devices you can get
    ''' from NumDevices property.</param>
    Public Sub New(Optional ByVal DevID As Integer = -1)
        ' Any exception from the API calls is swallowed, so a failed constructor still returns an
        ' object, with Opened False unless midiOutOpen had already succeeded.
        Try

            hDev = 0
            Opened = False


            ' Get MIDI out capabilities
            Win32API.midiOutGetDevCaps(DevID, Info, Marshal.SizeOf(Info))

            ' Open it
            Opened = (Win32API.midiOutOpen(hDev, DevID, 0, 0, 0) = 0)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Calls midiOutClose only when a handle was obtained, but clears Opened in every case.
    ''' </summary>
    Sub CloseDevice()
        If Not (hDev = 0) Then
            Win32API.midiOutClose(hDev)
        End If
        Opened = False
    End Sub

    ''' <summary>
    ''' Return number of devices.
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property NumDevices() As Integer
        Get
            ' Device IDs for the constructor and DeviceName run from 0 to this count minus one; -1
            ' selects the mapper instead.
            Return Win32API.midiOutGetNumDevs()
        End Get
    End Property


    ''' <summary>
    ''' Returns MIDI-Port name
    ''' </summary>
    ''' <param name="DevID">MIDI-Port ID. You can get this by NumDevices Property.</param>
    ''' <value>Device name</value>
    ''' <returns>Name of MIDI-Out port</returns>
    Public Shared ReadOnly Property DeviceName(ByVal DevID As Integer) As String
        Get
            Dim Info As New MIDIOUTCAPS

            ' Get MIDI out capabilities
            Win32API.midiOutGetDevCaps(DevID, Info, Marshal.SizeOf(Info))

            ' The return code of midiOutGetDevCaps is ignored, so for an invalid ID this returns
            ' whatever the freshly created structure holds.
            Return Info.Label
        End Get
    End Property

    Sub SendMsg(ByVal MidiMessage As Byte, ByVal Data1 As Byte, ByVal Data2 As Byte)

        Dim messageToSend As Integer

        ' Builds the midiOutShortMsg layout: status in the low byte, then Data1, then Data2. For
        ' example, note-on &H90 with note 60 (&H3C) and velocity 100 (&H64) gives 100*65536 +
        ' 60*256 + 144 = 6569104 = &H643C90.
        messageToSend = Data2 * 65536 + Data1 * 256 + MidiMessage

        ' Without an open handle the message is dropped silently.
        If hDev <> 0 Then

            Win32API.midiOutShortMsg(hDev, messageToSend)

        End If

    End Sub


#End Region

End Class
Public Class MIDIInputPort

    ''' <summary>
    ''' Shared, so every handler receives messages from all open input ports and must use sender to
    ''' tell them apart.
    ''' </summary>
    Public Shared Event MidiInMessage(ByVal sender As Object, ByVal MidiMessage As Byte, ByVal Msg1 As Byte, Msg2 As Byte)

    Private hDev As Integer
    Public Info As MIDIOUTCAPS
    Public Opened As Boolean

    ''' <summary>
    ''' Stored in a field so the delegate handed to midiInOpen stays referenced while winmm calls
    ''' through it after the constructor returns.
    ''' </summary>
    Private MyDelegate As Win32API.MidiIn_Callback

    Public Sub New(Optional ByVal DevID As Integer = -1)
        Try
            Me.hDev = 0
            Me.Opened = False

            MyDelegate = AddressOf Me.MidiInProc
            ' CALLBACK_FUNCTION makes winmm call MyDelegate for input events. A return code of 0
            ' means the device opened.
            Me.Opened = (Win32API.midiInOpen(hDev, DevID, MyDelegate, 0, Win32API.CALLBACK_FUNCTION) = 0)

            ' hDev is an Integer tested as a Boolean, so input starts for any nonzero handle.
            If Me.hDev Then
                Win32API.midiInStart(hDev)
            End If

        Catch ex As Exception

        End Try
    End Sub

    Sub CloseDevice()
        If Not (Me.hDev = 0) Then
            Win32API.midiInClose(Me.hDev)
        End If
        Me.Opened = False
    End Sub

    ''' <summary>
    ''' Return number of devices.
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property NumDevices() As Integer
        Get
            Return Win32API.midiInGetNumDevs()
        End Get
    End Property

    Public Shared ReadOnly Property DeviceName(ByVal DevID As Integer) As String
        Get
            Dim Info As New MIDIINCAPS

            ' Get MIDI in capabilities
            Win32API.midiInGetDevCaps(DevID, Info, Marshal.SizeOf(Info))

            Return Info.Label
        End Get
    End Property

    ''' <summary>
    ''' Runs on the winmm callback thread for every callback, whatever wMsg is. dwParam1 holds the
    ''' short message low byte first, so GetBytes splits &amp;H643C90 into &amp;H90, &amp;H3C and
    ''' &amp;H64, and the fourth byte is not used.
    ''' </summary>
    Public Function MidiInProc(ByVal hMidiIn As Integer, ByVal wMsg As UInteger, ByVal dwInstance As Integer, ByVal dwParam1 As Integer, ByVal dwParam2 As Integer) As Integer



        Dim b() As Byte = System.BitConverter.GetBytes(dwParam1)

        Dim MidiMsg As Byte = b(0)
        Dim m1 As Byte = b(1)
        Dim m2 As Byte = b(2)
        Dim m3 As Byte = b(3)

        GC.Collect()
        GC.WaitForPendingFinalizers()

        ' Midi Aufnehmen 
        _LastMidiData.Msg = b(0)
        _LastMidiData.Ctrl = b(1)
        _LastMidiData.Velocity = b(2)

        ' Set here on the callback thread and cleared by MidiDataChanged, so a poller sees each
        ' new message once.
        _MidiDataChange = True

        ' Raised synchronously on the callback thread, so handlers run there and not on the
        ' caller's thread.
        RaiseEvent MidiInMessage(Me, MidiMsg, m1, m2)

        Return -1
    End Function

    Private _MidiDataChange As Boolean = False
    Private _LastMidiData As tpMidiMessage

    Function GetLastMidiData() As tpMidiMessage
        Return Me._LastMidiData
    End Function

    ''' <summary>
    ''' Reading resets the flag, so only the first read after a new message returns True.
    ''' </summary>
    ReadOnly Property MidiDataChanged As Boolean
        Get
            Dim ret As Boolean = Me._MidiDataChange
            Me._MidiDataChange = False
            Return ret
        End Get
    End Property

    Sub ClearLastMessage()
        Me._LastMidiData = New tpMidiMessage
        Me._MidiDataChange = False
    End Sub

End Class
''' <summary>
''' P/Invoke declarations for winmm.dll, with device handles declared as 32-bit Integer.
''' </summary>
Public Class Win32API


    Public Const CALLBACK_FUNCTION As Integer = &H30000

    Delegate Function MidiIn_Callback(ByVal hMidiIn As Integer, ByVal wMsg As UInteger, ByVal dwInstance As Integer, ByVal dwParam1 As Integer, ByVal dwParam2 As Integer) As Integer


#Region "MIDI functions"
    Public Declare Function midiOutGetNumDevs Lib "winmm.dll" () As Integer

    Public Declare Function midiInGetNumDevs Lib "winmm.dll" () As Integer


    ''' <summary>
    ''' Auto lets the marshaller pick the ANSI or Unicode export of the function.
    ''' </summary>
    Public Declare Auto Function midiOutGetDevCaps Lib "winmm.dll" _
     (ByVal DevNum As Integer,
      ByRef DevCaps As MIDIOUTCAPS,
      ByVal SizeOfStruc As Integer) As Integer


    Public Declare Auto Function midiInGetDevCaps Lib "winmm.dll" _
     (ByVal DevNum As Integer,
      ByRef DevCaps As MIDIINCAPS,
      ByVal SizeOfStruct As Integer) As Integer


    Declare Function midiOutOpen Lib "winmm.dll" _
     (ByRef hDev As Integer,
      ByVal devID As Integer,
      ByVal cbfunc As Integer,
      ByVal cbdata As Integer,
      ByVal cboptions As Integer) As Integer


    Public Declare Sub midiOutClose Lib "winmm.dll" (ByVal hdev As Integer)

    Public Declare Function midiOutShortMsg Lib "winmm.dll" _
     (ByVal hdev As Integer,
      ByVal msg As Integer) As Integer


    ''' <summary>
    ''' The delegate is marshalled as a native function pointer, so the caller must keep it alive
    ''' while the device is open.
    ''' </summary>
    Public Declare Function midiInOpen Lib "winmm.dll" _
     (ByRef lphMidiIn As Integer,
      ByVal uDeviceID As Integer,
      ByVal dwCallback As MidiIn_Callback,
      ByVal dwInstance As Integer,
      ByVal dwFlags As Integer) As Integer

    Public Declare Function midiInStart Lib "winmm.dll" (ByVal hMidiIn As Integer) As Integer

    Public Declare Function midiInClose Lib "winmm.dll" (ByVal hMidiIn As Integer) As Integer

#End Region

End Class


#Region "MIDI structures"

#End Region

End Namespace
