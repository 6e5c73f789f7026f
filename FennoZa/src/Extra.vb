''' <summary>
''' Provides cue list data, gradient color stops and a set of shared RDM helpers. Cue list items,
''' cue lists and color gradients each offer Clone methods that copy their child lists and scenes,
''' so a copy can be edited without changing the source. The RDM helpers never talk to hardware
''' themselves. Each request is built by Helper.Command and handed to a shared event, whose handler
''' sends it on a DMX line and passes the reply bytes and a status back by reference.
''' StartDiscoveryThread resets the shared discovery state and then runs a binary search of the UID
''' space on a background thread. The UIDs it mutes successfully are collected into a shared list
''' that the caller can poll.
''' </summary>
Public Class tpCueListItem
    ''' <summary>
    ''' A new GUID is made per instance, but MemberwiseClone in Clone copies it, so a cloned item
    ''' keeps the same GUID as its source.
    ''' </summary>
    Public Property GUID() As String = System.Guid.NewGuid.ToString
    Public Property SceneGUID As String
    Public Property SceneName As String
    Public Property StartAt As Double = 0
    Public Property Tracking As Boolean = True
    Public Ausgeführt As Boolean = False
    Public Beendet As Boolean = False
    Public Property Scene As TScene = Nothing

    Public Overrides Function ToString() As String
        Return SceneName
    End Function

    ''' <summary>
    ''' MemberwiseClone copies every field, then the scene is replaced by its own clone so the copy
    ''' does not share it. SceneGUID is reset to whatever GUID the cloned scene carries, keeping the
    ''' two in step. With no scene, SceneGUID is left as copied.
    ''' </summary>
    Public Function Clone() As Object
        Dim r As tpCueListItem = Me.MemberwiseClone
        If Not Scene Is Nothing Then
            r.Scene = Scene.Clone
            r.SceneGUID = r.Scene.GUID
        End If
        Return r
    End Function

End Class

Public Class TCueList

    Private _GUID As String = System.Guid.NewGuid.ToString
    Public Loops As Integer = 0

    Public TempStartTime As Double = 0
    Public TempLoops As Integer = 0

    Public Property GUID() As String
        Get
            Return _GUID
        End Get
        Set(ByVal Value As String)
            _GUID = Value
        End Set
    End Property


    Public Property Name As String = "New List"
    Public Property Items As New List(Of tpCueListItem)

    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' MemberwiseClone alone would leave both lists pointing at the same Items collection, so a new
    ''' list is built from cloned items. Each item in turn clones its scene.
    ''' </summary>
    Public Function Clone() As Object
        Dim Dest As TCueList = Me.MemberwiseClone
        Dest.Items = New List(Of tpCueListItem)
        For Each n As tpCueListItem In Items
            Dest.Items.Add(n.Clone)
        Next
        Return Dest
    End Function

End Class

Public Class TColorMove
    ''' <summary>
    ''' A new gradient starts with two white stops at positions 0 and 1, so it always has both ends
    ''' defined.
    ''' </summary>
    Public Sub New()

        GardientColors.Add(New TColorMoveItem(Drawing.Color.White, 0))
        GardientColors.Add(New TColorMoveItem(Drawing.Color.White, 1))

    End Sub
    Public Property GardientColors As New List(Of TColorMoveItem)

    ''' <summary>
    ''' The stop list is rebuilt from cloned stops so that adding, removing or editing stops on the
    ''' copy leaves the source untouched.
    ''' </summary>
    Public Function Clone() As TColorMove
        Dim r As TColorMove = Me.MemberwiseClone
        r.GardientColors = New List(Of TColorMoveItem)
        For Each t As TColorMoveItem In GardientColors
            r.GardientColors.Add(t.Clone)
        Next
        Return r
    End Function

End Class

Public Class TColorMoveItem
    Public Sub New()

    End Sub
    Public Sub New(ByVal mColor As Drawing.Color, ByVal mPosition As Single)
        Me.PointColor = mColor
        Me.Position = mPosition
    End Sub
    Public Property PointColor As Drawing.Color = Drawing.Color.White
    Public Property Position As Single = 0


    ''' <summary>
    ''' A shallow copy is enough here because Color is a structure and Position is a Single, so both
    ''' are copied by value.
    ''' </summary>
    Public Function Clone() As TColorMoveItem
        Dim Dest As TColorMoveItem = Me.MemberwiseClone
        Return Dest
    End Function

End Class

#Region "RDM"
''' <summary>
''' All members are Shared, so every caller works on one set of discovery state and event
''' subscriptions.
''' </summary>
Public MustInherit Class RDMTools
    ''' <summary>
    ''' An inclusive UID range still to be searched, with both ends in the dotted six-field hex form
    ''' such as 00.00.00.00.00.00.
    ''' </summary>
    Private Structure tpSearchArea
        Public LowerUID As String
        Public UpperUID As String

        Public Sub New(ByVal LO_UID As String, ByVal HI_UID As String)
            LowerUID = LO_UID
            UpperUID = HI_UID
        End Sub
    End Structure

#Region " Event fürs Senden einer Nachricht "
    ''' <summary>
    ''' The handler sends SendBytes on the given line and writes the reply into ReceiveBytes and a
    ''' status code into StatusResult. Both are ByRef so the values flow back to the caller.
    ''' </summary>
    Public Delegate Sub RDM_DISCOVERYEventHandler(ByVal DMXLine As Integer, ByVal SendBytes As List(Of Byte), ByRef ReceiveBytes As List(Of Byte), ByRef StatusResult As Integer)
    Public Shared Event RDM_DISCOVERY As RDM_DISCOVERYEventHandler
    Public Delegate Sub RDM_COMMANDEventHandler(ByVal DMXLine As Integer, ByVal SendBytes As List(Of Byte), ByRef ReceiveBytes As List(Of Byte), ByRef StatusResult As Integer)
    Public Shared Event RDM_COMMAND As RDM_COMMANDEventHandler
    ''' <summary>
    ''' Reports each range that discovery has checked, with its bounds as Long values and the
    ''' outcome status. Nothing is returned to the caller.
    ''' </summary>
    Public Delegate Sub RDM_CHECKRANGEEventHandler(ByVal DMXLine As Integer, ByVal LowerLongUID As Long, ByVal UpperLongUID As Long, ByVal StatusResult As Integer)
    Public Shared Event RDM_CHECKRANGE As RDM_CHECKRANGEEventHandler
#End Region

    Private Shared _CancelDiscovery As Boolean = False
    Private Shared ControllerUniqueID As String
    Private Shared FullDiscovery As Boolean
    ''' <summary>
    ''' Set by each public entry point and read by SendAndReceive and SendAndReceiveDisc when they
    ''' raise the events.
    ''' </summary>
    Private Shared _DMXLine As Integer

    Private Shared retUID As New List(Of String)
    Private Shared DiscInProgress As Boolean = False

    ''' <summary>
    ''' All shared state is reset before the thread starts, and DiscInProgress is set here so
    ''' DiscoveryInProgress reads True as soon as this returns. The thread is a background thread,
    ''' so it does not keep the process alive.
    ''' </summary>
    Public Shared Sub StartDiscoveryThread(ByVal DMXLine As Integer, ByVal _ControllerUniqueID As String, ByVal _FullDiscovery As Boolean)
        _DMXLine = DMXLine
        retUID.Clear()
        _NumFoundDevices = 0
        _CancelDiscovery = False
        DiscInProgress = True
        ControllerUniqueID = _ControllerUniqueID
        FullDiscovery = _FullDiscovery
        Dim t As New Threading.Thread(AddressOf Discovery)
        t.IsBackground = True
        t.Start()
    End Sub

    Private Shared _NumFoundDevices As Integer = 0

    ''' <summary>
    ''' Discovery checks the flag at the top of each inner iteration. After it is seen, no further
    ''' requests are sent and the outer loop runs out within a few empty passes.
    ''' </summary>
    Public Shared Sub CancelDiscovery()
        _CancelDiscovery = True
    End Sub

    Public Shared ReadOnly Property DiscoveryInProgress() As Boolean
        Get
            Return DiscInProgress
        End Get
    End Property


    ''' <summary>
    ''' Returns the shared list itself, not a copy, and the discovery thread appends to it while it
    ''' runs.
    ''' </summary>
    Public Shared ReadOnly Property UniqueIDlist() As List(Of String)
        Get
            Return retUID
        End Get
    End Property


    ''' <summary>
    ''' Broadcasts DISC_UNMUTE to FF.FF.FF.FF.FF.FF; the reply and status are not used.
    ''' </summary>
    Public Shared Sub UnMuteAllDevice(ByVal DMXLine As Integer, ByVal ControllerUniqueID As String)
        _DMXLine = DMXLine
        Dim StatusResult As Integer = 0

        Dim ReceiveBytes As List(Of Byte) = SendAndReceive(Helper.Command(ControllerUniqueID, "FF.FF.FF.FF.FF.FF", 0, RDMDefines.RDM_COMMAND.DISCOVERY_COMMAND, RDMDefines.PARAMETER_ID.DISC_UNMUTE, Nothing), StatusResult)

    End Sub

    ''' <summary>
    ''' Needs at least six bytes. For example, bytes 12, 0A, 00, 00, 00, 01 give
    ''' "12.0A.00.00.00.01", with each byte padded to two uppercase hex digits.
    ''' </summary>
    Public Shared Function BytesToUID(ByVal bb() As Byte) As String
        Return cHEX(bb(0)) + "." + cHEX(bb(1)) + "." + cHEX(bb(2)) + "." + cHEX(bb(3)) + "." + cHEX(bb(4)) + "." + cHEX(bb(5))
    End Function

    Private Shared Function cHEX(ByVal v As Byte) As String
        Dim r As String = Hex(v)
        If r.Length = 1 Then r = "0" + r
        Return r
    End Function

    ''' <summary>
    ''' The search area list works as a queue: item 0 is probed and any halves are appended at the
    ''' end, so ranges are searched breadth-first.
    ''' </summary>
    Private Shared Sub Discovery()
        DiscInProgress = True
        Dim ControllerUID As String
        Dim SearchArea As List(Of tpSearchArea) = New List(Of tpSearchArea)

        Dim StatusResult As Integer = 0
        Dim FullDiscovered As Boolean = False

        ' Unmuting every device first lets devices muted by an earlier run answer again.
        If FullDiscovery Then
            Dim ReceiveBytes As List(Of Byte) = SendAndReceive(Helper.Command(ControllerUniqueID, "FF.FF.FF.FF.FF.FF", 0, RDMDefines.RDM_COMMAND.DISCOVERY_COMMAND, RDMDefines.PARAMETER_ID.DISC_UNMUTE, Nothing), StatusResult)
        End If


        ' Passes that find devices start another pass. FullDiscovered is never reset, so the loop
        ' ends at the second pass in the whole run that finds nothing.
        While True

            SearchArea = New List(Of tpSearchArea)
            ControllerUID = "00.00.00.00.00.00"
            Dim Ffff As String = "FF.FF.FF.FF.FF.FF"
            SearchArea.Add(New tpSearchArea(ControllerUID, Ffff))

            While SearchArea.Count > 0
                If _CancelDiscovery Then Exit While


                ' DISC_UNIQUE_BRANCH data is twelve bytes: the six lower UID bytes followed by the
                ' six upper ones.
                Dim dtb As List(Of Byte) = New List(Of Byte)
                dtb.AddRange(UID_To_Bytes(SearchArea.Item(0).LowerUID))
                dtb.AddRange(UID_To_Bytes(SearchArea.Item(0).UpperUID))

                Dim ReceiveBytes As List(Of Byte) = SendAndReceiveDisc(Helper.Command(ControllerUniqueID, "FF.FF.FF.FF.FF.FF", 0, RDMDefines.RDM_COMMAND.DISCOVERY_COMMAND, RDMDefines.PARAMETER_ID.DISC_UNIQUE_BRANCH, dtb.ToArray), StatusResult)
                Dim k() As Byte = ReceiveBytes.ToArray

                ' The range is split in two at its midpoint. For 00.00.00.00.00.00 to
                ' FF.FF.FF.FF.FF.FF the first half ends at 7F.FF.FF.FF.FF.FF and the second starts after it.
                If StatusResult = -30 Then

                    RaiseEvent RDM_CHECKRANGE(_DMXLine, RDMTools.UID_To_Long(SearchArea.Item(0).LowerUID), RDMTools.UID_To_Long(SearchArea.Item(0).UpperUID), StatusResult)

                    Dim SA As tpSearchArea = SearchArea.Item(0)
                    Dim LoLong As Long = RDMTools.UID_To_Long(SA.LowerUID)
                    Dim HiLong As Long = RDMTools.UID_To_Long(SA.UpperUID)
                    Dim DiffLong As Long = HiLong - LoLong
                    ' Int floors the halved difference. For Lo 10 and Hi 13 the difference is 3,
                    ' the half is 1 and the midpoint is 11, giving halves 10–11 and 12–13.
                    Dim DiffLong2 As Long = Int(DiffLong / 2)
                    Dim RMidle As Long = DiffLong2 + LoLong

                    Dim LO1 As String = SA.LowerUID
                    Dim HI1 As String = RDMTools.Long_To_UID(RMidle)
                    Dim LO2 As String = RDMTools.Long_To_UID(RMidle + 1)
                    Dim HI2 As String = RDMTools.Long_To_UID(HiLong)
                    ' The probed range is removed before its halves are appended, so the queue
                    ' head moves on.
                    SearchArea.RemoveAt(0)

                    ' A range of one UID is not split again; a wider range gives two halves that are not empty.
                    If HiLong > LoLong Then SearchArea.Add(New tpSearchArea(LO1, HI1)) : SearchArea.Add(New tpSearchArea(LO2, HI2))

                ElseIf StatusResult > 0 Then
                    ' A positive status is used as the reply length. Each six bytes starting at
                    ' offset 3 form one UID; a status of 12 gives two UIDs, at bytes 3–8 and 9–14.
                    ' The range stays at the head of the queue, so it is probed again on the next
                    ' iteration.
                    RaiseEvent RDM_CHECKRANGE(_DMXLine, RDMTools.UID_To_Long(SearchArea.Item(0).LowerUID), RDMTools.UID_To_Long(SearchArea.Item(0).UpperUID), 1)

                    Dim aCount As Integer = Int(StatusResult / 6)
                    Dim allDevInd As Boolean = True
                    For i As Integer = 0 To aCount - 1
                        Dim ControllerUID2 As String = CH(k(3 + (i * 6))) + "." + CH(k(4 + (i * 6))) + "." + CH(k(5 + (i * 6))) + "." + CH(k(6 + (i * 6))) + "." + CH(k(7 + (i * 6))) + "." + CH(k(8 + (i * 6)))

                        ' This call overwrites StatusResult, but aCount was fixed beforehand, so
                        ' the loop count is unaffected.
                        ReceiveBytes = SendAndReceive(Helper.Command(ControllerUniqueID, ControllerUID2, 0, RDMDefines.RDM_COMMAND.DISCOVERY_COMMAND, RDMDefines.PARAMETER_ID.DISC_MUTE, Nothing), StatusResult)
                        If Not ReceiveBytes Is Nothing And StatusResult >= 0 Then
                            retUID.Add(ControllerUID2)
                            _NumFoundDevices += 1
                        Else : allDevInd = False
                        End If

                    Next
                ElseIf StatusResult = 0 Then
                    ' A status of 0 reports the range as empty and drops it from the queue.
                    RaiseEvent RDM_CHECKRANGE(_DMXLine, RDMTools.UID_To_Long(SearchArea.Item(0).LowerUID), RDMTools.UID_To_Long(SearchArea.Item(0).UpperUID), 0)
                    SearchArea.RemoveAt(0)
                ElseIf StatusResult = -10 Then
                    ' A status of -10 ends the current pass. Any other negative status leaves the
                    ' range at the head of the queue, and it is probed again.
                    Exit While
                End If


            End While

            ' The counter is reset between passes, so FoundDeviceCount reflects the current pass
            ' rather than retUID.Count.
            If _NumFoundDevices > 0 Then
                _NumFoundDevices = 0
            Else
                If FullDiscovered Then Exit While
                FullDiscovered = True

            End If
        End While
        ' Cleared only after the outer loop ends, which marks the end of the thread's work.
        DiscInProgress = False
    End Sub

    ''' <summary>
    ''' Returns True only when the reply is present, the status is not negative and the reply is
    ''' exactly 27 bytes long.
    ''' </summary>
    Public Shared Function MuteDevice(ByVal DMXLine As Integer, ByVal ControllerUID As String, ByVal UID As String) As Boolean
        Dim StatusResult As Integer
        _DMXLine = DMXLine
        Dim ReceiveBytes As New List(Of Byte)
        ReceiveBytes = SendAndReceive(Helper.Command(ControllerUID, UID, 0, RDMDefines.RDM_COMMAND.DISCOVERY_COMMAND, RDMDefines.PARAMETER_ID.DISC_MUTE, Nothing), StatusResult)
        If Not ReceiveBytes Is Nothing And StatusResult >= 0 Then
            If ReceiveBytes.Count = 27 Then Return True
        End If
        Return False
    End Function

    Public Shared Function GetStartAddress(ByVal DMXLine As Integer, ByVal ControllerUID As String, ByVal UID As String) As Integer
        Dim ret As Integer = 0

        Dim StatusResult As Integer
        _DMXLine = DMXLine
        Dim ReceiveBytes As New List(Of Byte)
        ' Sends a GET for DMX_START_ADDRESS to the given UID through the command event.
        ReceiveBytes = SendAndReceive(Helper.Command(ControllerUID, UID, 0, RDMDefines.RDM_COMMAND.GET_COMMAND, RDMDefines.PARAMETER_ID.DMX_START_ADDRESS, Nothing), StatusResult)
        If Not ReceiveBytes Is Nothing And StatusResult >= 0 Then
            If ReceiveBytes.Count = 27 Then

            End If
        End If

        Return ret
    End Function

    Public Shared ReadOnly Property FoundDeviceCount As Integer
        Get
            Return _NumFoundDevices
        End Get
    End Property

    ''' <summary>
    ''' A fresh list is passed ByRef, so the handler may fill or replace it. With no subscriber,
    ''' RaiseEvent does nothing, giving an empty list and an unchanged StatusResult.
    ''' </summary>
    Private Shared Function SendAndReceive(ByVal SendBytes As List(Of Byte), ByRef StatusResult As Integer) As List(Of Byte)
        Dim ret As New List(Of Byte)
        RaiseEvent RDM_COMMAND(_DMXLine, SendBytes, ret, StatusResult)
        Return ret
    End Function

    ''' <summary>
    ''' Same as SendAndReceive but raises RDM_DISCOVERY, which is used for DISC_UNIQUE_BRANCH
    ''' probes.
    ''' </summary>
    Private Shared Function SendAndReceiveDisc(ByVal SendBytes As List(Of Byte), ByRef StatusResult As Integer) As List(Of Byte)
        Dim ret As New List(Of Byte)
        RaiseEvent RDM_DISCOVERY(_DMXLine, SendBytes, ret, StatusResult)
        Return ret
    End Function

    ''' <summary>
    ''' Each dot-separated field is parsed as hex, so "7F.FF.00.00.00.01" gives 7F FF 00 00 00 01. A
    ''' field above FF makes the Byte conversion throw.
    ''' </summary>
    Public Shared Function UID_To_Bytes(ByVal UID As String) As List(Of Byte)
        Dim s1() As String = Split(UID, ".")
        Dim ret As New List(Of Byte)
        Dim i As Integer
        For Each s2 As String In s1
            i = Convert.ToInt32(s2, 16)
            ret.Add(CType(i, Byte))
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Fields are parsed as hex, stored back as decimal strings and read with Val. Each is then
    ''' weighted by 256 to the power of its distance from the last field. For example,
    ''' "00.00.00.00.01.02" gives 1×256 + 2 = 258.
    ''' </summary>
    Public Shared Function UID_To_Long(ByVal UID As String) As Long
        Dim s1() As String = Split(UID, ".")
        s1(0) = Convert.ToInt32(s1(0), 16)
        s1(1) = Convert.ToInt32(s1(1), 16)
        s1(2) = Convert.ToInt32(s1(2), 16)
        s1(3) = Convert.ToInt32(s1(3), 16)
        s1(4) = Convert.ToInt32(s1(4), 16)
        s1(5) = Convert.ToInt32(s1(5), 16)


        Dim vgl1 As Long = Val(s1(0)) * (16 ^ ((6 * 2) - 2))
        Dim vgl2 As Long = Val(s1(1)) * (16 ^ ((5 * 2) - 2))
        Dim vgl3 As Long = Val(s1(2)) * (16 ^ ((4 * 2) - 2))
        Dim vgl4 As Long = Val(s1(3)) * (16 ^ ((3 * 2) - 2))
        Dim vgl5 As Long = Val(s1(4)) * (16 ^ ((2 * 2) - 2))
        Dim vgl6 As Long = Val(s1(5)) * (16 ^ ((1 * 2) - 2))

        Return vgl1 + vgl2 + vgl3 + vgl4 + vgl5 + vgl6
    End Function

    ''' <summary>
    ''' BitConverter.GetBytes yields eight bytes, lowest first on little-endian machines. The low
    ''' six are reversed into most-significant-first order and the top two are dropped, so 258 gives
    ''' "00.00.00.00.01.02", matching UID_To_Long.
    ''' </summary>
    Public Shared Function Long_To_UID(ByVal LongUID As Long) As String
        Dim s1() As Byte = BitConverter.GetBytes(LongUID)
        Dim ret As String = ""

        Dim a(5) As Byte
        If s1.Length > 0 Then a(5) = s1(0)
        If s1.Length > 1 Then a(4) = s1(1)
        If s1.Length > 2 Then a(3) = s1(2)
        If s1.Length > 3 Then a(2) = s1(3)
        If s1.Length > 4 Then a(1) = s1(4)
        If s1.Length > 5 Then a(0) = s1(5)

        ret = CH(a(0)) + "." + CH(a(1)) + "." + CH(a(2)) + "." + CH(a(3)) + "." + CH(a(4)) + "." + CH(a(5))

        Return ret
    End Function

    Private Shared Function CH(ByVal n As Byte) As String
        Dim ret As String = Hex(n)
        If ret.Length = 1 Then ret = "0" + ret
        Return ret
    End Function

    ''' <summary>
    ''' Dispatches on the parameter ID read by GetMessageType. Device info is parsed by
    ''' DEVICE_INFO_DESCRIPTION.FromBytes. For the model description, byte 23 holds the text length
    ''' and the characters follow from byte 24, so a length of 5 reads bytes 24–28. Other IDs give
    ''' Nothing.
    ''' </summary>
    Public Shared Function EncodeRDMBuffer(ByVal RdmData As List(Of Byte)) As Object
        Dim ParameterID As RDMDefines.PARAMETER_ID = GetMessageType(RdmData)
        If ParameterID = -1 Then Return Nothing

        If ParameterID = RDMDefines.PARAMETER_ID.DEVICE_INFO Then
            Dim di As RDMDefines.DEVICE_INFO_DESCRIPTION = RDMDefines.DEVICE_INFO_DESCRIPTION.FromBytes(RdmData)
            Return di
        ElseIf ParameterID = RDMDefines.PARAMETER_ID.DEVICE_MODEL_DESCRIPTION Then
            Dim ret As String = ""
            Dim z As Byte = RdmData.Item(23)
            For i As Integer = 24 To 24 + z - 1
                ret += Chr(RdmData(i))
            Next
            Return ret

        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The parameter ID is the big-endian 16-bit value at bytes 21 and 22, so 01 then 02 gives 258.
    ''' Packets shorter than 23 bytes give -1.
    ''' </summary>
    Private Shared Function GetMessageType(ByVal RdmData As List(Of Byte)) As RDMDefines.PARAMETER_ID
        If RdmData.Count < 23 Then Return -1

        Dim L1 As Byte = RdmData.Item(21)
        Dim L2 As Byte = RdmData.Item(22)
        Dim z As Integer = L1 * 256 + L2
        Return z
    End Function
End Class
#End Region
