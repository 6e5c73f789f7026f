' Keeps two lookup tables of fixture, parameter and function triples: ListByUID is indexed by
' channel UID and ListByAdr by long DMX address, and a list tracks the fixtures registered through
' SetInfo. CreateUID hands out slots, and SetInfo fills a UID slot and mirrors it into the address
' table at the coarse and fine channels. RemoveFixture clears both tables, and RestoreAddressList
' rebuilds the address table from the UID table alone. Lookups return Nothing when a UID is past
' the end or an address is invalid or unused.
Imports SNScript
Imports SNScript.Interpreter


Public Class TWPSChannelList

    ''' <summary>
    ''' A value type, so entries copied into ListByAdr are independent of the UID slot; clearing one
    ''' table leaves the other untouched.
    ''' </summary>
    Private Structure tpChannelList

        Public Fixture As FennoZa.TFixture
        Public Parameter As FennoZa.TParameter
        Public PFunction As FennoZa.TFunction


    End Structure

    ''' <summary>
    ''' Slot 0 exists from the start, so the first UID handed out is 1.
    ''' </summary>
    Private ListByUID() As tpChannelList
    Private ListByAdr() As tpChannelList


    Private _PatchedFixtures As List(Of FennoZa.TFixture)

    ''' <summary>
    ''' After this call every other member fails, because the arrays and the list are gone.
    ''' </summary>
    Public Sub Dispose()

        ListByUID = Nothing
        ListByAdr = Nothing
        _PatchedFixtures = Nothing
    End Sub


    Public Sub New()
        ReDim ListByUID(0)
        ReDim ListByAdr(65536)
        _PatchedFixtures = New List(Of FennoZa.TFixture)
        For i As Integer = 0 To 255
            Dim VM As New FennoZa.TVirtualMaster
            VM.Name = "VM-" & i.ToString
            VM.OnGrandMasterID = 1
            VM.Value = 255
        Next
    End Sub
    ''' <summary>
    ''' Appends one empty slot and returns its index: with slots 0 to 2 it returns 3 and the array
    ''' grows to four.
    ''' </summary>
    Public Function CreateUID() As Integer
        Dim ThisUID As Integer = ListByUID.Length
        ReDim Preserve ListByUID(ThisUID)
        Return ThisUID
    End Function
    Public Sub SetInfo(ByVal [UID] As Integer, ByVal [Fixture] As FennoZa.TFixture, ByVal [Parameter] As FennoZa.TParameter, ByVal PFunction As FennoZa.TFunction)
        ' A UID past the end grows the array so that UID becomes the last index; any slots skipped
        ' in between stay empty.
        If UID > GetLastUID() Then ReDim Preserve ListByUID(UID)

        ListByUID(UID).Fixture = Fixture
        ListByUID(UID).Parameter = [Parameter]
        ListByUID(UID).PFunction = PFunction


        ' Each fixture object is registered once, by reference, even when many functions point at
        ' it.
        If Not Fixture Is Nothing Then

            If _PatchedFixtures.IndexOf(Fixture) = -1 Then
                _PatchedFixtures.Add(Fixture)

            End If
        End If


        ' PFunction must also be set once Fixture and Parameter are. The address is the fixture
        ' start plus the channel minus one: a start of 100 with Channel 3 gives 102, and
        ' ChannelFine 4 also writes 103.
        If Not ListByUID(UID).Fixture Is Nothing And Not ListByUID(UID).Parameter Is Nothing Then
            Dim aAdr As New FennoZa.DMXAddress(ListByUID(UID).Fixture.DMXLine, ListByUID(UID).Fixture.DMXAddress + ListByUID(UID).PFunction.Channel - 1)
            SetInfo(aAdr, ListByUID(UID))
            If PFunction.ChannelFine > 0 Then
                Dim aAdr2 As New FennoZa.DMXAddress(ListByUID(UID).Fixture.DMXLine, ListByUID(UID).Fixture.DMXAddress + ListByUID(UID).PFunction.ChannelFine - 1)
                SetInfo(aAdr2, ListByUID(UID))

            End If
        End If

    End Sub
    ''' <summary>
    ''' Writes only a valid address of a fixture not flagged UnpachedFixture and overwrites any
    ''' earlier entry there, so the last writer for an address wins.
    ''' </summary>
    Private Sub SetInfo(ByVal Adr As FennoZa.DMXAddress, ByVal IT As tpChannelList)
        If Adr.IsValid Then
            Dim IsOnList As Boolean = False

            Dim I As Integer = Adr.LongDMXAddress
            If Not IT.Fixture Is Nothing Then
                If Not IT.Fixture.UnpachedFixture Then ListByAdr(Adr.LongDMXAddress) = IT
            End If
        End If
    End Sub
    Public Function GetLastUID() As Integer
        Return ListByUID.Length - 1
    End Function


    ''' <summary>
    ''' Clears the UID slot and the address entries of each function in the fixture. The address is
    ''' fetched before the slot is cleared because GetDMXAddress reads that slot; a function whose
    ''' slot is already empty yields no address and is skipped.
    ''' </summary>
    Public Sub RemoveFixture(ByVal Fixture As FennoZa.TFixture)

        Dim aP As FennoZa.TParameter
        For Each aP In Fixture.Parameters
            Dim aF As FennoZa.TFunction
            For Each aF In aP.Functions
                Dim UID As Integer = aF.UID
                Dim Adr As FennoZa.DMXAddress = GetDMXAddress(UID)
                If Not Adr Is Nothing Then
                    ' UID 0 is left as it is.
                    If UID > 0 Then
                        ListByUID(UID).Fixture = Nothing
                        ListByUID(UID).Parameter = Nothing
                        ListByUID(UID).PFunction = Nothing
                    End If
                    If Adr.IsValid Then
                        ListByAdr(Adr.LongDMXAddress) = Nothing
                    End If
                    If aF.ChannelFine > 0 Then
                        ' The fine address is recomputed from the fixture's current start, not
                        ' read from the table.
                        Dim AdrFine As New FennoZa.DMXAddress(Fixture.DMXLine, Fixture.DMXAddress + aF.ChannelFine - 1)
                        If AdrFine.IsValid Then ListByAdr(AdrFine.LongDMXAddress) = Nothing
                    End If
                End If
            Next
        Next

        If _PatchedFixtures.IndexOf(Fixture) > -1 Then
            _PatchedFixtures.Remove(Fixture)
        End If


    End Sub
    ''' <summary>
    ''' Returns only the coarse channel address, built the same way as in SetInfo.
    ''' </summary>
    Public Function GetDMXAddress(ByVal UID As Integer) As FennoZa.DMXAddress
        If UID > GetLastUID() Then Return Nothing

        If Not ListByUID(UID).Fixture Is Nothing And Not ListByUID(UID).Parameter Is Nothing Then
            Return New FennoZa.DMXAddress(ListByUID(UID).Fixture.DMXLine, ListByUID(UID).Fixture.DMXAddress + ListByUID(UID).PFunction.Channel - 1)
        End If
        Return Nothing
    End Function
    Public ReadOnly Property ListPatchedFixtures() As List(Of FennoZa.TFixture)
        Get
            Return _PatchedFixtures
        End Get
    End Property
    Default Public ReadOnly Property Fixture(ByVal UID As Integer) As FennoZa.TFixture
        Get
            If UID <= ListByUID.Length - 1 Then
                Return ListByUID(UID).Fixture
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Any exception raised during the lookup, such as an index past the table end, is turned into
    ''' Nothing.
    ''' </summary>
    Default Public ReadOnly Property Fixture(ByVal Adr As FennoZa.DMXAddress) As FennoZa.TFixture
        Get

            Try


                If Adr.IsValid Then
                    If Not ListByAdr(Adr.LongDMXAddress).Fixture Is Nothing Then
                        Return ListByAdr(Adr.LongDMXAddress).Fixture
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
    Public ReadOnly Property Parameter(ByVal UID As Integer) As FennoZa.TParameter
        Get

            If UID <= ListByUID.Length - 1 Then
                Return ListByUID(UID).Parameter
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Parameter(ByVal Adr As FennoZa.DMXAddress) As FennoZa.TParameter
        Get

            Try
                If Adr.IsValid Then
                    If Not ListByAdr(Adr.LongDMXAddress).Parameter Is Nothing Then
                        Return ListByAdr(Adr.LongDMXAddress).Parameter
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property


    Public ReadOnly Property PFunction(ByVal UID As Integer) As FennoZa.TFunction
        Get

            If UID <= ListByUID.Length - 1 Then
                Return ListByUID(UID).PFunction
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property PFunction(ByVal Adr As FennoZa.DMXAddress) As FennoZa.TFunction
        Get

            Try
                If Adr.IsValid Then
                    ' Unlike the other address lookups, this one checks the bound before indexing.
                    If ListByAdr.Length - 1 >= Adr.LongDMXAddress Then
                        If Not ListByAdr(Adr.LongDMXAddress).PFunction Is Nothing Then

                            Return ListByAdr(Adr.LongDMXAddress).PFunction
                        Else
                            Return Nothing
                        End If
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try

        End Get
    End Property
#Region "AtCompilingToAddresUsage"
    ''' <summary>
    ''' Starts from an empty table and visits UIDs in ascending order, so where two entries share an
    ''' address the higher UID wins. Fixtures with Temp_BlockAddressList set or not IsPatched are
    ''' left out, and SetInfo also skips those flagged UnpachedFixture.
    ''' </summary>
    Public Sub RestoreAddressList()
        ListByAdr = Nothing
        ReDim ListByAdr(65536)
        For Each IT As tpChannelList In ListByUID
            If Not IT.Fixture Is Nothing And Not IT.Parameter Is Nothing Then
                If Not IT.Fixture.Temp_BlockAddressList And IT.Fixture.IsPatched Then
                    Dim aAdr As New FennoZa.DMXAddress(IT.Fixture.DMXLine, IT.Fixture.DMXAddress + IT.PFunction.Channel - 1)
                    SetInfo(aAdr, IT)
                    If IT.PFunction.ChannelFine > 0 Then
                        Dim aAdr2 As New FennoZa.DMXAddress(IT.Fixture.DMXLine, IT.Fixture.DMXAddress + IT.PFunction.ChannelFine - 1)
                        SetInfo(aAdr2, IT)
                    End If
                End If
            End If
        Next
    End Sub

#End Region

End Class
