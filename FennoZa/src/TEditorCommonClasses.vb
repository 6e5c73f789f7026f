' Plain settings holders for the editor: where a background image is placed, the project's
' descriptive details, and a set of on/off and level states. The System.ComponentModel attributes
' control how a PropertyGrid shows them: Browsable(False) hides a property, ReadOnly(True) stops
' editing in the grid, and DisplayName replaces the shown label.
Imports System.ComponentModel
Public Class TEditorBackground
    <Browsable(False)> Public Property BackgroundBitmapName As String = ""
    <Browsable(False)> Public Property BackgroundBitmap As Image = Nothing
    ''' <summary>
    ''' The defaults make the map a 10000 by 10000 square centred on the origin: a left and top of
    ''' -5000 put the right and bottom edges at +5000.
    ''' </summary>
    Public Property BackMap_Left As Single = -5000
    Public Property BackMap_Top As Single = -5000
    Public Property BackMap_Width As Single = 10000
    Public Property BackMap_Height As Single = 10000
    Public Property BackMap_Invert As Boolean = False
    Public Property Aspect As Single = 1
    <Browsable(False)> Public Property Transparency As Single = 0
End Class

Public Class TProjectProperties
    ''' <summary>
    ''' Now is read when each instance is built, so both dates start at creation time; ReadOnly only
    ''' blocks the grid, and code can still set them.
    ''' </summary>
    <[ReadOnly](True), DisplayName("Creation date")> Public Property CreateDate As Date = Now
    <[ReadOnly](True), DisplayName("Last update")> Public Property LastUpdate As Date = Now
    Public Property Version As Integer = 1
    Public Property Revision As Integer = 1
    Public Property Builder As String = "Unknow"
    <[ReadOnly](True), DisplayName("Project name")> Public Property ProjectName As String = "Unnamed Project"

    <DisplayName("Town")> Public Property Project_Town As String = ""
    ''' <summary>
    ''' Unlike Project_Town, these two have no initializer and stay Nothing until they are set.
    ''' </summary>
    <DisplayName("Country")> Public Property Project_Country As String
    <DisplayName("Manufacturer")> Public Property Project_Manufacturer As String
    <DisplayName("Opening date")> Public Property Project_OpeningDate As Date = Now

    Public Property Producer As String = ""
    Public Property Regie As String = ""
    Public Property Director As String = ""
    <DisplayName("3D Designer")> Public Property Designer3D As String = ""

End Class

Public Class TStates
    Public Property AudioMasterVolumen As Integer = 80
    Public Property ALC_Enabled As Boolean = True
    Public Property BypassControl As Boolean = True
    Public Property HighLightEnabled As Boolean = False
    Public Property HighLightedIndex As Integer = 0
    Public Property BlackoutEnabled As Boolean = False
    Public Property FlashEnabled As Boolean = False
End Class
