' Mixes the DMX output of every running chaser, a matrix memo, an optional incoming stream buffer
' and a separate programmer chaser into one value per function, and sends message cues over UDP,
' TCP, a serial port or a log file. Scene_Execute finds or creates a chaser by GUID, tags each
' scene item, and schedules its in-fade or out-fade on that chaser. GetValue then resolves each
' function per frame: base value, stream override, chaser winner (HTP or latest start), and
' finally the programmer unless Blind is set. Chaser lifetime rests on the WillInUsed and IsInUsed
' flags, which Scene_Execute, GetValue, ResetUsedChaser and RemoveNotUsedChaser each set or test.
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Net
Imports System.IO


Public Class TFadeMath

    ''' <summary>
    ''' Chasers keyed by GUID; every access that changes it locks the list itself, and GetValue
    ''' works on a copy taken under that lock.
    ''' </summary>
    Private lstChaser As New List(Of TChaser)

    ''' <summary>
    ''' Kept out of lstChaser and evaluated after all chasers in GetValue, so its value overrides
    ''' theirs.
    ''' </summary>
    Private PROGRAMMER As TChaser = New TChaser("PROGRAMMER")

    ''' <summary>
    ''' Per-function UID floor for the base value in GetValue; indexes outside 0 to 65535 throw.
    ''' </summary>
    Private MATRIX_MEMO(65535) As Integer
    ''' <summary>
    ''' Last result of GetValue per function UID, returned to the caller and rebuilt on each call.
    ''' </summary>
    Private memAktValue(65535) As TSceneItem
    ''' <summary>
    ''' Output of the previous GetValue call per UID, handed to the chasers as their starting value
    ''' before the programmer is applied.
    ''' </summary>
    Private memOldValue(65535) As Integer
    ''' <summary>
    ''' Indexed by a channel's LongDMXAddress; read only while wdsInPlaying is True.
    ''' </summary>
    Friend memWDSStreamBuffer(65535) As Byte
    Friend wdsInPlaying As Boolean = False

    ''' <summary>
    ''' When True, GetValue still runs the programmer's calculation but does not output its value.
    ''' </summary>
    Private _Blind As Boolean
    Public Property Blind() As Boolean
        Get
            Return _Blind
        End Get
        Set(ByVal value As Boolean)
            _Blind = value
        End Set
    End Property

    Private MyProject As TProject
    ''' <summary>
    ''' Snapshot of the programmer's StoreChannelsExist, refreshed only by
    ''' Programmer_UpdateChannelsToStore.
    ''' </summary>
    Private ProgrammerCanStore As Boolean = False

    Public Sub New(ByVal mProj As TProject)
        MyProject = mProj
    End Sub

    Public Sub RestoreProject(ByVal mProject As TProject)
        MyProject = mProject
    End Sub

    Private tt As Integer

    ''' <summary>
    ''' Never returns Nothing: an unknown GUID creates and registers a new chaser. Search and insert
    ''' happen under one lock, so two callers with the same GUID cannot add duplicates.
    ''' </summary>
    Private Function GetChaser(ByVal GUID As String) As TChaser
        Dim AktChaser As TChaser
        SyncLock lstChaser
            For Each AktChaser In lstChaser
                If AktChaser.GUID = GUID Then
                    Return AktChaser
                End If
            Next
            AktChaser = New TChaser(GUID)
            lstChaser.Add(AktChaser)
        End SyncLock
        Return AktChaser
    End Function

    ''' <summary>
    ''' Must be the last call: lstChaser becomes Nothing, so later methods that lock or read it
    ''' throw.
    ''' </summary>
    Public Sub Dispose()
        memAktValue = Nothing
        memOldValue = Nothing
        PROGRAMMER.Dispose()
        lstChaser.Clear()
        lstChaser = Nothing
    End Sub

    Public Sub DeleteAllChaser()
        SyncLock lstChaser
            lstChaser.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Removes only the first chaser with a matching GUID and does nothing if none matches. The
    ''' removal happens after the loop, because changing a list while enumerating it throws.
    ''' </summary>
    Public Sub DeleteChaser(ByVal GUID As String)
        Dim todelChaser As TChaser = Nothing
        Dim AktChaser As TChaser
        SyncLock lstChaser
        For Each AktChaser In lstChaser
            If AktChaser.GUID = GUID Then
                todelChaser = AktChaser
                Exit For
            End If
        Next
            If todelChaser IsNot Nothing Then
                lstChaser.Remove(todelChaser)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Creates and registers a chaser when the GUID is unknown, like GetChaser.
    ''' </summary>
    Public Function GetUsedChaser(ByVal GUID As String) As TChaser
        Return GetChaser(GUID)
    End Function

    ' PROGRAMMER KRAM
    Public Function Programmer_HasChannels() As Boolean
        Return PROGRAMMER.ChaserHasChannels
    End Function

    ''' <summary>
    ''' Replaces the array with a zeroed one, so every UID falls back to its Home value in GetValue.
    ''' </summary>
    Public Sub Matrix_Reset()
        MATRIX_MEMO = New Integer(65535) {}

    End Sub

    Public Sub Matrix_SetChannel(ByVal UID As Integer, ByVal LngDMXValue As Integer)
        MATRIX_MEMO(UID) = LngDMXValue
    End Sub

    ''' <summary>
    ''' Tags the item with a waypoint index before it reaches the programmer: 1 for pan and 2 for
    ''' tilt (only when the parent parameter is Position), 3 to 8 for red, green, blue, cyan,
    ''' magenta and yellow. It also copies the function's delay and marks the item for storing. If
    ''' the UID has no function, the item is passed on untouched.
    ''' </summary>
    Public Sub Programmer_SetChannel(ByVal MFCTime As Double, ByVal UID As Integer, ByVal Value As TSceneItem)
        Dim mFunc As TFunction = MyProject.ChannelList.PFunction(Value.UID)
        If mFunc Is Nothing = False Then
            If mFunc.FunctionType = TFunctionTypes.Pan And mFunc.Temp_ParentParameter.ParameterType = TParameterFunction.Position Then Value.tmpUsedWayPoint = 1
            If mFunc.FunctionType = TFunctionTypes.Tilt And mFunc.Temp_ParentParameter.ParameterType = TParameterFunction.Position Then Value.tmpUsedWayPoint = 2
            If mFunc.FunctionType = TFunctionTypes.Red Then Value.tmpUsedWayPoint = 3
            If mFunc.FunctionType = TFunctionTypes.Green Then Value.tmpUsedWayPoint = 4
            If mFunc.FunctionType = TFunctionTypes.Blue Then Value.tmpUsedWayPoint = 5
            If mFunc.FunctionType = TFunctionTypes.Cyan Then Value.tmpUsedWayPoint = 6
            If mFunc.FunctionType = TFunctionTypes.Magenta Then Value.tmpUsedWayPoint = 7
            If mFunc.FunctionType = TFunctionTypes.Yellow Then Value.tmpUsedWayPoint = 8
            Value.ChannelDelayTime = mFunc.DelayTime
            Value.tmpSelectForStore = True

        End If
        Programmer_SetChannelFast(UID, Value)
    End Sub

    ''' <summary>
    ''' Skips the tagging done in Programmer_SetChannel.
    ''' </summary>
    Public Sub Programmer_SetChannelFast(ByVal UID As Integer, ByVal value As TSceneItem)
        PROGRAMMER.SetChannelValueFast(UID, value)
    End Sub

    Public Function Programmer_GetChannel(ByVal UID As Integer) As DMXValue
        Return PROGRAMMER.GetAktDmxValue(UID)
    End Function

    Public Function Programmer_GetChannelEndValue(ByVal UID As Integer) As DMXValue
        Return PROGRAMMER.GetEndDMXValue(UID)
    End Function

    Public Sub Programmer_Clear()
        SyncLock PROGRAMMER
            PROGRAMMER.Clear()
        End SyncLock
    End Sub

    Public Sub Programmer_ClearChannel(ByVal UID As Integer)
        SyncLock PROGRAMMER
            PROGRAMMER.ChannelRemove(UID)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Every scene item goes through the tagging path, so loaded channels are marked for storing.
    ''' </summary>
    Public Sub Programmer_LoadScene(ByVal mProject As TProject, ByVal SceneToEdit As TScene)
        Dim AktItem As TSceneItem
        For Each AktItem In SceneToEdit.Items
            Programmer_SetChannel(0, AktItem.UID, AktItem)
        Next
    End Sub

    Public Function Programmer_GetWayPoints() As List(Of PointF)
        Return PROGRAMMER.GetWayPoints()
    End Function

    Public Function Programmer_GetUsedSpline() As Boolean
        Return PROGRAMMER.UsedSpline()
    End Function

    Public Sub Programmer_SetWayPoints(ByVal mWayPoints As List(Of PointF), ByVal UsedSpline As Boolean)
        PROGRAMMER.SetWayPoints(mWayPoints, UsedSpline)
    End Sub

    Public Sub Programmer_SetGardientColor(ByVal mColorMove As TColorMove)
        PROGRAMMER.CreateGardientColorImage(mColorMove)
    End Sub

    Public Function Programmer_GetGardientColor() As TColorMove
        Return PROGRAMMER.GetGardientColor()
    End Function

    Public Function Programmer_GetGardientColorImage() As Bitmap
        Return PROGRAMMER.GetGardientColorImage()
    End Function

    ''' <summary>
    ''' Clears the chaser's flag only; ProgrammerCanStore keeps its old value until
    ''' Programmer_UpdateChannelsToStore runs.
    ''' </summary>
    Public Sub Programmer_ResetHasChannelToStore()
        PROGRAMMER.StoreChannelsExist = False
    End Sub

    Public Function Programmer_HasChannelToStore() As Boolean
        Return Me.ProgrammerCanStore
    End Function

    Public Sub Programmer_UpdateChannelsToStore()
        Me.ProgrammerCanStore = PROGRAMMER.StoreChannelsExist
    End Sub


    ' Normale SCENEN KRAM

    Public Sub Scene_Execute(ByVal ChaserGUID As String, ByVal ChannelList As TChannelList, ByVal AktTime As Double, ByVal Scene As TScene, ByVal Timing As TBlockTiming, ByVal FadeOptions As TFadeOptions, ByVal OutFade As Boolean, ByVal MaxPrevTime As Double)
        ' Marked as wanted right away, so a chaser created here is not removed before GetValue
        ' reaches it.
        Dim AktChaser As TChaser = GetChaser(ChaserGUID)
        AktChaser.WillInUsed = True
        ' The path is rebuilt on every execution, either as a spline or as straight segments; a
        ' scene without waypoints clears it, so pan and tilt items then receive Nothing.
        If Scene.WayPoints.Count > 0 Then
            If Scene.UsedSplines = True Then
                Scene.tmpAllWaiPoints = FennoZa.Splines.CreateSpline(Scene.WayPoints, 255)
            Else
                Scene.tmpAllWaiPoints = FennoZa.Splines.CreateLines(Scene.WayPoints, 255)
            End If
        Else
            Scene.tmpAllWaiPoints = Nothing
        End If
        ' Stays Nothing without a gradient bar; it is still passed to BitmapToArray, and the
        ' result is shared by every item.
        Dim basImg As Image = Nothing
        If Scene.GardientColorBar Is Nothing = False Then
            basImg = AktChaser.CreateGardientColorImage(Scene.GardientColorBar)
        End If
        Dim gardientByteArray() As Byte = BitmapHelper.BitmapToArray(basImg, Imaging.PixelFormat.Format24bppRgb)


        ' CanFastLoad ends True only when at least one item maps to a function in the passed
        ' ChannelList; it becomes the chaser's IsInUsed at the end.
        Dim CanFastLoad As Boolean
        Dim usedFastLoad As Boolean = False
        If Scene.Items.Count > 500 Then usedFastLoad = True

        CanFastLoad = False

        Dim i As Integer = 0
        For i = 0 To Scene.Items.Count - 1
            Dim AktItem As TSceneItem = Scene.Items(i)
            ' Items whose UID has no function in the passed ChannelList are skipped; mFunc below
            ' is looked up in MyProject.ChannelList instead.
            If ChannelList.PFunction(AktItem.UID) Is Nothing = False Then
                Dim tmpDMXAddress As DMXAddress = ChannelList.GetDMXAddress(AktItem.UID)

                CanFastLoad = True
                Dim FadeTime As Double = 0
                Dim DoTime As Double = 0
                Dim mFunc As TFunction = MyProject.ChannelList.PFunction(AktItem.UID)
                If mFunc Is Nothing = False Then
                    ' Pan and tilt items share the scene's path list by reference, not a copy.
                    If mFunc.FunctionType = TFunctionTypes.Pan And mFunc.Temp_ParentParameter.ParameterType = TParameterFunction.Position Then
                        AktItem.tmpUsedWayPoint = 1
                        AktItem.tmpFXPathPoints = Scene.tmpAllWaiPoints
                    End If
                    If mFunc.FunctionType = TFunctionTypes.Tilt And mFunc.Temp_ParentParameter.ParameterType = TParameterFunction.Position Then
                        AktItem.tmpUsedWayPoint = 2
                        AktItem.tmpFXPathPoints = Scene.tmpAllWaiPoints
                    End If
                    If mFunc.FunctionType = TFunctionTypes.Red Then AktItem.tmpUsedWayPoint = 3
                    If mFunc.FunctionType = TFunctionTypes.Green Then AktItem.tmpUsedWayPoint = 4
                    If mFunc.FunctionType = TFunctionTypes.Blue Then AktItem.tmpUsedWayPoint = 5
                    If mFunc.FunctionType = TFunctionTypes.Cyan Then AktItem.tmpUsedWayPoint = 6
                    If mFunc.FunctionType = TFunctionTypes.Magenta Then AktItem.tmpUsedWayPoint = 7
                    If mFunc.FunctionType = TFunctionTypes.Yellow Then AktItem.tmpUsedWayPoint = 8


                    AktItem.ChannelDelayTime = mFunc.DelayTime
                End If

                ' Every item takes the block's ALC timing and FX speed offset, overwriting any
                ' per-item values.
                AktItem.ACD_Enabled = Timing.ALC_Used
                AktItem.ACD_InFade = Timing.ALC_InFadeTime
                AktItem.ACD_InDelay = Timing.ALC_InDelayTime
                AktItem.ACD_OutDelay = Timing.ALC_OutDelayTime
                AktItem.ACD_OutFade = Timing.ALC_OutFadeTime
                AktItem.FXSpeedOffset = Timing.FXSpeedOffset
                ' GARDIENT KRAM
                AktItem.tmpGardientImage = basImg
                AktItem.tmpGardientColorArray = gardientByteArray

                AktItem.FadeOption = FadeOptions
                If ChannelList.PFunction(AktItem.UID) Is Nothing = False Then
                    ' Scales Home to a byte: Home 1 gives Int(255.9961) = 255, and Home 0.5 gives
                    ' Int(127.998) = 127.
                    AktItem.tmpHomeValue = Int(255.9961F * ChannelList.PFunction(AktItem.UID).Home)
                End If

                ' Fade and delay are percentages of the block timing. Example: FadeTime 4 with
                ' InFadePoint 50 gives 2; DelayTime 2, InDelayPoint 100, AktTime 10, MaxPrevTime
                ' 0.5 and PrevTime 0.2 give DoTime 10 + 2 + 0.3 = 12.3. The clamped addTime delays
                ' functions with a shorter PrevTime so they line up with the longest one.
                If OutFade = False Then
                    Dim addTime As Double = (MaxPrevTime - mFunc.PrevTime)
                    If addTime < 0 Then addTime = 0
                    FadeTime = (Timing.FadeTime / 100 * AktItem.InFadePoint)
                    DoTime = AktTime + (Timing.DelayTime / 100 * AktItem.InDelayPoint) + addTime
                    If usedFastLoad = False Then
                        AktChaser.BeginInFade(AktItem.UID, AktItem, DoTime, FadeTime)
                    Else
                        AktChaser.BeginInFade(AktItem.UID, AktItem, DoTime, FadeTime)
                    End If
                Else 'OUT FADE
                    ' Out-fades use the out points, get no PrevTime alignment and drop the
                    ' gradient image.
                    FadeTime = (Timing.FadeTime / 100 * AktItem.OutFadePoint)
                    DoTime = AktTime + (Timing.DelayTime / 100 * AktItem.OutDelayPoint)
                    AktItem.tmpGardientImage = Nothing
                    If usedFastLoad = False Then
                        AktChaser.BeginOutFade(AktItem.UID, AktItem, DoTime, FadeTime)
                    Else
                        AktChaser.BeginOutFade(AktItem.UID, AktItem, DoTime, FadeTime)
                    End If
                End If
            End If

        Next
        ' IsInUsed depends on whether any item was scheduled, while WillInUsed is forced True
        ' again.
        AktChaser.IsInUsed = CanFastLoad
        AktChaser.WillInUsed = True

    End Sub

    ''' <summary>
    ''' Copies WillInUsed into IsInUsed for each chaser.
    ''' </summary>
    Public Sub ResetUsedChaser()
        Dim cas As TChaser = Nothing
        SyncLock lstChaser
            For Each cas In lstChaser
                cas.IsInUsed = False
                If cas.WillInUsed = True Then cas.IsInUsed = True
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Drops only chasers with both flags False. GetValue clears WillInUsed on every chaser it
    ''' computes, so ResetUsedChaser followed by this call removes those chasers unless
    ''' Scene_Execute marked them again in between.
    ''' </summary>
    Public Sub RemoveNotUsedChaser()
        Dim toDel As New List(Of TChaser)
        SyncLock lstChaser
            For Each cas As TChaser In lstChaser
                If cas.IsInUsed = False And cas.WillInUsed = False Then toDel.Add(cas)
            Next
            For Each cas As TChaser In toDel
                lstChaser.Remove(cas)
            Next
        End SyncLock
    End Sub

    Public Function GetValue(ByVal AktTime As Double, ByVal FN As TFunction) As DMXValue
        ' Base value is Home*256+Home, Home repeated in both bytes. A larger MATRIX_MEMO entry
        ' raises it.
        Dim high As Integer = FN.Home * 256 + FN.Home
        If MATRIX_MEMO(FN.UID) > high Then high = MATRIX_MEMO(FN.UID)
        Dim Outhigh As Integer = 0
        Dim addTime As Double = 0
        Dim AktChaser As TChaser

        ' ADD CURRENT MATRIX (VISUAL_DMX)
        memAktValue(FN.UID) = Nothing
        ' A new item each call, so objects returned earlier are not changed; Center and
        ' AfterFXValue carry the base.
        memAktValue(FN.UID) = New TSceneItem(FN.UID)
        memAktValue(FN.UID).AfterFXValue = high
        memAktValue(FN.UID).Center = high
        memAktValue(FN.UID).UID = FN.UID

        ' OVER WRITE WITH wds-Stream in playing
        If wdsInPlaying = True Then
            Dim CHAdress As DMXAddress = MyProject.ChannelList.GetDMXAddress(FN.UID)
            Dim cHAdress_Fine As DMXAddress = MyProject.ChannelList.GetDMXAddress(FN.UID_Fine)
            ' OVER WRITE WITH wds-Stream
            Dim byDMXValue As Byte = 0
            Dim byDMXValue_Fine As Byte = 0
            If CHAdress Is Nothing = False Then byDMXValue = memWDSStreamBuffer(CHAdress.LongDMXAddress)
            If cHAdress_Fine Is Nothing = False Then byDMXValue_Fine = memWDSStreamBuffer(cHAdress_Fine.LongDMXAddress)
            Dim DL As Integer = 0
            If FN.UID_Fine <= 0 Then
                DL = byDMXValue * 256
            Else
                DL = (byDMXValue * 256) + byDMXValue_Fine
            End If
            memAktValue(FN.UID).Center = DL
            high = DL
        End If

        ' Copying under the lock lets the chaser calculations run without holding it.
        Dim usedChaser As List(Of TChaser) = New List(Of TChaser)
        SyncLock lstChaser
            usedChaser.AddRange(lstChaser)
        End SyncLock
        For Each AktChaser In usedChaser
            ' Each chaser starts from the previous frame's output for this UID.
            If AktChaser.Channel_Calculate(AktTime, FN.UID, memOldValue(FN.UID)) Then
                Dim tmpHighX As Integer = AktChaser.GetOutputLongValue(FN.UID)
                Dim tmpTime As Double = AktChaser.GetChannelStartTime(FN.UID)
                ' HTP: the highest output wins and a tie keeps the earlier chaser. Outhigh starts
                ' at 0, not at the base, so one active chaser at 500 replaces a base of 1000.
                If FN.HTP = True Then
                    If tmpHighX > Outhigh Then
                        Outhigh = tmpHighX
                        addTime = tmpTime
                        memAktValue(FN.UID) = AktChaser.GetAktDmxValue(FN.UID)
                        If memAktValue(FN.UID) Is Nothing = False Then
                            FN.Temp_ACDEnabled = memAktValue(FN.UID).ACD_Enabled
                            FN.Temp_ACDInDelay = memAktValue(FN.UID).ACD_InDelay
                            FN.Temp_ACDInFade = memAktValue(FN.UID).ACD_InFade
                            FN.Temp_ACDOutDelay = memAktValue(FN.UID).ACD_OutDelay
                            FN.Temp_ACDOutFade = memAktValue(FN.UID).ACD_OutFade

                        End If
                    End If
                Else 'NORMAL
                    ' Non-HTP: the latest start time wins, and with >= a tie goes to the later
                    ' chaser in the list; a chaser starting at time 0 still beats the initial
                    ' addTime.
                    If tmpTime >= addTime Then
                        Outhigh = tmpHighX
                        addTime = tmpTime
                        memAktValue(FN.UID) = AktChaser.GetAktDmxValue(FN.UID)
                        If memAktValue(FN.UID) Is Nothing = False Then
                            FN.Temp_ACDEnabled = memAktValue(FN.UID).ACD_Enabled
                            FN.Temp_ACDInDelay = memAktValue(FN.UID).ACD_InDelay
                            FN.Temp_ACDInFade = memAktValue(FN.UID).ACD_InFade
                            FN.Temp_ACDOutDelay = memAktValue(FN.UID).ACD_OutDelay
                            FN.Temp_ACDOutFade = memAktValue(FN.UID).ACD_OutFade
                        End If
                    End If
                End If
                high = Outhigh
                ' A computed chaser ends with IsInUsed True and WillInUsed False, which governs
                ' the next ResetUsedChaser and RemoveNotUsedChaser.
                AktChaser.IsInUsed = True
                AktChaser.WillInUsed = False
            End If
        Next
        ' Stored before the programmer step, so programmer values never feed back into the
        ' chasers.
        memOldValue(FN.UID) = high

        ' CHECK FOR PROGRAMMER *****************************************************************************

        Dim programmerFaderExist = PROGRAMMER.GetChannelExist(FN.UID)

        ' ************************************************************************

        PROGRAMMER.IsInUsed = True
        ' VB And evaluates both sides, so the programmer is calculated even when Blind is set;
        ' only its output is suppressed.
        If PROGRAMMER.Channel_Calculate(AktTime, FN.UID, high) And Me.Blind = False Then
            memAktValue(FN.UID) = PROGRAMMER.GetAktDmxValue(FN.UID)
        Else
            ' While a stream plays, AfterFXValue is set to the resolved value when the programmer
            ' does not take over.
            If memAktValue(FN.UID) Is Nothing = True And wdsInPlaying = True Then memAktValue(FN.UID) = New TSceneItem(FN.UID)
            If wdsInPlaying = True And memAktValue(FN.UID) Is Nothing = False Then memAktValue(FN.UID).AfterFXValue = high

        End If
        ' The caller never receives Nothing.
        If memAktValue(FN.UID) Is Nothing Then memAktValue(FN.UID) = New TSceneItem(FN.UID)

        Return memAktValue(FN.UID)

    End Function

    Public Function GetCountChaser() As Integer
        Return lstChaser.Count
    End Function

    ''' <summary>
    ''' Looks up a chaser by list position, not GUID; a position past the end returns 0. The list is
    ''' read without a lock.
    ''' </summary>
    Public Function GetCountAnforderungen(ByVal ChaserID As Integer) As Integer
        If ChaserID <= lstChaser.Count - 1 Then
            Return lstChaser(ChaserID).GetCountAnforderungen()
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns quietly when no network is available, the message is empty, or the port is 4001,
    ''' 16001 or 16000; every exception is swallowed.
    ''' </summary>
    Public Sub MsgCueNetwork_Execute(ByVal S As TMsgCue)
        If My.Computer.Network.IsAvailable = False Then Return

        Dim _Port As Integer = S.NetPort
        Dim _IPAddress As String = S.IPAddress
        Dim _Payload As String = S.Message

        If _Payload = "" Then Return
        Try
            If _Port = 4001 Or _Port = 16001 Or _Port = 16000 Then Return
            If S.OverTCP = False Then

                ' UDP: the payload is split at colons outside double quotes, and each part goes as
                ' its own datagram with optional CR and LF, 10 ms apart, through one client closed
                ' in Finally.
                Dim rps = vSplit(_Payload)
                Dim uClientE02 As New UdpClient(AddressFamily.InterNetwork)
                Try
                uClientE02.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1)
                For Each sT As String In rps
                    Dim sendText As String = sT

                    If S.AddCR Then
                        sendText = sendText & Chr(13)
                    End If
                    If S.AddLF Then
                        sendText = sendText & Chr(10)
                    End If
                    Dim te() As Byte = Text.Encoding.ASCII.GetBytes(sendText)
                    Dim epE02 As New IPEndPoint(IPAddress.Parse(_IPAddress), _Port)

                    uClientE02.Client.Blocking = False
                    uClientE02.Send(te, te.Length, epE02)

                    Threading.Thread.Sleep(10)
                Next
                Finally
                    uClientE02.Close()
                End Try
                uClientE02 = Nothing
            Else
                ' TCP: the whole payload goes unsplit over one new connection, and only if a ping
                ' answers within 200 ms; any failure is swallowed here.
                Try
                    Dim _IPAddressTCP As IPAddress = IPAddress.Parse(S.IPAddress)
                    Dim _PortTCP As Integer = S.NetPort

                    If My.Computer.Network.Ping(S.IPAddress, 200) = True Then

                        Dim TcpC2 As New TcpClient(AddressFamily.InterNetwork)
                        Try
                        TcpC2.Connect(_IPAddressTCP, _PortTCP)
                        Dim tcpct2 As NetworkStream = TcpC2.GetStream

                        Dim sendText As String = _Payload
                        If S.AddCR Then
                            sendText = sendText & Chr(13)
                        End If
                        If S.AddLF Then
                            sendText = sendText & Chr(10)
                        End If
                        Dim te As Byte() = Text.Encoding.ASCII.GetBytes(sendText)

                        Dim epE02 As New IPEndPoint(IPAddress.Parse(_IPAddress), _Port)
                        tcpct2.Write(te, 0, te.Length)

                        tcpct2.Close()
                        Finally
                            TcpC2.Close()
                        End Try
                        TcpC2 = Nothing

                    End If
                Catch ex As Exception

                End Try

            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Splits at colons outside double quotes and removes the quotes: a:"b:c":d gives a, b:c and d.
    ''' a::b keeps an empty middle part, but a trailing colon adds no empty part.
    ''' </summary>
    Private Function vSplit(ByVal inData As String) As String()
        Dim mstr As String = ""
        Dim mList As List(Of String) = New List(Of String)
        Dim tb As Boolean = False
        For IX As Integer = 1 To inData.Length
            Dim tC As String = Mid(inData, IX, 1)
            If tC = Chr(34) And tb = False Then
                tC = ""
                tb = True
            ElseIf tC = Chr(34) And tb = True Then
                tC = ""
                tb = False
            End If
            If tC = Chr(58) And tb = False Then
                mList.Add(mstr)
                mstr = ""
            Else
                If tC <> "" Then mstr = mstr & tC
            End If
        Next
        If mstr <> "" Then mList.Add(mstr)
        Return mList.ToArray
    End Function

    ''' <summary>
    ''' The port opens only when its name is listed. StopBits 0, or any value other than 1 or 2,
    ''' maps to StopBits.None. EncodingType values outside 0 to 4 keep the port's default encoding.
    ''' The port is closed in Finally and errors are swallowed.
    ''' </summary>
    Public Sub MsgCueRS232_Execute(ByVal s As TMsgCue)
        Try
            Dim portName As String = s.PortName
            Dim preStop As StopBits = StopBits.None
            If s.StopBits = 0 Then preStop = StopBits.None
            If s.StopBits = 1 Then preStop = StopBits.One
            If s.StopBits = 2 Then preStop = StopBits.Two

            If My.Computer.Ports.SerialPortNames.IndexOf(portName) > -1 Then

                Dim _serialPort As SerialPort = My.Computer.Ports.OpenSerialPort(portName, s.Boudrate, s.ParityBits, s.StartBits, preStop)
                Try
                If s.EncodingType = 0 Then _serialPort.Encoding = New System.Text.ASCIIEncoding
                If s.EncodingType = 1 Then _serialPort.Encoding = New System.Text.UTF32Encoding
                If s.EncodingType = 2 Then _serialPort.Encoding = New System.Text.UTF7Encoding
                If s.EncodingType = 3 Then _serialPort.Encoding = New System.Text.UTF8Encoding
                If s.EncodingType = 4 Then _serialPort.Encoding = New System.Text.UnicodeEncoding
                Dim rbt As String = s.Message
                If s.AddCR Then
                    rbt = rbt & Chr(13)
                End If
                If s.AddLF Then
                    rbt = rbt & Chr(10)
                End If
                _serialPort.Write(rbt)
                Finally
                    _serialPort.Close()
                End Try
                _serialPort = Nothing

            End If
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Append mode creates the file if it is missing; the VB WriteLine writes the message in double
    ''' quotes followed by a line break. Errors are swallowed.
    ''' </summary>
    Public Sub MsgCueLogFile_Execute(ByVal s As TMsgCue)
        Try
            Dim mBi As Integer = FreeFile()
            Dim fi As New FileInfo(s.LogFilename)

            FileOpen(mBi, fi.FullName, OpenMode.Append, OpenAccess.Write)
            WriteLine(mBi, s.Message)
            FileClose(mBi)

        Catch ex As Exception

        End Try
    End Sub

End Class
