''' <summary>
''' Placement and display options for one item, which gets a new GUID string when it is created and
''' starts at the origin with a 30 by 30 size. Other objects are referenced by their GUID strings,
''' and the Temp-prefixed properties hold a thumbnail image that starts as Nothing and a TFixture
''' list that starts empty.
''' </summary>
Public Class TWPSOld
    Public Property AggIndex As Integer = 0
    Public Property GUID As String = System.Guid.NewGuid.ToString
    Public Property Left As Single = 0
    Public Property Top As Single = 0
    Public Property Width As Single = 30
    Public Property Height As Single = 30
    Public Property Name As String
    Public Property WaterPictureGUID As String
    Public Property LayerGUID As String
    Public Property ThumbnailFlipH As Boolean

    Public Property ThumbnailFlipV As Boolean
    Public Property ShowLightColor As Boolean
    Public Property ShowPumpSpeed As Boolean
    Public Property ShowPumpOnOff As Boolean
    Public Property FixtureGUIDs As New List(Of String)
    Public Property Selected As Boolean = False
    Public Property SelectedIndex As Integer
    Public Property Hide As Boolean
    Public Property TempThumbImage As Image
    Public Property TempListFixtures As New List(Of TFixture)
End Class
