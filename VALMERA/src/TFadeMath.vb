' Turns the fixture values produced by the chaser into DMX channel data on each clock tick. Clock
' walks every function of every parameter of each patched fixture and passes it to ComputeChannel,
' which reads the chaser value, rescales it in Transform and packs the channels that changed in
' ToDMX. Records go into WECSBuffer as a UInt16 channel followed by one value byte. When
' programmer mode or the board buffer is enabled, that content replaces the computed buffer before
' WriteDMXtoOutputs sends it. UpdateAll makes every channel get written, and Clock clears it at
' the end of each tick.
Imports FennoZa
Imports FennoZa.TDMXMaster
Imports FennoZa.TVirtualFixture
Imports FennoZa.TFunctionLink

Public Class TFadeMath
    Private _Engine As TEngine
    Private WECSBuffer As New List(Of Byte)    'Not normalized All the information for the Protocol
    Private V3DBuffer As New List(Of Byte)    'Not normalized All the information for the Protocol
    ''' <summary>
    ''' While True, ToDMX writes channels even when their value has not changed, so receivers get a
    ''' periodic full refresh.
    ''' </summary>
    Private UpdateAll As Boolean = False
    Private StreamingMode As Boolean = False
    Private LastTimeUpdateAll As Integer = 0
    Public Property BRINERIX_DMXProgrammerMode_Enabled As Boolean = False
    Public Property BRINERIX_DMXProgrammerData As New List(Of Byte)
    Public DMXBoardBuffer(1024) As Byte
    Public DMXBoardEnabled As Boolean

    Public Sub New(ByVal Engine As TEngine)
        _Engine = Engine
    End Sub

    Public Function GetWECSBuffer() As List(Of Byte)
        Return WECSBuffer
    End Function

    Friend Sub Clock(ByVal T As Double, Optional ByVal ModeCreateStreamData As Boolean = False)
        StreamingMode = ModeCreateStreamData

        ' Example: a tick at T=3.2 after one at T=2.9 gives Int 3, which differs from 2 and forces
        ' a full update; T=0 always forces one.
        If T = 0 Then UpdateAll = True
        If Int(T) <> LastTimeUpdateAll Then
            UpdateAll = True
            LastTimeUpdateAll = Int(T)
        End If

        'FADE MATHEMATICS HERE
        WECSBuffer.Clear()
        V3DBuffer.Clear()

        For Each F As TFixture In _Engine.CHANNELLIST.ListPatchedFixtures
            For Each P As TParameter In F.Parameters
                For Each FN As TFunction In P.Functions
                    ComputeChannel(T, F, P, FN)
                Next
            Next
        Next

        '-> BRINERIX_DMXPROGRAMMER:
        If BRINERIX_DMXProgrammerMode_Enabled Then
            Dim ProtocolChannel As UShort

            'Inserting in the beginning of the WECSBuffer, to write
            WECSBuffer.Clear()
            For f As Integer = 0 To BRINERIX_DMXProgrammerData.Count - 1
                ProtocolChannel = 1 + f
                WECSBuffer.AddRange(BitConverter.GetBytes(ProtocolChannel))
                WECSBuffer.Add(BRINERIX_DMXProgrammerData(f))

                ProtocolChannel = 512 + 1 + f
                WECSBuffer.AddRange(BitConverter.GetBytes(ProtocolChannel))
                WECSBuffer.Add(BRINERIX_DMXProgrammerData(f))
            Next
        End If

        ' Runs after the programmer block, so when both are enabled the board buffer wins. The
        ' loop reads indices 1 to 1024, and index 0 of the array is never used.
        If DMXBoardEnabled Then
            Dim ProtocolChannel As UShort

            WECSBuffer.Clear()
            For i As UShort = 1 To 1024
                ProtocolChannel = i
                WECSBuffer.AddRange(BitConverter.GetBytes(ProtocolChannel))
                WECSBuffer.Add(DMXBoardBuffer(i))
            Next
        End If

        WriteDMXtoOutputs()

        UpdateAll = False
    End Sub

    ''' <summary>
    ''' Sending is skipped in streaming mode, in blind mode, and when there is no main form; the
    ''' buffer is still kept for GetWECSBuffer.
    ''' </summary>
    Private Sub WriteDMXtoOutputs()
        'Write to DMX only if no Streaming Mode
        If StreamingMode Then Exit Sub

        If Common.ENGINE.IsBlind Then Exit Sub

        If (WECSBuffer.Count > 0) And (Not Common.MainForm Is Nothing) Then
            Common.ENGINE.Network.EXT_SendWECSData(WECSBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Sends zero to channels 1 through 1024 directly, without the streaming or blind checks, and
    ''' ignores any exception raised while building or sending.
    ''' </summary>
    Public Sub FullDMXReset()
        WECSBuffer.Clear()
        Try
            For dmxaddr As Integer = 1 To 1024
                Dim ProtocolChannel As UInt16 = dmxaddr
                Dim Value As Byte = 0
                WECSBuffer.AddRange(BitConverter.GetBytes(ProtocolChannel))
                WECSBuffer.Add(Value)
            Next
            Common.ENGINE.Network.EXT_SendWECSData(WECSBuffer)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only scene effects are handled. Each slot starts after DelayTime × InDelayPoint; for example
    ''' T=10, DelayTime 2 and InDelayPoint 0.5 give a start at 11.
    ''' </summary>
    Friend Sub StartEffect(ByVal T As Double, ByVal FX As TBaseEffect, ByVal FadeSettings As TEffectFadeSettings)
        If TypeOf (FX) Is TEffect_Scene Then            'Scene Effect
            Dim EFX As TEffect_Scene = CType(FX, TEffect_Scene)
            For Each V As TSlotValue In EFX.Values
                Dim TimeDelay As Double = T + FadeSettings.DelayTime * V.InDelayPoint
                If Not FadeSettings.FadeToHome Then
                    V.IsOutfade = False
                    _Engine.CHASER.FadeTo(V.UID, V, TimeDelay, FadeSettings.FadeTime)
                Else
                    ' Fading to home works on a clone, so the scene's own slot value keeps its end
                    ' value. The target is Home normalised to 0..1, so Home 255 gives 1.0.
                    Dim out As TSlotValue = CType(V.Clone, TSlotValue)
                    out.ValueEnd = 1.0F / 255 * _Engine.CHANNELLIST.PFunction(out.UID).Home
                    out.IsOutfade = True
                    out.Effect.FXType = V.Effect.FXType
                    _Engine.CHASER.FadeTo(out.UID, out, TimeDelay, FadeSettings.FadeTime)
                End If
            Next
        End If
    End Sub

    Private Sub ComputeChannel(ByVal Time As Double, ByVal F As TFixture, ByVal P As TParameter, ByVal FN As TFunction)
        ' The function's home value is normalised to 0..1 and passed to the chaser along with the
        ' time and snap flag.
        Dim MaxValue As Single = 1.0F / 255 * FN.Home
        Dim V As Single = _Engine.CHASER.GetValue(FN.UID, MaxValue, Time, FN.Snap)  'get the output value
        Dim VOld As Single = _Engine.OUTPUTBUFFER.ValueByUID(FN.UID)
        ' The untransformed value is stored by UID, before invert and range scaling are applied.
        _Engine.OUTPUTBUFFER.ValueByUID(FN.UID) = V
        Dim VTrans As Single = Transform(Time, FN, V)   'post value stages transform
        ToDMX(F, FN, VTrans)    'apply to fixture functions
    End Sub

    ''' <summary>
    ''' Inverts if requested, then maps 0..1 linearly into MinDMX..MaxDMX. Example: MinDMX 51,
    ''' MaxDMX 204 and value 0.5 give 0.2 + 0.6 × 0.5 = 0.5.
    ''' </summary>
    Function Transform(ByVal Time As Double, ByVal FN As TFunction, ByVal ValueIn As Single) As Single
        Dim Val As Single = ValueIn
        If FN.Invert Then Val = 1.0F - Val
        Dim MinDMX As Single = 1.0F / 255 * FN.MinDMX
        Dim MaxDMX As Single = 1.0F / 255 * FN.MaxDMX
        Transform = (MaxDMX - MinDMX) / 1.0F * Val + MinDMX
    End Function

    Private Sub ToDMX(ByVal F As TFixture, ByVal fn As TFunction, ByVal v As Single)
        If v < 0 Then v = 0
        If v > 1.0F Then v = 1.0F
        Try
            ' On a little-endian machine, byte 3 is the most significant and byte 2 the next.
            ' Example: v=0.5 gives 2147483647 (0x7FFFFFFF), so the coarse channel gets 127 and the
            ' fine channel 255.
            Dim MaxV As UInt32 = CUInt(4294967294.0 * v)
            Dim Bb As Byte() = BitConverter.GetBytes(MaxV)
            Dim vDMX As Single
            Dim PByte As Integer
            Dim ChannelByte As Integer

            'COARSE CHANNEL:
            If fn.Channel > 0 Then
                ' Channel numbers are 1-based offsets from the fixture's start address, so channel
                ' 1 is the start address itself.
                Dim DMXAddr As New DMXAddress(F.DMXLine, F.DMXAddress + fn.Channel - 1)
                PByte = 3
                ChannelByte = Bb(PByte)
                vDMX = 1.0F / 255 * ChannelByte
                ' The new value is written only when it differs from the value last stored at this
                ' address, or when a full update is due.
                If (vDMX <> _Engine.OUTPUTBUFFER(DMXAddr)) Or UpdateAll Then
                    _Engine.OUTPUTBUFFER(DMXAddr) = vDMX

                    Dim Protocol_Channel As UInt16 = DMXAddr.LongDMXAddress
                    Dim Protocol_Value As Byte = vDMX * 255.0F
                    WECSBuffer.AddRange(BitConverter.GetBytes(Protocol_Channel))
                    WECSBuffer.Add(Protocol_Value)

                    Dim Protocoll_FNUID As UInt16 = fn.UID
                    V3DBuffer.AddRange(BitConverter.GetBytes(Protocoll_FNUID))
                    V3DBuffer.Add(Protocol_Value)
                End If
            End If

            'FINE CHANNEL:
            If fn.ChannelFine > 0 Then
                Dim DMXAddr As New DMXAddress(F.DMXLine, F.DMXAddress + fn.ChannelFine - 1)
                PByte = 2
                ChannelByte = Bb(PByte)
                vDMX = 1.0F / 255 * ChannelByte
                If (vDMX <> _Engine.OUTPUTBUFFER(DMXAddr)) Or UpdateAll Then
                    _Engine.OUTPUTBUFFER(DMXAddr) = vDMX

                    Dim Protocol_Channel As UInt16 = DMXAddr.LongDMXAddress
                    Dim Protocol_Value As Byte = vDMX * 255.0F
                    WECSBuffer.AddRange(BitConverter.GetBytes(Protocol_Channel))
                    WECSBuffer.Add(Protocol_Value)

                    Dim Protocoll_FNUID As UInt16 = fn.UID_Fine
                    V3DBuffer.AddRange(BitConverter.GetBytes(Protocoll_FNUID))
                    V3DBuffer.Add(Protocol_Value)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
