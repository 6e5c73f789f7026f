''' <summary>
''' Byte-backed, so every code must lie within 0 to 255.
''' </summary>
Public Enum SyncroNetCommands As Byte

  OPEN_PROJECT = 23 '0x17

  CHANGE_DATE = &H19 '25

  ''' <summary>
  ''' Codes mix decimal and hex: CHANGE_DATE &amp;H19 is 25, but this &amp;H20 is 32.
  ''' </summary>
  CHANGE_TIME = &H20 '32

  CHANGE_TIMEPLANER_ENABLED = &H21 '33

  OPEN_SEQUENCE = &H27 '    39: E Obj ID

  '//RDM Process Commands.
  RDM_START_DISCOVERY = &H30 '48: start a discovery. this clears the actual TOD list
  'parameters: if Data[0] != 0 -> back in 10 seconds
  RDM_WAIT = &H31 '49: wait, do nothing
  RDM_RESPONCE_TOD = &H32 '50: send back the discovery lists
  RDM_REQUEST_COMMAND = &H33 '51: send Command
  RDM_RESPONCE_COMMAND = &H34 '52: Send back Command result
  '//End Commands 48..63

  SET_DATAPATH = &H47 '/* 71: set DataPath if ID<>0 else delet path */

  ''' <summary>
  ''' The play, pause and stop codes differ only in the high nibble: &amp;H57, &amp;H67, &amp;H77.
  ''' </summary>
  SEQUENCE_PLAY = &H57 '87

  SEQUENCE_PAUSE = &H67 '103

  SEQUENCE_STOP = &H77 '119

  RESULT_OK = &H87 '135: Response from Command. Command are OK

  RESULT_ERROR = &H97 '151: Response from Command. Command returend ErrorNumber

  CHANGE_FRAME_IP = &HA7 '167

  CHANGE_FRAME_ID = &HB7 '183

  RELOAD_CONFIG = &HC7 '199

  RELEASE_PROJECT = &HD7 '215

  ''' <summary>
  ''' From &amp;HE1 on, the codes leave the &amp;Hx7 pattern used above.
  ''' </summary>
  BEGIN_SYSTEMUPDATE = &HE1 '225

  DO3DSYNC = &HE2 '226

  DO3DSELECT = &HE3 '227

  'here start usercommands & it goes max to 254

  USERDEFINED = &HFF '255

End Enum

''' <summary>
''' Base types step by &amp;H10. A reply is its request plus 1, as with Poll &amp;H90 and PollReply
''' &amp;H91.
''' </summary>
Public Enum SyncroNetDataPacketType As Byte
  UnknowPacketType = &H0 '0
  DMXData = &H10 '16
  RDMData = &H20 '32: Responce RDM
  ModBus = &H30 '48: Command ModBus
  DataBlockDump = &H40 '64
  'For exact timestamping
  TimeCode = &H50 '80
  BitmapData = &H60 '96
  Command = &H70 '112
  Syncro3D = &H80 '128: Root ID, Sequence, SyncroTime, AxisCount X,S,,x, AxisPositions [Byte]
  Poll = &H90 '144: same Poll-Packet as Artnet
  PollReply = &H91 '145: same PollReply Packet as ArtNet
  Identify = &HA0 '160: same Identify Packet as ArtNet
  IdentifyReply = &HA1 '161
  'If PacketType >=0xB0 then User defined command. Data start with a Userdefined command bytecode
  UserDefined = &HB0 '176
End Enum
