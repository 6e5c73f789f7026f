' Extends DMXValue with the timing points, effect options and scratch values a scene keeps for one
' function, identified by UID. New items are flagged with tmpSelectForStore, and Clone builds on
' the base class copy.
Imports System.Drawing.Drawing2D
Imports System.Random
Imports System.Drawing

Public Class TSceneItem
    Inherits DMXValue
    '
    Property InDelayPoint As Single = 0
    ''' <summary>
    ''' Fade points default to 100; TScene.AddItem sets InFadePoint to 0 for snap functions.
    ''' </summary>
    Property InFadePoint As Single = 100.0F
    Property OutDelayPoint As Single = 0
    Property OutFadePoint As Single= 100.0F
    Property SelectionIndex As Integer = 0
    Property FXSpeedOffset As Single = 0
    Property tmpAktValue As Integer
    Property tmpToAmplitude As Integer
    Property tmpIsOutFade As Boolean = False
    Property FadeOption As New TFadeOptions
    Property tmpUsedWayPoint As Byte = False
    Property ChannelDelayTime As Single = 0
    Property ValueOffset As Single = 0
    Property PatternGUID As String=""
    Property tmpGardientImage As Bitmap = Nothing
   '
    Public tmpGardientColorArray() As Byte
    Public tmpFXPathPoints As List(Of PointF)
    Public tmpSelectForStore As Boolean=  False
    Friend Property tmpHomeValue As Integer
    '
    ' PathEffects
    '
    Public Enum TFadePathType
        Linear
        Sinus
        Log
    End Enum

    Sub New(ByVal UID As Integer)
        '
        MyBase.New()
        '
        ' Make aktuelle an
        '
        Me.UID = UID
        tmpSelectForStore = True
    End Sub
    '
    ' Clone
    '
    Public Function Clone() As Object
        Dim CI As TSceneItem = MyBase.Clone()
        ' FadeOption is cloned so the copy gets its own options object. The timing and effect
        ' fields below are then written explicitly, so they match the source whatever the base
        ' clone carries over.
        CI.FadeOption = FadeOption.Clone
        '
        ' Kopieren neue Options
        '
        CI.InDelayPoint = InDelayPoint
        CI.InFadePoint = InFadePoint
        CI.OutDelayPoint= OutDelayPoint
        CI.OutFadePoint = OutFadePoint
        CI.SelectionIndex = SelectionIndex
        CI.FXSpeedOffset = FXSpeedOffset
        CI.PatternGUID = PatternGUID

        Return (CI)

    End Function
End Class
