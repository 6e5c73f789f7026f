''' <summary>
''' Holds one named DMX routing configuration. Each source (Intern, VPad, DMXInput, ArtNet) and each
''' destination (DMXOutput, VPad, V3D, ArtNet, WECS) has a universe number paired with an enabled
''' flag. The ArtNet and WECS destinations also carry lists of IP address strings, which start out
''' empty. PrePatch starts true and RDM_Enabled starts false. ToString returns ConfigName, so the
''' item shows as its name wherever it is converted to text.
''' </summary>
Public Class TDMXRoutingItem
    Public Property ConfigName As String
    Public Property PrePatch As Boolean = True

    Public Property SrcInternUniv As Integer
    Public Property SrcInternEnabled As Boolean
    Public Property SrcVPadUniv As Integer
    Public Property SrcVPadEnabled As Boolean
    Public Property SrcDMXInputUniv As Integer
    Public Property SrcDMXInputEnabled As Boolean
    Public Property SrcArtNetUniv As Integer
    Public Property SrcArtNetEnabled As Boolean
    Public Property DestDMXOutputUniv As Integer
    Public Property DestDMXOutputEnabled As Boolean
    Public Property DestVPadUniv As Integer
    Public Property DestVPadEnabled As Boolean
    Public Property DestV3DUniv As Integer
    Public Property DestV3DEnabled As Boolean
    Public Property DestArtNetUniv As Integer
    Public Property DestArtNetEnabled As Boolean
    Public Property DestArtNetIP As List(Of String) = New List(Of String)
    Public Property DestWECSEnabled As Boolean
    Public Property DestWECSUniv As Integer = 0
    Public Property DestWECSIP As List(Of String) = New List(Of String)

    Public Property RDM_Enabled As Boolean = False

    Public Overrides Function ToString() As String
        Return Me.ConfigName
    End Function
End Class
