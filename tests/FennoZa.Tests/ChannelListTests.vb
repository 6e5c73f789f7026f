''' <summary>The rules the jobs rest on: TChannelList address/UID mapping and virtual masters.</summary>
Public Class ChannelListTests

    ' SetInfo maps UID -> fixture/function and the coarse and fine address -> function; the
    ' fixture is listed once however many functions it has.
    <Fact>
    Public Sub SetInfo_MapsUidAndCoarseAndFineAddresses()
        Dim cl As New TChannelList
        Dim f = MakeFixture("A", 1, 10, 5, 6)
        Dim p = f.Parameters(0)
        For Each fn In p.Functions
            cl.SetInfo(fn.UID, f, p, fn)
        Next
        Dim red = p.Functions(1)
        Assert.Same(f, cl.Fixture(6))
        Assert.Same(red, cl.PFunction(6))
        Assert.Equal(11, cl.GetDMXAddress(6).DMXChannel)
        Assert.Same(red, cl.PFunction(New DMXAddress(1, 11)))
        Assert.Same(red, cl.PFunction(New DMXAddress(1, 12)))
        Assert.Same(p.Functions(0), cl.PFunction(New DMXAddress(1, 10)))
        Assert.Single(cl.ListPatchedFixtures)
        Assert.Single(cl.AllObjects)
        Assert.Equal(7, cl.CreateUID())
    End Sub

    ' An unpatched fixture keeps its UID entry but takes no address.
    <Fact>
    Public Sub UnpatchedFixture_GetsNoAddress()
        Dim cl As New TChannelList
        Dim f = MakeFixture("U", 0, 1, 1, 2)
        f.UnpachedFixture = True
        cl.SetInfo(1, f, f.Parameters(0), f.Parameters(0).Functions(0))
        Assert.Same(f, cl.Fixture(1))
        Assert.Null(cl.PFunction(New DMXAddress(0, 1)))
    End Sub

    ' RestoreAddressList rebuilds the address map from the fixtures' current addresses and leaves
    ' out fixtures that block the address list.
    <Fact>
    Public Sub RestoreAddressList_FollowsMovedFixturesAndSkipsBlocked()
        Dim cl As New TChannelList
        Dim a = MakeFixture("A", 0, 1, 1, 2)
        Dim b = MakeFixture("B", 0, 20, 3, 4)
        For Each fx In {a, b}
            For Each fn In fx.Parameters(0).Functions
                cl.SetInfo(fn.UID, fx, fx.Parameters(0), fn)
            Next
        Next
        a.DMXAddress = 100
        b.Temp_BlockAddressList = True
        cl.RestoreAddressList()
        Assert.Null(cl.PFunction(New DMXAddress(0, 1)))
        Assert.Same(a.Parameters(0).Functions(0), cl.PFunction(New DMXAddress(0, 100)))
        Assert.Null(cl.PFunction(New DMXAddress(0, 20)))
    End Sub

    ' ReorgAll orders AllObjects as the patch list and keeps only fixtures.
    <Fact>
    Public Sub ReorgAll_TakesPatchOrderAndOnlyFixtures()
        Dim cl As New TChannelList
        Dim a = MakeFixture("A", 0, 1, 1, 2)
        Dim b = MakeFixture("B", 0, 20, 3, 4)
        cl.SetInfoPassiveFixture(a)
        cl.ReorgAll(New List(Of Object) From {b, New TNullObject("n"), a})
        Assert.Equal(New Object() {b, a}, cl.AllObjects.ToArray())
    End Sub

    ' 256 virtual masters start at 255, grand master UID 1 and name VM-i; the value of a channel
    ' is the high byte of its last output, 255 when no function has that UID.
    <Fact>
    Public Sub VirtualMasters_DefaultsAndChannelValue()
        Dim cl As New TChannelList
        Assert.Equal(CByte(255), cl.VirtualMaster(255))
        Assert.Equal(1, cl.VirtualMasterOnGrandMasterID(3))
        Assert.Equal("VM-12", cl.VirtualMasterName(12))
        cl.VirtualMaster(3) = 128
        Assert.Equal(CByte(128), cl.VirtualMaster(3))
        Assert.Equal(CByte(255), cl.Function_GetValue(1))
        Dim f = MakeFixture("GM", 0, 1, 1, 2)
        f.Parameters(0).Functions(0).Temp_LastValue = 32896
        cl.SetInfo(1, f, f.Parameters(0), f.Parameters(0).Functions(0))
        Assert.Equal(CByte(128), cl.Function_GetValue(1))
        Assert.Equal(128, cl(1))
    End Sub

    ' Clone copies the virtual masters: changing the copy leaves the original alone.
    <Fact>
    Public Sub Clone_HasOwnVirtualMasters()
        Dim cl As New TChannelList
        cl.VirtualMasterName(5) = "Fog"
        Dim c2 = CType(cl.Clone(), TChannelList)
        c2.VirtualMasterName(5) = "Rain"
        Assert.Equal("Fog", cl.VirtualMasterName(5))
        Assert.Equal("Rain", c2.VirtualMasterName(5))
    End Sub
End Class
