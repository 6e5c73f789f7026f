''' <summary>
''' The register of patched channels: each channel UID points to its fixture, parameter and
''' function, and each DMX address (coarse and fine) points to the same entry. It also holds the
''' 256 virtual masters (IDs 0 to 255) and the list of all objects the transformer walks through.
''' </summary>
Public Class TChannelList

    ''' <summary>
    ''' One registry entry. Because this is a Structure, storing it in either array copies its three
    ''' references, so clearing a slot in one array leaves the other untouched.
    ''' </summary>
    Private Structure tpChannelList
        Public Fixture As TFixture
        Public Parameter As TParameter
        Public PFunction As TFunction
    End Structure

    ''' <summary>
    ''' Indexed by UID. Index 0 exists from construction, and the array grows on demand.
    ''' </summary>
    Private ListByUID() As tpChannelList
    ''' <summary>
    ''' Indexed by LongDMXAddress, with 65537 slots (0 to 65536).
    ''' </summary>
    Private ListByAdr() As tpChannelList

    Private _PatchedFixtures As List(Of TFixture)
    Private _VirtualMasters As List(Of TVirtualMaster)

    ''' <summary>
    ''' Every fixture the transformer computes, in patch order (ReorgAll) or in the order they
    ''' were registered (SetInfo, SetInfoPassiveFixture).
    ''' </summary>
    Public Property AllObjects As New List(Of Object)

    Public Sub New()
        ReDim ListByUID(0)
        ReDim ListByAdr(65536)
        _PatchedFixtures = New List(Of TFixture)
        _VirtualMasters = New List(Of TVirtualMaster)
        For i As Integer = 0 To 255
            Dim VM As New TVirtualMaster
            VM.Name = "VM-" & i.ToString
            VM.OnGrandMasterID = 1
            VM.Value = 255
            _VirtualMasters.Add(VM)
        Next
    End Sub

    ''' <summary>
    ''' Drops all references, so the instance cannot be used afterwards.
    ''' </summary>
    Public Sub Dispose()
        ListByUID = Nothing
        ListByAdr = Nothing
        _PatchedFixtures = Nothing
        _VirtualMasters = Nothing
        AllObjects = Nothing
    End Sub

    ''' <summary>
    ''' Copies the registry. The entries still point to the same fixtures, parameters and
    ''' functions; the virtual masters are copied.
    ''' </summary>
    Public Function Clone() As Object
        Dim CL As New TChannelList
        CL.ListByUID = CType(ListByUID.Clone, tpChannelList())
        CL.ListByAdr = CType(ListByAdr.Clone, tpChannelList())
        CL._PatchedFixtures = New List(Of TFixture)(_PatchedFixtures)
        CL.AllObjects = New List(Of Object)(AllObjects)
        For i As Integer = 0 To 255
            CL._VirtualMasters(i).Name = _VirtualMasters(i).Name
            CL._VirtualMasters(i).OnGrandMasterID = _VirtualMasters(i).OnGrandMasterID
            CL._VirtualMasters(i).Value = _VirtualMasters(i).Value
        Next
        Return CL
    End Function

#Region "Virtual Master"
    ''' <summary>
    ''' Level 0-255 of virtual master ID.
    ''' </summary>
    Public Property VirtualMaster(ByVal ID As Integer) As Byte
        Get
            Return CByte(_VirtualMasters(ID).Value)
        End Get
        Set(ByVal value As Byte)
            _VirtualMasters(ID).Value = value
        End Set
    End Property

    ''' <summary>
    ''' UID of the channel whose value scales virtual master ID (the grand master), 1 by default.
    ''' </summary>
    Public Property VirtualMasterOnGrandMasterID(ByVal ID As Integer) As Integer
        Get
            Return _VirtualMasters(ID).OnGrandMasterID
        End Get
        Set(ByVal value As Integer)
            _VirtualMasters(ID).OnGrandMasterID = value
        End Set
    End Property

    Public Property VirtualMasterName(ByVal ID As Integer) As String
        Get
            Return _VirtualMasters(ID).Name
        End Get
        Set(ByVal value As String)
            _VirtualMasters(ID).Name = value
        End Set
    End Property
#End Region

#Region "Values"
    ''' <summary>
    ''' The current value 0-255 of the channel UID: the high byte of the last value the transformer
    ''' computed for its function. A UID with no function gives 255, so a grand master that is not
    ''' patched leaves the masters at their own level.
    ''' </summary>
    Default Public ReadOnly Property Value(ByVal UID As Integer) As Integer
        Get
            Return Function_GetValue(UID)
        End Get
    End Property

    Public Function Function_GetValue(ByVal UID As Integer) As Byte
        Dim FN As TFunction = PFunction(UID)
        If FN Is Nothing Then Return 255
        Dim V As Integer = FN.Temp_LastValue
        If V < 0 Then V = 0
        If V > 65535 Then V = 65535
        Return CByte(V \ 256)
    End Function
#End Region

#Region "Register"
    ''' <summary>
    ''' Returns the current length as the new UID and grows the array to hold it. For example, a
    ''' length of 5 gives UID 5 and a new length of 6.
    ''' </summary>
    Public Function CreateUID() As Integer
        Dim ThisUID As Integer = ListByUID.Length
        ReDim Preserve ListByUID(ThisUID)
        Return ThisUID
    End Function

    Public Function GetLastUID() As Integer
        Return ListByUID.Length - 1
    End Function

    ''' <summary>
    ''' Stores the entry under UID, growing the array if needed, and maps its coarse and fine
    ''' addresses. The fixture joins the patched list and AllObjects once.
    ''' </summary>
    Public Sub SetInfo(ByVal [UID] As Integer, ByVal [Fixture] As TFixture, ByVal [Parameter] As TParameter, ByVal PFunction As TFunction)
        If UID > GetLastUID() Then ReDim Preserve ListByUID(UID)

        ListByUID(UID).Fixture = Fixture
        ListByUID(UID).Parameter = [Parameter]
        ListByUID(UID).PFunction = PFunction

        If Not Fixture Is Nothing Then
            If _PatchedFixtures.IndexOf(Fixture) = -1 Then _PatchedFixtures.Add(Fixture)
            If AllObjects.IndexOf(Fixture) = -1 Then AllObjects.Add(Fixture)
        End If

        If Not Fixture Is Nothing And Not [Parameter] Is Nothing And Not PFunction Is Nothing Then
            ' The fade engine reads the function's parameter type (pan/tilt under Position).
            PFunction.Temp_ParentParameter = [Parameter]
            ' Channels are 1-based within the fixture: a fixture at address 10 with Channel 3 maps
            ' to address 12.
            SetInfo(New DMXAddress(Fixture.DMXLine, Fixture.DMXAddress + PFunction.Channel - 1), ListByUID(UID))
            ' A fine channel of 0 or less means there is none.
            If PFunction.ChannelFine > 0 Then
                SetInfo(New DMXAddress(Fixture.DMXLine, Fixture.DMXAddress + PFunction.ChannelFine - 1), ListByUID(UID))
            End If
        End If
    End Sub

    ''' <summary>
    ''' A fixture without parameters (no channels) is only computed, never given an address.
    ''' </summary>
    Public Sub SetInfoPassiveFixture(ByVal [Fixture] As TFixture)
        If Fixture Is Nothing Then Exit Sub
        If AllObjects.IndexOf(Fixture) = -1 Then AllObjects.Add(Fixture)
    End Sub

    ''' <summary>
    ''' Invalid addresses and fixtures flagged UnpachedFixture are ignored. A later entry at the
    ''' same address overwrites an earlier one.
    ''' </summary>
    Private Sub SetInfo(ByVal Adr As DMXAddress, ByVal IT As tpChannelList)
        If Adr.IsValid Then
            If Not IT.Fixture Is Nothing Then
                If Not IT.Fixture.UnpachedFixture Then ListByAdr(Adr.LongDMXAddress) = IT
            End If
        End If
    End Sub

    ''' <summary>
    ''' AllObjects becomes the objects of List in that order, so the transformer computes them in
    ''' patch order.
    ''' </summary>
    Public Sub ReorgAll(ByVal List As List(Of Object))
        AllObjects = New List(Of Object)
        For Each Obj As Object In List
            If TypeOf Obj Is TFixture Then AllObjects.Add(Obj)
        Next
    End Sub

    ''' <summary>
    ''' Only the coarse address is returned. The result is Nothing when UID is past the end or the
    ''' entry has no fixture or parameter.
    ''' </summary>
    Public Function GetDMXAddress(ByVal UID As Integer) As DMXAddress
        If UID < 0 Or UID > GetLastUID() Then Return Nothing
        If Not ListByUID(UID).Fixture Is Nothing And Not ListByUID(UID).Parameter Is Nothing And Not ListByUID(UID).PFunction Is Nothing Then
            Return New DMXAddress(ListByUID(UID).Fixture.DMXLine, ListByUID(UID).Fixture.DMXAddress + ListByUID(UID).PFunction.Channel - 1)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the live list, so changes made by the caller affect the registry.
    ''' </summary>
    Public ReadOnly Property ListPatchedFixtures() As List(Of TFixture)
        Get
            Return _PatchedFixtures
        End Get
    End Property

    Public ReadOnly Property Fixture(ByVal UID As Integer) As TFixture
        Get
            If UID >= 0 And UID <= ListByUID.Length - 1 Then Return ListByUID(UID).Fixture
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Parameter(ByVal UID As Integer) As TParameter
        Get
            If UID >= 0 And UID <= ListByUID.Length - 1 Then Return ListByUID(UID).Parameter
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property PFunction(ByVal UID As Integer) As TFunction
        Get
            If UID >= 0 And UID <= ListByUID.Length - 1 Then Return ListByUID(UID).PFunction
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The function patched at Adr (coarse or fine), or Nothing.
    ''' </summary>
    Public ReadOnly Property PFunction(ByVal Adr As DMXAddress) As TFunction
        Get
            If Adr Is Nothing OrElse Not Adr.IsValid Then Return Nothing
            If Adr.LongDMXAddress < 0 Or Adr.LongDMXAddress > ListByAdr.Length - 1 Then Return Nothing
            Return ListByAdr(Adr.LongDMXAddress).PFunction
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the address map from the UID entries in UID order, so a later UID wins a shared
    ''' address. Fixtures with Temp_BlockAddressList set, or not patched, get no address slots.
    ''' </summary>
    Public Sub RestoreAddressList()
        ReDim ListByAdr(65536)
        For Each IT As tpChannelList In ListByUID
            If Not IT.Fixture Is Nothing And Not IT.Parameter Is Nothing And Not IT.PFunction Is Nothing Then
                If Not IT.Fixture.Temp_BlockAddressList And IT.Fixture.IsPatched Then
                    SetInfo(New DMXAddress(IT.Fixture.DMXLine, IT.Fixture.DMXAddress + IT.PFunction.Channel - 1), IT)
                    If IT.PFunction.ChannelFine > 0 Then
                        SetInfo(New DMXAddress(IT.Fixture.DMXLine, IT.Fixture.DMXAddress + IT.PFunction.ChannelFine - 1), IT)
                    End If
                End If
            End If
        Next
    End Sub
#End Region

End Class
