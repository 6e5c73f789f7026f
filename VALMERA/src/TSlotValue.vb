Imports FennoZa.xmlio

''' <summary>
''' The value of one function (by UID) in the chaser, the programmer and a scene. Values are 0..1
''' (0 = DMX 0, 1 = DMX 255); times are in seconds of the engine's clock.
''' </summary>
Public Class TSlotValue

    Public Sub New(ByVal mUID As Integer)
        Me.UID = mUID
        Me.Effect = New TSlotEffect(mUID)
    End Sub

    Public Property UID As Integer

    ''' <summary>
    ''' Value computed on the last clock, and the start and end of the running fade.
    ''' </summary>
    Public Property ValueNow As Single
    Public Property ValueStart As Single
    Public Property ValueEnd As Single

    Public Property StartTime As Double
    Public Property FadeTime As Double

    ''' <summary>
    ''' Share of the fade time this value uses (1 = the whole fade time).
    ''' </summary>
    Public Property InFadePoint As Single = 1.0F
    ''' <summary>
    ''' Share of the effect's delay time after which this value starts (0 = at once).
    ''' </summary>
    Public Property InDelayPoint As Single = 0.0F

    Public Property IsOutfade As Boolean = False
    Public Property EffectStartTime As Double

    ''' <summary>
    ''' The waveform effect laid over the value. Never Nothing.
    ''' </summary>
    Public Property Effect As TSlotEffect

    ''' <summary>
    ''' Position of the slot's group in the selection order, 0..1.
    ''' </summary>
    Public Property SelectionOrder As Single

    ''' <summary>
    ''' Selected in the programmer (goes into a recorded scene).
    ''' </summary>
    Public Property Selected As Boolean = False
    Public Property DataChanged As Boolean = False

    ''' <summary>
    ''' Sets the value at once (no fade), clamped to 0..1, and marks the slot changed.
    ''' </summary>
    Public Sub SetProgrammerValue(ByVal v As Single)
        If v < 0 Then v = 0
        If v > 1.0F Then v = 1.0F
        ValueStart = v
        ValueEnd = v
        ValueNow = v
        DataChanged = True
    End Sub

    ''' <summary>
    ''' The set value in percent, 0..100.
    ''' </summary>
    Public Function ToPercent() As Single
        Return ValueEnd * 100.0F
    End Function

    ''' <summary>
    ''' The set value in DMX, 0..255.
    ''' </summary>
    Public Function ToDMX() As Integer
        Dim d As Integer = CInt(Math.Round(ValueEnd * 255.0F))
        If d < 0 Then d = 0
        If d > 255 Then d = 255
        Return d
    End Function

    ''' <summary>
    ''' Copy with its own effect object.
    ''' </summary>
    Public Function Clone() As Object
        Dim T As TSlotValue = DirectCast(Me.MemberwiseClone, TSlotValue)
        If Me.Effect IsNot Nothing Then
            T.Effect = DirectCast(Me.Effect.Clone, TSlotEffect)
        Else
            T.Effect = New TSlotEffect(Me.UID)
        End If
        Return T
    End Function

    ''' <summary>
    ''' Written as one scene "entry": attributes plus a child node "effect".
    ''' </summary>
    Public Sub ToXML(ByVal N As System.Xml.XmlNode)
        AddAttribute(N, "UID", UID)
        AddAttribute(N, "ValueEnd", ValueEnd)
        AddAttribute(N, "InFadePoint", InFadePoint)
        AddAttribute(N, "InDelayPoint", InDelayPoint)
        AddAttribute(N, "SelectionOrder", SelectionOrder)
        AddAttribute(N, "Selected", Selected)

        Dim NE As System.Xml.XmlNode = AddNode(N, "effect")
        Effect.ToXML(NE)
    End Sub

    Public Sub FromXML(ByVal N As System.Xml.XmlNode)
        GetAttribute(N, "UID", UID)
        GetAttribute(N, "ValueEnd", ValueEnd)
        GetAttribute(N, "InFadePoint", InFadePoint)
        GetAttribute(N, "InDelayPoint", InDelayPoint)
        GetAttribute(N, "SelectionOrder", SelectionOrder)
        GetAttribute(N, "Selected", Selected)
        ValueStart = ValueEnd
        ValueNow = ValueEnd

        Effect = New TSlotEffect(UID)
        Dim NE As System.Xml.XmlNode = GetNode(N, "effect")
        If NE IsNot Nothing Then Effect.FromXML(NE)
        Effect.UID = UID
    End Sub

End Class
