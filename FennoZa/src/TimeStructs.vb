' Converts between seconds and hours/minutes/seconds/frames timecodes at a given frame rate,
' parses colon-separated timecode text and checks it against field ranges, and holds plain fade
' and delay timing values. The seconds constructor of TimeCode snaps the time to a whole frame
' before splitting it into fields, while the two shared ToSeconds functions go the other way, from
' text or from a TimeCode. TBlockTiming and TManuelTiming are plain value holders whose
' constructors fill every field from the matching argument.
Imports System
Imports System.Math

Public Structure TimeCode
    Private _hh As Integer
    Private _mm As Integer
    Private _ss As Integer
    Private _ff As Integer
    Private _NumFrames As Integer

    ''' <summary>
    ''' A frame rate of zero or less falls back to 25. The time is first rounded to the nearest
    ''' multiple of one frame, then split by flooring. For example, 3725.52 s at 25 fps gives hour
    ''' 1, 125.52 s left, minute 2, 5.52 s left, second 5, and 0.52 × 25 = 13 frames.
    ''' </summary>
    Public Sub New(ByVal Seconds As Double, ByVal NumFrames As Integer)
        Me._NumFrames = NumFrames
        If (_NumFrames <= 0) Then
            _NumFrames = 25
        End If

        Dim t As Double
        'calc Timecode
        Dim delta As Double
        delta = 1 / Me._NumFrames
        t = Math.Round(Seconds / delta) * delta
        Dim intTime As Double
        intTime = 0
        Me._hh = Microsoft.VisualBasic.Int(t / 3600)
        intTime = t - (Me._hh * 3600.0)

        Me._mm = Microsoft.VisualBasic.Int(intTime / 60)
        intTime -= (Me._mm * 60.0)

        Me._ss = Microsoft.VisualBasic.Int(intTime)
        intTime -= Me._ss

        ' Assigning the Double to an Integer rounds to the nearest whole number, so small
        ' floating-point leftovers from the subtractions do not drop a frame.
        Me._ff = Me._NumFrames * intTime
    End Sub

    ''' <summary>
    ''' Stores the values as given, with no range check and no default for FPS, unlike the seconds
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal HH As Integer, ByVal MM As Integer, ByVal SS As Integer, ByVal FF As Integer, ByVal FPS As Integer)
        Me._hh = HH
        Me._mm = MM
        Me._ss = SS
        Me._ff = FF
        Me._NumFrames = FPS
    End Sub

    Public ReadOnly Property Hour() As Integer
        Get
            Return Me._hh
        End Get
    End Property

    Public ReadOnly Property Minute() As Integer
        Get
            Return Me._mm
        End Get
    End Property

    Public ReadOnly Property Second() As Integer
        Get
            Return Me._ss
        End Get
    End Property

    Public ReadOnly Property Frame() As Integer
        Get
            Return Me._ff
        End Get
    End Property

    Public Function ToTimeCodeString() As String
        Return Format(Me._hh, "00") & ":" & Format(Me._mm, "00") & ":" & Format(Me._ss, "00") & ":" & Format(Me._ff, "00")
    End Function

    ''' <summary>
    ''' Leaves out the frame field; ToTimeCodeString includes it.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Format(Me._hh, "00") & ":" & Format(Me._mm, "00") & ":" & Format(Me._ss, "00")
    End Function

    ''' <summary>
    ''' The Integer rate is narrowed to Byte on return.
    ''' </summary>
    Public ReadOnly Property FramesPerSecond() As Byte
        Get
            Return Me._NumFrames
        End Get
    End Property


    ''' <summary>
    ''' Walks the fields from the last one leftwards, and what each position means depends on the
    ''' field count. Four fields are HH:MM:SS:FF, three are HH:MM:SS, and two are HH:MM. For
    ''' example, "01:02:03:12" at 25 fps gives 3600 + 120 + 3 + 12 × 0.04 = 3723.48. One field or
    ''' more than four adds nothing and returns 0. Val turns non-numeric text into 0, and any
    ''' exception also returns 0.
    ''' </summary>
    Public Shared Function ToSeconds(ByVal TimeCodeTextstring As String, ByVal NumFramesPerSecond As Integer) As Double
        Try
            ' Single precision, so the frame part carries less precision than the other fields.
            Dim delta As Single
            delta = (1 / NumFramesPerSecond)
            Dim Times() As String
            Times = Split(TimeCodeTextstring, ":")

            Dim TimeSeconds As Double
            TimeSeconds = 0

            If Times.Length > 0 Then
                Dim x As Integer
                x = Times.Length - 1
                For i As Integer = 0 To Times.Length - 1
                    Dim z As Integer = x - i
                    Dim d As String
                    d = Times(z)
                    If i = 0 Then
                        If Times.Length = 4 Then
                            TimeSeconds += Val(d) * delta ' Frames
                        End If
                        If Times.Length = 3 Then
                            TimeSeconds += Val(d) ' Sekunden
                        End If

                        If Times.Length = 2 Then
                            TimeSeconds += Val(d) * 60 ' Minuten
                        End If
                    End If

                    If i = 1 Then
                        If Times.Length = 4 Then
                            TimeSeconds += Val(d) ' Sekunden
                        End If
                        If Times.Length = 3 Then
                            TimeSeconds += Val(d) * 60 ' Minuten
                        End If
                        If Times.Length = 2 Then ' Stunden
                            TimeSeconds += Val(d) * 3600
                        End If
                    End If

                    If i = 2 Then
                        If Times.Length = 4 Then
                            TimeSeconds += Val(d) * 60 ' Minuten
                        End If
                        If Times.Length = 3 Then ' Stunden
                            TimeSeconds += Val(d) * 3600

                        End If
                    End If

                    If i = 3 Then ' Stunden
                        If Times.Length = 4 Then
                            TimeSeconds += Val(d) * 3600
                        End If
                    End If

                Next i
            End If

            Return TimeSeconds
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Shared Function ToSeconds(ByVal TC As TimeCode) As Double
        Dim TimeSeconds As Double
        TimeSeconds = 0

        ' Frames become seconds as frame count divided by frame rate. For example, 1:02:03:12 at
        ' 25 fps gives 3723.48, the same total that ToSeconds gives for the matching text.
        TimeSeconds = ((TC._hh * 3600) + (TC._mm * 60) + (TC._ss) + (((1 / TC._NumFrames) * TC._ff)))

        Return TimeSeconds
    End Function

    ''' <summary>
    ''' Reads positions from the right as frames, seconds, minutes and hours, whatever the field
    ''' count. The last field must be 0 to NumFrames−1, seconds and minutes 0 to 59, and hours 0 to
    ''' 23. Any field beyond the fourth is not checked. The last field of "01:30" is therefore
    ''' checked against the frame limit, although ToSeconds reads it as minutes. Non-numeric text
    ''' becomes 0 through Val and passes.
    ''' </summary>
    Public Shared Function CheckFormat(ByVal TimeCodeString As String, ByVal NumFrames As Integer) As Boolean
        Try
            Dim Ret As Boolean

            Dim Times() As String
            Times = Split(TimeCodeString, ":")
            If Times.Length <= 0 Then Return False
            Ret = False
            If Times.Length > 0 Then
                Dim x As Integer
                x = Times.Length - 1
                Ret = True
                For i As Integer = 0 To Times.Length - 1
                    Dim z As Integer = x - i
                    Dim d As String
                    d = Times(z)
                    If i = 0 Then
                        ' At 25 fps a frame field of 25 fails, and 24 passes.
                        If Val(d) < 0 Or Val(d) > NumFrames - 1 Then
                            Ret = False
                            Exit For
                        End If
                    End If

                    If i = 1 Then
                        If Val(d) < 0 Or Val(d) > 59 Then
                            Ret = False
                            Exit For
                        End If
                    End If

                    If i = 2 Then
                        If Val(d) < 0 Or Val(d) > 59 Then
                            Ret = False
                            Exit For
                        End If
                    End If

                    If i = 3 Then ' Stunden
                        If Val(d) < 0 Or Val(d) > 23 Then
                            Ret = False
                            Exit For
                        End If
                    End If

                Next i
            End If

            Return Ret
        Catch ex As Exception
            Return False
        End Try

    End Function
End Structure
''' <summary>
''' The constructor copies its eight arguments, in order, into the eight public fields.
''' </summary>
Public Structure TBlockTiming
    Public FadeTime As Double
    Public DelayTime As Double

    Public ALC_Used As Boolean
    Public ALC_InFadeTime As Double
    Public ALC_InDelayTime As Double
    Public ALC_OutFadeTime As Double
    Public ALC_OutDelayTime As Double

    Public FXSpeedOffset As Single

    Public Sub New(ByVal mFadeTime As Double, ByVal mDelayTime As Double, ByVal mALC_Used As Boolean, ByVal mALC_InFadetime As Double, ByVal mALC_InDelaytime As Double, ByVal mALC_OutFadeTime As Double, ByVal mALC_OutDelaytime As Double, ByVal mFXSpeedOffset As Single)
        Me.FadeTime = mFadeTime
        Me.DelayTime = mDelayTime

        Me.ALC_Used = mALC_Used
        Me.ALC_InFadeTime = mALC_InFadetime
        Me.ALC_InDelayTime = mALC_InDelaytime
        Me.ALC_OutFadeTime = mALC_OutFadeTime
        Me.ALC_OutDelayTime = mALC_OutDelaytime

        Me.FXSpeedOffset = mFXSpeedOffset
    End Sub
End Structure
''' <summary>
''' Holds one fade time and one delay time, both set by the constructor.
''' </summary>
Public Structure TManuelTiming
    Public FadeTime As Double
    Public DelayTime As Double

    Public Sub New(ByVal mFadeTime As Double, ByVal mDelayTime As Double)
        Me.FadeTime = mFadeTime
        Me.DelayTime = mDelayTime
    End Sub
End Structure
