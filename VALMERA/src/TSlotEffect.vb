''' <summary>
''' Computes one modulated output value for a moment in time, shaped by a selectable waveform and
''' kept in the range 0 to 1. GetCurrentValue first ramps the amplitude in or out over a fade
''' window. It then turns elapsed time into an angle in degrees from RpM, NumWaves, Offset and
''' Phase, and feeds that angle to the chosen shape. The sawtooth shapes first reduce the angle to
''' one 360 degree turn through Normalize. Clone copies the settings, and ToXML and FromXML carry
''' them through XML attributes.
''' </summary>
Public Class TSlotEffect

    ''' <summary>
    ''' ToXML stores these numbers as a byte, so existing values must keep their numbers; the Long
    ''' variants use 7 and 8, out of declaration order.
    ''' </summary>
    Enum TSlotEffectType As Byte
        None = 0
        Sin = 1
        Cos = 2
        Rect = 3
        Saw = 4
        SawUp = 5
        SawDown = 6
        Rect_Short = 9
        Rect_VeryShort = 10
        Rect_Long = 7
        Saw_Short = 11
        Saw_VeryShort = 12
        Saw_Long = 8
    End Enum



    Public Property UID As Integer
    Public Property FXType As TSlotEffectType
    Public Property Amplitude As Single = 0.5!
    Public Property Phase As Single
    Public Property Offset As Single
    ''' <summary>
    ''' GetCurrentValue divides this by 60 to get turns per unit of time, so the default of 60 gives
    ''' one turn of 360 * NumWaves degrees per unit.
    ''' </summary>
    Public Property RpM As Single = 60.0!
    ''' <summary>
    ''' Scales the angle span, so the sine-based shapes run this many cycles per turn.
    ''' </summary>
    Public Property NumWaves As Integer = 1


    Public Sub New(ByVal mUID As Integer)
        Me.UID = mUID
    End Sub


    ''' <summary>
    ''' Returns Center plus the faded waveform at CurrentTime, clamped to 0..1; StartTime and
    ''' FadeTime drive the amplitude ramp while EffectStartTime drives the wave angle, so the two
    ''' clocks are independent.
    ''' </summary>
    Public Function GetCurrentValue(
                   ByVal StartTime As Double, _
                   ByVal CurrentTime As Double, _
                   ByVal FadeTime As Double, _
                   ByVal Center As Single, _
                   ByVal sngArrange As Single, _
                   ByVal IsOutfade As Boolean, _
                   ByVal EffectStartTime As Double) As Single

        Dim DiffTime As Double = CurrentTime - StartTime

        ' A zero or negative fade window becomes 0.001, so the division below stays finite and the
        ' ramp is practically instant.
        If FadeTime <= 0.0 Then
            FadeTime = 0.001
        End If

        ' Capping at FadeTime holds the ramp at full amplitude, or at zero for an outfade, once
        ' the window has passed.
        If DiffTime > FadeTime Then
            DiffTime = FadeTime
        End If

        ' Example: Amplitude 0.5, FadeTime 2 and 1 elapsed give 0.25; an outfade turns this into
        ' 0.5 - 0.25 = 0.25 remaining, which reaches 0 at 2.
        Dim AmplitudeFade As Single = CSng(Me.Amplitude / FadeTime * DiffTime)

        If IsOutfade Then
            AmplitudeFade = Me.Amplitude - AmplitudeFade
        End If

        Dim Phase As Single = Me.Phase
        Dim Offset As Single = Me.Offset
        Dim RpM As Single = Me.RpM


        Dim TimeDifference As Double = CurrentTime - EffectStartTime
        Dim Wavelenght As Double = 360.0 * Me.NumWaves
        Dim Frequency As Double = CDbl(RpM) / 60.0

        ' Example: NumWaves 1, RpM 60 and 1.25 units after EffectStartTime give 360 * 1 * 1.25 =
        ' 450, and Mod leaves 90 degrees.
        Dim xxx As Double = Wavelenght * Frequency * TimeDifference
        xxx = xxx Mod Wavelenght

        Dim yyy As Double = xxx + Offset
        ' Phase is scaled by NumWaves and sngArrange, so a different sngArrange shifts the same
        ' wave by a multiple of Phase.
        Dim zzz As Double = yyy + (Phase * Me.NumWaves * sngArrange)

        ' A single subtraction or addition only brings back sums within one span of the range; the
        ' saw shapes still pass through Normalize.
        If zzz > Wavelenght Then
            zzz -= Wavelenght
        End If


        If zzz < 0 Then
            zzz += Wavelenght
        End If

        Dim x As Double = zzz

        Dim Result As Single = 0

        Select Case Me.FXType
            Case TSlotEffectType.None
                Result = Center
            Case TSlotEffectType.Sin
                ' Dividing by 57.29577951308232 converts degrees to radians.
                Result = CSng(Center + AmplitudeFade * System.Math.Sin(x / 57.29577951308232))
            Case TSlotEffectType.Cos
                Result = CSng(Center + AmplitudeFade * System.Math.Cos(x / 57.29577951308232))
            Case TSlotEffectType.Rect
                Dim rslt As Double = CSng(Center + AmplitudeFade * System.Math.Sin(x / 57.29577951308232))
                ' The threshold is compared with the full output, Center included, and not with
                ' the sine alone; with Center 0.5 and amplitude 0.5, the high state covers the
                ' positive half of the sine.
                If rslt >= 0.5! Then
                    Result = Center + AmplitudeFade
                Else
                    Result = Center - AmplitudeFade
                End If
            Case TSlotEffectType.Rect_Short
                Dim rslt As Double = CSng(Center + AmplitudeFade * System.Math.Sin(x / 57.29577951308232))
                ' A higher threshold shortens the high part: with Center 0.5 and amplitude 0.5,
                ' the sine must reach (0.85 - 0.5) / 0.5 = 0.7 to switch high.
                If rslt >= 0.85! Then
                    Result = Center + AmplitudeFade
                Else
                    Result = Center - AmplitudeFade
                End If
            Case TSlotEffectType.Rect_VeryShort
                Dim rslt As Double = CSng(Center + AmplitudeFade * System.Math.Sin(x / 57.29577951308232))
                If rslt >= 0.96! Then
                    Result = Center + AmplitudeFade
                Else
                    Result = Center - AmplitudeFade
                End If
            Case TSlotEffectType.Rect_Long
                Dim rslt As Double = CSng(Center + AmplitudeFade * System.Math.Sin(x / 57.29577951308232))
                If rslt >= 0.25! Then
                    Result = Center + AmplitudeFade
                Else
                    Result = Center - AmplitudeFade
                End If
            Case TSlotEffectType.Saw
                ' Triangle that rises from Center to Center + AmplitudeFade over 0..180 degrees
                ' and falls back over 180..360; at 270 the factor is 1 - 90/180 = 0.5.
                Dim t As Double = Normalize(x)
                If t <= 180 Then
                    Result = CSng(Center + AmplitudeFade * (1.0 / 180.0 * t))
                Else
                    Result = CSng(Center + AmplitudeFade * (1.0 - 1.0 / 180.0 * (t - 180.0)))
                End If
            Case TSlotEffectType.Saw_Short
                ' Rises over the first 50 degrees and falls over the next 50, then outputs 0
                ' rather than Center for the rest of the turn.
                Dim nnn As Single = 50.0!
                Dim t As Double = Normalize(x)
                If t <= nnn Then
                    Result = CSng(Center + AmplitudeFade * (1 / nnn * t))
                ElseIf t > nnn And t < nnn * 2.0! Then
                    Result = CSng(Center + AmplitudeFade * (1.0 - 1 / nnn * (t - nnn)))
                Else
                    Result = 0
                End If
            Case TSlotEffectType.Saw_VeryShort
                Dim nnn As Single = 20.0!
                Dim t As Double = Normalize(x)
                If t <= nnn Then
                    Result = CSng(Center + AmplitudeFade * (1 / nnn * t))
                ElseIf t > nnn And t < nnn * 2.0! Then
                    Result = CSng(Center + AmplitudeFade * (1.0 - 1 / nnn * (t - nnn)))
                Else
                    Result = 0
                End If
            Case TSlotEffectType.Saw_Long
                ' With nnn at 180, the rise and fall cover the whole turn, because Normalize
                ' returns values below 360.
                Dim nnn As Single = 180.0!
                Dim t As Double = Normalize(x)
                If t <= nnn Then
                    Result = CSng(Center + AmplitudeFade * (1 / nnn * t))
                ElseIf t > nnn And t < nnn * 2.0! Then
                    Result = CSng(Center + AmplitudeFade * (1.0 - 1 / nnn * (t - nnn)))
                Else
                    Result = 0
                End If

            Case TSlotEffectType.SawDown
                Dim t As Double = Normalize(x)
                ' Falls linearly from Center + AmplitudeFade at 0 degrees toward Center at 360;
                ' SawUp below is its mirror image.
                Result = CSng(Center + AmplitudeFade * (1.0 - 1.0 / 360.0 * t))

            Case TSlotEffectType.SawUp
                Dim t As Double = Normalize(x)
                Result = CSng(Center + AmplitudeFade * (1.0 / 360.0 * t))


        End Select
        ' This final clamp keeps every shape, including None, within 0..1.
        If Result > 1.0! Then Result = 1.0!
        If Result < 0 Then Result = 0

        Return Result
    End Function


    ''' <summary>
    ''' Reduces any angle to at least 0 and below 360 degrees; Int floors, so -30 gives Int(-0.083)
    ''' = -1 and becomes 330, and the loop steps off any remainder left outside the range.
    ''' </summary>
    Private Function Normalize(ByVal value As Double) As Double
        Const huntertwenty As Double = 360.0R
        Dim x As Double = value
        If (x > huntertwenty) Then
            x -= (Int((x / huntertwenty)) * huntertwenty)
        End If
        If (x < 0) Then
            x -= (Int((x / huntertwenty)) * huntertwenty)
        End If
        Do While True
            If (x < 0) Then
                x += huntertwenty
            ElseIf (x >= huntertwenty) Then
                x -= huntertwenty
            Else
                Exit Do
            End If
        Loop
        Return x
    End Function

    ''' <summary>
    ''' All properties are value types, so the shallow MemberwiseClone copy shares no state with the
    ''' original.
    ''' </summary>
    Public Function Clone() As Object
        Return Me.MemberwiseClone
    End Function


    ''' <summary>
    ''' Writes each setting as an attribute on n, with FXType stored as its byte value.
    ''' </summary>
    Public Sub ToXML(ByVal n As System.Xml.XmlNode)
        FennoZa.xmlio.AddAttribute(n, "UID", UID)
        FennoZa.xmlio.AddAttribute(n, "FXType", CByte(FXType))
        FennoZa.xmlio.AddAttribute(n, "NumWaves", NumWaves)
        FennoZa.xmlio.AddAttribute(n, "Amplitude", Amplitude)
        FennoZa.xmlio.AddAttribute(n, "Phase", Phase)
        FennoZa.xmlio.AddAttribute(n, "Offset", Offset)
        FennoZa.xmlio.AddAttribute(n, "RpM", RpM)
    End Sub

    Public Sub FromXML(ByVal n As System.Xml.XmlNode)
        Dim b As Object
        FennoZa.xmlio.GetAttribute(n, "UID", UID)
        FennoZa.xmlio.GetAttribute(n, "NumWaves", NumWaves)
        ' FXType is read through an Object seeded with the current value and is converted back to
        ' the enum on assignment.
        b = FXType
        FennoZa.xmlio.GetAttribute(n, "FXType", b)
        FXType = b
        FennoZa.xmlio.GetAttribute(n, "Amplitude", Amplitude)
        FennoZa.xmlio.GetAttribute(n, "Phase", Phase)
        FennoZa.xmlio.GetAttribute(n, "Offset", Offset)
        FennoZa.xmlio.GetAttribute(n, "RpM", RpM)
    End Sub

End Class
