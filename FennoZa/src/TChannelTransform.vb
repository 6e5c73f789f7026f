''' <summary>
''' Computes final channel values for the fixtures ObjectList(_StartIndex) through
''' ObjectList(_EndIndex) at one show time and writes them into output buffers owned by the parent
''' TTransformer. A caller assigns FadeMath, ChannelList, PRJ and ObjectList, then calls Begin with
''' the time and index range, which raises Restart. Compute (or ComputeX) sees the flag, runs one
''' pass, sets IsReady, then polls every millisecond for the next Restart until ExitThread is set.
''' Each function's 16-bit value goes from the fade engine through input and stream merging (highest
''' wins), pulse holding, clamping, profiles, inversion, masters, ALC, bypass and highlight, and is
''' then split into coarse and fine bytes. The pass keeps per-function state on the TFunction
''' objects (last value, valve times, active pattern) and appends a UID-plus-byte record to
''' _SendData for changed functions that have a coarse channel; ComputeX follows the same pipeline
''' without Compute's phase-offset branch and periodic full resend.
''' </summary>
Public Class TChannelTransform
    ''' <summary>
    ''' FadeMath, ChannelList and PRJ are not set by the constructor. They must be assigned before
    ''' Compute or ComputeX runs, because the first step reads PRJ.mAnzUniv and the pass calls into
    ''' all three.
    ''' </summary>
    Friend FadeMath As TFadeMath
    Friend ChannelList As TChannelList
    Friend PRJ As TProject
    ''' <summary>
    ''' Receives every result of a pass: _OutputByAddress, _OutputPostTransform, _OutputDMXValue,
    ''' _OldData, Output3DbyUID and its own per-universe _SendData frames all belong to the parent.
    ''' </summary>
    Private PARENT As TTransformer
    ''' <summary>
    ''' Show time for the pending pass. Only Begin sets it. The pass uses it for fade lookups, pulse
    ''' holding, valve edge times, pattern starts and the periodic resend check.
    ''' </summary>
    Private AktTime As Double
    ''' <summary>
    ''' Begin sets this flag and a pass clears it before processing, so a Begin that arrives while a
    ''' pass is running makes the waiting loop start one more pass afterwards.
    ''' </summary>
    Private Restart As Boolean = False
    ''' <summary>
    ''' Set False at the start of each loop pass and True once the fixture range has been processed.
    ''' IsReady exposes it to callers that poll for completion.
    ''' </summary>
    Private _IsReady As Boolean = False
    ''' <summary>
    ''' Only entries that are TFixture are processed; anything else in the range is skipped. Both
    ''' range bounds must be valid List indices, or the indexer throws.
    ''' </summary>
    Public ObjectList As New List(Of Object)
    ''' <summary>
    ''' When True, the pass skips stream-playback merging, pattern triggering and highlight
    ''' handling; everything else still runs.
    ''' </summary>
    Public IsServer As Boolean = False
    ''' <summary>
    ''' Checked only in the waiting loop between passes, so setting it never interrupts a pass
    ''' already running; the method returns at the next poll.
    ''' </summary>
    Public ExitThread As Boolean = False

    ''' <summary>
    ''' Inclusive bounds into ObjectList: a range of 5 to 9 processes five entries.
    ''' </summary>
    Private _StartIndex As Integer
    Private _EndIndex As Integer
    ''' <summary>
    ''' Used only by Compute: the AktTime of the last pass that forced a full resend of change
    ''' records.
    ''' </summary>
    Private LastFrameTime As Double

    ''' <summary>
    ''' Per-universe change records, indexed by fixture DMXLine and rebuilt at each loop pass. Each
    ''' record is the 4 bytes of BitConverter.GetBytes(UID) followed by one value byte, so n changed
    ''' functions on a line give 5n bytes.
    ''' </summary>
    Friend _SendData() As TTransformer.tpByteArray

    ''' <summary>
    ''' Only stores the parent; the remaining collaborators are assigned afterwards through the
    ''' Friend fields.
    ''' </summary>
    Public Sub New(ByVal _Parent As TTransformer)
        PARENT = _Parent
    End Sub

    ''' <summary>
    ''' Publishes a new job for the waiting loop. Time and range are stored first, then Restart is
    ''' raised, so the loop finds the new values when it reacts. No computing happens on the
    ''' caller's thread.
    ''' </summary>
    Public Sub Begin(ByVal CurrentTime As Double, ByVal StartIndex As Integer, ByVal EndIndex As Integer)
        AktTime = CurrentTime
        _StartIndex = StartIndex
        _EndIndex = EndIndex
        _IsReady = False
        Restart = True
    End Sub

    ''' <summary>
    ''' Callers can poll this after Begin. It turns True only when a pass has finished writing all
    ''' outputs and _SendData.
    ''' </summary>
    ReadOnly Property IsReady As Boolean
        Get
            Return _IsReady
        End Get
    End Property

    ''' <summary>
    ''' Never returns on its own. After each pass it waits in a 1 ms polling loop and either jumps
    ''' back to Laber1 on Restart or exits when ExitThread is set.
    ''' </summary>
    Public Sub Compute()
Laber1:
        ' Target of the GoTo in the waiting loop. Each new pass re-enters here, so buffers are
        ' reset before the Restart check.
        _IsReady = False

        ' ReDim without Preserve allocates a new array with slots 0..PRJ.mAnzUniv, so every
        ' fixture's DMXLine must be within that range. The previous pass's records are no longer
        ' reachable through _SendData.
        ReDim _SendData(PRJ.mAnzUniv)
        For i As Integer = 0 To PRJ.mAnzUniv
            _SendData(i) = New TTransformer.tpByteArray
            _SendData(i).SendBytes = New List(Of Byte)
        Next
        ' If the method is entered without a pending Restart, nothing is processed: _SendData
        ' stays empty and IsReady still becomes True.
        If Restart Then
            Restart = False

            Dim mHighestAddress As Integer = 0
            Dim SelectionIndex As Integer = 0
            Dim A As Boolean = False
            ' Forces a full resend roughly every 0.5 of show time, and also after any jump in
            ' time. With LastFrameTime 10.0 and AktTime 10.6, A becomes True and LastFrameTime
            ' becomes 10.6; a pass at 10.64 then leaves A False.
            If Math.Abs(AktTime - LastFrameTime) > 0.5 Then
                LastFrameTime = AktTime
                A = True
            End If

            ' Inclusive range; fixtures outside it are left to whatever else processes them and
            ' keep their previous outputs.
            For X As Integer = _StartIndex To _EndIndex
                Dim CC As Object = ObjectList(X)
                If TypeOf (CC) Is TFixture Then
                    Dim F As TFixture = CType(CC, TFixture)
                    ' Cleared for every fixture and set again below if any of its functions
                    ' currently has a programmer channel.
                    F.TempInScene = False

                    ' mLastUniv only grows here, so it holds the highest universe any processed
                    ' fixture has used since it was last reset elsewhere.
                    If F.DMXLine > PARENT.mLastUniv Then PARENT.mLastUniv = F.DMXLine

                    ' Runs once per fixture before its functions, so whatever per-function ACD
                    ' state it updates is current when the ALC step reads Temp_ACDEnabled and
                    ' Temp_ACDMaster.
                    PARENT.ComputeACD(F, PRJ, ChannelList, AktTime)


                    For Each P As TParameter In F.Parameters
                        For Each FU As TFunction In P.Functions
                            ' The coarse input and stream address comes from the channel list. An
                            ' unpatched fixture uses DMXAddress(0) instead, while fine addresses
                            ' below are still computed from the fixture's own fields.
                            Dim Adr As DMXAddress = ChannelList.GetDMXAddress(FU.UID)
                            If F.UnpachedFixture Then Adr = New DMXAddress(0)
                            If FadeMath.Programmer_GetChannel(FU.UID) IsNot Nothing Then F.TempInScene = True 'Enthelt eine aktive Scene


                            Dim UID As Integer = FU.UID
                            'Wert holen:

                            Dim iOutput As Integer = FadeMath.GetValue(AktTime, FU).AfterFXValue

                            ' Functions at or above this UID skip the whole DMX pipeline below.
                            ' They produce no channel output, change record or stored last value;
                            ' only their phase is published.
                            If FU.UID >= 65500 Then 'Der Wert ist ein Phasen-Offset
                                Dim Tmp As Single = FadeMath.GetValue(AktTime, FU).Phase
                                If Not Tmp = 0 Then
                                    ' GetBytes on a Single gives 4 bytes in machine byte order.
                                    ' They go into four consecutive Output3DbyUID slots starting
                                    ' at the function's UID, and a zero phase leaves those slots
                                    ' unchanged.
                                    Dim Bytes() As Byte = BitConverter.GetBytes(Tmp)
                                    PARENT.Output3DbyUID(FU.UID + 0) = Bytes(0)
                                    PARENT.Output3DbyUID(FU.UID + 1) = Bytes(1)
                                    PARENT.Output3DbyUID(FU.UID + 2) = Bytes(2)
                                    PARENT.Output3DbyUID(FU.UID + 3) = Bytes(3)
                                End If

                            Else
                                'Input Verarbeiten
                                Dim H As Byte = 0
                                ' H and L start at 0 and are combined as H*256+L, and the merge is
                                ' highest-wins. An input of H=128, L=0 gives 32768, which replaces
                                ' a fade value of 20000 but not one of 40000.
                                PARENT.RAISE_GetInputData(Adr, H)

                                Dim L As Byte = 0
                                If FU.ChannelFine > 0 Then
                                    ' Linear address of 512 channels per line. DMXLine 1,
                                    ' DMXAddress 10 and ChannelFine 2 give 10 + 512 + 2 - 1 = 523.
                                    Dim IOAddressLFine As Integer = F.DMXAddress + (F.DMXLine * 512) + FU.ChannelFine - 1
                                    Dim AdrLFine As New DMXAddress(IOAddressLFine)
                                    PARENT.RAISE_GetInputData(AdrLFine, L)
                                End If
                                Dim IO As Integer = H * 256 + L
                                If IO > iOutput Then iOutput = IO

                                ' Stream data is merged the same highest-wins way as input, so a
                                ' stream can only raise a channel, never lower it.
                                If Not IsServer Then
                                    'Stream-Playbacks wieder einfügen:
                                    Dim StreamH As Integer = PARENT.InsertStreamDataVideo(Adr)

                                    Dim StreamL As Integer = 0
                                    If FU.ChannelFine > 0 Then
                                        Dim StreamIOAddressLFine As Integer = F.DMXAddress + (F.DMXLine * 512) + FU.ChannelFine - 1
                                        Dim StreamAdrLFine As New DMXAddress(StreamIOAddressLFine)
                                        StreamL = PARENT.InsertStreamDataVideo(StreamAdrLFine)
                                    End If
                                    Dim StreamIO As Integer = StreamH * 256 + StreamL
                                    If StreamIO > iOutput Then iOutput = StreamIO
                                End If

                                ' Holds the output for MaxPulseTime after each accepted sample.
                                ' With MaxPulseTime 0.2 and a last change at 10.0, a pass at 10.1
                                ' reuses Temp_LastValue, and a pass at 10.25 takes the new value
                                ' and moves the timestamp to 10.25 even if the value is unchanged.
                                If FU.MaxPulseTime > 0 Then
                                    If AktTime - FU.Temp_LastChangeTime < FU.MaxPulseTime Then
                                        iOutput = FU.Temp_LastValue
                                    Else
                                        FU.Temp_LastChangeTime = AktTime
                                    End If
                                End If

                                ' Clamped before storing, so Temp_LastValue, which the pulse hold
                                ' replays, is always within 0..65535.
                                If iOutput < 0 Then iOutput = 0
                                If iOutput > 65535 Then iOutput = 65535
                                ' Stored before profiles, inversion and masters, so a held pulse
                                ' replays the raw merged value and those later steps are applied
                                ' to it again.
                                FU.Temp_LastValue = iOutput

                                ' Only the coarse byte is remapped; the fine byte is kept. 32832
                                ' splits into 128 and 64, and if the profile maps 128 to 200 the
                                ' result is 200*256+64 = 51264.
                                If FU.PreProfile IsNot Nothing Then 'Kanal ist einem Profil zugewiesen
                                    Dim DMX_CH As Integer = Int(iOutput / 256)
                                    Dim DMX_Fine As Integer = iOutput - (DMX_CH * 256)
                                    DMX_CH = FU.PreProfile.GetValue(DMX_CH)
                                    iOutput = DMX_CH * 256 + DMX_Fine
                                End If

                                'Invert
                                If FU.Invert Then
                                    ' 1000 becomes 64535. Because this runs before the masters, a
                                    ' master at zero drives an inverted channel to 0, not to full.
                                    iOutput = 65535 - iOutput
                                End If

                                ' Each non-zero master slot scales the value in turn. The factor
                                ' is the virtual master value divided by 255, times the value of
                                ' that master's grand-master function, converted by DMXToLongDMX
                                ' and taken over 65535. The slots multiply together, and CInt
                                ' rounds after each one.
                                If FU.Master1 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master1) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master1)))))
                                If FU.Master2 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master2) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master2)))))
                                If FU.Master3 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master3) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master3)))))
                                If FU.Master4 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master4) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master4)))))
                                If FU.Master5 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master5) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master5)))))
                                If FU.Master6 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master6) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master6)))))
                                If FU.Master7 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master7) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master7)))))
                                If FU.Master8 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master8) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master8)))))
                                If FU.Master9 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master9) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master9)))))
                                If FU.Master10 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master10) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master10)))))


                                'Valve Zeiten ermitteln:
                                If FU.FunctionType = TFunctionTypes.Valve Or FU.FunctionType = TFunctionTypes.Power Or FU.FunctionType = TFunctionTypes.OnOff Then
                                    ' Edge detection against the switch point converted to the
                                    ' 16-bit scale. Temp_ValveIsOn makes each time stamp change
                                    ' only on a crossing, not on every pass above or below the
                                    ' point.
                                    If iOutput >= PARENT.DMXToLongDMX(FU.ALC_Switchpoint) And Not FU.Temp_ValveIsOn Then
                                        'Ventil öffnend:
                                        FU.Temp_ValveIsOn = True
                                        ' The open time is shifted forward by PrevTime, while the
                                        ' close time below is the plain AktTime.
                                        FU.Temp_ValveStartTime = AktTime + FU.PrevTime
                                    ElseIf iOutput < PARENT.DMXToLongDMX(FU.ALC_Switchpoint) And FU.Temp_ValveIsOn Then
                                        'Ventil schließend:
                                        FU.Temp_ValveIsOn = False
                                        FU.Temp_ValveStopTime = AktTime
                                    End If
                                End If

                                'PatternTrigger

                                If Not IsServer Then
                                    ' Pattern presets are matched against the 8-bit value from
                                    ' LongDMXToDMX, so only exact DefaultValue matches trigger.
                                    ' Temp_LastStartPatternGUID stops the same preset from being
                                    ' started again on every pass.
                                    If FU.FunctionType = TFunctionTypes.Pattern Then
                                        Dim LongDMXToDMX As Integer = PARENT.LongDMXToDMX(iOutput)

                                        'Elektro oder Control-Device?
                                        If F.FixType <> TFixtureType.ControlDevice Then
                                            'Elektro:
                                            For Each S As TPreset In FU.Presets
                                                ' A plain preset replaces the active pattern. The
                                                ' previous pattern is called with True before the
                                                ' new one starts with False, and the loop ends at
                                                ' the first match.
                                                If LongDMXToDMX = S.DefaultValue And S.ControlByBits = False Then
                                                    If S.AggSceneGUID = FU.Temp_LastStartPatternGUID Then Continue For
                                                    If FU.Temp_LastStartPatternGUID <> "" Then PARENT.ExecutePatternScene(PRJ, ChannelList, FadeMath, AktTime, FU.Temp_LastStartPatternGUID, F.AggregatGUID, True)
                                                    PARENT.ExecutePatternScene(PRJ, ChannelList, FadeMath, AktTime, S.AggSceneGUID, F.AggregatGUID, False)


                                                    FU.Temp_LastStartPatternGUID = S.AggSceneGUID
                                                    Exit For
                                                ElseIf LongDMXToDMX = S.DefaultValue And S.ControlByBits = True Then
                                                    If S.AggSceneGUID = FU.Temp_LastStartPatternGUID Then Continue For
                                                    If FU.Temp_LastStartPatternGUID <> S.AggSceneGUID Then
                                                        PARENT.ExecutePatternScene(PRJ, ChannelList, FadeMath, AktTime, S.AggSceneGUID, F.AggregatGUID, False)
                                                        FU.Temp_LastStartPatternGUID = S.AggSceneGUID
                                                        Exit For
                                                    End If
                                                End If

                                            Next
                                        Else
                                            'ControlDevice:
                                            For Each S As TPreset In FU.Presets
                                                ' Control devices run the preset's scene through
                                                ' FadeMath directly. The scene uses its own in-fade
                                                ' and in-delay times.
                                                Dim W As Integer = PARENT.LongDMXToDMX(iOutput)
                                                If W = S.DefaultValue And S.ControlByBits = True Then
                                                    ' Presets with an empty scene GUID are ignored. If
                                                    ' FindScene returns Nothing, the GUID is not stored,
                                                    ' so the lookup is retried on the next pass.
                                                    If FU.Temp_LastStartPatternGUID <> S.AggSceneGUID And S.AggSceneGUID <> "" Then
                                                        Dim Sc As TScene = PARENT.FindScene(PRJ, S.AggSceneGUID)
                                                        If Sc IsNot Nothing Then
                                                            FadeMath.Scene_Execute("CONTROLDEVICE", ChannelList, AktTime, Sc, New TBlockTiming(Sc.InFadeTime, Sc.InDelayTime, False, 0, 0, 0, 0, 0), New TFadeOptions, False, 0)
                                                            FU.Temp_LastStartPatternGUID = S.AggSceneGUID
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If

                                    End If
                                End If


                                'Alc-Funktion        ===========================================================================================
                                If FU.Temp_ACDEnabled And PRJ.States.ALC_Enabled Then
                                    ' Percentage scaling with truncation: 40000 at Temp_ACDMaster
                                    ' 50 gives 20000, and 12347 at 50 gives Int(6173.5) = 6173.
                                    iOutput = Int(iOutput / 100 * FU.Temp_ACDMaster)
                                End If

                                'Bypass:
                                If FU.FunctionType = TFunctionTypes.Bypass And PRJ.States.BypassControl Then
                                    ' While bypass control is on, this function's output is the
                                    ' opposite of the first Valve function in the same parameter.
                                    ' The valve's stored post-transform value decides which it is.
                                    Dim V As Integer = 0
                                    For Each LF As TFunction In P.Functions
                                        If LF.FunctionType = TFunctionTypes.Valve Then
                                            ' This reads the valve's value from this pass only if
                                            ' the valve comes earlier in P.Functions; otherwise
                                            ' the value from the previous pass is used.
                                            V = PARENT._OutputPostTransform(LF.UID)
                                            Exit For
                                        End If
                                    Next
                                    ' A parameter without a Valve function leaves V at 0, so its
                                    ' bypass is driven fully open at 65535.
                                    If V > 0 Then
                                        iOutput = 0
                                    Else
                                        iOutput = 65535
                                    End If
                                End If

                                'Berechnung des Kanalwertes fertig:
                                Dim Kanal_vor_Post As Integer = iOutput
                                ' From here the value follows two paths. Kanal_vor_Post feeds the
                                ' real DMX output and Kanal_nach_Post feeds the 3D data and change
                                ' records; they differ only by their profiles.
                                Dim Kanal_nach_Post As Integer = iOutput


                                'PostProfile werden über den wirklichen DMX-Output gelegt und nicht auf die Crossfades aufaddiert
                                If FU.PostProfile IsNot Nothing Then 'Kanal ist einem Profil zugewiesen
                                    ' Same coarse-byte remapping as the pre-profile, but it
                                    ' reaches only the real output path, not the send records or
                                    ' the value stored for change tests.
                                    Dim DMX_CH As Integer = Int(Kanal_vor_Post / 256)
                                    Dim DMX_Fine As Integer = Kanal_vor_Post - (DMX_CH * 256)
                                    DMX_CH = FU.PostProfile.GetValue(DMX_CH)
                                    Kanal_vor_Post = DMX_CH * 256 + DMX_Fine
                                End If

                                'SimulationProfiles auch über alles
                                If FU.SimulationProfile IsNot Nothing Then 'Kanal ist einem Profil zugewiesen
                                    ' Applies only to the simulation path. The real DMX output
                                    ' does not see this profile.
                                    Dim DMX_CH As Integer = Int(Kanal_nach_Post / 256)
                                    Dim DMX_Fine As Integer = Kanal_nach_Post - (DMX_CH * 256)
                                    DMX_CH = FU.SimulationProfile.GetValue(DMX_CH)
                                    Kanal_nach_Post = DMX_CH * 256 + DMX_Fine
                                End If

                                'HighlightAktion
                                If Not IsServer Then
                                    ' With no highlighted index, highlighting is applied to every
                                    ' function. With a non-zero index, only a selected fixture
                                    ' whose SelectionIndex equals it is highlighted.
                                    If PRJ.States.HighLightedIndex = 0 Then
                                        Kanal_vor_Post = PARENT.CheckHighLight(PRJ, ChannelList, FadeMath, FU, Kanal_vor_Post)
                                        Kanal_nach_Post = PARENT.CheckHighLight(PRJ, ChannelList, FadeMath, FU, Kanal_nach_Post)
                                    Else
                                        ' SelectionIndex is set for every fixture: its own index
                                        ' when selected and 0 otherwise, so an unselected fixture
                                        ' is compared using 0.
                                        If F.Selected Then SelectionIndex = F.SelectionIndex Else SelectionIndex = 0
                                        If PRJ.States.HighLightedIndex = SelectionIndex Then
                                            Kanal_vor_Post = PARENT.CheckHighLight(PRJ, ChannelList, FadeMath, FU, Kanal_vor_Post)
                                            Kanal_nach_Post = PARENT.CheckHighLight(PRJ, ChannelList, FadeMath, FU, Kanal_nach_Post)
                                        End If
                                    End If
                                End If

                                'Fontänen-Offset Rechnung vornehmen (für die Diskspeicherung wurden diese Werte schon auf den Funktionen berechnet)

                                Dim HighLevelOffset As Integer = 0
                                ' Scales by two percentages with truncation. 40000 with offset 80
                                ' gives Int(40000/100*80) = 32000, and master 50 then gives 16000.
                                ' When a WECS stream is being created the value passes through
                                ' unchanged.
                                If PARENT._CreateWecsStream = False Then
                                    HighLevelOffset = Int(Kanal_vor_Post / 100 * FU.FountainHeightOffset)
                                    HighLevelOffset = Int(HighLevelOffset / 100 * FU.FountainHeightOffsetMaster)
                                Else
                                    HighLevelOffset = Kanal_vor_Post
                                End If

                                'Werte für Fineness- und Outputberechnung
                                Dim DMXFine As Byte = Int(Kanal_nach_Post / 256)
                                ' Simulation bytes come from Kanal_nach_Post: 51264 gives 200 and
                                ' 64.
                                Dim DMXFineFine As Byte = Kanal_nach_Post - (DMXFine * 256)
                                ' Real output bytes come from the offset value: 16000 gives high
                                ' byte 62 and fine byte 16000 - 62*256 = 128.
                                Dim DMXHigh As Byte = Int(HighLevelOffset / 256)

                                Dim DMXLowFine As Byte = HighLevelOffset - (Int(DMXHigh) * 256)

                                ' Stores the value before the fountain offset. The Bypass step
                                ' reads these entries for valve functions.
                                PARENT._OutputPostTransform(UID) = Kanal_vor_Post
                                PARENT._OutputDMXValue(UID) = DMXHigh

                                Dim DMXWrite As Byte = DMXFine
                                Dim DMXWriteFine As Byte = DMXFineFine
                                ' The simulation bytes are flipped when exactly one of Invert and
                                ' InvertInSimulation is set. Since Invert already flipped the
                                ' value earlier, the two flips cancel, so apart from the profile
                                ' and highlight steps in between, these bytes come out inverted
                                ' exactly when InvertInSimulation is set.
                                If FU.Invert = True And FU.InvertInSimulation = False Then
                                    DMXWrite = 255 - DMXWrite
                                    DMXWriteFine = 255 - DMXWriteFine
                                End If
                                If FU.Invert = False And FU.InvertInSimulation = True Then
                                    DMXWrite = 255 - DMXWrite
                                    DMXWriteFine = 255 - DMXWriteFine
                                End If

                                ' The fine byte is written whenever the function has a fine UID,
                                ' independent of _Create3DData.
                                If PARENT._Create3DData = True Then PARENT.Output3DbyUID(FU.UID) = DMXWrite
                                If FU.UID_Fine > 0 Then PARENT.Output3DbyUID(FU.UID_Fine) = DMXWriteFine

                                ' VB evaluates the comparison as (iOutput = _OldData) = False, so
                                ' this is True when the value differs from the stored one, or when
                                ' A forces a resend. The compared value is taken before post
                                ' profiles, highlight and offset.
                                If iOutput = PARENT._OldData(FU.UID) = False Or A Then
                                    PARENT._OldData(FU.UID) = iOutput
                                    If FU.Channel > 0 Then



                                        ' Record format is the 4-byte UID followed by the
                                        ' simulation coarse byte. It goes into this object's
                                        ' _SendData, not into the parent's full universe frames.
                                        _SendData(F.DMXLine).SendBytes.AddRange(BitConverter.GetBytes(FU.UID))
                                        _SendData(F.DMXLine).SendBytes.Add(DMXWrite)
                                    End If
                                End If

                                ' Only patched fixtures reach the addressed outputs; unpatched
                                ' ones stop after the 3D data and change records.
                                If F.UnpachedFixture = False Then
                                    ' Channels are 1-based within the fixture: DMXAddress 10 with
                                    ' Channel 3 gives channel 12 on the fixture's line. With
                                    ' ChannelFine 0, Adr2 is still built, but the fine writes
                                    ' below are skipped.
                                    Dim Adr1 As New DMXAddress(F.DMXLine, F.DMXAddress + FU.Channel - 1)
                                    Dim Adr2 As New DMXAddress(F.DMXLine, F.DMXAddress + FU.ChannelFine - 1)
                                    If Adr1.LongDMXAddress > mHighestAddress Then mHighestAddress = Adr1.LongDMXAddress
                                    If Adr2.LongDMXAddress > mHighestAddress Then mHighestAddress = Adr2.LongDMXAddress
                                    'Schreiben in das Output
                                    If F.UnpachedFixture = False And FU.Channel > 0 Then PARENT._OutputByAddress(Adr1.LongDMXAddress) = DMXHigh
                                    If F.UnpachedFixture = False And FU.ChannelFine > 0 Then PARENT._OutputByAddress(Adr2.LongDMXAddress) = DMXLowFine

                                    'Highestuniverse wegschreiben:
                                    If Adr1.DMXLine > PARENT.mLastUniv Then PARENT.mLastUniv = Adr1.DMXLine

                                    If FU.Channel > 0 And F.UnpachedFixture = False Then
                                        ' Writes into the parent's per-universe frame and marks
                                        ' the universe as used, separately from the change records
                                        ' collected above.
                                        PARENT._SendData(Adr1.DMXLine).DMXData(Adr1.DMXChannel) = DMXHigh
                                        PARENT._SendData(Adr1.DMXLine).UniverseUsed = True
                                    End If
                                    If FU.ChannelFine > 0 And F.UnpachedFixture = False Then
                                        PARENT._SendData(Adr2.DMXLine).DMXData(Adr2.DMXChannel) = DMXLowFine
                                        PARENT._SendData(Adr2.DMXLine).UniverseUsed = True

                                    End If

                                    ' The function patched at the coarse address is looked up in
                                    ' the channel list, and the real output's high byte is written
                                    ' to Modbus under that function's UID.
                                    If PARENT._WriteAndReadModbus Then
                                        Dim FN As TFunction = ChannelList.PFunction(Adr1)
                                        If FN IsNot Nothing And F.UnpachedFixture = False Then PRJ.ModbusIO.Write(FN.UID, DMXHigh)
                                    End If

                                End If
                            End If
                        Next
                    Next
                End If
            Next
        End If
        ' Marks the pass finished, even if Begin raised Restart during it; the loop below then
        ' starts another pass at once.
        _IsReady = True

        ' Restart is checked before ExitThread, so a pending job is still computed when both are
        ' set.
        Do
            If Restart = True Then
                GoTo Laber1
            End If
            If ExitThread Then Exit Sub
            System.Threading.Thread.Sleep(1)
        Loop
    End Sub

    ''' <summary>
    ''' Runs the same pass and wait loop as Compute, but without the phase-offset branch for high
    ''' UIDs and without the periodic full resend. ALC here rounds with CInt instead of truncating.
    ''' </summary>
    Public Sub ComputeX()

Laber1:
        _IsReady = False

        ' As in Compute, a new array of PRJ.mAnzUniv + 1 empty record lists replaces the old one
        ' at every loop pass.
        ReDim _SendData(PRJ.mAnzUniv)
        For i As Integer = 0 To PRJ.mAnzUniv
            _SendData(i) = New TTransformer.tpByteArray
            _SendData(i).SendBytes = New List(Of Byte)
        Next
        If Restart Then
            Restart = False

            Dim mHighestAddress As Integer = 0
            Dim SelectionIndex As Integer = 0
            ' No time check raises A in this method, so the send condition below depends only on
            ' the value having changed.
            Dim A As Boolean = False
            For X As Integer = _StartIndex To _EndIndex
                Dim CC As Object = ObjectList(X)
                If TypeOf (CC) Is TFixture Then
                    Dim F As TFixture = CType(CC, TFixture)
                    F.TempInScene = False

                    If F.DMXLine > PARENT.mLastUniv Then PARENT.mLastUniv = F.DMXLine

                    PARENT.ComputeACD(F, PRJ, ChannelList, AktTime)


                    For Each P As TParameter In F.Parameters
                        For Each FU As TFunction In P.Functions
                            Dim Adr As DMXAddress = ChannelList.GetDMXAddress(FU.UID)
                            If F.UnpachedFixture Then Adr = New DMXAddress(0)
                            If FadeMath.Programmer_GetChannel(FU.UID) IsNot Nothing Then F.TempInScene = True 'Enthelt eine aktive Scene


                            Dim UID As Integer = FU.UID
                            'Wert holen:

                            Dim iOutput As Integer = FadeMath.GetValue(AktTime, FU).AfterFXValue


                            'Input Verarbeiten
                            Dim H As Byte = 0
                            ' Input merging is the same highest-wins rule as in Compute. High-UID
                            ' functions take this path too instead of publishing a phase.
                            PARENT.RAISE_GetInputData(Adr, H)

                            Dim L As Byte = 0
                            If FU.ChannelFine > 0 Then
                                ' Same linear fine-address formula: line times 512 plus the
                                ' fixture address plus ChannelFine minus 1.
                                Dim IOAddressLFine As Integer = F.DMXAddress + (F.DMXLine * 512) + FU.ChannelFine - 1
                                Dim AdrLFine As New DMXAddress(IOAddressLFine)
                                PARENT.RAISE_GetInputData(AdrLFine, L)
                            End If
                            Dim IO As Integer = H * 256 + L
                            If IO > iOutput Then iOutput = IO

                            If Not IsServer Then
                                'Stream-Playbacks wieder einfügen:
                                Dim StreamH As Integer = PARENT.InsertStreamDataVideo(Adr)

                                Dim StreamL As Integer = 0
                                If FU.ChannelFine > 0 Then
                                    Dim StreamIOAddressLFine As Integer = F.DMXAddress + (F.DMXLine * 512) + FU.ChannelFine - 1
                                    Dim StreamAdrLFine As New DMXAddress(StreamIOAddressLFine)
                                    StreamL = PARENT.InsertStreamDataVideo(StreamAdrLFine)
                                End If
                                Dim StreamIO As Integer = StreamH * 256 + StreamL
                                If StreamIO > iOutput Then iOutput = StreamIO
                            End If

                            ' Same pulse hold: the held value is replayed until MaxPulseTime has
                            ' passed since the last accepted sample.
                            If FU.MaxPulseTime > 0 Then
                                If AktTime - FU.Temp_LastChangeTime < FU.MaxPulseTime Then
                                    iOutput = FU.Temp_LastValue
                                Else
                                    FU.Temp_LastChangeTime = AktTime
                                End If
                            End If

                            If iOutput < 0 Then iOutput = 0
                            If iOutput > 65535 Then iOutput = 65535
                            FU.Temp_LastValue = iOutput

                            ' Coarse byte remapped through the pre-profile, fine byte kept.
                            If FU.PreProfile IsNot Nothing Then 'Kanal ist einem Profil zugewiesen
                                Dim DMX_CH As Integer = Int(iOutput / 256)
                                Dim DMX_Fine As Integer = iOutput - (DMX_CH * 256)
                                DMX_CH = FU.PreProfile.GetValue(DMX_CH)
                                iOutput = DMX_CH * 256 + DMX_Fine
                            End If

                            'Invert
                            If FU.Invert Then
                                iOutput = 65535 - iOutput
                            End If

                            Dim M As Byte = (ChannelList.VirtualMaster(FU.Master1) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master1)))
                            If FU.Master1 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master1) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master1)))))
                            If FU.Master2 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master2) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master2)))))
                            If FU.Master3 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master3) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master3)))))
                            If FU.Master4 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master4) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master4)))))
                            If FU.Master5 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master5) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master5)))))
                            If FU.Master6 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master6) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master6)))))
                            If FU.Master7 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master7) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master7)))))
                            If FU.Master8 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master8) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master8)))))
                            If FU.Master9 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master9) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master9)))))
                            If FU.Master10 > 0 Then iOutput = CInt(iOutput / 65535 * PARENT.DMXToLongDMX((ChannelList.VirtualMaster(FU.Master10) / 255 * ChannelList.Function_GetValue(ChannelList.VirtualMasterOnGrandMasterID(FU.Master10)))))


                            'Valve Zeiten ermitteln:
                            If FU.FunctionType = TFunctionTypes.Valve Or FU.FunctionType = TFunctionTypes.Power Or FU.FunctionType = TFunctionTypes.OnOff Then
                                ' Same valve edge detection and time stamps as in Compute.
                                If iOutput >= PARENT.DMXToLongDMX(FU.ALC_Switchpoint) And Not FU.Temp_ValveIsOn Then
                                    'Ventil öffnend:
                                    FU.Temp_ValveIsOn = True
                                    FU.Temp_ValveStartTime = AktTime + FU.PrevTime
                                ElseIf iOutput < PARENT.DMXToLongDMX(FU.ALC_Switchpoint) And FU.Temp_ValveIsOn Then
                                    'Ventil schließend:
                                    FU.Temp_ValveIsOn = False
                                    FU.Temp_ValveStopTime = AktTime
                                End If
                            End If

                            'PatternTrigger

                            If Not IsServer Then
                                ' Pattern triggering matches Compute: exact 8-bit DefaultValue
                                ' matches, with the active GUID guarding against repeated starts.
                                If FU.FunctionType = TFunctionTypes.Pattern Then
                                    Dim LongDMXToDMX As Integer = PARENT.LongDMXToDMX(iOutput)

                                    'Elektro oder Control-Device?
                                    If F.FixType <> TFixtureType.ControlDevice Then
                                        'Elektro:
                                        For Each S As TPreset In FU.Presets
                                            If LongDMXToDMX = S.DefaultValue And S.ControlByBits = False Then
                                                If S.AggSceneGUID = FU.Temp_LastStartPatternGUID Then Continue For
                                                If FU.Temp_LastStartPatternGUID <> "" Then PARENT.ExecutePatternScene(PRJ, ChannelList, FadeMath, AktTime, FU.Temp_LastStartPatternGUID, F.AggregatGUID, True)
                                                PARENT.ExecutePatternScene(PRJ, ChannelList, FadeMath, AktTime, S.AggSceneGUID, F.AggregatGUID, False)


                                                FU.Temp_LastStartPatternGUID = S.AggSceneGUID
                                                Exit For
                                            ElseIf LongDMXToDMX = S.DefaultValue And S.ControlByBits = True Then
                                                If S.AggSceneGUID = FU.Temp_LastStartPatternGUID Then Continue For
                                                If FU.Temp_LastStartPatternGUID <> S.AggSceneGUID Then
                                                    PARENT.ExecutePatternScene(PRJ, ChannelList, FadeMath, AktTime, S.AggSceneGUID, F.AggregatGUID, False)
                                                    FU.Temp_LastStartPatternGUID = S.AggSceneGUID
                                                    Exit For
                                                End If
                                            End If

                                        Next
                                    Else
                                        'ControlDevice:
                                        For Each S As TPreset In FU.Presets
                                            Dim W As Integer = PARENT.LongDMXToDMX(iOutput)
                                            If W = S.DefaultValue And S.ControlByBits = True Then
                                                If FU.Temp_LastStartPatternGUID <> S.AggSceneGUID And S.AggSceneGUID <> "" Then
                                                    Dim Sc As TScene = PARENT.FindScene(PRJ, S.AggSceneGUID)
                                                    If Sc IsNot Nothing Then
                                                        FadeMath.Scene_Execute("CONTROLDEVICE", ChannelList, AktTime, Sc, New TBlockTiming(Sc.InFadeTime, Sc.InDelayTime, False, 0, 0, 0, 0, 0), New TFadeOptions, False, 0)
                                                        FU.Temp_LastStartPatternGUID = S.AggSceneGUID
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If

                                End If
                            End If


                            'Alc-Funktion        ===========================================================================================
                            If FU.Temp_ACDEnabled And PRJ.States.ALC_Enabled Then
                                ' CInt rounds to even at .5 instead of truncating: 12347 at 50
                                ' gives 6173.5, which becomes 6174 here and 6173 in Compute.
                                iOutput = CInt(iOutput / 100 * FU.Temp_ACDMaster)
                            End If

                            'Bypass:
                            If FU.FunctionType = TFunctionTypes.Bypass And PRJ.States.BypassControl Then
                                ' Depends on the order of P.Functions in the same way as in
                                ' Compute: a valve listed later gives the previous pass's value.
                                Dim V As Integer = 0
                                For Each LF As TFunction In P.Functions
                                    If LF.FunctionType = TFunctionTypes.Valve Then
                                        V = PARENT._OutputPostTransform(LF.UID)
                                        Exit For
                                    End If
                                Next
                                If V > 0 Then
                                    iOutput = 0
                                Else
                                    iOutput = 65535
                                End If
                            End If

                            'Berechnung des Kanalwertes fertig:
                            Dim Kanal_vor_Post As Integer = iOutput
                            ' Same split into a real-output path and a simulation path.
                            Dim Kanal_nach_Post As Integer = iOutput


                            'PostProfile werden über den wirklichen DMX-Output gelegt und nicht auf die Crossfades aufaddiert
                            If FU.PostProfile IsNot Nothing Then 'Kanal ist einem Profil zugewiesen
                                Dim DMX_CH As Integer = Int(Kanal_vor_Post / 256)
                                Dim DMX_Fine As Integer = Kanal_vor_Post - (DMX_CH * 256)
                                DMX_CH = FU.PostProfile.GetValue(DMX_CH)
                                Kanal_vor_Post = DMX_CH * 256 + DMX_Fine
                            End If

                            'SimulationProfiles auch über alles
                            If FU.SimulationProfile IsNot Nothing Then 'Kanal ist einem Profil zugewiesen
                                Dim DMX_CH As Integer = Int(Kanal_nach_Post / 256)
                                Dim DMX_Fine As Integer = Kanal_nach_Post - (DMX_CH * 256)
                                DMX_CH = FU.SimulationProfile.GetValue(DMX_CH)
                                Kanal_nach_Post = DMX_CH * 256 + DMX_Fine
                            End If

                            'HighlightAktion
                            If Not IsServer Then
                                If PRJ.States.HighLightedIndex = 0 Then
                                    Kanal_vor_Post = PARENT.CheckHighLight(PRJ, ChannelList, FadeMath, FU, Kanal_vor_Post)
                                    Kanal_nach_Post = PARENT.CheckHighLight(PRJ, ChannelList, FadeMath, FU, Kanal_nach_Post)
                                Else
                                    If F.Selected Then SelectionIndex = F.SelectionIndex Else SelectionIndex = 0
                                    If PRJ.States.HighLightedIndex = SelectionIndex Then
                                        Kanal_vor_Post = PARENT.CheckHighLight(PRJ, ChannelList, FadeMath, FU, Kanal_vor_Post)
                                        Kanal_nach_Post = PARENT.CheckHighLight(PRJ, ChannelList, FadeMath, FU, Kanal_nach_Post)
                                    End If
                                End If
                            End If

                            'Fontänen-Offset Rechnung vornehmen (für die Diskspeicherung wurden diese Werte schon auf den Funktionen berechnet)

                            Dim HighLevelOffset As Integer = 0
                            If PARENT._CreateWecsStream = False Then
                                ' Same two-percentage formula as Compute, here divided by Single
                                ' constants before truncation.
                                HighLevelOffset = Int(Kanal_vor_Post / 100.0F * FU.FountainHeightOffset)
                                HighLevelOffset = Int(HighLevelOffset / 100.0F * FU.FountainHeightOffsetMaster)
                            Else
                                HighLevelOffset = Kanal_vor_Post
                            End If

                            'Werte für Fineness- und Outputberechnung
                            Dim DMXFine As Byte = Int(Kanal_nach_Post / 256)
                            Dim DMXFineFine As Byte = Kanal_nach_Post - (DMXFine * 256)
                            Dim DMXHigh As Byte = Int(HighLevelOffset / 256)

                            ' Fine byte of the real output: the remainder of the offset value
                            ' after the high byte.
                            Dim DMXLowFine As Byte = HighLevelOffset - (DMXHigh * 256)

                            PARENT._OutputPostTransform(UID) = Kanal_vor_Post
                            PARENT._OutputDMXValue(UID) = DMXHigh

                            Dim DMXWrite As Byte = DMXFine
                            Dim DMXWriteFine As Byte = DMXFineFine
                            ' Same rule as in Compute: the simulation bytes end up inverted when
                            ' InvertInSimulation is set, leaving aside the profile and highlight
                            ' steps in between.
                            If FU.Invert = True And FU.InvertInSimulation = False Then
                                DMXWrite = 255 - DMXWrite
                                DMXWriteFine = 255 - DMXWriteFine
                            End If
                            If FU.Invert = False And FU.InvertInSimulation = True Then
                                DMXWrite = 255 - DMXWrite
                                DMXWriteFine = 255 - DMXWriteFine
                            End If

                            If PARENT._Create3DData = True Then PARENT.Output3DbyUID(FU.UID) = DMXWrite
                            If FU.UID_Fine > 0 Then PARENT.Output3DbyUID(FU.UID_Fine) = DMXWriteFine

                            ' True only when the pre-profile value differs from _OldData, so
                            ' unchanged functions add no record.
                            If iOutput = PARENT._OldData(FU.UID) = False Or A Then
                                PARENT._OldData(FU.UID) = iOutput
                                If FU.Channel > 0 Then



                                    ' Five bytes per changed function with a coarse channel,
                                    ' collected per fixture line.
                                    _SendData(F.DMXLine).SendBytes.AddRange(BitConverter.GetBytes(FU.UID))
                                    _SendData(F.DMXLine).SendBytes.Add(DMXWrite)
                                End If
                            End If

                            If F.UnpachedFixture = False Then
                                ' Same 1-based channel addressing within the fixture as in
                                ' Compute.
                                Dim Adr1 As New DMXAddress(F.DMXLine, F.DMXAddress + FU.Channel - 1)
                                Dim Adr2 As New DMXAddress(F.DMXLine, F.DMXAddress + FU.ChannelFine - 1)
                                If Adr1.LongDMXAddress > mHighestAddress Then mHighestAddress = Adr1.LongDMXAddress
                                If Adr2.LongDMXAddress > mHighestAddress Then mHighestAddress = Adr2.LongDMXAddress
                                'Schreiben in das Output
                                If F.UnpachedFixture = False And FU.Channel > 0 Then PARENT._OutputByAddress(Adr1.LongDMXAddress) = DMXHigh
                                If F.UnpachedFixture = False And FU.ChannelFine > 0 Then PARENT._OutputByAddress(Adr2.LongDMXAddress) = DMXLowFine

                                'Highestuniverse wegschreiben:
                                If Adr1.DMXLine > PARENT.mLastUniv Then PARENT.mLastUniv = Adr1.DMXLine

                                If FU.Channel > 0 And F.UnpachedFixture = False Then
                                    ' Fills the parent's universe frame and flags it as used.
                                    PARENT._SendData(Adr1.DMXLine).DMXData(Adr1.DMXChannel) = DMXHigh
                                    PARENT._SendData(Adr1.DMXLine).UniverseUsed = True
                                End If
                                If FU.ChannelFine > 0 And F.UnpachedFixture = False Then
                                    PARENT._SendData(Adr2.DMXLine).DMXData(Adr2.DMXChannel) = DMXLowFine
                                    PARENT._SendData(Adr2.DMXLine).UniverseUsed = True

                                End If

                                ' Same Modbus write of the real high byte, keyed by the function
                                ' patched at the coarse address.
                                If PARENT._WriteAndReadModbus Then
                                    Dim FN As TFunction = ChannelList.PFunction(Adr1)
                                    If FN IsNot Nothing And F.UnpachedFixture = False Then PRJ.ModbusIO.Write(FN.UID, DMXHigh)
                                End If

                            End If
                        Next
                    Next
                End If
            Next
        End If
        ' Set after the pass even if a Restart arrived meanwhile; the loop below then starts
        ' another pass.
        _IsReady = True

        ' Polls every millisecond, giving a pending Restart priority over ExitThread.
        Do
            If Restart = True Then
                GoTo Laber1
            End If
            If ExitThread Then Exit Sub
            System.Threading.Thread.Sleep(1)
        Loop
    End Sub

End Class
