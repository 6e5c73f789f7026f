' Models one DMX function of a fixture (TFunction) and named groups of fixtures (TGroup with
' TGroupItem). TFunction bundles the DMX, timing, virtual-master and fountain settings. It also
' holds pre, post and simulation profiles, a list of presets looked up by DMX value or preset
' type, and a block of runtime-only state. TGroup keeps a position, size and selection settings,
' plus an ordered list of items that refer to fixtures by GUID string. The Clone methods duplicate
' objects by MemberwiseClone and then replace lists and profiles with fresh copies, so editing a
' copy's presets or items leaves the source unchanged.
Imports System.ComponentModel
Imports System.Drawing

'*************** Begin TFunction ***************
Public Class TFunction
	' This Class represent a Channel of a DMX-Controller in a Fixture. One channel can contain also
	' a fine channel. The fine channel must not be a additional own channel like channel-based Fixtures.


#Region "public Properties"

	''' <summary>
	''' Browsable(False) hides a property from a PropertyGrid, while the properties carrying
	''' DisplayName, Description and Category are shown there and grouped under that category.
	''' </summary>
	<Browsable(False)>
	Public Property UID As Integer = 0

	<Browsable(False)>
	Public Property UID_Fine As Integer = 0

	<Browsable(False)>
	Public Property PatternGUID As String = ""

	<Browsable(False)>
	Public Property ChannelFine As Integer

	<Browsable(False)>
	Public Property IsSecondary As Boolean = False

	<Browsable(False)>
	Public Property FunctionType As TFunctionTypes = TFunctionTypes.Unknow

	<Browsable(False)>
	Public Property SpecifiedObjectGUID As String

	''' <summary>
	''' Stored as Integer although the description gives 0-255; the three-argument constructor
	''' passes in a Byte, which keeps it inside that range on that path.
	''' </summary>
	<DisplayName("DMX Home value"), Description("The Function Home-DMXValue (0-255)"), Category("DMX")>
	Public Property Home As Integer = 0

	''' <summary>
	''' A percentage, so the default of 100 means no change to the fountain height.
	''' </summary>
	<DisplayName("Height offset fountain"), Description("Fountain height offset in percent"), Category("Fountain")>
	Public Property FountainHeightOffset As Single = 100F

	<DisplayName("Channel HTP mode"), Description("Set True for HTP or False for LTP Functiontype"), Category("DMX")>
	Public Property HTP As Boolean = False

	<DisplayName("Lead time (seconds)"), Description("A Time in Seconds for the Pre-Start of this Channel in Sequences."), Category("Timing")>
	Public Property PrevTime As Single = 0

	<DisplayName("Delay time (seconds)"), Description("A Time in Seconds for the Post-Start of this Channel global."), Category("Timing")>
	Public Property DelayTime As Single = 0

	<DisplayName("Invert DMX output value"), Description("Set True for invert this Channel only in Output"), Category("DMX")>
	Public Property Invert As Boolean = False

	<DisplayName("Invert simulation output value"), Description("Set True for invert this Channel only in Simulation"), Category("DMX")>
	Public Property InvertInSimulation As Boolean = False

	<Description("Set True for no fadeable Channels"), Category("Timing")>
	Public Property Snap As Boolean = False

	<DisplayName("Use highlight function"), Description("Set True for enable HighLight function"), Category("HighLight")>
	Public Property UseHighLight As Boolean = False

	<DisplayName("Highlight DMX value"), Description("Set DMX Value to send HighLight"), Category("HighLight")>
	Public Property HighLightValue As Byte

	<Description("The Virtual Master-1 "), Category("Master")>
	Public Property Master1 As VirtualMasterDefines

	<Description("The Virtual Master-2 "), Category("Master")>
	Public Property Master2 As VirtualMasterDefines

	<Description("The Virtual Master-3 "), Category("Master")>
	Public Property Master3 As VirtualMasterDefines

	<Description("The Virtual Master-4 "), Category("Master")>
	Public Property Master4 As VirtualMasterDefines

	<Description("The Virtual Master-5 "), Category("Master")>
	Public Property Master5 As VirtualMasterDefines

	<Description("The Virtual Master-6 "), Category("Master")>
	Public Property Master6 As VirtualMasterDefines

	<Description("The Virtual Master-7 "), Category("Master")>
	Public Property Master7 As VirtualMasterDefines

	<Description("The Virtual Master-8 "), Category("Master")>
	Public Property Master8 As VirtualMasterDefines

	<Description("The Virtual Master-9 "), Category("Master")>
	Public Property Master9 As VirtualMasterDefines

	<Description("The Virtual Master-10 "), Category("Master")>
	Public Property Master10 As VirtualMasterDefines

	<Description("The Channelnumber of Function"), Category("DMX")>
	Public Property Channel As Integer

	''' <summary>
	''' Defaults to 45 on the 0-255 DMX scale.
	''' </summary>
	<DisplayName("Automatic Light Control switch point (DMX)"), Description("The DMX-Value for switch ALC On/Off"), Category("Fountain")>
	Public Property ALC_Switchpoint As Byte = 45

	<DisplayName("Function name"), Description("The function name. No Name receives the Function type name"), Category("DMX")>
	Public Property Name As String = ""

	<DisplayName("Maximum pulse time (seconds)"), Description("Maximum wait time for pulse Channel"), Category("Timing")>
	Public Property MaxPulseTime As Double = 0

	<Browsable(False)>
	Public Property PreProfile As New TProfile

	<Browsable(False)>
	Public Property PostProfile As New TProfile

	<Browsable(False)>
	Public Property SimulationProfile As New TProfile

	<Browsable(False)>
	Public Property Presets As New System.Collections.Generic.List(Of TPreset)

	<Browsable(False)>
	Public Property TempSelected As Boolean = False

	<Browsable(False)>
	Public Property FountainHeightOffsetMaster As Single = 100F

	''' <summary>
	''' MinDMX and MaxDMX default to 0 and 255, which spans the full byte range.
	''' </summary>
	<Browsable(False)>
	Public Property MinDMX As Byte = 0

	<Browsable(False)>
	Public Property MaxDMX As Byte = 255
#End Region


	Public Sub New()
		' do nothing
	End Sub

	''' <summary>
	''' mHome arrives as a Byte and widens into the Integer Home property without loss.
	''' </summary>
	Public Sub New(mChannel As Integer, mType As TFunctionTypes, mHome As Byte)
		Channel = mChannel
		FunctionType = mType
		Home = mHome
	End Sub

	''' <summary>
	''' Returns Name when it holds text. Otherwise it returns the enum member name, so a function
	''' with Name "" and type Unknow shows as "Unknow".
	''' </summary>
	Public Overrides Function ToString() As String
		' VB string comparison treats Nothing as equal to "", so a Name of Nothing also takes the
		' fallback branch.
		If Name <> "" Then
			Return Name
		Else
			' Enum.GetName returns Nothing when FunctionType holds a value that the enum does not
			' define.
			Return [Enum].GetName(GetType(TFunctionTypes), FunctionType)
		End If
	End Function

	''' <summary>
	''' MemberwiseClone copies value properties and reference pointers. The lines after it swap in
	''' new objects so that the clone's presets and pre/post profiles are separate from the
	''' original's.
	''' </summary>
	Public Function Clone() As Object
		Dim ClonedFunction As TFunction = CType(Me.MemberwiseClone, TFunction)

		' make deep copy of list
		ClonedFunction.Presets = New List(Of TPreset)
		' Each preset is cloned individually, keeping the original order, because a new list of
		' the same TPreset objects would still share them.
		For Each P As TPreset In Presets
			ClonedFunction.Presets.Add(CType(P.Clone, TPreset))
		Next

		' make a deep copy of Profiles
		ClonedFunction.PreProfile = CType(PreProfile.Clone, TProfile)
		ClonedFunction.PostProfile = CType(PostProfile.Clone, TProfile)

		Return ClonedFunction
	End Function

	''' <summary>
	''' Linear search over Presets with inclusive bounds. The first match in list order wins. With
	''' presets 0-127 and 100-255, a value of 110 returns the 0-127 preset. Returns Nothing when no
	''' range contains the value, including when the list is empty.
	''' </summary>
	Public Function GetPreset(DMXValue As Integer) As TPreset
		For Each P As TPreset In Presets
			' VB's And evaluates both comparisons. That is harmless here, since neither side has
			' side effects.
			If P.MinValue <= DMXValue And P.MaxValue >= DMXValue Then
				Return P
			End If
		Next
		Return Nothing
	End Function

	''' <summary>
	''' Returns the first preset whose PresetType equals PT, or Nothing when there is none. Later
	''' presets of the same type are never returned.
	''' </summary>
	Public Function GetPresetByType(PT As TPresetType) As TPreset
		For Each P As TPreset In Presets
			If P.PresetType = PT Then
				Return P
			End If
		Next
		Return Nothing
	End Function


	'#################################################################
	' begin Temp-Variables not save
	'#################################################################

	Public IsExpanded As Boolean = False
	''' <summary>
	''' These are public fields rather than properties, so a PropertyGrid does not list them even
	''' without Browsable(False).
	''' </summary>
	Public TempParameterIndex As Integer = 0
	Public Temp_LastChangeTime As Double = 0
	Public Temp_LastValue As Integer = 0
	Public Temp_FixtureSelectionIndex As Integer
	Public Temp_FunctionIndex As Integer

	''' <summary>
	''' The runtime properties are marked Browsable(False) so they stay out of the editor grid
	''' alongside the fields above.
	''' </summary>
	<Browsable(False)>
	Public Property Temp_ValveIsOn As Boolean = False

	<Browsable(False)>
	Public Property Temp_ValveStartTime As Double = 0

	<Browsable(False)>
	Public Property Temp_ValveStopTime As Double = 0

	<Browsable(False)>
	Public Property Temp_ACDEnabled As Boolean = False

	<Browsable(False)>
	Public Property Temp_ACDInDelay As Double = 0

	<Browsable(False)>
	Public Property Temp_ACDInFade As Double = 0

	<Browsable(False)>
	Public Property Temp_ACDOutDelay As Double = 0

	<Browsable(False)>
	Public Property Temp_ACDOutFade As Double = 0

	<Browsable(False)>
	Public Property Temp_ACDMaster As Single = 0.0!

	<Browsable(False)>
	Public Property Temp_LastStartPatternGUID As String = ""

	<Browsable(False)>
	Public Property Temp_ParentParameter As TParameter = Nothing

	'###############################################################
	' end Temp-Variables

End Class

'*************** End TFunction ***************


'*************** Begin TGroup ***************
Public Class TGroup
	''' <summary>
	''' Each new group gets its own GUID at construction, and Clone replaces it, so a copy never
	''' shares the source's GUID.
	''' </summary>
	Public Property GUID As String = System.Guid.NewGuid.ToString
	Public Property ImageFile As String
	Public Property TempImage As Image
	Public Property Name As String
	Public Property x As Single
	Public Property y As Single
	Public Property z As Single
	''' <summary>
	''' Width and Height start at 12.
	''' </summary>
	Public Property Width As Single = 12
	Public Property Height As Single = 12
	Public Property SelectReverse As Boolean = False
	Public Property SelectInStep As Integer = 1
	Public Property SelectStartFrom As Integer = 0
	Public Property FreezePosition As Boolean = False
	Public Property Freeze As Boolean
	Public Property Selected As Boolean = False
	Public Property Mark As Boolean = False
	Public Property Items As New List(Of TGroupItem)

	''' <summary>
	''' Returns the highest SelectionIndex among the items, starting from 0. With indices 3, 7 and 5
	''' it returns 7. An empty list, or one holding only zero or negative indices, returns 0.
	''' </summary>
	Public Function GetLastSelectionIndex() As Integer
		Dim Last As Integer = 0
		For Each GI As TGroupItem In Items
			If GI.SelectionIndex > Last Then Last = GI.SelectionIndex
		Next
		Return Last
	End Function

	''' <summary>
	''' After MemberwiseClone, the GUID and the Items list are replaced. Each item is copied through
	''' TGroupItem.Clone in the same order, so reordering or editing the clone's items does not
	''' change the source group.
	''' </summary>
	Public Function Clone() As Object
		Dim ClonedGroup As TGroup = CType(MemberwiseClone, TGroup)

		ClonedGroup.GUID = System.Guid.NewGuid.ToString

		ClonedGroup.Items = New List(Of TGroupItem)
		For Each GItem As TGroupItem In Items
			ClonedGroup.Items.Add(CType(GItem.Clone, TGroupItem))
		Next

		Return ClonedGroup
	End Function

	''' <summary>
	''' Name has no default, so this can return Nothing for a group whose name was never set.
	''' </summary>
	Public Overrides Function ToString() As String
		Return Name
	End Function

End Class
'*************** End TGroup ***************

Public Class TGroupItem
	Public Property FixGUID As String
	Public Property SelectionIndex As Integer

	''' <summary>
	''' Both properties are a String and an Integer, so the shallow MemberwiseClone already gives an
	''' independent copy.
	''' </summary>
	Public Function Clone() As Object
		Return MyBase.MemberwiseClone
	End Function
End Class
