' Computes one output frame per call. Each fixture function's fade-engine value is merged with
' live input and video-stream input, then shaped by curves, inversion, virtual masters, valve and
' pattern logic, automatic dimming, highlight and fountain-height scaling. The results go into
' per-UID and per-address buffers and into per-universe send packets. Transforming stores the
' flags and forces bridged virtual masters to full when no stream is built, then hands off to
' either the single-threaded or the threaded path. Both paths clock the startup cue list and reset
' the fade engine's chaser and programmer bookkeeping first; at the end they push 3D data, read
' Modbus inputs and update programmer store state. The fields persist across frames: _OldData
' holds the last sent value per UID, and the Temp_ members on each function carry pulse, valve and
' pattern state from frame to frame.
Partial Public Class TTransformer
  ''' <summary>
  ''' Holds the Phase of functions with UID 65500 or higher as the four bytes of a Single, written
  ''' from index UID upward; it is never cleared, so the last nonzero phase stays.
  ''' </summary>
  Public v3DCameraUIDBuffer(65535) As Byte
  Public ArtNetMerge(128) As List(Of Byte)
  Public InputMerge(65535) As Byte
  ''' <summary>
  ''' Per-UID 16-bit value after the post curve and highlight, before fountain scaling; the Bypass
  ''' branch reads valve entries from it, so a valve handled earlier in the loop gives this frame's
  ''' value and a later one gives the previous frame's.
  ''' </summary>
  Public _OutputPostTransform(65535) As Integer 'Daten nach transformieren
  ''' <summary>
  ''' Indexed by linear DMX address; the single-threaded path never clears it, so an address no
  ''' function writes keeps its old byte.
  ''' </summary>
  Public _OutputByAddress(65536) As Byte
  Public _InputByAddress(65535) As Byte
  Friend _OutputDMXValue(65535) As Byte 'Daten für die LiveAnsicht
  ''' <summary>
  ''' Last 16-bit value queued for sending per UID; a UID is only re-queued when its value differs
  ''' from this, or on a sync frame.
  ''' </summary>
  Friend _OldData(65535) As Integer
  Friend _CreateWecsStream As Boolean = False
  Friend _Create3DData As Boolean = False
  Friend _WriteAndReadModbus As Boolean = False
  ''' <summary>
  ''' Simulation high byte at UID and low byte at UID_Fine; set to Nothing at the end of each path,
  ''' so each path must ReDim it before writing.
  ''' </summary>
  Friend Output3DbyUID(65536) As Byte
  ''' <summary>
  ''' One slot per universe 0..127, returned to the caller as the frame result.
  ''' </summary>
  Friend _SendData() As tpByteArray
  ''' <summary>
  ''' Highest universe written this frame; reset only at the start of the single-threaded path.
  ''' </summary>
  Friend mLastUniv As Integer = 0
  Private _FrameTime As Double = 0
  Private ThreadCount As Integer = 4
  Private ThreadList As List(Of TChannelThreads)
  Private _IsServer As Boolean = False
  Public Enum ComputeModes
    Normal = 0
    Threaded = 1
  End Enum
#Region "TimeVariabels"
  Private TestTime1 As Double
  Private TestCount As Integer
#End Region

  ''' <summary>
  ''' Returns the per-universe packets and, through retLastUniverse, the highest universe used; any
  ''' mode other than the two enum values gives Nothing.
  ''' </summary>
  Public Function Transforming(ByVal Mode As ComputeModes, ByVal IsServer As Boolean, ByVal AktTime As Double, ByVal PRJ As TProject, ByVal ChannelList As TChannelList, ByVal FadeMath As TFadeMath, ByRef retLastUniverse As Integer, _
                          ByVal Create3DData As Boolean, ByVal Send3DOverDLL As Boolean, ByVal WriteAndReadModbusData As Boolean, ByVal CreateWecsStream As Boolean) As tpByteArray()
    _IsServer = IsServer
    _CreateWecsStream = CreateWecsStream
    _Create3DData = Create3DData
    _WriteAndReadModbus = WriteAndReadModbusData
    'Bridged Virtual Master
    If CreateWecsStream = False Then
      ' Index BridgeID + 1 is set to full (255), so functions mastered by a bridged virtual master
      ' are not dimmed by it.
      For Each BridgeID As Integer In PRJ.BridgedVirtualMasterIDs
        ChannelList.VirtualMaster(BridgeID + 1) = 255
      Next
    End If

    If Mode = ComputeModes.Normal Then
      Return Transforming_Mode1(AktTime, PRJ, ChannelList, FadeMath, retLastUniverse, Create3DData, Send3DOverDLL, WriteAndReadModbusData, CreateWecsStream)
    ElseIf Mode = ComputeModes.Threaded Then
      Return Transforming_Mode2(AktTime, PRJ, ChannelList, FadeMath, retLastUniverse, Create3DData, Send3DOverDLL, WriteAndReadModbusData, CreateWecsStream)
    End If
    Return Nothing
  End Function
  Dim OldSecond As Double = 0
  ''' <summary>
  ''' Highest DMXLine of any fixture seen; it only grows and is cleared by RESET.
  ''' </summary>
  Dim LastUniverse As Integer = 0 'variable für Live Ansicht
  Dim _CueListValueByUID(65535) As Integer
  ''' <summary>
  ''' Single-threaded path: walks every fixture in ChannelList.AllObjects in order, so a function
  ''' can see values that earlier fixtures wrote this frame.
  ''' </summary>
  Private Function Transforming_Mode1(ByVal AktTime As Double, ByVal PRJ As TProject, ByVal ChannelList As TChannelList, ByVal FadeMath As TFadeMath, ByRef retLastUniverse As Integer, _
                          ByVal Create3DData As Boolean, ByVal Send3DOverDLL As Boolean, ByVal WriteAndReadModbusData As Boolean, ByVal CreateWecsStream As Boolean) As tpByteArray()
    ' Wall-clock start of the frame, used for the 100-frame average stored in _FrameTime.
    Dim TestDate1 As Date = Now : Dim Ttm1 As TimeSpan = New TimeSpan(TestDate1.Ticks) : Dim TestStart As Double = Ttm1.TotalSeconds

    ClockCueList(AktTime, PRJ, FadeMath)      'Berechung der Startliste auslösen
    Dim SendSyncPacket As Boolean = False     'Ist >true< wenn erstes zusenden der sync Funktion, z.B. sekunden berechnung!
    ' A sync frame re-queues every function regardless of _OldData; e.g. OldSecond 8.5, AktTime
    ' 10.0 gives a gap of 1.5 > 1, so sync fires and OldSecond becomes 10.0. This happens about
    ' once a second, on backward jumps and at time 0.
    If Math.Abs(AktTime - OldSecond) > 1 Or AktTime = 0 Then OldSecond = AktTime : SendSyncPacket = True
    Dim LokalChannelList As TChannelList = ChannelList
    Dim LokalFadeMath As TFadeMath = FadeMath
    ReDim _OutputDMXValue(65535)
    Dim MaxPatchAdr As Integer = 0
    FadeMath.ResetUsedChaser()
    ReDim Output3DbyUID(65536)
    mLastUniv = 0
    _SendData = Nothing
    ' Slots start as Nothing and are created on first use at the fixture's DMXLine, so universes
    ' without fixtures stay Nothing in the result.
    ReDim _SendData(127)
    Dim SelectedUID As Integer = 0
    Dim IsFirst As Boolean = True
    FadeMath.Programmer_ResetHasChannelToStore()
    For Each Obj As Object In ChannelList.AllObjects
      If TypeOf Obj Is TFixture Then
        Dim Fx As TFixture = CType(Obj, TFixture)
        Fx.TempInScene = False
        If Fx.DMXLine > LastUniverse Then LastUniverse = Fx.DMXLine
        Dim FixtureIsActive As Boolean = True
        IsFirst = True
        ' Updates Temp_ACDMaster on this fixture's functions before their values are read below.
        ComputeACD(Fx, PRJ, ChannelList, AktTime) 'Compute ACD!
        If FixtureIsActive Then
          For Each Para As TParameter In Fx.Parameters
            For Each Func As TFunction In Para.Functions
              Dim DMXadress As DMXAddress = ChannelList.GetDMXAddress(Func.UID)
              ' Unpatched fixtures read input from address 0.
              If Fx.UnpachedFixture Then DMXadress = New DMXAddress(0)

              If LokalFadeMath.Programmer_GetChannel(Func.UID) IsNot Nothing Then Fx.TempInScene = True 'Fixture in Scene Markieren

              Dim tmpUID As Integer = Func.UID
              Dim LongDMXValue As Integer = FadeMath.GetValue(AktTime, Func).AfterFXValue                                         'Get Value from Fademath
              ' UIDs 65500 and above skip the whole DMX path and only feed the 3D camera buffer.
              If Func.UID >= 65500 Then 'Nur für 3D Camera Data
                Dim NewPhase As Single = FadeMath.GetValue(AktTime, Func).Phase
                If NewPhase <> 0 Then
                  Dim NewPhaseBuffer() As Byte = BitConverter.GetBytes(NewPhase)
                  v3DCameraUIDBuffer(Func.UID + 0) = NewPhaseBuffer(0)
                  v3DCameraUIDBuffer(Func.UID + 1) = NewPhaseBuffer(1)
                  v3DCameraUIDBuffer(Func.UID + 2) = NewPhaseBuffer(2)
                  v3DCameraUIDBuffer(Func.UID + 3) = NewPhaseBuffer(3)
                End If
              Else 'DMX Encoder
                'Add Input Value
                Dim tmp1 As Byte = 0
                ' Handlers may raise tmp1; live input is merged highest-takes-precedence with the
                ' fade value below.
                RaiseEvent GetInputData(DMXadress, tmp1)

                Dim tmp2 As Byte = 0
                If Func.ChannelFine > 0 Then
                  ' Fine address as one linear number; e.g. DMXAddress 10, DMXLine 1, ChannelFine
                  ' 2 gives 10 + 512 + 2 - 1 = 523.
                  Dim DMXadressFine As DMXAddress = New DMXAddress(Fx.DMXAddress + (Fx.DMXLine * 512) + Func.ChannelFine - 1)
                  RaiseEvent GetInputData(DMXadressFine, tmp2)
                End If
                ' Coarse and fine bytes form a 16-bit value; e.g. 128 and 64 give 32832.
                Dim Value As Integer = (CInt(tmp1) * 256) + tmp2
                If Value > LongDMXValue Then LongDMXValue = Value
                'Add Stream Data
                Dim tmp3 As Integer = InsertStreamDataVideo(DMXadress)
                Dim tmp4 As Integer = 0
                If Func.ChannelFine > 0 Then
                  Dim DMXadressFine As DMXAddress = New DMXAddress(Fx.DMXAddress + (Fx.DMXLine * 512) + Func.ChannelFine - 1)
                  tmp4 = InsertStreamDataVideo(DMXadressFine)
                End If
                Dim Value2 As Integer = (CInt(tmp3) * 256) + tmp4
                If Value2 > LongDMXValue Then LongDMXValue = Value2
                ' Limits changes to one per MaxPulseTime. With MaxPulseTime 0.5 and a change taken
                ' at 10.0, frames up to 10.5 repeat Temp_LastValue. At 10.5 the new value passes
                ' and the timer restarts.
                If Func.MaxPulseTime > 0 Then
                  If AktTime - Func.Temp_LastChangeTime < Func.MaxPulseTime Then
                    LongDMXValue = Func.Temp_LastValue
                  Else
                    Func.Temp_LastChangeTime = AktTime
                  End If
                End If
                ' Clamp to the 16-bit range before any curve, because the curves index by a byte.
                If LongDMXValue < 0 Then LongDMXValue = 0
                If LongDMXValue > 65535 Then LongDMXValue = 65535
                Func.Temp_LastValue = LongDMXValue
                If Func.PreProfile IsNot Nothing Then 'Curve?
                  ' The curve remaps only the high byte and keeps the low byte; e.g. 32832 splits
                  ' into 128 and 64, and 128 is looked up in the curve.
                  Dim PreHigh As Integer = Int(LongDMXValue / 256)
                  Dim PreLow As Integer = LongDMXValue - (PreHigh * 256)
                  PreHigh = Func.PreProfile.GetValue(CByte(PreHigh))
                  LongDMXValue = (PreHigh * 256) + PreLow
                End If
                If Func.Invert Then LongDMXValue = 65535 - LongDMXValue
                ' Each active master scales the value proportionally. VirtualMaster / 255 times
                ' the grand-master term is converted to a byte, expanded to 16 bits, and
                ' multiplied by value / 65535. E.g. full value with a factor of 128 gives 32896.
                ' Masters apply one after another, so they multiply.
                If Func.Master1 > 0 Then LongDMXValue = ((LongDMXValue / 65535) * DMXToLongDMX(ChannelList.VirtualMaster(Func.Master1) / 255 * ChannelList(ChannelList.VirtualMasterOnGrandMasterID(Func.Master1))))
                If Func.Master2 > 0 Then LongDMXValue = ((LongDMXValue / 65535) * DMXToLongDMX(ChannelList.VirtualMaster(Func.Master2) / 255 * ChannelList(ChannelList.VirtualMasterOnGrandMasterID(Func.Master2))))
                If Func.Master3 > 0 Then LongDMXValue = ((LongDMXValue / 65535) * DMXToLongDMX(ChannelList.VirtualMaster(Func.Master3) / 255 * ChannelList(ChannelList.VirtualMasterOnGrandMasterID(Func.Master3))))
                If Func.Master4 > 0 Then LongDMXValue = ((LongDMXValue / 65535) * DMXToLongDMX(ChannelList.VirtualMaster(Func.Master4) / 255 * ChannelList(ChannelList.VirtualMasterOnGrandMasterID(Func.Master4))))
                If Func.Master5 > 0 Then LongDMXValue = ((LongDMXValue / 65535) * DMXToLongDMX(ChannelList.VirtualMaster(Func.Master5) / 255 * ChannelList(ChannelList.VirtualMasterOnGrandMasterID(Func.Master5))))
                If Func.Master6 > 0 Then LongDMXValue = ((LongDMXValue / 65535) * DMXToLongDMX(ChannelList.VirtualMaster(Func.Master6) / 255 * ChannelList(ChannelList.VirtualMasterOnGrandMasterID(Func.Master6))))
                If Func.Master7 > 0 Then LongDMXValue = ((LongDMXValue / 65535) * DMXToLongDMX(ChannelList.VirtualMaster(Func.Master7) / 255 * ChannelList(ChannelList.VirtualMasterOnGrandMasterID(Func.Master7))))
                If Func.Master8 > 0 Then LongDMXValue = ((LongDMXValue / 65535) * DMXToLongDMX(ChannelList.VirtualMaster(Func.Master8) / 255 * ChannelList(ChannelList.VirtualMasterOnGrandMasterID(Func.Master8))))
                If Func.Master9 > 0 Then LongDMXValue = ((LongDMXValue / 65535) * DMXToLongDMX(ChannelList.VirtualMaster(Func.Master9) / 255 * ChannelList(ChannelList.VirtualMasterOnGrandMasterID(Func.Master9))))
                If Func.Master10 > 0 Then LongDMXValue = ((LongDMXValue / 65535) * DMXToLongDMX(ChannelList.VirtualMaster(Func.Master10) / 255 * ChannelList(ChannelList.VirtualMasterOnGrandMasterID(Func.Master10))))
                ' Edge detection against the switchpoint: switching on records the start time
                ' shifted by PrevTime, switching off records the stop time; ComputeACD ramps
                ' dependent channels from these times.
                If Func.FunctionType = TFunctionTypes.Valve OrElse Func.FunctionType = TFunctionTypes.Power OrElse Func.FunctionType = TFunctionTypes.OnOff Then
                  If LongDMXValue >= DMXToLongDMX(Func.ALC_Switchpoint) AndAlso Not Func.Temp_ValveIsOn Then
                    Func.Temp_ValveIsOn = True
                    Func.Temp_ValveStartTime = AktTime + Func.PrevTime
                  ElseIf LongDMXValue < DMXToLongDMX(Func.ALC_Switchpoint) AndAlso Func.Temp_ValveIsOn Then
                    Func.Temp_ValveIsOn = False
                    Func.Temp_ValveStopTime = AktTime
                  End If
                End If
                ' The first preset whose DefaultValue the byte value reaches wins, so preset order
                ' matters. A plain preset that is already running stops the search; otherwise the
                ' running pattern is stopped and the new one started. A ControlByBits preset
                ' starts its pattern without stopping the previous one.
                If Func.FunctionType = TFunctionTypes.Pattern AndAlso LongDMXValue >= 0 Then
                  If Fx.FixType <> TFixtureType.ControlDevice Then
                    Dim DMXValue As Integer = LongDMXToDMX(LongDMXValue)
                    For Each PRESET As TPreset In Func.Presets
                      If DMXValue >= PRESET.DefaultValue AndAlso Not PRESET.ControlByBits Then
                        If PRESET.AggSceneGUID = Func.Temp_LastStartPatternGUID Then Exit For
                        If Func.Temp_LastStartPatternGUID <> "" Then ExecutePatternScene(PRJ, ChannelList, FadeMath, AktTime, Func.Temp_LastStartPatternGUID, Fx.AggregatGUID, True)
                        ExecutePatternScene(PRJ, ChannelList, FadeMath, AktTime, PRESET.AggSceneGUID, Fx.AggregatGUID, False)
                        Func.Temp_LastStartPatternGUID = PRESET.AggSceneGUID
                        Exit For
                      ElseIf DMXValue >= PRESET.DefaultValue AndAlso PRESET.ControlByBits Then
                        If PRESET.AggSceneGUID <> Func.Temp_LastStartPatternGUID Then
                          ExecutePatternScene(PRJ, ChannelList, FadeMath, AktTime, PRESET.AggSceneGUID, Fx.AggregatGUID, False)
                          Func.Temp_LastStartPatternGUID = PRESET.AggSceneGUID
                          Exit For
                        End If
                      End If
                    Next
                  Else 'ControlDevice Pattern
                    ' Control devices run normal scenes from the scene library, with the scene's
                    ' own in-fade and delay, instead of aggregate patterns.
                    For Each PRESET As TPreset In Func.Presets
                      Dim DMXValue As Integer = LongDMXToDMX(LongDMXValue)
                      If DMXValue >= PRESET.DefaultValue AndAlso PRESET.ControlByBits AndAlso PRESET.AggSceneGUID <> Func.Temp_LastStartPatternGUID AndAlso PRESET.AggSceneGUID <> "" Then
                        Dim Scene As TScene = FindScene(PRJ, PRESET.AggSceneGUID)
                        If Scene IsNot Nothing Then FadeMath.Scene_Execute("CONTROLDEVICE", ChannelList, AktTime, Scene, New TBlockTiming(Scene.InFadeTime, Scene.InDelayTime, False, 0, 0, 0, 0, 0), New TFadeOptions, False, 0) : Func.Temp_LastStartPatternGUID = PRESET.AggSceneGUID : Exit For
                      End If
                    Next
                  End If
                End If
                ' Temp_ACDMaster is a percentage; e.g. 40000 at 50 gives 20000.
                If Func.Temp_ACDEnabled AndAlso PRJ.States.ALC_Enabled Then LongDMXValue = Int(LongDMXValue / 100 * Func.Temp_ACDMaster)
                ' A bypass channel is the opposite of the first valve in the same parameter: 0
                ' when that valve outputs anything, full otherwise.
                If Func.FunctionType = TFunctionTypes.Bypass AndAlso PRJ.States.BypassControl Then
                  Dim ShutterValue As Integer = 0
                  For Each Func2 As TFunction In Para.Functions
                    If Func2.FunctionType = TFunctionTypes.Valve Then ShutterValue = _OutputPostTransform(Func2.UID) : Exit For
                  Next
                  If ShutterValue > 0 Then LongDMXValue = 0 Else LongDMXValue = 65535
                End If
                'Create OutputstringenNative
                Dim DMXValueFaderTransforms As Integer = LongDMXValue
                Dim DMXValueWithOutCurve As Integer = LongDMXValue
                If Func.PostProfile IsNot Nothing Then
                  Dim PostHigh As Integer = Int(DMXValueFaderTransforms / 256)
                  Dim PostLow As Integer = DMXValueFaderTransforms - (PostHigh * 256)
                  PostHigh = Func.PostProfile.GetValue(CByte(PostHigh))
                  DMXValueFaderTransforms = (PostHigh * 256) + PostLow
                End If
                If Func.SimulationProfile IsNot Nothing Then
                  Dim SimHigh As Integer = Int(DMXValueWithOutCurve / 256)
                  Dim SimLow As Integer = DMXValueWithOutCurve - (SimHigh * 256)
                  SimHigh = Func.SimulationProfile.GetValue(CByte(SimHigh))
                  DMXValueWithOutCurve = (SimHigh * 256) + SimLow
                End If
                ' With HighLightedIndex 0 every fixture is checked; otherwise only a selected
                ' fixture whose SelectionIndex matches, and unselected fixtures compare as 0.
                If Not CreateWecsStream Then
                  If PRJ.States.HighLightedIndex = 0 Then
                    DMXValueFaderTransforms = CheckHighLight(PRJ, ChannelList, FadeMath, Func, DMXValueFaderTransforms)
                    DMXValueWithOutCurve = CheckHighLight(PRJ, ChannelList, FadeMath, Func, DMXValueWithOutCurve)
                  Else
                    If Fx.Selected Then SelectedUID = Fx.SelectionIndex Else SelectedUID = 0
                    If PRJ.States.HighLightedIndex = SelectedUID Then
                      DMXValueFaderTransforms = CheckHighLight(PRJ, ChannelList, FadeMath, Func, DMXValueFaderTransforms)
                      DMXValueWithOutCurve = CheckHighLight(PRJ, ChannelList, FadeMath, Func, DMXValueWithOutCurve)
                    End If
                  End If
                End If
                Dim DimmerWithFXMIX As Integer = 0
                'Wenn Dimmer Node, dann Wassersäulenmodulator berechnen!
                If Not CreateWecsStream Then
                  ' Two percentage scalings in turn; e.g. 40000 at offset 50 gives 20000, and
                  ' 20000 at master 80 gives 16000.
                  DimmerWithFXMIX = Int(DMXValueFaderTransforms / 100.0F * Func.FountainHeightOffset)
                  DimmerWithFXMIX = Int(DimmerWithFXMIX / 100.0F * Func.FountainHeightOffsetMaster)
                Else
                  DimmerWithFXMIX = DMXValueFaderTransforms
                End If
                ' Split into high and low bytes for the simulation and output copies.
                Dim DMXValueForSimulationHighByte As Byte = Int(DMXValueWithOutCurve / 256)
                Dim DMXValueForSimulationLowByte As Byte = DMXValueWithOutCurve - (DMXValueForSimulationHighByte * 256)
                Dim FX2DMXValueHighByte As Byte = Int(DimmerWithFXMIX / 256)
                Dim FX2DMXValueLowByte As Byte = DimmerWithFXMIX - (FX2DMXValueHighByte * 256)
                _OutputPostTransform(tmpUID) = DMXValueFaderTransforms
                _OutputDMXValue(tmpUID) = FX2DMXValueHighByte
                Dim SimulatioValueMSB As Byte = DMXValueForSimulationHighByte
                Dim SimulatioValueLSB As Byte = DMXValueForSimulationLowByte
                ' The two lines cancel the output inversion or add one, so the simulation value
                ' ends up inverted exactly when InvertInSimulation is set.
                If Func.Invert AndAlso Not Func.InvertInSimulation Then SimulatioValueMSB = 255 - SimulatioValueMSB : SimulatioValueLSB = 255 - SimulatioValueLSB
                If Not Func.Invert AndAlso Func.InvertInSimulation Then SimulatioValueMSB = 255 - SimulatioValueMSB : SimulatioValueLSB = 255 - SimulatioValueLSB
                If Create3DData Then Output3DbyUID(Func.UID) = SimulatioValueMSB
                If Func.UID_Fine > 0 Then Output3DbyUID(Func.UID_Fine) = SimulatioValueLSB
                If _SendData(Fx.DMXLine) Is Nothing Then
                  _SendData(Fx.DMXLine) = New tpByteArray
                  ReDim _SendData(Fx.DMXLine).DMXData(512)
                End If
                ' Change detection compares the value before post curve, highlight and fountain
                ' scaling. Each queued entry is the 4-byte UID followed by the simulation high
                ' byte.
                If LongDMXValue <> _OldData(Func.UID) OrElse SendSyncPacket Then
                  _OldData(Func.UID) = LongDMXValue
                  If Func.Channel > 0 Then
                    _SendData(Fx.DMXLine).SendBytes.AddRange(BitConverter.GetBytes(Func.UID))
                    _SendData(Fx.DMXLine).SendBytes.Add(SimulatioValueMSB)
                  End If
                End If
                If Not Fx.UnpachedFixture Then
                  ' Channel within the fixture's universe; e.g. start address 10 and Channel 3
                  ' give channel 12.
                  Dim DMXadress2 As New DMXAddress(Fx.DMXLine, (Fx.DMXAddress - 1) + Func.Channel)
                  Dim DMXadressFine2 As New DMXAddress(Fx.DMXLine, (Fx.DMXAddress - 1) + Func.ChannelFine)

                  'Maximale Adresse finden
                  If DMXadress2.LongDMXAddress > MaxPatchAdr Then MaxPatchAdr = DMXadress2.LongDMXAddress
                  If DMXadressFine2.LongDMXAddress > MaxPatchAdr Then MaxPatchAdr = DMXadressFine2.LongDMXAddress
                  'Adressing & Faderwerte erstellen
                  If Not Fx.UnpachedFixture AndAlso Func.Channel > 0 Then _OutputByAddress(DMXadress2.LongDMXAddress) = FX2DMXValueHighByte
                  If Not Fx.UnpachedFixture AndAlso Func.ChannelFine > 0 Then _OutputByAddress(DMXadressFine2.LongDMXAddress) = FX2DMXValueLowByte

                  If DMXadress2.DMXLine > mLastUniv Then mLastUniv = DMXadress2.DMXLine
                  If Func.Channel > 0 And Not Fx.UnpachedFixture Then _SendData(DMXadress2.DMXLine).DMXData(DMXadress2.DMXChannel) = FX2DMXValueHighByte : _SendData(DMXadress2.DMXLine).UniverseUsed = True
                  If Func.ChannelFine > 0 And Not Fx.UnpachedFixture Then _SendData(DMXadressFine2.DMXLine).DMXData(DMXadressFine2.DMXChannel) = FX2DMXValueLowByte : _SendData(DMXadressFine2.DMXLine).UniverseUsed = True
                  ' The output byte is also written to the Modbus point of whatever function is
                  ' patched at the coarse address.
                  If WriteAndReadModbusData Then
                    Dim GeneralFunc As TFunction = ChannelList.PFunction(DMXadress2)
                    If GeneralFunc IsNot Nothing And Not Fx.UnpachedFixture Then
                      PRJ.ModbusIO.Write(GeneralFunc.UID, FX2DMXValueHighByte)
                    End If
                  End If
                End If
              End If
            Next
          Next
        End If
      End If
    Next
    ' The 3D buffer is only handed to the native library when both flags are set.
    If Send3DOverDLL AndAlso Create3DData Then SetBuffer(Output3DbyUID)
    retLastUniverse = mLastUniv
    FadeMath.Programmer_UpdateChannelsToStore()
    FadeMath.RemoveNotUsedChaser()

    _OutputByAddress = _OutputByAddress

    ' Modbus inputs are copied into _InputByAddress at their destination addresses after all
    ' outputs are written.
    If WriteAndReadModbusData AndAlso Not CreateWecsStream Then
      For Each MIOch As Modbus.TModbusInputChannel In PRJ.ModbusIO.Inputs
        Dim DestPatchAdr As New DMXAddress(MIOch.DestDMXLine, MIOch.DestDMXChan)
        _InputByAddress(DestPatchAdr.LongDMXAddress) = PRJ.ModbusIO.Read(DestPatchAdr)
      Next
    End If
    '*****************************************************************************************************
    Dim TestDate2 As Date = Now : Dim Ttm2 As TimeSpan = New TimeSpan(TestDate2.Ticks) : Dim TestEnd As Double = Ttm2.TotalSeconds
    Dim TestDiff As Double = TestEnd - TestStart
    TestTime1 = TestTime1 + TestDiff
    TestCount = TestCount + 1
    ' Average frame time in seconds over 100 frames; e.g. 0.5 s in total gives 0.005.
    If TestCount >= 100 Then _FrameTime = TestTime1 / 100 : TestCount = 0 : TestTime1 = 0 : TestDiff = 0
    '*****************************************************************************************************
    Output3DbyUID = Nothing
    Return _SendData
  End Function
  ''' <summary>
  ''' Threaded path: splits AllObjects into ThreadCount contiguous ranges, has the worker transforms
  ''' compute them, waits for all of them, then merges their change packets.
  ''' </summary>
  Private Function Transforming_Mode2(ByVal AktTime As Double, ByVal PRJ As TProject, ByVal ChannelList As TChannelList, ByVal FadeMath As TFadeMath, ByRef retLastUniverse As Integer, _
                         ByVal Create3DData As Boolean, ByVal Send3DOverDLL As Boolean, ByVal WriteAndReadModbusData As Boolean, ByVal CreateWecsStream As Boolean) As tpByteArray()
    ClockCueList(AktTime, PRJ, FadeMath)
    FadeMath.ResetUsedChaser()
    FadeMath.Programmer_ResetHasChannelToStore()
    Dim Listcount As Integer = ChannelList.AllObjects.Count
    ' Per-thread share, rounded up; e.g. 10 objects over 4 threads gives 3.
    Dim PerThreadCount As Single = Math.Ceiling(Listcount / ThreadCount)
    ReDim _OutputDMXValue(65535)
    ReDim Output3DbyUID(65536)
    _SendData = Nothing
    ReDim _SendData(127)
    ' Unlike the single-threaded path, every universe slot is created up front.
    For i As Integer = 0 To 127
      _SendData(i) = New tpByteArray
      ReDim _SendData(i).DMXData(512)
    Next
    Dim ThreadCounter, StartPoint, EndPoint, ObjectCount As Integer
    ' Workers are created only once and keep the FadeMath, ChannelList and project of the first
    ' threaded call; later calls only refresh ObjectList.
    If ThreadList Is Nothing Then
      ThreadList = New List(Of TChannelThreads)
      For i As Integer = 0 To ThreadCount - 1
        Dim Thread As New TChannelThreads(Me)
        Thread.CTransform.FadeMath = FadeMath
        Thread.CTransform.ChannelList = ChannelList
        Thread.CTransform.PRJ = PRJ
        Thread.CTransform.IsServer = _IsServer
        ThreadList.Add(Thread)
      Next
    End If
    StartPoint = 0
    For ThreadIdx As Integer = 0 To ThreadCount - 1
      ThreadList(ThreadIdx).CTransform.ObjectList = ChannelList.AllObjects
      ' With 10 objects and a share of 3 this gives ranges 0..3, 4..6 and 7..9; the fourth worker
      ' gets a count of 0 and is not started.
      EndPoint = CInt(ThreadIdx * PerThreadCount + PerThreadCount)
      If EndPoint > Listcount - 1 Then EndPoint = Listcount - 1
      ObjectCount = EndPoint - StartPoint + 1
      If ObjectCount > 0 Then
        If StartPoint + ObjectCount > ChannelList.AllObjects.Count Then ObjectCount = ChannelList.AllObjects.Count - StartPoint
        ThreadList(ThreadIdx).CTransform.Begin(AktTime, StartPoint, StartPoint + ObjectCount - 1)
        StartPoint = StartPoint + ObjectCount
      End If
    Next

    '*****************************************************************************************************
    Dim TestTime3, TestTime4, TestTime5 As Double
    TestTime3 = Watch.ElapsedMilliseconds
    Dim IfReady As Boolean
    ' Polls every 1 ms until each worker with a non-empty ObjectList reports IsReady.
    Do
      'Test of all threads ready
      IfReady = True
      For Each Thread As TChannelThreads In ThreadList
        If Thread.CTransform.ObjectList.Count > 0 And Not Thread.CTransform.IsReady Then IfReady = False
      Next
      If IfReady Then Exit Do
      System.Threading.Thread.Sleep(1)
    Loop
    TestTime4 = Watch.ElapsedMilliseconds
    TestTime5 = TestTime4 - TestTime3
    ' Only the change packets (SendBytes) are copied into each universe slot, appended in worker
    ' order.
    For i As Integer = 0 To 127
      For ThreadIdx As Integer = 0 To ThreadCount - 1
        If ThreadList(ThreadIdx).CTransform.IsReady AndAlso Not ThreadList(ThreadIdx).CTransform._SendData(i) Is Nothing Then
          _SendData(i).SendBytes.AddRange(ThreadList(ThreadIdx).CTransform._SendData(i).SendBytes)
        End If
      Next
    Next
    If Send3DOverDLL AndAlso Create3DData Then SetBuffer(Output3DbyUID)
    ' mLastUniv is not reset in this path, so it returns the highest universe recorded since its
    ' last reset.
    retLastUniverse = mLastUniv
    FadeMath.RemoveNotUsedChaser()

    ' Unlike the single-threaded path, Modbus inputs are read here even when a stream is being
    ' created.
    If WriteAndReadModbusData Then
      For Each MIOch As Modbus.TModbusInputChannel In PRJ.ModbusIO.Inputs
        Dim DestPatchAdr As New DMXAddress(MIOch.DestDMXLine, MIOch.DestDMXChan)
        _InputByAddress(DestPatchAdr.LongDMXAddress) = PRJ.ModbusIO.Read(DestPatchAdr)
      Next
    End If

    FadeMath.Programmer_UpdateChannelsToStore()
    Output3DbyUID = Nothing
    Return _SendData
  End Function

End Class
