' Drives an SMPTE timecode USB interface through the native usb2smpte library, either reading
' incoming timecode or generating it from a time the program sets. All state is shared. A
' background loop started by StartThread runs until EndThread. In receive mode it converts each
' frame it reads into seconds in RXTime; in any other mode it writes TXTime out as frames and
' reads them back to correct drift. Each frame access opens the device, reapplies memCNF and the
' output level, does one transfer and closes the device again, calling InitPort first when no port
' is known. Frames are ten bytes of decimal digits, and all time arithmetic assumes 25 frames per
' second.
Imports System.Runtime.InteropServices
Imports FennoZa.TimeCode

Public Class SMPTE

    ''' <summary>
    ''' Sent as a byte to cfg_set. With memCNF set to RX the loop only reads; any other value takes
    ''' the transmit branch.
    ''' </summary>
    Public Enum SmpteCfg As Byte
        RX = 0
        TX24 = 24            ' 24 frames/second, 24 frame ident
        TX25 = 25            ' 25 frames/second, 25 frame ident
        TX2997NODROP = 29            ' 29.97 frames/second, 30 frame ident, no drop
        TX2997DROP = 151           ' 29.97 frames/second, 30 frame ident, drop
        TX30 = 30            ' 30 frames/second, 30 frame ident
        IDLE = 255        ' idle, no generation
    End Enum

    Private Enum LedConfig As Byte
        USB = 255         ' link via usb successful, blinking if not
        USB_RX = 254         ' ok, synched with SMPTE and receiving
        SYNC_RX = 253         ' ok, synched with SMPTE but not receiving
        '  if already receiving but synch lost
    End Enum

    Private Enum SmpteGetStatus As Byte
        IDLE = 0
        TX = 1
        RX = 2
    End Enum

#Region " DLL Import "
    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_version")>
    Private Shared Function version() As UShort
    End Function

    ''' <summary>
    ''' nr is a device index, probed from 0 to 10 by InitPort. The returned handle is passed to
    ''' every other call.
    ''' </summary>
    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_open")>
    Private Shared Function open(ByVal nr As UShort, ByRef handle As IntPtr) As Boolean
    End Function

    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_close")>
    Private Shared Function close(ByVal handle As IntPtr) As Boolean
    End Function

    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_is_usb2smpte")>
    Private Shared Function is_usb2smpte(ByVal handle As IntPtr) As Boolean
    End Function

    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_product_get", CharSet:=CharSet.Unicode)>
    Private Shared Function product(ByVal handle As IntPtr, _
                                    ByVal str As String, _
                                    Optional ByVal size As UShort = 32) As Boolean
    End Function

    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_device_version")>
    Private Shared Function device_version(ByVal handle As IntPtr, _
                                           ByRef version As UShort) As Boolean
    End Function

    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_id_led_set")>
    Private Shared Function ledset(ByVal handle As IntPtr, ByVal id As Byte) As Boolean
    End Function

    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_id_led_get")>
    Private Shared Function ledget(ByVal handle As IntPtr, ByRef id As Byte) As Boolean
    End Function

    ''' <summary>
    ''' Callers pass frame(0) by reference, so the native side receives the address of the ten-byte
    ''' frame buffer.
    ''' </summary>
    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_set")>
    Private Shared Function smpte_set(ByVal handle As IntPtr, _
                                      ByRef smpteword As Byte) As Boolean
    End Function

    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_get")>
    Private Shared Function smpte_get(ByVal handle As IntPtr, _
                                      ByRef smpteword As Byte, _
                                      ByRef status As Byte) As Boolean
    End Function

    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_cfg_set")>
    Private Shared Function cfg_set(ByVal handle As IntPtr, _
                                    ByVal cfg As Byte) As Boolean
    End Function

    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_cfg_get")>
    Private Shared Function cfg_get(ByVal handle As IntPtr, _
                                    ByRef cfg As Byte) As Boolean
    End Function

    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_pitch_set")>
    Private Shared Function pitch_set(ByVal handle As IntPtr, _
                                      ByVal cfg As Short) As Boolean
    End Function

    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_pitch_get")>
    Private Shared Function pitch_get(ByVal handle As IntPtr, _
                                      ByRef cfg As Short) As Boolean
    End Function

    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_txlevel_set")>
    Private Shared Function txlevel_set(ByVal handle As IntPtr, _
                                        ByVal cfg As Single) As Boolean
    End Function

    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_txlevel_get")>
    Private Shared Function txlevel_get(ByVal handle As IntPtr, _
                                        ByRef cfg As Single) As Boolean
    End Function

    <DllImport("usb2smpte.dll", EntryPoint:="usb2smpte_rxlevel_get")>
    Private Shared Function rxlevel_get(ByVal handle As IntPtr, _
                                        ByRef cfg As Single) As Boolean
    End Function
#End Region
    ''' <summary>
    ''' Index of the detected device; -1 means none is known, which makes the frame and config
    ''' methods call InitPort first.
    ''' </summary>
    Private Shared USBPortID As Integer = -1

    ''' <summary>
    ''' Written only by the Config setter and reapplied to the device on every open.
    ''' </summary>
    Private Shared memCNF As SmpteCfg                      ' the current configuration in memory
    Private Shared _SMPTEPower As Single = 0.5             ' SMPTE Power
    Private Shared Property SMPTEPower As Single
        Get
            Return _SMPTEPower
        End Get
        Set(value As Single)
            _SMPTEPower = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as a percentage: setting 50 stores 0.5, which is the level passed to txlevel_set.
    ''' </summary>
    Public Shared Property SMPTE_Power As Single
        Get
            Return SMPTEPower * 100
        End Get
        Set(value As Single)
            SMPTEPower = value / 100
        End Set
    End Property

    Private Shared RecDuration As Integer = 25          ' 1 Sekunde Buffer

    Private Shared EndingThread As Boolean = False

    ''' <summary>
    ''' Seconds to generate, written by SetSMPTETime and sampled once per pass of the loop.
    ''' </summary>
    Private Shared TXTime As Double = 0

    Private Shared RXTime As Double
    Private Shared IsRunning As Boolean = False
    ''' <summary>
    ''' Gibt die LostFrame Anzahlen zurück 
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared LostFrame As Long = 0


    Public Shared Function GetSMPTETime() As Double
        Return RXTime
    End Function

    Public Shared Sub SetSMPTETime(SecTime As Double)
        TXTime = SecTime
    End Sub

    Private Shared SongPosIsRunning As Boolean = False

    Private Shared Sub DoThread()

        Dim oldTxTIme As Double = 0
        Dim ThreadTime As Double = 0

        IsRunning = True
        Do

            Dim FrameNotReady As Boolean = False

            Dim hh, mm, ss, ff As Integer

            If memCNF = SmpteCfg.RX Then

                If GetFrame(hh, mm, ss, ff) Then

                    ' Each frame is 0.04 s at 25 fps. For example, 01:02:03:10 gives 3600 + 120 +
                    ' 3 + 0.4 = 3723.4 s.
                    RXTime = hh * 3600 + mm * 60 + ss * 1 + (0.04 * ff)
                    FrameNotReady = False
                Else

                    FrameNotReady = True

                End If
            Else

                Dim NowTime As Double = TXTime

                Dim tc As TimeCode

                Dim dT As Date = Now
                Dim dtx As New TimeSpan(dT.Ticks)
                Dim tt As TimeSpan = dtx
                ' Wall-clock seconds taken from the tick count of Now.
                Dim ThreadNewTime As Double = tt.TotalSeconds

                Dim deltaT As Double = Math.Abs(ThreadNewTime - ThreadTime)
                ' At most every 0.15 s, compares TXTime with its value at the previous check. A
                ' change means the position is advancing, and no change means it is standing
                ' still.
                If deltaT > 0.15 Then

                    ThreadTime = ThreadNewTime


                    If NowTime <> oldTxTIme Then
                        SongPosIsRunning = True
                    Else
                        SongPosIsRunning = False
                    End If
                    oldTxTIme = NowTime
                End If

                ' A standing position is written out on every pass. While the position advances,
                ' frames are written only by the drift correction below.
                If SongPosIsRunning = False Then
                    tc = New TimeCode(NowTime, 25)

                    ' A frame is written only when the converted hour is not negative.
                    If tc.Hour > -1 Then
                        SetFrame(tc.Hour, tc.Minute, tc.Second, tc.Frame)
                    End If
                Else
                    FrameNotReady = True
                End If


                'check Recieve 
                Dim rhh, rmm, rss, rff As Integer

                If GetFrame(rhh, rmm, rss, rff) Then

                    RXTime = rhh * 3600 + rmm * 60 + rss * 1 + (0.04 * rff)

                    ' check jitter  
                    If Math.Abs(RXTime - NowTime) > 0.1 Then
                        tc = New TimeCode(NowTime, 25)

                        If tc.Hour > -1 Then
                            SetFrame(tc.Hour, tc.Minute, tc.Second, tc.Frame)

                            FrameNotReady = False
                        End If
                    End If


                End If

            End If

            ' Sleeps 1 ms only when nothing was ready; otherwise the next pass starts at once.
            If FrameNotReady Then Threading.Thread.Sleep(1)

            ' EndThread takes effect at the end of the current pass, after which IsRunning is
            ' cleared.
            If EndingThread Then Exit Do
        Loop

        IsRunning = False
    End Sub

    Public Shared Sub StartThread()

        ' IsRunning is set by DoThread itself and stays True while the loop runs.
        If IsRunning Then Exit Sub

        ' Cleared before starting, so an earlier EndThread does not stop the new loop at once.
        EndingThread = False

        Dim ActiveThread As New Threading.Thread(AddressOf DoThread)
        ActiveThread.Priority = Threading.ThreadPriority.Normal
        ActiveThread.IsBackground = True

        ActiveThread.Name = "SMPTE_Receive"


        ActiveThread.Start()
    End Sub

    Public Shared Sub EndThread()
        EndingThread = True
    End Sub

    ''' <summary>
    ''' Probes indices 0 to 10 and keeps the first device that identifies as this interface. The
    ''' probe handle is closed either way, so only the index is kept.
    ''' </summary>
    Private Shared Function InitPort() As Boolean
        Dim hwnd As Integer
        For n As Integer = 0 To 10
            hwnd = 0

            If open(CUShort(n), hwnd) Then
                If is_usb2smpte(hwnd) = True Then
                    USBPortID = n
                    close(hwnd)
                    Return True
                End If
                close(hwnd)
            End If

        Next
        Return False
    End Function

    Shared t As Integer
    ''' <summary>
    ''' Between probes this returns the cached state. On every 51st read it probes again, and a
    ''' failed probe marks the port lost.
    ''' </summary>
    Shared ReadOnly Property IsReady As Boolean
        Get
            t += 1

            If t > 50 Then
                t = 0
                If InitPort() = False Then

                    USBPortID = -1
                    Return False
                End If
            End If

            If USBPortID > -1 Then Return True

            Return False
        End Get
    End Property


    Public Shared Property Config As SmpteCfg
        Get
            ' With no device found, this reports RX without touching hardware.
            If USBPortID = -1 Then


                If InitPort() = False Then
                    Return SmpteCfg.RX
                End If

            End If

            Dim CNF_Set As SmpteCfg = SmpteCfg.IDLE
            Dim hwnd As Integer = 0
            If open(USBPortID, hwnd) Then

                ' Seeded with IDLE, so a failed open leaves IDLE as the result.
                Dim b As Byte = CNF_Set
                cfg_get(hwnd, b)
                CNF_Set = b

                close(hwnd)
            End If

            Return CNF_Set
        End Get
        Set(ByVal CNF_Set As SmpteCfg)
            ' If no device can be found, memCNF keeps its old value. If the device is found but
            ' does not open, memCNF still changes and is applied on later opens.
            If USBPortID = -1 Then

                If InitPort() = False Then
                    Exit Property
                End If
            End If


            Dim hwnd As Integer = 0

            If open(USBPortID, hwnd) Then

                cfg_set(hwnd, CNF_Set)
                txlevel_set(hwnd, SMPTEPower)

                close(hwnd)

            End If

            memCNF = CNF_Set
        End Set
    End Property

    Private Shared Function SetFrame(ByVal hh As Integer, ByVal mm As Integer, ByVal ss As Integer, ByVal ff As Integer) As Boolean
        If USBPortID = -1 Then

            If InitPort() = False Then
                SetFrame = False
                Exit Function
            End If

        End If

        Dim frame(9) As Byte

        ' Packs units and tens digits, lowest field first. For example, 12:34:56:07 becomes
        ' 7,0,6,5,4,3,2,1 followed by the two fixed bytes. The masks keep 2 bits for the tens of
        ' frames and hours and 3 bits for the tens of seconds and minutes.
        frame(0) = GetEiner(ff) And 15
        frame(1) = GetZehner(ff) And 3
        frame(2) = GetEiner(ss) And 15
        frame(3) = GetZehner(ss) And 7
        frame(4) = GetEiner(mm) And 15
        frame(5) = GetZehner(mm) And 7
        frame(6) = GetEiner(hh) And 15
        frame(7) = GetZehner(hh) And 3
        frame(8) = 252
        frame(9) = 191


        Dim hwnd As Integer = 0
        If open(USBPortID, hwnd) Then

            ' Config and level are reapplied on every open, because nothing keeps the device open
            ' between calls.
            cfg_set(hwnd, memCNF)     ' Tx24, Tx25, Tx2997Drop, Tx2997NoDrop, Tx30, Idle, Rx  
            txlevel_set(hwnd, SMPTEPower) '0.5  ' Bereich 0 bis 1 '= 1V

            SetFrame = smpte_set(hwnd, frame(0))

            close(hwnd)

        Else
            SetFrame = False
        End If
    End Function

    Shared Counter As Integer = 0
    Shared hwnd As Integer
    ''' <summary>
    ''' Keeps a shared handle instead of opening per call, and reopens it only on every 51st call.
    ''' The other calls just report whether the handle is nonzero.
    ''' </summary>
    Private Shared Function ReOpenInterface() As Boolean

        If Counter = 0 Then
            Counter += 1

            If hwnd > 0 Then
                Call close(hwnd)
            End If

            If open(USBPortID, hwnd) Then

                cfg_set(hwnd, memCNF)     ' Tx24, Tx25, Tx2997Drop, Tx2997NoDrop, Tx30, Idle, Rx  
                txlevel_set(hwnd, SMPTEPower) '0.5  ' Bereich 0 bis 1 '= 1V
                Return True
            Else
                hwnd = 0
                Return False
            End If
        Else
            Counter += 1
            If Counter > 50 Then
                Counter = 0
            End If

            If hwnd > 0 Then
                Return True
            Else
                Return False
            End If

        End If

    End Function

    ''' <summary>
    ''' Frame count from the previous successful read, used to detect gaps.
    ''' </summary>
    Private Shared OldFrames As Long

    Private Shared Function GetFrame(ByRef hh As Integer, ByRef mm As Integer, ByRef ss As Integer, ByRef ff As Integer) As Boolean
        If USBPortID = -1 Then

            If InitPort() = False Then

                Threading.Thread.Sleep(10)
                GetFrame = False
                Exit Function
            End If
        End If

        Dim hwnd As Integer = 0
        If open(USBPortID, hwnd) Then

            cfg_set(hwnd, memCNF)     ' Tx24, Tx25, Tx2997Drop, Tx2997NoDrop, Tx30, Idle, Rx  
            txlevel_set(hwnd, SMPTEPower) '0.5  ' Bereich 0 bis 1 '= 1V

            Dim frame(9) As Byte
            Dim SmpteStatus As SmpteCfg
            Dim GetOk As Boolean = smpte_get(hwnd, frame(0), SmpteStatus)

            close(hwnd)

            If Not GetOk Then
                GetFrame = False
                Exit Function
            End If

            RecDuration = 25

            Dim ff10, ff1, ss10, ss1, mm10, mm1, hh10, hh1 As Integer

            hh10 = frame(7) And 3
            hh1 = frame(6) And 15

            mm10 = frame(5) And 7
            mm1 = frame(4) And 15

            ss10 = frame(3) And 7
            ss1 = frame(2) And 15

            ff10 = frame(1) And 3
            ff1 = frame(0) And 15

            ' Reverses SetFrame: bytes 7,0,6,5,4,3,2,1 give 12:34:56:07.
            hh = hh10 * 10 + hh1
            mm = mm10 * 10 + mm1
            ss = ss10 * 10 + ss1
            ff = ff10 * 10 + ff1

            If ff < 0 Then ff = 0

            ' Absolute frame count at 25 fps (90000 frames per hour, 1500 per minute), so
            ' 00:00:01:05 gives 30.
            Dim NewFrames As Long = hh * 90000 + mm * 1500 + ss * 25 + ff
            GetFrame = True

            Dim difframe As Long = NewFrames - OldFrames

            ' Jumps over 25 frames, more than one second, are treated as a relocation and not
            ' counted as loss.
            If Math.Abs(difframe) > 25 Then
                difframe = 0
            End If

            ' Gaps of 2 to 25 frames in either direction add to LostFrame. For example, a read of
            ' 100 followed by 103 adds 3.
            If Math.Abs(difframe) > 1 Then
                LostFrame += Math.Abs(difframe)
            End If


            OldFrames = NewFrames

            ' Reset once it passes 10000, so the count stays small.
            If LostFrame > 10000 Then
                LostFrame = 0
            End If

        Else
            GetFrame = False
        End If
    End Function
    Private Shared Function GetEiner(ByVal vData As Byte) As Byte
        ' Units digit: 37 - Int(3.7) * 10 = 7.
        Return vData - (Int(vData / 10) * 10)
    End Function

    Private Shared Function GetZehner(ByVal vData As Byte) As Byte

        ' Tens digit: Int(37 / 10) = 3.
        Return Int(vData / 10)
    End Function
    Public Shared Function GetLostFrameCount() As Integer

        ' GetFrame resets LostFrame once it passes 10000, so the value fits easily in an Integer.
        Return CInt(LostFrame)

    End Function


End Class
