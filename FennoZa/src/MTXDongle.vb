''' <summary>
''' Reads license information from a hardware dongle through the matrix32.dll API and caches it in
''' shared fields for the rest of the program. InitDongle locates a dongle whose on-device
''' decryption matches a software decryption done with the class keys. It then fills the cached
''' software, license and variant codes from the dongle's data words, and the public properties
''' return those cached values unless Bridge overrides them. A 32-bit block routine written in
''' Visual Basic, built from byte-wise shift helpers and wrapping add and subtract helpers, supplies
''' the software half of that comparison. Other routines store and read a day, month, year and
''' counter in a fixed region of dongle memory, and every dongle read relies on the dongle number
''' that InitDongle sets.
''' </summary>
Public Class MTXDongle

#Region " Import Dongle Lib "
    ''' <summary>
    ''' Each Declare binds to an exported routine of matrix32.dll by name. Most routines take the
    ''' dongle index and port as their last two arguments, and callers in this class treat a
    ''' negative Short result as failure.
    ''' </summary>
    Private Declare Function Init_MatrixAPI Lib "matrix32.dll" () As Short
    Private Declare Function Release_MatrixAPI Lib "matrix32.dll" () As Short
    Private Declare Function GetVersionAPI Lib "matrix32.dll" () As Integer
    Private Declare Function GetVersionDRV Lib "matrix32.dll" () As Integer
    Private Declare Function GetVersionDRV_USB Lib "matrix32.dll" () As Integer
    Private Declare Function PausePrinterActivity Lib "matrix32.dll" () As Short
    Private Declare Function ResumePrinterActivity Lib "matrix32.dll" () As Short
    Private Declare Function GetPortAdr Lib "matrix32.dll" (ByVal DNG_Port As Short) As Short
    Private Declare Function Dongle_Find Lib "matrix32.dll" () As Short
    Private Declare Function Dongle_Count Lib "matrix32.dll" (ByVal DNG_Port As Short) As Short
    Private Declare Function Dongle_Version Lib "matrix32.dll" (ByVal DNG_Nummer As Short, ByVal DNG_Port As Short) As Integer
    Private Declare Function Dongle_Model Lib "matrix32.dll" (ByVal DNG_Nummer As Short, ByVal DNG_Port As Short) As Short
    Private Declare Function Dongle_MemSize Lib "matrix32.dll" (ByVal DNG_Nummer As Short, ByVal DNG_Port As Short) As Short
    Private Declare Function Dongle_ReadData Lib "matrix32.dll" (ByVal UserCode As Integer, ByRef DataIn As Integer, ByVal MaxVar As Short, ByVal DNG_Nummer As Short, ByVal DNG_Port As Short) As Short
    Private Declare Function Dongle_ReadDataEx Lib "matrix32.dll" (ByVal UserCode As Integer, ByRef DataIn As Integer, ByVal Fpos As Short, ByVal MaxVar As Short, ByVal DNG_Nummer As Short, ByVal DNG_Port As Short) As Short
    Private Declare Function Dongle_WriteData Lib "matrix32.dll" (ByVal UserCode As Integer, ByRef DataOut As Integer, ByVal MaxVar As Short, ByVal DNG_Nummer As Short, ByVal DNG_Port As Short) As Short
    Private Declare Function Dongle_WriteDataEx Lib "matrix32.dll" (ByVal UserCode As Integer, ByRef DataOut As Integer, ByVal Fpos As Short, ByVal MaxVar As Short, ByVal DNG_Nummer As Short, ByVal DNG_Port As Short) As Short
    Private Declare Function Dongle_WriteKey Lib "matrix32.dll" (ByVal UserCode As Integer, ByRef KeyData As Integer, ByVal DNG_Nummer As Short, ByVal DNG_Port As Short) As Short
    Private Declare Function Dongle_ReadSerNr Lib "matrix32.dll" (ByVal UserCode As Integer, ByVal DNG_Nummer As Short, ByVal DNG_Port As Short) As Integer
    Private Declare Function Dongle_EncryptData Lib "matrix32.dll" (ByVal UserCode As Integer, ByRef DataBlock As Integer, ByVal DNG_Nummer As Short, ByVal DNG_Port As Short) As Short
    Private Declare Function Dongle_DecryptData Lib "matrix32.dll" (ByVal UserCode As Integer, ByRef DataBlock As Integer, ByVal DNG_Nummer As Short, ByVal DNG_Port As Short) As Short
    Private Declare Function SetConfig_MatrixNet Lib "matrix32.dll" (ByVal nAccess As Short, ByVal nFile As String) As Short
    Private Declare Function LogIn_MatrixNet Lib "matrix32.dll" (ByVal UserCode As Integer, ByVal AppSlot As Short, ByVal DNG_Nr As Short) As Short
    Private Declare Function LogOut_MatrixNet Lib "matrix32.dll" (ByVal UserCode As Integer, ByVal AppSlot As Short, ByVal DNG_Nr As Short) As Short
    ''' <summary>
    ''' RtlMoveMemory is declared twice with opposite ByRef types, so the helpers below can copy the
    ''' 4 bytes of an Integer into a Byte array element and back without any arithmetic.
    ''' </summary>
    Private Declare Sub CopyMemByteToLong Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As Integer, ByRef Source As [Byte], ByVal Length As Integer)
    Private Declare Sub CopyMemLongToByte Lib "kernel32" Alias "RtlMoveMemory" (ByRef Destination As [Byte], ByRef Source As Integer, ByVal Length As Integer)
#End Region

    ''' <summary>
    ''' Every dongle call passes UserCode, and FindDongleNummer and InitDongle both build the same
    ''' four-word key array from KEY1 to KEY4.
    ''' </summary>
    Const UserCode As Integer = 3971344
    Const DNG_Port As Short = 85
    Const KEY1 As Integer = 76229814
    Const KEY2 As Integer = 29485001
    Const KEY3 As Integer = 11112011
    Const KEY4 As Integer = 28061969
    ''' <summary>
    ''' DongleNummer stays -1 until InitDongle stores FindDongleNummer's result, and every later
    ''' read and write passes it as the dongle index.
    ''' </summary>
    Private Shared DongleNummer As Short = -1
    Private Shared _Bridge As Integer = 0
    ''' <summary>
    ''' These cached codes are written only by InitDongle. When no dongle matches, only the software
    ''' code is reset to Demo, so the license and variant codes keep their previous values, which
    ''' are Demo and Unknow the first time.
    ''' </summary>
    Private Shared memSoftwareType As Dongle_Software
    Private Shared memLicenseType As Dongle_Lizenztype
    Private Shared memVarianteType As Dongle_Variante


    ''' <summary>
    ''' Each value is the numeric code that GetDongle_SoftwareType compares against data word 0, and
    ''' any unlisted code maps to Demo.
    ''' </summary>
    Public Enum Dongle_Software As Integer
        Demo = 0
        Depence = 21
        ShowServerV3_Standard = 32
        ShowPlayer = 34
        RDMNode4x = 36
        ShowServerV3_Ultimate = 43
        Realizzer = 54
        Executor = 65
        MasterKey = 99
    End Enum


    ''' <summary>
    ''' Each value is matched against data word 1 in GetDongle_Lizenztype. Service is never read
    ''' directly; it is the fallback for a Depence dongle.
    ''' </summary>
    Public Enum Dongle_Lizenztype As Integer
        Demo = 0
        Service = 1
        Starter = 12
        Animator = 22
        Freelancer = 25
        Architect = 32
        Professional = 35
        Ultimate = 42
        Developer = 98
        MasterKey = 99
    End Enum


    ''' <summary>
    ''' Each value is matched against data word 2 in GetDongle_Variante, and any other code gives
    ''' Unknow.
    ''' </summary>
    Public Enum Dongle_Variante As Integer
        Unknow = 0
        Sales = 13
        Rentail = 23
        OEM = 33
        MasterKey = 99
    End Enum

    ''' <summary>
    ''' The value 0 means normal dongle use. Any positive value makes InitDongle succeed without
    ''' touching hardware, and the values 1 and 2 make the three public type properties return fixed
    ''' results.
    ''' </summary>
    Public Shared Property Bridge() As Integer
        Get
            Return _Bridge
        End Get
        Set(ByVal value As Integer)
            _Bridge = value
        End Set
    End Property


    ''' <summary>
    ''' With Bridge set to 1 or 2 this ignores the cache. Any other value returns what InitDongle
    ''' stored.
    ''' </summary>
    Public Shared ReadOnly Property SoftwareType() As Dongle_Software
        Get
            If Bridge = 1 Then Return Dongle_Software.MasterKey
            If Bridge = 2 Then Return Dongle_Software.Depence
            Return memSoftwareType
        End Get
    End Property

    Public Shared ReadOnly Property LicenseType() As Dongle_Lizenztype
        Get
            If Bridge = 1 Then Return Dongle_Lizenztype.MasterKey
            If Bridge = 2 Then Return Dongle_Lizenztype.Ultimate
            Return memLicenseType
        End Get
    End Property

    Public Shared ReadOnly Property VarianteType() As Dongle_Variante
        Get
            If Bridge = 1 Then Return Dongle_Variante.MasterKey
            If Bridge = 2 Then Return Dongle_Variante.Sales
            Return memVarianteType
        End Get
    End Property

    ''' <summary>
    ''' Tries dongle indexes 0 through the count inclusive, so a count of 2 tests indexes 0, 1 and
    ''' 2. A negative count skips the loop and gives -1.
    ''' </summary>
    Private Shared Function FindDongleNummer() As Short
        Dim Result As Short
        Dim MxKey(3) As Integer
        MxKey(0) = KEY1
        MxKey(1) = KEY2
        MxKey(2) = KEY3
        MxKey(3) = KEY4
        Result = Dongle_Count(DNG_Port)
        Dim i As Short
        For i = 0 To Result
            ' Fresh random values each pass keep the check from being answered with a fixed stored
            ' pair. Int(31001 * Rnd() + 1000) always lies between 1000 and 32000.
            Randomize(Now.Ticks)
            Dim encValue(1) As Integer
            encValue(0) = Int(31001 * Rnd() + 1000)
            encValue(1) = Int(31001 * Rnd() + 1000)
            Dim oldvalue(1) As Integer
            oldvalue(0) = encValue(0)
            oldvalue(1) = encValue(1)
            ' Software decryption with the class keys changes encValue in place, while oldvalue
            ' keeps the original pair for the dongle to decrypt.
            MxApp_Decrypt(encValue, MxKey)
            Dim Xrc As Integer = Dongle_DecryptData(UserCode, oldvalue(0), i, DNG_Port)
            Dim Found As Boolean = False
            ' The index is accepted only when the dongle's result left in oldvalue equals the
            ' software result in both words.
            If encValue(0) = oldvalue(0) And encValue(1) = oldvalue(1) Then Return i
        Next

        Return -1

    End Function

    ''' <summary>
    ''' The parameter shadows the SoftwareType property, so the test uses the cached code and
    ''' ignores Bridge. A cached MasterKey accepts any requested type, and otherwise only an exact
    ''' match passes.
    ''' </summary>
    Public Shared Function IsDongleOK(ByVal SoftwareType As Dongle_Software) As Boolean
        If memSoftwareType = Dongle_Software.MasterKey Then Return True
        If SoftwareType = memSoftwareType Then Return True
        Return False
    End Function

    ''' <summary>
    ''' A positive Bridge returns True at once and leaves the cache untouched. Otherwise the same
    ''' random-pair challenge as FindDongleNummer is repeated against the chosen index, which may be
    ''' -1 when no dongle matched.
    ''' </summary>
    Public Shared Function InitDongle() As Boolean
        If Bridge > 0 Then Return True
        DongleNummer = FindDongleNummer()

        Dim MxKey(3) As Integer
        MxKey(0) = KEY1
        MxKey(1) = KEY2
        MxKey(2) = KEY3
        MxKey(3) = KEY4

        Randomize(Now.Ticks)
        Dim encValue(1) As Integer
        encValue(0) = Int(31001 * Rnd() + 1000)
        encValue(1) = Int(31001 * Rnd() + 1000)

        Dim oldvalue(1) As Integer
        oldvalue(0) = encValue(0)
        oldvalue(1) = encValue(1)

        MxApp_Decrypt(encValue, MxKey)

        Dim Xrc As Integer = Dongle_DecryptData(UserCode, oldvalue(0), DongleNummer, DNG_Port)
        Dim Found As Boolean = False
        If encValue(0) = oldvalue(0) And encValue(1) = oldvalue(1) Then Found = True

        ' The three getters below each call GetDongleData again, so a successful check costs at
        ' least three more reads.
        If Found Then
            memLicenseType = GetDongle_Lizenztype
            memSoftwareType = GetDongle_SoftwareType
            memVarianteType = GetDongle_Variante
        Else
            memSoftwareType = Dongle_Software.Demo
        End If

        Return Found
    End Function


    ''' <summary>
    ''' Calls Init_MatrixAPI and reads nine data words from the start of dongle memory into a fresh
    ''' array. Data.Length, which is 9, is passed as the word count.
    ''' </summary>
    Public Shared Function GetDongleData() As Integer()
        Dim Result As Short
        Dim DongleID As Short

        Result = Init_MatrixAPI()
        DongleID = DongleNummer
        Dim Data(8) As Integer
        Result = Dongle_ReadData(UserCode, Data(0), Data.Length, DongleNummer, DNG_Port)
        ' A failed read (negative result, e.g. no dongle) gives Nothing, so ReadPatch refuses.
        If Result < 0 Then Return Nothing
        Return Data
    End Function


    ''' <summary>
    ''' The serial number is returned as the raw Integer result of Dongle_ReadSerNr, so a failure
    ''' code from the library reaches the caller unchanged.
    ''' </summary>
    Public Shared Function GetSerialNumber() As Integer
        Dim Result As Short
        Dim DongleID As Short

        Result = Init_MatrixAPI()
        DongleID = DongleNummer
        Return Dongle_ReadSerNr(UserCode, DongleID, DNG_Port)
    End Function

    Public Shared Function GetCustomerNumber() As Integer
        Dim Data As Integer() = GetDongleData()
        ' Word 3 is the low part and word 4 is multiplied by 256, so words 10 and 2 give 522. A
        ' failed read makes GetDongleData return Nothing, and indexing it then throws
        ' NullReferenceException to the caller.
        Return Data(3) + (Data(4) * 256)
    End Function

    ''' <summary>
    ''' Word 6 is returned as is. As with the customer number, a failed read throws when the array
    ''' is indexed.
    ''' </summary>
    Public Shared Function GetCustomerSubNumber() As Integer
        Dim Data As Integer() = GetDongleData()
        Return Data(6)
    End Function

    Private Shared ReadOnly Property GetDongle_SoftwareType() As Dongle_Software
        Get
            ' Any nonzero Bridge, including a negative one that lets InitDongle reach this point,
            ' returns MasterKey without reading the dongle.
            If Bridge <> 0 Then Return Dongle_Software.MasterKey
            Dim Data As Integer() = GetDongleData()

            If Data(0) = Dongle_Software.Depence Then Return Dongle_Software.Depence
            If Data(0) = Dongle_Software.ShowServerV3_Standard Then Return Dongle_Software.ShowServerV3_Standard
            If Data(0) = Dongle_Software.ShowPlayer Then Return Dongle_Software.ShowPlayer
            If Data(0) = Dongle_Software.RDMNode4x Then Return Dongle_Software.RDMNode4x
            If Data(0) = Dongle_Software.ShowServerV3_Ultimate Then Return Dongle_Software.ShowServerV3_Ultimate
            If Data(0) = Dongle_Software.Realizzer Then Return Dongle_Software.Realizzer
            If Data(0) = Dongle_Software.Executor Then Return Dongle_Software.Executor
            If Data(0) = Dongle_Software.MasterKey Then Return Dongle_Software.MasterKey

            Return Dongle_Software.Demo
        End Get
    End Property


    Private Shared ReadOnly Property GetDongle_Lizenztype() As Dongle_Lizenztype

        Get
            If Bridge <> 0 Then Return Dongle_Lizenztype.MasterKey

            Dim Data As Integer() = GetDongleData()

            If Data(1) = 12 Then Return Dongle_Lizenztype.Starter
            If Data(1) = 22 Then Return Dongle_Lizenztype.Animator
            If Data(1) = 25 Then Return Dongle_Lizenztype.Freelancer
            If Data(1) = 32 Then Return Dongle_Lizenztype.Architect
            If Data(1) = 35 Then Return Dongle_Lizenztype.Professional
            If Data(1) = 42 Then Return Dongle_Lizenztype.Ultimate
            If Data(1) = 99 Then Return Dongle_Lizenztype.MasterKey
            If Data(1) = 98 Then Return Dongle_Lizenztype.Developer
            ' When no code matches, this reads the dongle again through GetDongle_SoftwareType,
            ' and a Depence dongle then gets Service instead of Demo.
            If GetDongle_SoftwareType = Dongle_Software.Depence Then Return Dongle_Lizenztype.Service Else Return Dongle_Lizenztype.Demo

        End Get
    End Property


    Private Shared ReadOnly Property GetDongle_Variante() As Dongle_Variante
        Get
            If Bridge <> 0 Then Return Dongle_Variante.MasterKey
            Dim Data As Integer() = GetDongleData()

            If Data(2) = Dongle_Variante.Sales Then Return Dongle_Variante.Sales
            If Data(2) = Dongle_Variante.Rentail Then Return Dongle_Variante.Rentail
            If Data(2) = Dongle_Variante.OEM Then Return Dongle_Variante.OEM
            If Data(2) = Dongle_Variante.MasterKey Then Return Dongle_Variante.MasterKey

            Return Dongle_Variante.Unknow
        End Get
    End Property


    ' Verschlüsseln
    Private Shared Sub MxApp_Encrypt(ByRef Data() As Integer, ByRef Key() As Integer)
        Dim halfSum As Integer
        Dim Xor1, Xor2 As Integer
        Dim n As Short
        Dim rounds As Short
        Dim y, z As Short
        halfSum = 0
        rounds = 32
        For n = 1 To rounds
            y = halfSum And 3
            Xor1 = UnsignedAdd(LShift4(Data(1)) Xor RShift5(Data(1)), Data(1))
            Xor2 = UnsignedAdd(halfSum, Key(y))
            Data(0) = UnsignedAdd(Data(0), Xor1 Xor Xor2)
            halfSum = UnsignedAdd(halfSum, &H9E3779B9)
            z = RShift11(halfSum) And 3
            Xor1 = UnsignedAdd(LShift4(Data(0)) Xor RShift5(Data(0)), Data(0))
            Xor2 = UnsignedAdd(halfSum, Key(z))
            Data(1) = UnsignedAdd(Data(1), Xor1 Xor Xor2)
        Next
    End Sub
    ' Entschlüsseln
    Private Shared Sub MxApp_Decrypt(ByRef Data() As Integer, ByRef Key() As Integer)
        Dim halfSum As Integer
        Dim Xor1, Xor2 As Integer
        Dim n As Short
        Dim rounds As Short
        Dim y, z As Short
        halfSum = &HC6EF3720 'power 2^32 :) :) :) :) :) or -957401312
        rounds = 32
        For n = 1 To rounds
            z = RShift11(halfSum) And 3
            Xor1 = UnsignedAdd(LShift4(Data(0)) Xor RShift5(Data(0)), Data(0))
            Xor2 = UnsignedAdd(halfSum, Key(z))
            Data(1) = UnsignedSubtract(Data(1), Xor1 Xor Xor2)
            halfSum = UnsignedSubtract(halfSum, &H9E3779B9)
            y = halfSum And 3
            Xor1 = UnsignedAdd(LShift4(Data(1)) Xor RShift5(Data(1)), Data(1))
            Xor2 = UnsignedAdd(halfSum, Key(y))
            Data(0) = UnsignedSubtract(Data(0), Xor1 Xor Xor2)
        Next
    End Sub
    ' Bit-Shift nach links
    Private Shared Function LShift4(ByRef Data1 As Integer) As Integer
        Static Buffer(3) As [Byte]
        Static Buffer2(3) As [Byte]
        CopyMemLongToByte(Buffer(0), Data1, 4)
        Buffer2(0) = (Buffer(0) And 15) * 16
        Buffer2(1) = (Buffer(1) And 15) * 16 Or (Buffer(0) And 240) \ 16
        Buffer2(2) = (Buffer(2) And 15) * 16 Or (Buffer(1) And 240) \ 16
        Buffer2(3) = (Buffer(3) And 15) * 16 Or (Buffer(2) And 240) \ 16
        Dim Data2 As Integer = 0
        CopyMemByteToLong(Data2, Buffer2(0), 4)
        Return Data2
    End Function

    ' Logic Bit-Shift nach rechts
    Private Shared Function RShift5(ByRef Data1 As Integer) As Integer
        Static Buffer(3) As [Byte]
        Static Buffer2(3) As [Byte]
        CopyMemLongToByte(Buffer(0), Data1, 4)
        Buffer2(0) = (Buffer(0) And 224) \ 32 Or (Buffer(1) And 31) * 8
        Buffer2(1) = (Buffer(1) And 224) \ 32 Or (Buffer(2) And 31) * 8
        Buffer2(2) = (Buffer(2) And 224) \ 32 Or (Buffer(3) And 31) * 8
        Buffer2(3) = (Buffer(3) And 224) \ 32
        Dim Data2 As Integer = 0
        CopyMemByteToLong(Data2, Buffer2(0), 4)
        Return Data2
    End Function
    ''' <summary>
    ''' The two lowest bits of the result are bits 11 and 12 of Data1, taken from the top of byte 1.
    ''' Those are the only bits the cipher keeps, through And 3.
    ''' </summary>
    Private Shared Function RShift11(ByRef Data1 As Integer) As Integer
        Static Buffer(3) As [Byte]
        Static Buffer2(3) As [Byte]
        CopyMemLongToByte(Buffer(0), Data1, 4)
        Buffer2(0) = (Buffer(1) And 248) \ 8 Or (Buffer(2) And 7) * 8
        Buffer2(1) = (Buffer(2) And 248) \ 8 Or (Buffer(3) And 7) * 8
        Buffer2(2) = (Buffer(3) And 248) \ 8
        Buffer2(3) = 0
        Dim Data2 As Integer = 0
        CopyMemByteToLong(Data2, Buffer2(0), 4)
        Return Data2
    End Function
    ''' <summary>
    ''' Adds byte by byte with a carry and drops the final carry, so the sum wraps modulo 2^32
    ''' instead of raising OverflowException. For example, &amp;H7FFFFFFF plus 1 gives
    ''' &amp;H80000000. The static buffers are shared by every call.
    ''' </summary>
    Private Shared Function UnsignedAdd(ByVal Data1 As Integer, ByVal Data2 As Integer) As Integer
        Static Buffer1(3), Buffer2(3), Result(3) As [Byte]
        CopyMemLongToByte(Buffer1(0), Data1, 4)
        CopyMemLongToByte(Buffer2(0), Data2, 4)
        Static i As Integer
        Static memory As Integer
        Static buf As Integer
        memory = 0
        For i = 0 To 3
            buf = CInt(Buffer1(i)) + Buffer2(i) + memory
            Result(i) = buf And 255
            memory = buf \ 256
        Next
        Dim Data3 As Integer = 0
        CopyMemByteToLong(Data3, Result(0), 4)
        Return Data3
    End Function
    ''' <summary>
    ''' Subtracts byte by byte with a borrow of 1 whenever a byte goes negative, and drops the final
    ''' borrow, so &amp;H80000000 minus 1 wraps to &amp;H7FFFFFFF.
    ''' </summary>
    Private Shared Function UnsignedSubtract(ByVal Data1 As Integer, ByVal Data2 As Integer) As Integer
        Static Buffer1(3), Buffer2(3), Result(3) As [Byte]
        CopyMemLongToByte(Buffer1(0), Data1, 4)
        CopyMemLongToByte(Buffer2(0), Data2, 4)
        Dim Data3 As Integer = 0
        CopyMemLongToByte(Result(0), Data3, 4)
        Static i As Integer
        Static memory As Integer
        Static buf As Integer
        memory = 0
        For i = 0 To 3
            buf = CInt(Buffer1(i)) - Buffer2(i) - memory
            If buf < 0 Then
                buf += 256
                memory = 1
            Else
                memory = 0
            End If
            Result(i) = buf
        Next
        CopyMemByteToLong(Data3, Result(0), 4)
        Return Data3
    End Function

    ''' <summary>
    ''' Writes four words at position 12 in the order counter, day, month and year, which is the
    ''' layout Read_Dongel_Date expects. The API is released after the write, and a negative result
    ''' or any exception gives False.
    ''' </summary>
    Public Shared Function Write_Dongle_Date(ByVal Day As UShort, ByVal Month As UShort, ByVal Year As UShort, ByVal SaveCounter As Integer) As Boolean
        Try
            Dim res As Short
            Dim ID As Short
            res = Init_MatrixAPI()
            ID = DongleNummer

            Dim Data(3) As Integer
            Data(0) = SaveCounter
            Data(1) = Day
            Data(2) = Month
            Data(3) = Year

            ' The value 12 is the start position and 4 is the word count, so this region sits
            ' after the nine words that GetDongleData reads from the start.
            res = Dongle_WriteDataEx(UserCode, Data(0), 12, 4, ID, DNG_Port)
            Release_MatrixAPI()
            If res < 0 Then Return False
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the same four words at position 12. SaveCounter is set only when a date is built. A
    ''' failed read, a zero or negative year, month or day, or an impossible combination such as
    ''' month 13, where New Date throws inside the Try, all return Date.MinValue.
    ''' </summary>
    Public Shared Function Read_Dongel_Date(ByRef SaveCounter As Integer) As Date
        Try
            Dim res As Short
            Dim ID As Short
            res = Init_MatrixAPI()
            ID = DongleNummer

            Dim Data(3) As Integer
            res = Dongle_ReadDataEx(UserCode, Data(0), 12, 4, ID, DNG_Port)
            Release_MatrixAPI()

            If res < 0 Then Return Date.MinValue
            If Data(3) > 0 And Data(2) > 0 And Data(1) > 0 Then
                Dim TimeStamp As Date = New Date(Data(3), Data(2), Data(1))
                SaveCounter = Data(0)
                Return TimeStamp
            Else
                Return Date.MinValue
            End If

        Catch ex As Exception
            Return Date.MinValue
        End Try
    End Function

End Class
