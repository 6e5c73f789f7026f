' Drives a dual-ported RAM card through four native DPR.dll calls. Fixed address ranges hold
' display text, LEDs, fader band and hotspot bytes, buttons, 32-bit fader positions, four DMX
' output lines, four DMX input lines and per-line RDM buffers. StartCommunication must succeed
' first: it opens the port, configures the port registers, sets CardReady and can start the
' background Clock thread. While CardReady is False, WriteData and ReadData use the in-process
' MEMORY array instead, so the display, LED, button and fader methods still work against that
' copy. Clock polls buttons and faders and raises events, while WriteReadRDMData runs a blocking
' RDM handshake and sets LOCK_DMX so the DMX methods leave the card alone meanwhile.
Imports System.Threading


Public Class DPR_RDM
  '***************************************************************************************
  '**
  '**   DPR-RDM - Lib
  '**   2008-2010
  '**
  '***************************************************************************************

#Region "Constanten"

  ''' <summary>
  ''' SetLED stores these as their ordinal byte, LED_OFF = 0 up to LED_BLINK3 = 4.
  ''' </summary>
  Public Enum CONST_LEDSTATES
    LED_OFF
    LED_ON
    LED_BLINK1
    LED_BLINK2
    LED_BLINK3
  End Enum

#End Region

#Region "Defines"

  ''' <summary>
  ''' Last known pressed state for button indices 0..128; Clock compares against it so that it
  ''' raises edge events only, not one event per poll.
  ''' </summary>
  Dim MemButton(128) As Boolean
  ''' <summary>
  ''' Last position for fader indices 0..10 (eleven entries); Clock subtracts it from each new
  ''' reading to get the change.
  ''' </summary>
  Dim MemFader(10) As Double

  ' --- Events ---
#Region "Events"
  Public Event ButtonDown(ByVal sender As Object, ByVal index As Integer)
  Public Event ButtonUp(ByVal sender As Object, ByVal index As Integer)
  Public Event FaderChange(ByVal sender As Object, ByVal index As Integer, ByVal DifValue As Integer)
  Public Event MultiFaderChange(ByVal sender As Object, ByVal index As Integer, ByVal DifValue As Integer)
  Public Event ShowBandValue(ByVal sender As Object)
#End Region

  ''' <summary>
  ''' True only while WriteReadRDMData runs; the DMX read and write methods skip the card while it
  ''' is set, and ReadDMX and ReadDMXFromOutput then return 0.
  ''' </summary>
  Dim LOCK_DMX As Boolean = False

  <System.Runtime.InteropServices.DllImport("DPR.dll")> _
  Private Shared Function OpenPort() As Integer
  End Function

  <System.Runtime.InteropServices.DllImport("DPR.dll")> _
  Private Shared Function ClosePort() As Integer
  End Function

  <System.Runtime.InteropServices.DllImport("DPR.dll")> _
  Private Shared Function WriteByte(ByVal Address As Integer, ByVal Value As Byte) As Integer
  End Function

  <System.Runtime.InteropServices.DllImport("DPR.dll")> _
  Private Shared Function ReadByte(ByVal Address As Integer) As Byte
  End Function

#Region "Adressdefinition"

  Const AddOffset As Integer = 5120

  ''' <summary>
  ''' Each display holds 4 lines of 40 characters, so DISPLAY2 starts 160 bytes after DISPLAY1, and
  ''' the LED region starts 160 bytes after DISPLAY2.
  ''' </summary>
  Const CONST_ADDRESS_DISPLAY1 As Integer = 15360
  Const CONST_ADDRESS_DISPLAY2 As Integer = 15520
  Const CONST_ADDRESS_LED As Integer = 15680
  ''' <summary>
  ''' Two bytes per fader: SetFaderHotSpot writes offset +0 and SetFaderBand writes offset +1.
  ''' </summary>
  Const CONST_ADDRESS_BAND As Integer = 15808
  Const CONST_ADDRESS_BUTTON As Integer = 15872
  ''' <summary>
  ''' Four bytes per fader, most significant first; GetFaderValue reads them in that order.
  ''' </summary>
  Const CONST_ADDRESS_FADER As Integer = 16000

  ''' <summary>
  ''' Output lines are 1024 bytes apart; the single-channel methods subtract 1 from the channel, so
  ''' channel 1 lands on the base address.
  ''' </summary>
  Const CONST_ADDRESS_DMXLINE1 As Integer = 1024
  Const CONST_ADDRESS_DMXLINE2 As Integer = 2048
  Const CONST_ADDRESS_DMXLINE3 As Integer = 3072
  Const CONST_ADDRESS_DMXLINE4 As Integer = 4096



#End Region

  ''' <summary>
  ''' Backing store for WriteData and ReadData while CardReady is False; 16384 bytes cover addresses
  ''' 0 to 16383, which includes every display, LED, band, button and fader address.
  ''' </summary>
  Dim MEMORY(16383) As Byte
  ''' <summary>
  ''' Set only after OpenPort succeeds and ConfigPorts has run, and cleared by EndCommunication; it
  ''' chooses between the card and MEMORY and gates the DMX methods.
  ''' </summary>
  Private CardReady As Boolean

  ''' <summary>
  ''' DMX input lines start here and are 512 bytes apart, as ReadDMX computes.
  ''' </summary>
  Const ADR_DMXINPUT As Long = 5120
  ''' <summary>
  ''' The per-line RDM status blocks are 32 bytes apart, starting from STATUSRAM_WRITE on the write
  ''' side and from STATUSRAM_READ on the read side; STATUSRAM_WRITE also gives the 512-entry stride
  ''' of LASTDMX.
  ''' </summary>
  Const STATUSRAM_WRITE As Integer = 512
  Const STATUSRAM_READ As Integer = 768

#Region "RDM"

  ''' <summary>
  ''' Each line's RDM transmit buffer sits 1024 bytes after the previous line's, and its receive
  ''' buffer sits 256 bytes above its own transmit buffer.
  ''' </summary>
  Const RDM_OUT1 As Integer = 8192
  Const RDM_OUT2 As Integer = 9216
  Const RDM_OUT3 As Integer = 10240
  Const RDM_OUT4 As Integer = 11264
  Const RDM_INP1 As Integer = 8448
  Const RDM_INP2 As Integer = 9472
  Const RDM_INP3 As Integer = 10496
  Const RDM_INP4 As Integer = 11520

#End Region

  ' DMX-Input Speicher
  Dim InMemory(248) As Byte
  Dim OutMemory(STATUSRAM_WRITE - 1) As Byte

#End Region

  ' Öffnet die DPR
  Public Function StartCommunication(ByVal WithThread As Boolean) As Boolean

    Dim RetWert As Int64
    Dim teste As Int64

    ' Calls OpenPort up to ten times and sleeps 500 ms after each call, so a card that never
    ' answers costs about five seconds before False is returned; an exception from the native call
    ' returns False at once.
    Do
      Try

        RetWert = OpenPort()
        Thread.Sleep(500)
        If RetWert = 0 Then Exit Do
        teste += 1
        If teste = 10 Then Exit Do

      Catch ex As Exception
        Return False
      End Try
    Loop

    ' ConfigPorts writes through WriteByte directly, so it does not depend on CardReady already
    ' being set.
    If RetWert = 0 Then
      ConfigPorts()
      CardReady = True
    Else
      Return False
    End If

    ' Clock runs as a background thread and so does not keep the process alive; without it no
    ' button or fader events are raised, and callers must poll GetButton and GetFaderValue
    ' themselves.
    If WithThread Then
      MyThread = New System.Threading.Thread(AddressOf Clock)
      MyThread.Name = "DPR IO"
      MyThread.IsBackground = True
      MyThread.Start()
      Return True
    Else
      Return True
    End If

  End Function

  ''' <summary>
  ''' Writes &amp;H20 to four registers 32 bytes apart starting at 527, and &amp;H40 to four
  ''' registers 16 bytes apart starting at 655; SetPortDirection can later rewrite each of the first
  ''' four.
  ''' </summary>
  Private Sub ConfigPorts()

    Dim OutAdresse As Integer
    Dim inAdresse As Integer
    OutAdresse = STATUSRAM_WRITE     '512
    inAdresse = STATUSRAM_READ       '768

    ' Initialisierung CIOs
    WriteByte(527, &H20)        '00100000  3x in und 1x out
    WriteByte(559, &H20)
    WriteByte(591, &H20)
    WriteByte(623, &H20)
    WriteByte(655, &H40)        '01000000  3x out und 1x in
    WriteByte(671, &H40)
    WriteByte(687, &H40)
    WriteByte(703, &H40)

  End Sub


  ''' <summary>
  ''' Writes &amp;H40 for input or &amp;H20 otherwise to one of the four registers that ConfigPorts
  ''' sets to &amp;H20; a PortID outside 0..3 writes nothing. It calls WriteByte directly, so it
  ''' reaches the native library whatever CardReady is.
  ''' </summary>
  Public Sub SetPortDirection(ByVal PortID As Integer, ByVal asInput As Boolean)
    Dim MISC As Byte
    MISC = &H20
    If asInput Then
      MISC = &H40
    End If

    If PortID = 0 Then WriteByte(527, MISC)
    If PortID = 1 Then WriteByte(559, MISC)
    If PortID = 2 Then WriteByte(591, MISC)
    If PortID = 3 Then WriteByte(623, MISC)
  End Sub


  ''' <summary>
  ''' SetCardEnabled and SetCardUpdateStatus write 1 and 0 to the same flag byte at 15806 through
  ''' WriteData, so the value goes to MEMORY while the card is not open.
  ''' </summary>
  Sub SetCardEnabled()

    ' Update-Flag
    Dim Adr As Long
    Adr = 15806

    ' Update = 1
    WriteData(Adr, 1)

  End Sub

  Sub SetCardUpdateStatus()

    ' Update-Flag
    Dim Adr As Long
    Adr = 15806

    ' Update = 0
    WriteData(Adr, 0)

  End Sub


  ' Schliesst die DPR
  Public Sub EndCommunication()

    ' CardReady is cleared first, so from here on WriteData and ReadData use MEMORY and the DMX
    ' methods do nothing; the polling thread is then stopped with Thread.Abort.
    CardReady = False
    If MyThread IsNot Nothing Then
      MyThread.Abort()
    End If
    MyThread = Nothing


  End Sub

  ''' <summary>
  ''' Clock reads this once at start-up and exits when it is 0.
  ''' </summary>
  Public Function GetState() As Integer
    If CardReady Then
      Return 1
    Else
      Return 0
    End If
  End Function

  ''' <summary>
  ''' A negative address triggers Debugger.Break before the write goes ahead.
  ''' </summary>
  Private Sub WriteData(ByVal Address As Integer, ByVal mByte As Byte)
    If Address < 0 Then
      Diagnostics.Debugger.Break()
    End If
    If CardReady Then
      WriteByte(Address, mByte)
    Else
      MEMORY(Address) = mByte
    End If

  End Sub

  ''' <summary>
  ''' Mirrors WriteData, so while the card is closed, a value written earlier by a setter or
  ''' TestPult_ method is read back unchanged.
  ''' </summary>
  Private Function ReadData(ByVal Address As Integer) As Byte
    If CardReady Then
      Return ReadByte(Address)
    Else
      Return MEMORY(Address)
    End If
  End Function

#Region "Fader-Funktionen"

  'Liest den Faderwert der Fader Nr.
  Public Function GetFaderValue(ByVal Index As Integer) As Double

    ' Fader Index occupies the four bytes from 16000 + Index*4, most significant first; e.g. the
    ' bytes 0, 0, 1, 2 give 258.
    Dim HiByte, HiMidByte, LoMidByte, LoByte As Byte
    Dim Adr As Long

    ' Adresse des Fader0
    Adr = CONST_ADDRESS_FADER + Index * 4
    ' Wert lesen
    HiByte = ReadData(Adr + 0)
    HiMidByte = ReadData(Adr + 1)
    LoMidByte = ReadData(Adr + 2)
    LoByte = ReadData(Adr + 3)

    Return ByteToWord(HiByte, HiMidByte, LoMidByte, LoByte)

  End Function


  'Schreibt den Faderwert der Fader Nr.
  Public Sub TestPult_SetFaderValue(ByVal Index As Integer, ByVal vData As Double)

    Dim HiByte, HiMidByte, LoMidByte, LoByte As Byte
    Dim Adr As Long

    Adr = CONST_ADDRESS_FADER + Index * 4
    ' The ByRef arguments receive the bytes in the order most significant, second, third, least
    ' significant, so despite the local names, offsets +0 to +3 get the value most significant
    ' first, the layout GetFaderValue reads; e.g. 258 stores 0, 0, 1, 2.
    WordToByte(Int(vData), HiByte, LoMidByte, LoByte, HiMidByte)
    WriteData(Adr + 0, HiByte)
    WriteData(Adr + 1, LoMidByte)
    WriteData(Adr + 2, LoByte)
    WriteData(Adr + 3, HiMidByte)

  End Sub

#Region "Band"
  Public Sub SetFaderBand(ByVal Index As Integer, ByVal BandWert As Byte)
    Dim Wert As Integer

    ' Band setzen
    Wert = Int(0.0784313725490196 * BandWert)
    ' The factor is 20/255, so a byte maps onto 0..20 after truncation; e.g. 128 gives Int(10.04)
    ' = 10. For fader 3 the result goes to 15808 + 7 = 15815.
    If Wert < 0 Then Wert = 0
    If Wert > 20 Then Wert = 20

    WriteData(CONST_ADDRESS_BAND + Index * 2 + 1, Wert)

  End Sub

  Public Function TestPult_GetFaderBand(ByVal Index As Integer) As Byte

    Return ReadData(CONST_ADDRESS_BAND + Index * 2 + 0)

  End Function
#End Region

#Region "HotSpot"
  Public Sub SetFaderHotSpot(ByVal Index As Integer, ByVal SpotWert As Integer)
    Dim Wert As Integer
    ' Uses the same 0..20 scaling, but SpotWert is an Integer, so the clamps can apply here: -50
    ' gives Int(-3.92) = -4, which is clamped to 0, and 1000 gives 78, which is clamped to 20.
    Wert = Int(0.0784313725490196 * SpotWert)
    If Wert < 0 Then Wert = 0
    If Wert > 20 Then Wert = 20

    ' The hotspot uses the first byte of the fader's pair; e.g. fader 3 writes 15814.
    WriteData(CONST_ADDRESS_BAND + Index * 2 + 0, Wert)
  End Sub

  Public Function TestPult_GetFaderHotSpot(ByVal Index As Integer) As Byte

    Return ReadData(CONST_ADDRESS_BAND + Index * 2 + 1)

  End Function
#End Region

#End Region

#Region "Button"

  ''' <summary>
  ''' Returns the raw byte at 15872 + Index; Clock treats values above 128 as pressed.
  ''' </summary>
  Public Function GetButton(ByVal Index As Integer) As Byte
    Return ReadData(CONST_ADDRESS_BUTTON + Index)
  End Function

  Public Sub TestPult_SetButton(ByVal Index As Integer, ByVal vData As Byte)
    WriteData(CONST_ADDRESS_BUTTON + Index, vData)
  End Sub

#End Region

#Region "LED"

  ''' <summary>
  ''' The enum goes in as its ordinal byte, which is what lets TestPult_GetLed turn the byte back
  ''' into a state.
  ''' </summary>
  Public Sub SetLED(ByVal Index As Integer, ByVal mState As DPR_RDM.CONST_LEDSTATES)
    WriteData(CONST_ADDRESS_LED + Index, mState)
  End Sub


  Public Function TestPult_GetLed(ByVal Index As Integer) As DPR_RDM.CONST_LEDSTATES
    Return ReadData(CONST_ADDRESS_LED + Index)
  End Function

#End Region

#Region "Display"
  'Liest die ganze Zeile eines DSP Nr.
  Public Function TestPult_GetDisplay(ByVal dsp As Integer, ByVal Zeile As Integer) As String

    Dim i As Integer
    Dim Adr As Long
    Dim RetWert As String = ""
    Dim ZeilenOffset As Long

    ' Line Zeile starts Zeile*40 bytes into the display, and any dsp other than 0 selects the
    ' second display; each byte becomes one character via Chr, giving exactly 40 characters.
    ZeilenOffset = Zeile * 40

    If dsp = 0 Then
      Adr = CONST_ADDRESS_DISPLAY1
    Else
      Adr = CONST_ADDRESS_DISPLAY2
    End If

    For i = 0 To 39
      RetWert = RetWert & Chr(ReadData(Adr + ZeilenOffset + i))
    Next

    Return RetWert

  End Function


  ' Schreibt einen Block in die Display-Eingabemaske
  Public Sub WriteDisplayBLK(ByVal dsp As Integer, ByVal Zeile As Integer, ByVal bLOCK As Integer, ByVal mText As String)
    Dim i As Integer
    Dim Adr As Long
    Dim ZeilenOffset As Long

    ' Text of up to five characters is padded to a 5-character block, with any odd space on the
    ' left: "AB" becomes "  AB " and "ABCD" becomes " ABCD". Longer text is written unchanged and
    ' runs on into the following block.
    If Len(mText) = 0 Then
      mText = "     "
    ElseIf Len(mText) = 1 Then
      mText = "  " & mText & "  "
    ElseIf Len(mText) = 2 Then
      mText = "  " & mText & " "
    ElseIf Len(mText) = 3 Then
      mText = " " & mText & " "
    ElseIf Len(mText) = 4 Then
      mText = " " & mText & ""
    ElseIf Len(mText) = 5 Then
      mText = "" & mText & ""
    End If

    ZeilenOffset = Zeile * 40 + bLOCK * 5

    If (dsp = 1 And (bLOCK = 5)) Then
      ZeilenOffset = ZeilenOffset - 2
    End If

    If dsp = 0 Then
      Adr = CONST_ADDRESS_DISPLAY1
    Else
      Adr = CONST_ADDRESS_DISPLAY2
    End If

    For i = 0 To Len(mText) - 1
      WriteData(Adr + ZeilenOffset + i, Asc(Mid$(mText, i + 1, 1)))
    Next

  End Sub

  ' Schreibt eine Display-Zeile
  Public Sub WriteDisplayZeile(ByVal dsp As Integer, ByVal Zeile As Integer, ByVal mText As String)

    Dim i As Integer
    Dim ZeilenOffset As Long
    Dim Adr As Long
    Dim Dat() As Byte
    Dim newString As String

    ' Schreibt die Zeile mit dem neuen Text
    mText = Left$(mText, 40)
    ' Text is cut or space-padded to exactly 40 characters, so every call rewrites a whole line;
    ' ClearDisplay relies on "" turning into 40 spaces.
    mText = mText & Space(40 - Len(mText))
    ZeilenOffset = Zeile * 40

    If dsp = 0 Then
      Adr = CONST_ADDRESS_DISPLAY1
    Else
      Adr = CONST_ADDRESS_DISPLAY2
    End If

    ' Each current byte is read back first so that a "#" in the text keeps the character already
    ' there; e.g. "##AB" keeps positions 0 and 1, writes A and B, and blanks positions 4 to 39
    ' with the padding spaces.
    ReDim Dat(0 To 40)
    For i = 0 To 39
      Dat(i) = ReadData(Adr + ZeilenOffset + i)

      ' "#" behält das vorhandene Zeichen
      If Not Mid$(mText, i + 1, 1) = "#" Then
        newString = Mid$(mText, i + 1, 1)
        Dat(i) = Asc(newString)
      End If

      WriteData(Adr + ZeilenOffset + i, Dat(i))
    Next

  End Sub

#End Region

#Region "Fuktionen"

  ' Wort in 4 Bytes splitten
  Private Sub WordToByte(ByVal InWord As Double, ByRef bHI As Byte, ByRef bMidHI As Byte, ByRef bMidLO As Byte, ByRef bLO As Byte)

    Dim RestLo As Double                    'Muss doch aufgehen!!
    Dim Rest, wHI, wMidHI, wMidLO, wLO As Double

    ' Splits a non-negative whole value below 2^32 by repeated division by 16777216, 65536 and
    ' 256; e.g. 66051 gives 0, 1, 2, 3. A negative value or one of 2^32 or more makes CByte throw
    ' an OverflowException.
    wHI = Int(InWord / 16777216)
    RestLo = InWord - (wHI * 16777216)

    wMidHI = Int(RestLo / 65536)
    Rest = RestLo - (wMidHI * 65536)

    wMidLO = Int(Rest / 256)
    Rest = Rest - (wMidLO * 256)

    wLO = Rest
    bHI = CByte(wHI)
    bMidHI = CByte(wMidHI)
    bMidLO = CByte(wMidLO)
    bLO = CByte(wLO)

  End Sub

  ''' <summary>
  ''' Inverse of WordToByte: it weights the four bytes by 2^24, 2^16, 2^8 and 1, giving
  ''' 0..4294967295 as a Double.
  ''' </summary>
  Private Function ByteToWord(ByVal bHI As Byte, ByVal bMidHI As Byte, ByVal bMidLO As Byte, ByVal bLO As Byte) As Double

    Dim wHI, wMidHI, wMidLO, wLO As Double

    wHI = bHI
    wMidHI = bMidHI
    wMidLO = bMidLO
    wLO = bLO
    ByteToWord = wHI * 16777216 + wMidHI * 65536 + wMidLO * 256 + wLO

  End Function

#End Region

#Region "DMX-Funktionen"

  'Schreiben eine DMX auf einen Faderport
  Public Sub WriteDMX(ByVal OnLine As Integer, ByVal Adr As Integer, ByVal Value As Byte)

    LASTDMX((Adr) + OnLine * STATUSRAM_WRITE) = Value 'Neu
    Dim mAdr As Integer
    mAdr = 0

    If OnLine = 0 Then
      mAdr = CONST_ADDRESS_DMXLINE1 + Adr
    ElseIf OnLine = 1 Then
      mAdr = CONST_ADDRESS_DMXLINE2 + Adr
    ElseIf OnLine = 2 Then
      mAdr = CONST_ADDRESS_DMXLINE3 + Adr
    ElseIf OnLine = 3 Then
      mAdr = CONST_ADDRESS_DMXLINE4 + Adr
    End If

    If CardReady And (LOCK_DMX = False) Then
      WriteByte(mAdr - 1, Value)
    End If

  End Sub


  ' Schreibt einen DMX Port
  Public Sub WriteDMX(ByVal OnLine As Integer, ByVal DMXBuffer() As Byte)

    Dim mAdr, i As Integer
    mAdr = 0
    ' Unlike the single-channel overload, this one writes from the line base itself, so
    ' DMXBuffer(0) lands where channel 1 goes; it also copies nothing into LASTDMX.
    If OnLine = 0 Then
      mAdr = CONST_ADDRESS_DMXLINE1
    ElseIf OnLine = 1 Then
      mAdr = CONST_ADDRESS_DMXLINE2
    ElseIf OnLine = 2 Then
      mAdr = CONST_ADDRESS_DMXLINE3
    ElseIf OnLine = 3 Then
      mAdr = CONST_ADDRESS_DMXLINE4
    End If

    If CardReady And (LOCK_DMX = False) Then
      For i = 0 To DMXBuffer.Length - 1
        WriteByte(mAdr + i, DMXBuffer(i))
      Next
    End If

  End Sub


  ' Liest einen DMX-Input von der DPR 
  Public Function ReadDMX(ByVal OnLine As Integer, ByVal Adr As Integer) As Byte

    Dim RetWert As Byte
    Dim rAdr As Integer

    RetWert = 0
    OnLine = OnLine Mod 4
    rAdr = ADR_DMXINPUT + (OnLine * 512) + (Adr - 1)

    If CardReady And (LOCK_DMX = False) Then
      RetWert = ReadByte(rAdr)
    End If

    Return RetWert

  End Function

  ' Liest 1 Byte auf der DPR im Speicher Bereich
  Public Function ReadDMXFromOutput(ByVal OnLine As Integer, ByVal Adr As Integer) As Byte

    Dim RetWert As Byte
    Dim rAdr As Integer

    RetWert = 0
    rAdr = 0
    OnLine = OnLine Mod 4

    If OnLine = 0 Then
      rAdr = CONST_ADDRESS_DMXLINE1 + Adr
    ElseIf OnLine = 1 Then
      rAdr = CONST_ADDRESS_DMXLINE2 + Adr
    ElseIf OnLine = 2 Then
      rAdr = CONST_ADDRESS_DMXLINE3 + Adr
    ElseIf OnLine = 3 Then
      rAdr = CONST_ADDRESS_DMXLINE4 + Adr
    End If

    If CardReady And (LOCK_DMX = False) Then
      RetWert = ReadByte(rAdr - 1)
    End If

    Return RetWert

  End Function

#End Region

  ''' <summary>
  ''' Builds the value from bytes 256..259 with the lowest address least significant, so 1, 2, 0, 0
  ''' gives 513; it reads the card directly whatever CardReady is.
  ''' </summary>
  Public Function GetTimer() As Double

    Dim high, low, lowmid, highmid As Long
    Dim Wert As Double

    low = ReadByte(256)
    high = ReadByte(257)
    lowmid = ReadByte(258)
    highmid = ReadByte(259)

    Wert = low * 1 + high * 256 + lowmid * 65536 + highmid * 16777216
    Return Wert

  End Function

  ''' <summary>
  ''' Arbeitet die Zweidrahtleitung ab
  ''' </summary>
  ''' <param name="OnLine">Kanal DPR</param>
  ''' <param name="SendData">Byte-Array als List übergeben, das erste Byte wird nicht gesendet</param>
  ''' <param name="RecData">RDM Drahtdaten</param>
  ''' <returns>Ergebnis des Drahtes</returns>
  Public Function WriteReadRDMData(ByVal OnLine As Integer, ByVal SendData As List(Of Byte), ByRef RecData As List(Of Byte)) As RDMDefines.RdmrResults

    ' Bei vielen anfragen  zeitversetzt antworten
    If LockThread Then
      ' A call made while another exchange is running returns at once, without touching the card
      ' or RecData.
      Return RDMDefines.RdmrResults.RX_TIMEOUT
    End If

    ' Both flags are cleared in Finally, so every return path and any exception frees the DMX
    ' methods and the next RDM call.
    LockThread = True
    LOCK_DMX = True  ' jedes Mal Lock
    Try

      Dim UM, UE, i, I_RDMout, I_RDMin As Integer
      Dim zbyte As Byte
      UM = STATUSRAM_WRITE + (OnLine * 2 * 16)
      UE = STATUSRAM_READ + (OnLine * 2 * 16)
      If OnLine = 0 Then
        I_RDMout = RDM_OUT1 ' 8192
        I_RDMin = RDM_INP1 ' 8448
      End If
      If OnLine = 1 Then
        I_RDMout = RDM_OUT2 ' 9216
        I_RDMin = RDM_INP2 ' 9472
      End If
      If OnLine = 2 Then
        I_RDMout = RDM_OUT3 ' 10240
        I_RDMin = RDM_INP3 ' 10496
      End If
      If OnLine = 3 Then
        I_RDMout = RDM_OUT4 ' 11264
        I_RDMin = RDM_INP4 ' 11520
      End If

      Dim bLength As Integer
      Dim Dummy As Boolean
      Dim hastReceived, hastCollision As Boolean
      Dim GlobalStartTime, GlobalTimeOutTime As Double
      Dim Localtime, LocalStartTime, LocalTimeOutTime As Double
      Dim bstate As Byte
      Dim bLengthInputField As Integer
      Dim mcounts As Integer
      Dim dRecData As List(Of Byte)

      dRecData = New List(Of Byte)

      ' Byte 15 of the write block is zeroed before the buffer is filled, and is set to &H20 only
      ' after a matching status has been seen.
      WriteByte(UM + 15, 0)

      ' Write in Outputbuffer (ohne das erste Byte)
      For i = 0 To SendData.Count - 2
        ' SendData(0), the &HCC start code that Helper.Command puts first, is skipped, so the
        ' transmit buffer begins with the sub-start code.
        WriteByte(I_RDMout + i, SendData(i + 1))
      Next

BEGIN:
      ' In Base-Lauf und versuch hochzählen
      zbyte = ReadByte(UM + 14)
      If zbyte <> (2) Then
        zbyte = &H2
      Else
        zbyte = &H1
      End If

      WriteByte(UM + 14, zbyte)

      ' Count new Timeout
      GlobalStartTime = New TimeSpan(Now.Ticks).TotalSeconds
      hastReceived = False
      hastCollision = False

      ' Read Inputbuffer uns set next command
      LocalStartTime = New TimeSpan(Now.Ticks).TotalSeconds
      Dummy = False
REREAD:
      ' Polls every 1 ms; after 0.4 s without a matching status the code jumps back to BEGIN,
      ' flips the toggle and waits again, so the call returns only once the card reports one of
      ' the three statuses or an exception occurs.
      bstate = ReadByte(UE + 14)

      If bstate = &H10 + zbyte Then
        'Letztes Kommando wurde abgearbeitet
      ElseIf bstate = &H20 + zbyte Then
        'Es wurde ein Kommando ausgeführt
        hastReceived = True
      ElseIf bstate = &H40 + zbyte Then
        'Es gab keine Antwort
        hastCollision = True
      Else
        System.Threading.Thread.Sleep(1)
        Localtime = New TimeSpan(Now.Ticks).TotalSeconds
        If (Localtime - LocalStartTime) > 0.4 Then
          Dummy = True
        Else
          GoTo REREAD
        End If

      End If

      If Dummy Then GoTo BEGIN

      ' next Command reload
      WriteByte(UM + 15, &H20)

      ' &H20 plus the toggle maps to TX_BROADCAST and &H40 plus the toggle to COLLISION; only &H10
      ' plus the toggle goes on to read the reply.
      If hastReceived = True Then
        Return RDMDefines.RdmrResults.TX_BROADCAST
      ElseIf hastCollision = True Then
        Return RDMDefines.RdmrResults.COLLISION
      Else

        ' Byte 6 of the read block gives the length; the inclusive loop reads that many bytes plus
        ' one, and &HCC is put back in front so RecData starts with the same start code that
        ' SendData carried.
        bLengthInputField = ReadByte(UE + 6)

        RecData = Nothing
        RecData = New List(Of Byte)

        For mcounts = 0 To bLengthInputField
          RecData.Add(ReadByte(I_RDMin + mcounts))
        Next
        RecData.Insert(0, &HCC)

        If RecData.Count >= 2 Then
          ' A reply whose first two bytes after the start code are both &HAA is reported as
          ' RX_BROADCAST; any other reply is TX_OK.
          If (RecData(1) = &HAA) And (RecData(2) = &HAA) Then
            Return RDMDefines.RdmrResults.RX_BROADCAST
          End If
        End If

        Return RDMDefines.RdmrResults.TX_OK

      End If
    Catch ex As Exception
      ' Any exception, including one from the native calls, is reported as TX_OK.
      Return RDMDefines.RdmrResults.TX_OK
    Finally
      LOCK_DMX = False
      LockThread = False
    End Try

  End Function

  Private MyThread As System.Threading.Thread
  ''' <summary>
  ''' 2049 entries: four lines of 512, indexed by line*512 plus the 1-based channel; only the
  ''' single-channel WriteDMX writes here.
  ''' </summary>
  Public LASTDMX(2048) As Byte
  ''' <summary>
  ''' Number of Clock passes counted in the last completed clock second; it stays 0 when the thread
  ''' is not running.
  ''' </summary>
  Public FramesPerSeconds As Integer = 0

  ''' <summary>
  ''' Seeds MemFader with the current positions, so that Clock's first comparison starts from the
  ''' real values rather than from 0.
  ''' </summary>
  Private Sub InitFader()

    Dim i As Integer

    For i = 0 To MemFader.Length - 1
      MemFader(i) = GetFaderValue(i)
    Next

  End Sub

  ''' <summary>
  ''' Guards WriteReadRDMData against overlapping calls.
  ''' </summary>
  Private LockThread As Boolean = False

  Private Sub Clock()

    ' Clock !
    Dim i As Integer
    Dim Valus As Double
    Dim LastSecond As Integer = 0
    Dim Frames As Integer = 0

    Dim buttonstate As Byte

    ' CardReady is checked only here, when the thread starts.
    If GetState <= 0 Then Exit Sub

    Do

      ' Frame-Zähler 
      Frames += 1

      ' The count is published each time the clock second changes, so the first value covers only
      ' the part of a second since the thread started.
      If Now.Second <> LastSecond Then
        LastSecond = Now.Second
        FramesPerSeconds = Frames
        Frames = 0
      End If

      ' [Buttons] - Change
      For i = 0 To MemButton.Length - 1

        ' A byte above 128 counts as pressed and 128 or below as released; events fire only when
        ' this differs from MemButton, so holding a button raises ButtonDown once. Handlers run on
        ' the "DPR IO" thread.
        buttonstate = GetButton(i)

        If (buttonstate > 128) And (MemButton(i) = False) Then

          ' - Button - Down
          MemButton(i) = True
          RaiseEvent ButtonDown(Me, i)

        ElseIf (buttonstate <= 128) And (MemButton(i) = True) Then

          ' - Button - Up
          MemButton(i) = False
          RaiseEvent ButtonUp(Me, i)

        End If

      Next

      Dim ValDifference As Double

      ' [Fader] - Change
      For i = 0 To MemFader.Length - 1

        ' Neuen Wert holen
        Valus = GetFaderValue(i)

        ' Change zum Vorwert berechnen
        ValDifference = Valus - MemFader(i)

        ' - Sprung ignorieren
        If Math.Abs(ValDifference) > 10000 Then
          ' MemFader still takes the new value below, so the next pass measures against the
          ' position after the jump.
          ValDifference = 0
        End If

        ' Neuen Wert Speichern
        MemFader(i) = Valus

        ' The change is turned into steps by its size: under 10 gives ±1, 10 to 29 gives ±8, 30 to
        ' 59 gives ±32 and anything larger gives ±64; e.g. a rise of 25 reports +8 and a fall of
        ' 100 reports -64.
        If ValDifference <> 0 Then

          ' - Change erkannt - Steps simulieren (unteres Rauschen unterdrücken)
          If Math.Abs(ValDifference) < 10 Then
            If ValDifference > 0 Then ValDifference = 1 Else ValDifference = -1
          ElseIf Math.Abs(ValDifference) >= 10 And Math.Abs(ValDifference) < 30 Then
            If ValDifference > 0 Then ValDifference = 8 Else ValDifference = -8
          ElseIf Math.Abs(ValDifference) >= 30 And Math.Abs(ValDifference) < 60 Then
            If ValDifference > 0 Then ValDifference = 32 Else ValDifference = -32
          Else
            If ValDifference > 0 Then ValDifference = 64 Else ValDifference = -64
          End If

          ' Faders 0..7 raise FaderChange and faders 8..10 raise MultiFaderChange.
          If i <= 7 Then
            RaiseEvent FaderChange(Me, i, Integer.Parse(Math.Round(ValDifference, 0)))
          Else
            RaiseEvent MultiFaderChange(Me, i, Integer.Parse(Math.Round(ValDifference, 0)))
          End If

        End If

      Next

      ' ShowBandValue is raised on every pass whether or not anything changed, and the 100 ms
      ' sleep holds the loop to about ten passes per second.
      RaiseEvent ShowBandValue(Me)

      Thread.Sleep(100)

    Loop

  End Sub

  ''' <summary>
  ''' Switches all LEDs off, blanks all four lines of both displays and sets the band and hotspot
  ''' bytes of faders 0..11 to 0.
  ''' </summary>
  Public Sub ResetAll()
    AllLEDs(CONST_LEDSTATES.LED_OFF)
    ClearDisplay(0)
    ClearDisplay(1)
    AllFaderLeds(False)
  End Sub

  Public Sub AllLEDs(ByVal LedState As CONST_LEDSTATES)

    ' Covers indices 0 to 128 inclusive, which is 129 LEDs.
    For i As Integer = 0 To 128
      SetLED(i, LedState)
    Next

  End Sub

  Public Sub ClearDisplay(ByVal Index As Integer)
    WriteDisplayZeile(Index, 0, "")
    WriteDisplayZeile(Index, 1, "")
    WriteDisplayZeile(Index, 2, "")
    WriteDisplayZeile(Index, 3, "")
  End Sub

  ''' <summary>
  ''' On sends 255 through the 0..20 scaling of SetFaderBand and SetFaderHotSpot and Off sends 0,
  ''' for faders 0..11.
  ''' </summary>
  Public Sub AllFaderLeds(ByVal OnOff As Boolean)

    Dim Miter As Integer = 0

    If OnOff = True Then
      Miter = 255
    End If

    For i As Integer = 0 To 11
      SetFaderBand(i, Miter)
      SetFaderHotSpot(i, Miter)
    Next


  End Sub


End Class
