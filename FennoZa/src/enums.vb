''' <summary>
''' Enumerations for scheduling, playback, fixtures, presets and virtual masters. Several are
''' declared As Byte, so their values must stay within 0 to 255. Enums without explicit values
''' number their members from 0 in declaration order, so inserting a member anywhere but the end
''' shifts every later value, while explicit values, as in TQuality or TParameterFunction, fix each
''' number regardless of order. VirtualMasterDefines pins None to 0 and numbers masters 1 to 200,
''' the first eight of them named for specific masters.
''' </summary>
Public Enum TDayplanEventTypes
etNone = 0
etSequence = 1
etEndAll = 2
etScene = 3
etCueList = 4
End Enum

Public Enum TPipeType
  ptLine
  ptCircle
  ptWave
  ptHalfCircle
End Enum

Public Enum TQuality
  qLow = 0
  qMiddle = 1
  qHigh = 2
  qVeryHigh = 3
End Enum

Public Enum TBlockState
  'Start Value = 0
  BS_None
  BS_WaitOnStart
  BS_Running
  BS_Outfade
  BS_Ready
End Enum

Public Enum TSequencePlayingState
  PS_Stop
  PS_Play
  PS_Pause
End Enum

Public Enum TTimeCodeSources
  NetTimecode
  SMPTE
End Enum

Public Enum TTrackTypes

  'Start Value = 0
  'Normale Szene
  TT_Scene

  'Eine Sequenz
  TT_Sequence

  'Eine Msg
  TT_Message

  TT_Audio

  TT_Placeholder

  TT_MultiScene

  TT_ColorTrack

  TT_CueList


  TT_DMXStream

  TT_Camera

End Enum

Public Enum TObjectType
  NullObject
  WorldObject
  FixtureObject
  MotorObject
  FountainObject
  Nozzle
  Lights
End Enum

Public Enum TLightType
  PointLight
  SpotLight
End Enum

Public Enum TVisibleProperties
  'Start Value = 0
  None
  Intensity
  PanTilt
  RGB
  CMY
  ColorWheel
  GoboWheel
  Valve
  Bypass
  PumpSpeed
  PumpOnOff
  Shutter
  FixtureImage
End Enum

Public Enum TPresetType As Byte
  'Statische Bezeichnung
  'erweiterbar
  'Werden auch in DB gespeichert.
  'Maximal 128 Einträge
  'Only 10 Byte !!
  ptOther '0
  ptGobo
  ptGoboShake
  ptDimmer
  ptLampOff
  ptLampOn
  ptIndexing 'Index
  ptLeftLoop
  ptStopLoop
  ptRightLoop
  ptShutterClosed
  ptShutterOpen
  ptStrobe
  ptStrobeOff
  ptSpeed
  ptZoom
  ptValveOn
  ptValveOff
  ptPumpOn
  ptPumpOff
  ptBypassOn
  ptBypassOff
  ptPowerSupplyOn
  ptPowerSupplyOff
  ptPumpPower
  ptColor
  ptPattern
  ptVideoFile
  ptFireOn
  ptFireOff
  ptOnHold
  ptOffHold
  ptVideoFileStop
  ptScene
  ptFacett2
  ptFacett3
  ptFacett4
  ptFacett5
  ptIris
  ptGraphicScreen
  ptMotorStop
  ptMotorSwifel

  'add new funkt, update TItem.DescToFunkt() and Enum at this class,
  'and Irgendwo DB ??bereinstimmung checken
  '//Dbase comparing in frmSetupFunktsEdit.vb
End Enum

Public Enum TWayPointRoute As Byte
  UsedWayPoint_NONE = 0
  UsedWayPoint_PAN = 1
  UsedWayPoint_TILT = 2
  UsedWayPoint_RED = 3
  UsedWayPoint_GREEN = 4
  UsedWayPoint_BLUE = 5
  UsedWayPoint_CYAN = 6
  UsedWayPoint_MAGENTA = 7
  UsedWayPoint_YELLOW = 8
End Enum

Public Enum TFixtureType As Byte

  Other

  Spot

  Scan

  MovingLight

  WaterEffectUnknow

  Firework

  Camera

  GraphicalWaterScreen

  Pipe

  MediaSource

  LaserSource

  ControlDevice

  LaserProjector

  Pump

  'NEW

  Fountain

End Enum

Public Enum TMsgCueTypes As Byte
  SetVirtualMaster
  SendTcpIPMessage
  SendRS232Message
  MidiMessage
  SetInfoText
End Enum

Public Enum TDirection
  Forward = 0
  Reverse = 1
  Bounce = 2
End Enum

Public Enum TParameterFunction As Byte
  Other = 0
  Position = 1
  Color = 2 'RGB, Color Wheel
  Gobo = 3 'Goboarten, Gobowheel, Und zuletzt Filterwheel
  Beam = 4 'Funktionen: Iris, Frost, Strobo, Focus, Zoom
  RGB = 5
  CMY = 6
  PumpControl = 7 'Power, Pump, Subpump
  ValveControl = 8
End Enum

Public Enum VirtualMasterDefines
  None = 0

  vNano_Grandmaster = 1
  vNano_Windprofile_1 = 2
  vNano_Submaster_1 = 3
  vNano_Submaster_2 = 4
  vNano_Submaster_3 = 5
  vNano_Submaster_4 = 6
  vNano_Windprofile_2 = 7
  vNano_Windprofile_3 = 8
  Virtualmaster_9 = 9
  Virtualmaster_10 = 10
  Virtualmaster_11 = 11
  Virtualmaster_12 = 12
  Virtualmaster_13 = 13
  Virtualmaster_14 = 14
  Virtualmaster_15 = 15
  Virtualmaster_16 = 16
  Virtualmaster_17 = 17
  Virtualmaster_18 = 18
  Virtualmaster_19 = 19
  Virtualmaster_20 = 20
  Virtualmaster_21 = 21
  Virtualmaster_22 = 22
  Virtualmaster_23 = 23
  Virtualmaster_24 = 24
  Virtualmaster_25 = 25
  Virtualmaster_26 = 26
  Virtualmaster_27 = 27
  Virtualmaster_28 = 28
  Virtualmaster_29 = 29
  Virtualmaster_30 = 30
  Virtualmaster_31 = 31
  Virtualmaster_32 = 32
  Virtualmaster_33 = 33
  Virtualmaster_34 = 34
  Virtualmaster_35 = 35
  Virtualmaster_36 = 36
  Virtualmaster_37 = 37
  Virtualmaster_38 = 38
  Virtualmaster_39 = 39
  Virtualmaster_40 = 40
  Virtualmaster_41 = 41
  Virtualmaster_42 = 42
  Virtualmaster_43 = 43
  Virtualmaster_44 = 44
  Virtualmaster_45 = 45
  Virtualmaster_46 = 46
  Virtualmaster_47 = 47
  Virtualmaster_48 = 48
  Virtualmaster_49 = 49
  Virtualmaster_50 = 50
  Virtualmaster_51 = 51
  Virtualmaster_52 = 52
  Virtualmaster_53 = 53
  Virtualmaster_54 = 54
  Virtualmaster_55 = 55
  Virtualmaster_56 = 56
  Virtualmaster_57 = 57
  Virtualmaster_58 = 58
  Virtualmaster_59 = 59
  Virtualmaster_60 = 60
  Virtualmaster_61 = 61
  Virtualmaster_62 = 62
  Virtualmaster_63 = 63
  Virtualmaster_64 = 64
  Virtualmaster_65 = 65
  Virtualmaster_66 = 66
  Virtualmaster_67 = 67
  Virtualmaster_68 = 68
  Virtualmaster_69 = 69
  Virtualmaster_70 = 70
  Virtualmaster_71 = 71
  Virtualmaster_72 = 72
  Virtualmaster_73 = 73
  Virtualmaster_74 = 74
  Virtualmaster_75 = 75
  Virtualmaster_76 = 76
  Virtualmaster_77 = 77
  Virtualmaster_78 = 78
  Virtualmaster_79 = 79
  Virtualmaster_80 = 80
  Virtualmaster_81 = 81
  Virtualmaster_82 = 82
  Virtualmaster_83 = 83
  Virtualmaster_84 = 84
  Virtualmaster_85 = 85
  Virtualmaster_86 = 86
  Virtualmaster_87 = 87
  Virtualmaster_88 = 88
  Virtualmaster_89 = 89
  Virtualmaster_90 = 90
  Virtualmaster_91 = 91
  Virtualmaster_92 = 92
  Virtualmaster_93 = 93
  Virtualmaster_94 = 94
  Virtualmaster_95 = 95
  Virtualmaster_96 = 96
  Virtualmaster_97 = 97
  Virtualmaster_98 = 98
  Virtualmaster_99 = 99
  Virtualmaster_100 = 100
  Virtualmaster_101 = 101
  Virtualmaster_102 = 102
  Virtualmaster_103 = 103
  Virtualmaster_104 = 104
  Virtualmaster_105 = 105
  Virtualmaster_106 = 106
  Virtualmaster_107 = 107
  Virtualmaster_108 = 108
  Virtualmaster_109 = 109
  Virtualmaster_110 = 110
  Virtualmaster_111 = 111
  Virtualmaster_112 = 112
  Virtualmaster_113 = 113
  Virtualmaster_114 = 114
  Virtualmaster_115 = 115
  Virtualmaster_116 = 116
  Virtualmaster_117 = 117
  Virtualmaster_118 = 118
  Virtualmaster_119 = 119
  Virtualmaster_120 = 120
  Virtualmaster_121 = 121
  Virtualmaster_122 = 122
  Virtualmaster_123 = 123
  Virtualmaster_124 = 124
  Virtualmaster_125 = 125
  Virtualmaster_126 = 126
  Virtualmaster_127 = 127
  Virtualmaster_128 = 128
  Virtualmaster_129 = 129
  Virtualmaster_130 = 130
  Virtualmaster_131 = 131
  Virtualmaster_132 = 132
  Virtualmaster_133 = 133
  Virtualmaster_134 = 134
  Virtualmaster_135 = 135
  Virtualmaster_136 = 136
  Virtualmaster_137 = 137
  Virtualmaster_138 = 138
  Virtualmaster_139 = 139
  Virtualmaster_140 = 140
  Virtualmaster_141 = 141
  Virtualmaster_142 = 142
  Virtualmaster_143 = 143
  Virtualmaster_144 = 144
  Virtualmaster_145 = 145
  Virtualmaster_146 = 146
  Virtualmaster_147 = 147
  Virtualmaster_148 = 148
  Virtualmaster_149 = 149
  Virtualmaster_150 = 150
  Virtualmaster_151 = 151
  Virtualmaster_152 = 152
  Virtualmaster_153 = 153
  Virtualmaster_154 = 154
  Virtualmaster_155 = 155
  Virtualmaster_156 = 156
  Virtualmaster_157 = 157
  Virtualmaster_158 = 158
  Virtualmaster_159 = 159
  Virtualmaster_160 = 160
  Virtualmaster_161 = 161
  Virtualmaster_162 = 162
  Virtualmaster_163 = 163
  Virtualmaster_164 = 164
  Virtualmaster_165 = 165
  Virtualmaster_166 = 166
  Virtualmaster_167 = 167
  Virtualmaster_168 = 168
  Virtualmaster_169 = 169
  Virtualmaster_170 = 170
  Virtualmaster_171 = 171
  Virtualmaster_172 = 172
  Virtualmaster_173 = 173
  Virtualmaster_174 = 174
  Virtualmaster_175 = 175
  Virtualmaster_176 = 176
  Virtualmaster_177 = 177
  Virtualmaster_178 = 178
  Virtualmaster_179 = 179
  Virtualmaster_180 = 180
  Virtualmaster_181 = 181
  Virtualmaster_182 = 182
  Virtualmaster_183 = 183
  Virtualmaster_184 = 184
  Virtualmaster_185 = 185
  Virtualmaster_186 = 186
  Virtualmaster_187 = 187
  Virtualmaster_188 = 188
  Virtualmaster_189 = 189
  Virtualmaster_190 = 190
  Virtualmaster_191 = 191
  Virtualmaster_192 = 192
  Virtualmaster_193 = 193
  Virtualmaster_194 = 194
  Virtualmaster_195 = 195
  Virtualmaster_196 = 196
  Virtualmaster_197 = 197
  Virtualmaster_198 = 198
  Virtualmaster_199 = 199
  Virtualmaster_200 = 200
End Enum
