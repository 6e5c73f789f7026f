' Tracks fade and effect state for up to 65536 channels, keyed by UID, in three parallel arrays:
' the value a fade starts from (VonValue), the current value (AktValue) and the target (ToValue).
' BeginInFade and BeginOutFade queue requests in a locked pending list. Each call to
' Channel_Calculate for one channel runs three steps. It promotes at most one due request to the
' target, interpolates the current value between start and target by elapsed fade time, and then
' runs the wave, path or gradient effect to produce AfterFXValue. The getters read those slots. A
' GUID of "PROGRAMMER" changes behaviour: newer requests replace superseded ones, pause is
' honoured, and the chaser-wide waypoint path is used. The class also renders a small gradient
' preview image.
Imports System.Drawing.Drawing2D

Public Class TChaser
  ''' <summary>
  ''' Pending fade requests from all channels. BeginInFade caps it at 4096 entries. Readers copy it
  ''' under its own lock, and a request is removed once CheckNeueAnforderung has promoted it.
  ''' </summary>
  Private Anforderung As New List(Of TSceneItem)
  ''' <summary>
  ''' Value at the start of the running fade, indexed directly by UID, so a UID outside 0..65535
  ''' throws IndexOutOfRangeException.
  ''' </summary>
  Private VonValue(65535) As TSceneItem '256*256
  ''' <summary>
  ''' Current state per channel, including the final AfterFXValue. Nothing means the channel is
  ''' inactive, and Channel_Calculate then returns False.
  ''' </summary>
  Private AktValue(65535) As TSceneItem '256*256
  ''' <summary>
  ''' Target request per channel, taken from Anforderung. CalculateFades clears it together with the
  ''' other two slots when a fade with ResetAfterFade ends.
  ''' </summary>
  Private ToValue(65535) As TSceneItem '256*256

  Private _GUID As String = ""
  Public Property IsInUsed As Boolean = False
  Public Property WillInUsed As Boolean = False
  ''' <summary>
  ''' Set to True by GetChannelExist, and reset to False by Clear and ChannelRemove.
  ''' </summary>
  Friend Property ChaserHasChannels As Boolean

  Private _PathWayPoints As New List(Of PointF)
  ''' <summary>
  ''' Dense point list built by Splines from _PathWayPoints. In programmer mode CalculateFX indexes
  ''' it by wave angle.
  ''' </summary>
  Private _PathAllPoints As New List(Of PointF)
  Private _UsedSpline As Boolean

  ''' <summary>
  ''' Raised by Channel_Calculate when any current item is tmpSelectForStore. Nothing in this class
  ''' resets it.
  ''' </summary>
  Friend StoreChannelsExist As Boolean

  Public Sub New(ChaserGUID As String)
    _GUID = ChaserGUID
  End Sub

  Public ReadOnly Property GUID As String
    Get
      Return _GUID
    End Get
  End Property

  Friend Function GetCountAnforderungen() As Integer
    Return Anforderung.Count
  End Function


  ''' <summary>
  ''' After this call every member that indexes the arrays or locks Anforderung throws, so the
  ''' instance must not be used again.
  ''' </summary>
  Public Sub Dispose()
    VonValue = Nothing
    AktValue = Nothing
    ToValue = Nothing
    Anforderung = Nothing
  End Sub


  Dim mGardientColor As TColorMove
  Dim mGardienImage As Bitmap
  ''' <summary>
  ''' Stores the colour move and renders its preview. The result is Nothing when mColorMove is
  ''' Nothing.
  ''' </summary>
  Public Function CreateGardientColorImage(mColorMove As TColorMove) As Image
    mGardientColor = mColorMove
    CreateGardientImage(mGardientColor)
    Return mGardienImage
  End Function
  Public Function GetGardientColor() As TColorMove
    Return mGardientColor
  End Function
  Public Function GetGardientColorImage() As Bitmap
    Return mGardienImage
  End Function


  ''' <summary>
  ''' Draws a 100x10 strip in which stop positions 0..1 map to pixels 0..100. Each consecutive pair
  ''' of stops fills its span with a linear gradient, for example red at 0.2 and blue at 0.5 fill x
  ''' 20..50. Pairs at the same position are skipped, because a LinearGradientBrush with two equal
  ''' points cannot be built.
  ''' </summary>
  Private Sub CreateGardientImage(mColorMove As TColorMove)
    Dim Bmp As New Bitmap(100, 10)
    Dim GardientGraph As Graphics = Graphics.FromImage(Bmp)

    If mColorMove IsNot Nothing Then
      ' With fewer than two stops nothing is drawn, but a blank image is still returned.
      For n As Integer = 1 To mColorMove.GardientColors.Count - 1
        Dim Von As Single = mColorMove.GardientColors(n - 1).Position * 100
        Dim Bis As Single = mColorMove.GardientColors(n - 0).Position * 100
        Dim Color1 As Color = mColorMove.GardientColors(n - 1).PointColor
        Dim Color2 As Color = mColorMove.GardientColors(n - 0).PointColor

        If Von <> Bis Then
          Dim BP As New LinearGradientBrush(New PointF(Von, 0), New PointF(Bis, 0), Color1, Color2)
          GardientGraph.FillRectangle(BP, Von, 0, Bis - Von, 10)
          BP.Dispose()
        End If
      Next
      ' GetThumbnailImage yields a separate image, so disposing Bmp below leaves mGardienImage
      ' usable.
      mGardienImage = Bmp.GetThumbnailImage(Bmp.Width, Bmp.Height, Nothing, Nothing)
    Else
      mGardienImage = Nothing
    End If

    GardientGraph.Dispose()
    If Bmp IsNot Nothing Then
      Bmp.Dispose()
      Bmp = Nothing
    End If

  End Sub


  ''' <summary>
  ''' Stores the caller's list reference and rebuilds _PathAllPoints. Nothing clears both the path
  ''' and the point list.
  ''' </summary>
  Public Sub SetWayPoints(WayPoints As List(Of PointF), UsedSpline As Boolean)
    _PathWayPoints = WayPoints
    _UsedSpline = UsedSpline

    If WayPoints Is Nothing Then
      _PathWayPoints = Nothing
      _PathAllPoints.Clear()
      Exit Sub
    End If
    If UsedSpline Then
      _PathAllPoints = Splines.CreateSpline(WayPoints, 255)
    Else
      _PathAllPoints = Splines.CreateLines(WayPoints, 255)
    End If

  End Sub
  Public Function UsedSpline() As Boolean
    Return _UsedSpline
  End Function
  Public Function GetWayPoints() As List(Of PointF)
    Return _PathWayPoints
  End Function


  ''' <summary>
  ''' Makes the channel jump straight to value with no fade and no queued request. Each of the three
  ''' slots receives its own Clone result.
  ''' </summary>
  Friend Sub SetChannelValueFast(UID As Integer, value As TSceneItem)

    If ToValue(UID) Is Nothing Then ToValue(UID) = New TSceneItem(UID)
    If AktValue(UID) Is Nothing Then AktValue(UID) = New TSceneItem(UID)
    If VonValue(UID) Is Nothing Then VonValue(UID) = New TSceneItem(UID)

    ToValue(UID) = value.Clone
    AktValue(UID) = value.Clone
    VonValue(UID) = value.Clone
  End Sub

  ''' <summary>
  ''' Fügt einen Kanal hinzu. Daruch die Anforderungsliste wird die Aktuelle Anforderung geholt
  ''' </summary>
  ''' <param name="UID"></param>
  ''' <param name="value"></param>
  ''' <param name="StartTime"></param>
  ''' <param name="FadeTime"></param>
  ''' <remarks></remarks>
  Friend Sub BeginInFade(UID As Integer, value As TSceneItem, StartTime As Double, FadeTime As Double)
    ' StartTime includes the per-channel delay and decides when the request becomes due, while
    ' FXStartTime keeps the undelayed start. For example, start 10 with delay 0.5 becomes due at
    ' 10.5.
    Dim NewAnforderung As New TSceneItem(UID)
    NewAnforderung = value.Clone
    NewAnforderung.StartTime = StartTime + value.ChannelDelayTime
    NewAnforderung.FXStartTime = StartTime
    NewAnforderung.FadeTime = FadeTime
    NewAnforderung.ResetAfterFade = False

    NewAnforderung.UID = UID
    NewAnforderung.TempWinkelCounter = 0
    NewAnforderung.LastTime = StartTime
    NewAnforderung.tmpIsOutFade = False
    NewAnforderung.FadeOption.FadeType = value.FadeOption.FadeType


    ' Raises RpM by FXSpeedOffset percent. For example, RpM 60 with offset 50 gives 60 + 30 = 90.
    Dim SpeedUpdate As Single = (NewAnforderung.RpM / 100) * NewAnforderung.FXSpeedOffset
    NewAnforderung.RpM += SpeedUpdate

    ' In Bounce mode the angle counter starts one degree inside the bound for the start direction.
    ' With TogleWinkelLeft 0 and Forward it starts at 1; with TogleWinkelRight 180 and Reverse it
    ' starts at 179.
    If NewAnforderung.Direction = TDirection.Bounce Then
      If NewAnforderung.BNC_StartReverse = False Then
        NewAnforderung.AktDirection = TDirection.Forward
      Else
        NewAnforderung.AktDirection = TDirection.Reverse
      End If
      If NewAnforderung.AktDirection = TDirection.Forward Then NewAnforderung.TempWinkelCounter = NewAnforderung.TogleWinkelLeft + 1
      If NewAnforderung.AktDirection = TDirection.Reverse Then NewAnforderung.TempWinkelCounter = NewAnforderung.TogleWinkelRight - 1
    Else
      NewAnforderung.AktDirection = NewAnforderung.Direction
    End If

    ' Programmer only: removes pending in-fade requests for this UID whose StartTime is at or
    ' before the new start, so the newest request supersedes them. Out-fades stay queued.
    SyncLock Anforderung
      If GUID = "PROGRAMMER" Then
        Dim NewList As New System.Collections.Generic.List(Of TSceneItem)
        For Each item As TSceneItem In Anforderung
          If item.UID = UID And item.StartTime <= StartTime And item.tmpIsOutFade = False Then
            NewList.Add(item)
          End If
        Next
        For Each item As TSceneItem In NewList
          Anforderung.Remove(item)
        Next
      End If

      ' Once 4096 requests are pending, further requests are dropped without notice.
      If Anforderung.Count < 4096 And NewAnforderung IsNot Nothing Then
        Anforderung.Add(NewAnforderung)
      End If
    End SyncLock
  End Sub

  ''' <summary>
  ''' Entfernt einen Kanal, alscho er wird auf outfade gestellt(OutFade). Fügt einen Kanal hinzu. Daruch die Anforderungsliste wird 
  ''' </summary>
  ''' <param name="UID"></param>
  ''' <param name="StartTime"></param>
  ''' <param name="FadeTime"></param>
  ''' <remarks></remarks>
  Friend Sub BeginOutFade(UID As Integer, value As TSceneItem, StartTime As Double, FadeTime As Double)
    ' Builds an out-fade. Center goes to tmpHomeValue, and Amplitude and RpM go to 0.
    ' ResetAfterFade makes CalculateFades clear all three slots when the fade ends.
    Dim NewAnforderung As New TSceneItem(UID)
    NewAnforderung.UID = UID

    ' Snapshots the current state as the fade start before the request is built from it.
    If AktValue(UID) IsNot Nothing Then VonValue(UID) = AktValue(UID).Clone Else VonValue(UID) = Nothing


    If NewAnforderung Is Nothing Then
      NewAnforderung = ToValue(UID)
    End If
    If NewAnforderung Is Nothing Then Exit Sub

    ' Starting from a clone of the current state keeps the running effect settings, so the wave
    ' continues while it fades out.
    If AktValue(UID) IsNot Nothing Then NewAnforderung = AktValue(UID).Clone

    NewAnforderung.Center = value.tmpHomeValue
    NewAnforderung.Amplitude = 0
    NewAnforderung.RpM = 0
    NewAnforderung.FadeOption = value.FadeOption
    NewAnforderung.StartTime = StartTime + value.ChannelDelayTime
    NewAnforderung.FadeTime = FadeTime
    NewAnforderung.tmpIsOutFade = True
    NewAnforderung.ResetAfterFade = True
    NewAnforderung.tmpGardientImage = Nothing
    NewAnforderung.tmpGardientColorArray = Nothing
    NewAnforderung.tmpFXPathPoints = Nothing

    NewAnforderung.ValueOffset = 0

    ' ACD settings are carried over from the snapshot taken above.
    If VonValue(UID) IsNot Nothing Then

      NewAnforderung.ACD_Enabled = VonValue(UID).ACD_Enabled
      NewAnforderung.ACD_InDelay = VonValue(UID).ACD_InDelay
      NewAnforderung.ACD_InFade = VonValue(UID).ACD_InFade
      NewAnforderung.ACD_OutDelay = VonValue(UID).ACD_OutDelay
      NewAnforderung.ACD_OutFade = VonValue(UID).ACD_OutFade

    End If

    SyncLock Anforderung
      If NewAnforderung IsNot Nothing Then Anforderung.Add(NewAnforderung)
    End SyncLock
  End Sub


  ''' <summary>
  ''' Runs the per-tick sequence for one channel: promote, interpolate, then apply the effect.
  ''' Returns False when the channel has no current state, for example before its first request is
  ''' due or after an out-fade has reset it.
  ''' </summary>
  Friend Function Channel_Calculate(AktTime As Double, UID As Integer, FromValue As Integer) As Boolean

    CheckNeueAnforderung(AktTime, UID, FromValue)
    CalculateFades(AktTime, UID)
    ' The effect runs on the current state but takes its FXStartTime from the target.
    If ToValue(UID) IsNot Nothing Then CalculateFX(AktTime, AktValue(UID), ToValue(UID).FXStartTime)

    If AktValue(UID) Is Nothing Then Return False
    If AktValue(UID).tmpSelectForStore Then StoreChannelsExist = True

    Return True
  End Function

  ''' <summary>
  ''' Setzt die aktuellen Velues.(Nach erreichen der Endwerte)
  ''' </summary>
  ''' <param name="AktTime"></param>
  ''' <param name="UID"></param>
  ''' <remarks></remarks>
  Private Sub CheckNeueAnforderung(AktTime As Double, UID As Integer, FromValue As Integer)
    Dim OldAnforderungen As New List(Of TSceneItem)


    SyncLock Anforderung
      OldAnforderungen.AddRange(Anforderung)
    End SyncLock


    Dim ActAnforderung As TSceneItem = ToValue(UID)
    Dim RemoveList As New List(Of TSceneItem)
    For Each item As TSceneItem In OldAnforderungen
      If AktTime >= item.StartTime And item.UID = UID Then

        If ActAnforderung Is Nothing Then ActAnforderung = item.Clone

        ToValue(UID) = ActAnforderung
        ' With UsedCenter the target is replaced by a clone of the request but keeps its previous
        ' Amplitude, Phase and RpM. The local _Center holds the Amplitude. Those three are
        ' overwritten further down only when the matching Used flag is set.
        If item.FadeOption.UsedCenter Then
          Dim _Center As Integer = ActAnforderung.Amplitude
          Dim _Phase As Single = ActAnforderung.Phase
          Dim _RpM As Single = ActAnforderung.RpM


          ActAnforderung = item.Clone
          ToValue(UID) = ActAnforderung
          ActAnforderung.Amplitude = _Center
          ActAnforderung.Phase = _Phase
          ActAnforderung.RpM = _RpM
        End If




        ActAnforderung.tmpIsOutFade = item.tmpIsOutFade
        ActAnforderung.ResetAfterFade = item.ResetAfterFade
        'Wenn Fade aus dann starttime auf now Setzen und winkel und die richtung von akt anforderung übernehmen
        If item.tmpIsOutFade = False Then
          ActAnforderung.StartTime = item.StartTime
          ActAnforderung.Direction = item.Direction
        Else
          ActAnforderung.StartTime = AktTime


          If AktValue(UID) IsNot Nothing Then
            ActAnforderung.TempWinkelCounter = AktValue(UID).TempWinkelCounter
            ActAnforderung.FXStartTime = AktValue(UID).LastTime
            AktValue(UID).tmpGardientImage = Nothing
            AktValue(UID).tmpGardientColorArray = Nothing
            AktValue(UID).tmpFXPathPoints = Nothing
          End If
        End If
        If item.FadeOption.UsedAmplitude Then ActAnforderung.Amplitude = item.Amplitude
        If item.FadeOption.UsedPhase Then ActAnforderung.Phase = item.Phase
        If item.FadeOption.UsedRpM Then ActAnforderung.RpM = item.RpM
        ' Fade options and time are replaced only when some Fade flag is set; otherwise the target
        ' keeps its previous ones.
        If item.FadeOption.FadeAmplitude Or item.FadeOption.FadeCenter Or item.FadeOption.FadePhase Or
         item.FadeOption.FadeRpM Then
          ActAnforderung.FadeOption = item.FadeOption.Clone
          ActAnforderung.FadeTime = item.FadeTime
        End If

        ' The current state becomes the fade start. OldAfterFXValue keeps the last output as the
        ' base for the centre blend in CalculateFX.
        If AktValue(UID) IsNot Nothing Then
          VonValue(UID) = AktValue(UID).Clone
          AktValue(UID).FadeOption = ActAnforderung.FadeOption
          AktValue(UID).OldAfterFXValue = AktValue(UID).AfterFXValue
          AktValue(UID).tmpIsOutFade = ActAnforderung.tmpIsOutFade
        Else
          VonValue(UID) = New TSceneItem(UID)
        End If

        ' This repeats the Bounce start setup from BeginInFade on the merged target.
        If ActAnforderung.Direction = TDirection.Bounce Then
          If ActAnforderung.BNC_StartReverse = False Then
            ActAnforderung.AktDirection = TDirection.Forward
          Else
            ActAnforderung.AktDirection = TDirection.Reverse
          End If
          If ActAnforderung.AktDirection = TDirection.Forward Then ActAnforderung.TempWinkelCounter = ActAnforderung.TogleWinkelLeft + 1 Else ActAnforderung.TempWinkelCounter = ActAnforderung.TogleWinkelRight - 1
        Else
          ActAnforderung.AktDirection = ActAnforderung.Direction
        End If
        ' For an in-fade only, the current state adopts the new angle, direction, time base and
        ' cached effect data.
        If AktValue(UID) IsNot Nothing And ActAnforderung.tmpIsOutFade = False Then
          AktValue(UID).TempWinkelCounter = ActAnforderung.TempWinkelCounter
          AktValue(UID).AktDirection = ActAnforderung.AktDirection
          AktValue(UID).LastTime = ActAnforderung.FXStartTime

          AktValue(UID).tmpGardientImage = ActAnforderung.tmpGardientImage
          AktValue(UID).tmpGardientColorArray = ActAnforderung.tmpGardientColorArray
          AktValue(UID).tmpFXPathPoints = ActAnforderung.tmpFXPathPoints
        End If
        ' Only the promoted request is removed, and Exit For stops the scan.
        RemoveList.Add(item)
        Exit For
      End If
    Next
    SyncLock Anforderung
      For Each item As TSceneItem In RemoveList
        Anforderung.Remove(item)
      Next
    End SyncLock
  End Sub

  ''' <summary>
  ''' Turns the time elapsed since the target's StartTime into a 0..1 fade fraction, optionally
  ''' shaped. It interpolates Center, Amplitude, Phase and RpM from VonValue to the target according
  ''' to the current FadeOption flags, then copies the non-faded settings. Any exception is
  ''' swallowed, leaving the slots as they were.
  ''' </summary>
  Private Sub CalculateFades(AktTime As Double, UID As Integer)
    Try

      If ToValue(UID) Is Nothing Then Exit Sub


      Dim VTo As TSceneItem
      SyncLock ToValue(UID)
        VTo = ToValue(UID)
      End SyncLock
      If VTo Is Nothing Then Exit Sub

      ' When a channel first appears, its current state is seeded from the target.
      If AktValue(UID) Is Nothing Then
        AktValue(UID) = New TSceneItem(UID)
        AktValue(UID).TempWinkelCounter = VTo.TempWinkelCounter
        AktValue(UID).AktDirection = VTo.AktDirection
        AktValue(UID).LastTime = VTo.FXStartTime
        AktValue(UID).FadeOption = VTo.FadeOption.Clone
        AktValue(UID).tmpUsedWayPoint = VTo.tmpUsedWayPoint

        AktValue(UID).tmpGardientImage = VTo.tmpGardientImage
        AktValue(UID).tmpGardientColorArray = VTo.tmpGardientColorArray
        AktValue(UID).tmpFXPathPoints = VTo.tmpFXPathPoints

        AktValue(UID).ValueOffset = VTo.ValueOffset

      End If

      If VonValue(UID) Is Nothing Then
        VonValue(UID) = New TSceneItem(UID)
      End If


      'Berechnet die Akt Werte zwischen von und nach
      Dim AktFadeTime As Double = AktTime - VTo.StartTime

      ' Before the target's start time, for example during a channel delay, nothing changes.
      If AktFadeTime < 0 Then Exit Sub


      Dim Fadetime As Double = VTo.FadeTime

      ' A fade time of zero or less becomes 1 ms, so the division works and the fade completes on
      ' the next tick.
      If Fadetime <= 0 Then Fadetime = 0.001
      If AktFadeTime > Fadetime Then AktFadeTime = Fadetime
      Dim Percentage As Single = 1
      ' For example, FadeTime 2 with 0.5 elapsed gives 0.25.
      If Fadetime > 0 Then Percentage = 1 / CSng(Fadetime) * CSng(AktFadeTime) ' 0..1


      ' Sinus easing equals (1 - cos(pi*p)) / 2, so 0 maps to 0, 0.5 to 0.5 and 1 to 1.
      If VTo.FadeOption.FadeType = TSceneItem.TFadePathType.Sinus Then
        Dim time2 As Single = 3.1415927F * Percentage + 1.5707903F
        Percentage = 1 - ((CSng(System.Math.Sin(time2)) + 1) / 2)
      End If

      ' Log shaping uses log10(1 + 10p), which reaches 1 at p = 0.9. The value 1.04 at p = 1 is
      ' clamped below.
      If VTo.FadeOption.FadeType = TSceneItem.TFadePathType.Log Then

        Dim tlog As Single = 1 + Percentage * 10    'Log10 in VB.net nur für zahlen über 0
        If tlog > 0 Then Percentage = CSng(Math.Log10(tlog)) Else Percentage = 0
      End If
      If Percentage < 0 Then Percentage = 0
      If Percentage > 1 Then Percentage = 1


      ' Each value either interpolates (Fade flag) or jumps to the target (Used flag only). Int
      ' truncates the difference. For example, Center 1000 going to 3000 at 0.25 gives 1500.
      If AktValue(UID).FadeOption.UsedCenter Then
        If AktValue(UID).FadeOption.FadeCenter Then
          AktValue(UID).Center = CInt((((Int(VTo.Center - VonValue(UID).Center)) * Percentage) + VonValue(UID).Center))
        Else
          If VTo IsNot Nothing Then AktValue(UID).Center = VTo.Center
        End If
      End If
      If AktValue(UID).FadeOption.UsedAmplitude Then
        If AktValue(UID).FadeOption.FadeAmplitude Then
          AktValue(UID).Amplitude = CInt((((Int(VTo.Amplitude - VonValue(UID).Amplitude)) * Percentage) + VonValue(UID).Amplitude))
        Else
          If VTo IsNot Nothing Then AktValue(UID).Amplitude = VTo.Amplitude
        End If
      End If
      If AktValue(UID).FadeOption.UsedPhase Then
        If AktValue(UID).FadeOption.FadePhase Then
          AktValue(UID).Phase = CSng(((VTo.Phase - VonValue(UID).Phase) * Percentage) + VonValue(UID).Phase)
          ' TempPhase follows Phase only while the phase is being faded.
          AktValue(UID).TempPhase = AktValue(UID).Phase
        Else
          If VTo IsNot Nothing Then AktValue(UID).Phase = VTo.Phase
        End If
      End If
      If AktValue(UID).FadeOption.UsedRpM Then
        If AktValue(UID).FadeOption.FadeRpM Then
          AktValue(UID).RpM = CInt(((Int(VTo.RpM - VonValue(UID).RpM)) * Percentage) + VonValue(UID).RpM)
        Else
          If VTo IsNot Nothing Then AktValue(UID).RpM = VTo.RpM
        End If
      End If

      If ToValue(UID) IsNot Nothing Then

        AktValue(UID).VisibleWaves = VTo.VisibleWaves
        AktValue(UID).Effect = VTo.Effect
        AktValue(UID).EffectGUID = VTo.EffectGUID
        AktValue(UID).GoOut = VTo.GoOut
        AktValue(UID).NumWaves = VTo.NumWaves
        AktValue(UID).Offset = VTo.Offset
        AktValue(UID).StartTime = VTo.StartTime
        AktValue(UID).FadeTime = VTo.FadeTime
        AktValue(UID).MaxPhase = VTo.MaxPhase
        AktValue(UID).FXStartTime = VTo.FXStartTime
        AktValue(UID).VisibleWaves = VTo.VisibleWaves
        AktValue(UID).TogleWinkelRight = VTo.TogleWinkelRight
        AktValue(UID).TogleWinkelLeft = VTo.TogleWinkelLeft
        AktValue(UID).Direction = VTo.Direction
        AktValue(UID).BNC_StartReverse = VTo.BNC_StartReverse
        AktValue(UID).ACD_Enabled = VTo.ACD_Enabled
        AktValue(UID).ACD_InDelay = VTo.ACD_InDelay
        AktValue(UID).ACD_InFade = VTo.ACD_InFade
        AktValue(UID).ACD_OutDelay = VTo.ACD_OutDelay
        AktValue(UID).ACD_OutFade = VTo.ACD_OutFade
        AktValue(UID).ResetAfterFade = VTo.ResetAfterFade
        AktValue(UID).InDelayPoint = VTo.InDelayPoint
        AktValue(UID).OutDelayPoint = VTo.OutDelayPoint
        AktValue(UID).UID = UID

        ' When a fade with ResetAfterFade completes, which is the case for out-fades, all three
        ' slots are cleared and the channel ends.
        If AktFadeTime >= Fadetime And AktValue(UID).ResetAfterFade = True Then
          ToValue(UID) = Nothing
          AktValue(UID) = Nothing
          VonValue(UID) = Nothing
        End If

        VTo = Nothing
      End If
    Catch ex As Exception

    End Try

  End Sub


  ''' <summary>
  ''' Advances the channel's angle counter and maps the angle to an output in 0..65535, stored as
  ''' AfterFXValue. Without an effect or waypoint the base value is Center with no offset applied.
  ''' An early Exit Sub on a bad path index, or a swallowed exception, leaves the previous
  ''' AfterFXValue in place.
  ''' </summary>
  Friend Sub CalculateFX(AktTime As Double, av As TSceneItem, FXStartTime As Double)

    Try
      If av Is Nothing Then Exit Sub
      Dim FXTime As Double
      Dim Normaliz As Double = 360
      Dim akt_Value As Integer = av.Center
      If av.Effect IsNot Nothing Or av.tmpUsedWayPoint > 0 Then
        Dim aps As Single = CSng(Math.Round(av.NumWaves, 1))
        Dim Max_aps As Single = CSng(Math.Round(av.VisibleWaves, 1))
        Dim aphase As Single = CSng(Math.Round(av.Phase, 1))
        aphase = CSng(Normalize(aphase))

        ' NumWaves of zero or less becomes 0.01, so the angle is not multiplied by zero.
        If aps <= 0 Then aps = 0.01
        Dim cm_gap As Double

        FXTime = AktTime - FXStartTime

        ' Converts RpM to degrees per second. For example, 60 rpm gives 360 deg/s, so a 0.1 s tick
        ' advances 36 degrees.
        Dim speed_ As Single = CSng((av.RpM * 360 / 60))
        cm_gap = speed_ * (AktTime - av.LastTime)
        av.LastTime = AktTime
        Dim calculate As Boolean = True
        ' A programmer pause freezes the counter, but LastTime is still updated, so resuming does
        ' not jump by the paused time.
        If GUID = "PROGRAMMER" And av.TempPause = True Then calculate = False


        If calculate Then
          If av.AktDirection = TDirection.Forward Then
            av.TempWinkelCounter += cm_gap
          Else
            av.TempWinkelCounter -= cm_gap
          End If
        End If

        cm_gap = av.TempWinkelCounter

        ' Bounce flips direction once the counter passes a bound and clamps it there. For example,
        ' right bound 180, counter 190 and Forward become Reverse at 180.
        If av.Direction = TDirection.Bounce Then
          If cm_gap > av.TogleWinkelRight And av.AktDirection = TDirection.Forward Then
            av.AktDirection = TDirection.Reverse
            av.TempWinkelCounter = av.TogleWinkelRight
            cm_gap = av.TogleWinkelRight
          ElseIf cm_gap < av.TogleWinkelLeft And av.AktDirection = TDirection.Reverse Then
            av.AktDirection = TDirection.Forward
            av.TempWinkelCounter = av.TogleWinkelLeft
            cm_gap = av.TogleWinkelLeft
          End If
        Else : av.AktDirection = av.Direction
        End If

        ' The final angle is (counter + Offset + Phase) * NumWaves, wrapped into 0..360. For
        ' example, (100 + 20 + 30) * 2 = 300.
        Dim winkel As Double = av.Offset + aphase
        cm_gap += winkel
        cm_gap = cm_gap * aps
        cm_gap = Normalize(cm_gap)
        av.AktWinkel = cm_gap
        Dim IWinkel As Integer = CInt(Int(cm_gap))
'''''''''''''''''Wenn Effect Benutzt wird''''''''''''''''''''''''''''''''
        If av.Effect IsNot Nothing Then
          ' The effect table is indexed by whole degrees 0..359 and scaled by Amplitude around
          ' Center.
          akt_Value = CInt(av.Center + (av.Amplitude * av.Effect(IWinkel)))
        End If

        If GUID = "PROGRAMMER" Then
          '''''''''''''''Wenn Path Benutzt wird'''''''''''''''''''''''''''
          If _PathWayPoints IsNot Nothing Then
            If _PathWayPoints.Count > 0 Then
              ' Maps the angle onto a path index. With 255 points and angle 180 this gives 254 /
              ' 360 * 180 = 127. An index out of range exits without new output. Mode 1 reads X
              ' and mode 2 reads Y.
              Dim PathIndex As Integer = CInt((_PathAllPoints.Count - 1) / 360 * CSng(cm_gap))

              If PathIndex < 0 Or PathIndex > _PathAllPoints.Count - 1 Then
                Exit Sub
              End If
              Dim PathWert1 As Single = _PathAllPoints.Item(PathIndex).X
              Dim PathWert2 As Single = _PathAllPoints.Item(PathIndex).Y
              If av.tmpUsedWayPoint = 1 Then
                akt_Value = CInt(av.Center + (av.Amplitude * PathWert1)) - 32768
              ElseIf av.tmpUsedWayPoint = 2 Then
                akt_Value = CInt(av.Center + (av.Amplitude * PathWert2)) - 32768
              End If
            End If
          End If

        Else
          ' Outside programmer mode the item's own path points are used instead of the chaser
          ' path.
          If av.tmpFXPathPoints IsNot Nothing Then
            If av.tmpFXPathPoints.Count > 0 Then
              Dim PathIndex As Integer = CInt((av.tmpFXPathPoints.Count - 1) / 360 * CSng(cm_gap))

              If PathIndex < 0 Or PathIndex > av.tmpFXPathPoints.Count - 1 Then Exit Sub
              Dim PathWert1 As Single = av.tmpFXPathPoints.Item(PathIndex).X
              Dim PathWert2 As Single = av.tmpFXPathPoints.Item(PathIndex).Y
              If av.tmpUsedWayPoint = 1 Then
                akt_Value = CInt(av.Center + (av.Amplitude * PathWert1)) - 32768
              ElseIf av.tmpUsedWayPoint = 2 Then
                akt_Value = CInt(av.Center + (av.Amplitude * PathWert2)) - 32768
              End If
            End If
            '''''''''''''''Wenn Bitmap Benutzt wird'''''''''''''''''''''''''''
          End If
          ' Rebuilds the 100x10 gradient from the stored colour array and reads row 5 at column
          ' angle / 3.6, capped at 99. Modes 3 to 5 take R, G or B times 256, and modes 6 to 8
          ' take the inverse. For example, angle 180 gives column 50, and R 128 gives 32768.
          If av.tmpGardientImage IsNot Nothing Then

            Dim mav As TSceneItem = av.Clone
            Dim Bmp As Bitmap = BitmapHelper.GetBitmapFromArray(av.tmpGardientColorArray, 100, 10, Imaging.PixelFormat.Format24bppRgb)
            Dim PositionX As Single = (1 / 3.6) * cm_gap

            If PositionX > 99 Then PositionX = 99
            Dim icolor As Integer
            Dim returnc As Color
            If av.tmpUsedWayPoint = 3 Then
              icolor = CInt(PositionX)
              returnc = Bmp.GetPixel(icolor, 5)
              akt_Value = returnc.R * 256
            ElseIf av.tmpUsedWayPoint = 4 Then
              icolor = CInt(PositionX)
              returnc = Bmp.GetPixel(icolor, 5)
              akt_Value = returnc.G * 256
            ElseIf av.tmpUsedWayPoint = 5 Then
              icolor = CInt(PositionX)
              returnc = Bmp.GetPixel(icolor, 5)
              akt_Value = returnc.B * 256
            ElseIf av.tmpUsedWayPoint = 6 Then
              icolor = CInt(PositionX)
              returnc = Bmp.GetPixel(icolor, 5)
              akt_Value = 65535 - (returnc.R * 256)
            ElseIf av.tmpUsedWayPoint = 7 Then
              icolor = CInt(PositionX)
              returnc = Bmp.GetPixel(icolor, 5)
              akt_Value = 65535 - (returnc.G * 256)
            ElseIf av.tmpUsedWayPoint = 8 Then
              icolor = CInt(PositionX)
              returnc = Bmp.GetPixel(icolor, 5)
              akt_Value = 65535 - (returnc.B * 256)
            End If
            Bmp.Dispose()
            Bmp = Nothing
          End If
        End If

        ' The offset is added only in this effect branch, then the result is clamped to 0..65535.
        akt_Value += CInt(av.ValueOffset)
        If akt_Value > 65535 Then akt_Value = 65535
        If akt_Value < 0 Then akt_Value = 0


        ' Output is 0 past the visible waves. For example, NumWaves 2, VisibleWaves 1 and angle
        ' 200 give 400 > 360.
        If (cm_gap * av.NumWaves) > (360 * av.VisibleWaves) Then
          akt_Value = 0
        ElseIf cm_gap < 0 Then
          akt_Value = 0
        End If

      End If

      If av IsNot Nothing Then
        ' The centre blend lasts FadeTime scaled by the in or out rate percent. For example,
        ' FadeTime 4 at rate 50 gives 2 s.
        Dim Fadetime As Double = av.FadeTime

        If av.tmpIsOutFade = False Then
          Fadetime = (Fadetime / 100) * av.FadeOption.InFadeRate
        Else
          Fadetime = (Fadetime / 100) * av.FadeOption.OutFadeRate
        End If
        Dim AktFadeTime As Double = AktTime - av.StartTime
        Dim Percentage As Double = 100
        ' Percentage runs 0..100, and a zero blend time means the blend is already complete.
        If Fadetime > 0 Then Percentage = CDbl(100 / Fadetime * AktFadeTime)

        If Percentage < 0 Then Percentage = 0
        If Percentage > 100 Then Percentage = 100
        If av IsNot Nothing Then
          ' If Center is used but not faded, the output blends from OldAfterFXValue to the new
          ' value. For example, 0 to 40000 at 25% gives 10000. In the other cases the new value is
          ' used at once.
          If av.FadeOption.UsedCenter Then
            If av.FadeOption.FadeCenter = False Then
              av.AfterFXValue = CInt(((akt_Value - av.OldAfterFXValue) / 100 * Percentage) + av.OldAfterFXValue)
            Else
              av.AfterFXValue = akt_Value
            End If
          Else
            av.AfterFXValue = akt_Value
          End If

        End If
      End If

    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Wraps into [0, 360), for example -30 to 330 and 725 to 5. The second check catches a tiny
  ''' negative remainder that rounds to 360 after adding 360.
  ''' </summary>
  Private Function Normalize(value As Double) As Double
    Dim normalized As Double
    normalized = value Mod 360
    If (normalized < 0) Then
      normalized = normalized + 360
    End If
    If (normalized >= 360) Then
      normalized = normalized - 360
    End If
    Return normalized
  End Function

  ''' <summary>
  ''' Entfernt alle Kanäle. Kann auch der Dispose übernehmen
  ''' </summary>
  Sub Clear()
    SyncLock AktValue
      SyncLock VonValue
        SyncLock ToValue
          AktValue = New TSceneItem(65535) {} '256*256
          VonValue = New TSceneItem(65535) {}
          ToValue = New TSceneItem(65535) {}
        End SyncLock
      End SyncLock
    End SyncLock
    ChaserHasChannels = False
    _PathWayPoints = New List(Of PointF)
    _PathAllPoints.Clear()
    mGardienImage = Nothing
    mGardientColor = Nothing
  End Sub

  ''' <summary>
  ''' Enfernt nur den gewünschten Kanal. Kernn auch die Programmer solo Funtion sein
  ''' </summary>
  ''' <param name="UID"></param>
  ''' <remarks></remarks>
  Public Sub ChannelRemove(UID As Integer)

    If VonValue(UID) Is Nothing And AktValue(UID) Is Nothing And ToValue(UID) Is Nothing And ChaserHasChannels = False Then
      Exit Sub
    End If

    SyncLock AktValue
      SyncLock VonValue
        SyncLock ToValue
          VonValue(UID) = Nothing
          AktValue(UID) = Nothing
          ToValue(UID) = Nothing
          ChaserHasChannels = False
        End SyncLock
      End SyncLock
    End SyncLock
  End Sub

  ''' <summary>
  ''' As a side effect, this marks the chaser as having channels whenever a channel is active.
  ''' </summary>
  Friend Function GetChannelExist(UID As Integer) As Boolean
    If AktValue(UID) Is Nothing Then Return False

    ChaserHasChannels = True
    Return True
  End Function

  ''' <summary>
  ''' With an effect or waypoint, CalculateFX has already added ValueOffset and clamped the value.
  ''' Otherwise the offset is added here, unclamped.
  ''' </summary>
  Friend Function GetOutputLongValue(UID As Integer) As Integer

    If AktValue(UID) Is Nothing Then Return 0
    If AktValue(UID).Effect IsNot Nothing Or AktValue(UID).tmpUsedWayPoint > 0 Then Return AktValue(UID).AfterFXValue
    Return AktValue(UID).AfterFXValue + CInt(AktValue(UID).ValueOffset)
  End Function

  Friend Function GetChannelStartTime(UID As Integer) As Double

    If AktValue(UID) Is Nothing Then Return 0
    Return AktValue(UID).StartTime
  End Function

  Friend Function GetAktDmxValue(UID As Integer) As DMXValue
    Return AktValue(UID)
  End Function

  ''' <summary>
  ''' Returns the target, or else the first pending request for the UID in list order, or else
  ''' Nothing.
  ''' </summary>
  Friend Function GetEndDMXValue(UID As Integer) As DMXValue
    If ToValue(UID) IsNot Nothing Then
      Return ToValue(UID)
    Else
      Dim fromList As New List(Of TSceneItem)
      SyncLock Anforderung
        fromList.AddRange(Anforderung)
      End SyncLock
      For Each itm As TSceneItem In fromList
        If itm IsNot Nothing Then
          If itm.UID = UID Then Return itm
        End If
      Next
    End If
    Return Nothing
  End Function

End Class
