''' <summary>
''' Holds one aggregate: a rectangle on a picture and layer, a set of display flags, an optional
''' digital-output binding and the GUIDs of its fixtures. ToXML writes each persisted value as an
''' attribute, plus a fixtures node with one entry per GUID, and FromXml reads the same names back,
''' so the two must change together. While editing, TempListFixtures holds the fixture objects, and
''' Clone duplicates them under new GUIDs and rebuilds FixtureGUIDs from them.
''' </summary>
Public Class TWPSAggregat

#Region "PropertryVariables"
    Property AggIndex() As Integer = 0
    ''' <summary>
    ''' Each new instance draws its own GUID; Clone replaces it with a fresh one, and FromXml reads
    ''' the stored value from the GUID attribute.
    ''' </summary>
    Public Property GUID As String = System.Guid.NewGuid.ToString


    Property Left() As Single = 0
    Property Top() As Single = 0
    Property Width() As Single = 30
    Property Height() As Single = 30
    Property Name() As String
    Property WaterPictureGUID() As String
    Property LayerGUID() As String

    Property ShowLightColor() As Boolean = False
    Property ShowPumpSpeed() As Boolean = False
    Property ShowPumpOnOff() As Boolean = False
    Property ShowValve() As Boolean = False
    Property ShowPanTilt() As Boolean = False

    ''' <summary>
    ''' Holds fixture GUIDs, not objects; this list is what ToXML persists, while TempListFixtures
    ''' is never written out.
    ''' </summary>
    Property FixtureGUIDs() As List(Of String) = New List(Of String)

    Property Selected() As Boolean = False
    Property SelectedIndex As Integer
    Property HasFocus() As Boolean = False
    Property Hide() As Boolean

#End Region



    ''' <summary>
    ''' Centre of the rectangle: with Left 10, Top 20 and the default 30 by 30 size it is (25, 35).
    ''' </summary>
    ReadOnly Property MiddlePoint() As PointF
        Get
            Return New PointF(Left + Width / 2, Top + Height / 2)
        End Get
    End Property

    ''' <summary>
    ''' MemberwiseClone copies every value, including the selection and focus flags, but it would
    ''' leave both lists shared with the original, so they are replaced before use. The clone's
    ''' FixtureGUIDs holds only fixtures found in TempListFixtures, each under a new GUID, so a GUID
    ''' held without a temp fixture is not carried over.
    ''' </summary>
    Public Function Clone() As Object

        Dim N As TWPSAggregat = Me.MemberwiseClone
        N.GUID = System.Guid.NewGuid.ToString
        N.TempListFixtures = New List(Of FennoZa.TFixture)
        N.FixtureGUIDs = New List(Of String)

        For Each Fix As FennoZa.TFixture In TempListFixtures
            Dim NF As FennoZa.TFixture = CType(Fix.Clone, FennoZa.TFixture)
            ' A fresh GUID keeps the clone's fixtures distinct from the original's.
            NF.FixGUID = System.Guid.NewGuid.ToString
            N.TempListFixtures.Add(NF)
            N.FixtureGUIDs.Add(NF.FixGUID)
        Next

        Return N
    End Function
    ''' <summary>
    ''' Shall Hold all used temp fixtureobjects (used while editing)
    ''' </summary>
    Property TempListFixtures() As List(Of FennoZa.TFixture) = New List(Of FennoZa.TFixture)

    Property TempHypo() As Single
    Public Property IsDigitalOutput As Boolean
    Public Property DigitalOutputID As Integer = 0

    ''' <summary>
    ''' Attribute names must match those read in FromXml; Selected, SelectedIndex, HasFocus, Hide,
    ''' TempHypo and TempListFixtures are not written.
    ''' </summary>
    Public Sub ToXML(ByVal n As Xml.XmlNode)
        FennoZa.xmlio.AddAttribute(n, "AggIndex", AggIndex)
        FennoZa.xmlio.AddAttribute(n, "GUID", Me.GUID)

        FennoZa.xmlio.AddAttribute(n, "Left", Left)
        FennoZa.xmlio.AddAttribute(n, "Top", Top)
        FennoZa.xmlio.AddAttribute(n, "Width", Width)
        FennoZa.xmlio.AddAttribute(n, "Height", Height)
        FennoZa.xmlio.AddAttribute(n, "Name", Name)
        FennoZa.xmlio.AddAttribute(n, "WaterPictureGUID", WaterPictureGUID)
        FennoZa.xmlio.AddAttribute(n, "LayerGUID", LayerGUID)
        FennoZa.xmlio.AddAttribute(n, "ShowLightColor", ShowLightColor)
        FennoZa.xmlio.AddAttribute(n, "ShowPumpOnOff", ShowPumpOnOff)
        FennoZa.xmlio.AddAttribute(n, "ShowPumpSpeed", ShowPumpSpeed)
        FennoZa.xmlio.AddAttribute(n, "ShowValve", ShowValve)
        FennoZa.xmlio.AddAttribute(n, "ShowPanTilt", ShowPanTilt)
        FennoZa.xmlio.AddAttribute(n, "IsDigitalOutput", IsDigitalOutput)
        FennoZa.xmlio.AddAttribute(n, "DigitalOutputID", DigitalOutputID)

        Dim Nx As Xml.XmlNode = FennoZa.xmlio.AddNode(n, "fixtures")
        For Each FixGUID As String In FixtureGUIDs
            Dim aN As Xml.XmlNode = FennoZa.xmlio.AddNode(Nx, "entry")
            FennoZa.xmlio.AddAttribute(aN, "guid", FixGUID)
        Next
    End Sub
    Public Sub FromXml(ByVal n As Xml.XmlNode)
        FennoZa.xmlio.GetAttribute(n, "AggIndex", AggIndex)
        FennoZa.xmlio.GetAttribute(n, "GUID", Me.GUID)

        FennoZa.xmlio.GetAttribute(n, "Left", Left)
        FennoZa.xmlio.GetAttribute(n, "Top", Top)
        FennoZa.xmlio.GetAttribute(n, "Width", Width)
        FennoZa.xmlio.GetAttribute(n, "Height", Height)
        FennoZa.xmlio.GetAttribute(n, "Name", Name)
        FennoZa.xmlio.GetAttribute(n, "WaterPictureGUID", WaterPictureGUID)
        FennoZa.xmlio.GetAttribute(n, "LayerGUID", LayerGUID)
        FennoZa.xmlio.GetAttribute(n, "ShowLightColor", ShowLightColor)
        FennoZa.xmlio.GetAttribute(n, "ShowPumpOnOff", ShowPumpOnOff)
        FennoZa.xmlio.GetAttribute(n, "ShowPumpSpeed", ShowPumpSpeed)
        FennoZa.xmlio.GetAttribute(n, "ShowValve", ShowValve)
        FennoZa.xmlio.GetAttribute(n, "ShowPanTilt", ShowPanTilt)
        FennoZa.xmlio.GetAttribute(n, "IsDigitalOutput", IsDigitalOutput)
        FennoZa.xmlio.GetAttribute(n, "DigitalOutputID", DigitalOutputID)

        ' A missing fixtures node is accepted and leaves FixtureGUIDs unchanged.
        Dim Nx As Xml.XmlNode = FennoZa.xmlio.GetNode(n, "fixtures")
        If Not Nx Is Nothing Then
            For Each aN As Xml.XmlNode In Nx
                Dim FixGUID As String = ""
                FennoZa.xmlio.GetAttribute(aN, "guid", FixGUID)
                ' GUIDs are appended to the existing list rather than replacing it, so reading
                ' into an instance that already holds GUIDs keeps those as well.
                FixtureGUIDs.Add(FixGUID)

            Next
        End If

    End Sub
End Class
