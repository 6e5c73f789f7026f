' Reads and writes show data as XML: sequence files with their audio and nested sequences,
' fountain objects, lists of message cues, and the project itself. LoadSequence_XML_Type builds a
' sequence from its XML node, then walks its tracks to attach audio streams and to load nested
' sequences through LoadSequenceEX. The shared RecursiveCounter and RecursionDetected values limit
' how deep that nesting may go. ProjectToXml writes header attributes first, then one container
' node per collection, then fills each container from the matching project list.
Imports System.Xml
Imports System.IO
Imports System.Drawing
Imports FennoZa.LivePanel

Partial Public Class FileIO

#Region "sequence"

	''' <summary>
	''' Load failures are reported through retMessage and a Nothing result rather than by throwing,
	''' because every exception is caught and its message is appended to retMessage.
	''' </summary>
	Private Shared Function LoadSequence_XML_Type(File As FileInfo, CreateVisibleAudioImages As Boolean, ByRef retMessage As String) As TSequence
		Dim doc As New XmlDocument
		Dim xml As String
		Try
			doc.Load(File.FullName)
			Dim n As XmlNode = GetNode(doc, "Rentelin_ShowSequence_V1.0")
			If n IsNot Nothing Then
				retMessage = "Load Sequence from XML"
				Dim tmp As TSequence = SequenceFromXML(n)
				retMessage = retMessage & vbNewLine & "Load xml success!"
				' Each track is resolved in list order, and a missing audio file only changes
				' retMessage, so the sequence still loads without that audio.
				For Each tt As TTrack In tmp.Tracks
					If tt.TrackType = TTrackTypes.TT_Audio Then
						' Audio paths are relative to the sequence file's folder: a file at
						' Show\A\seq.xml with TrackAudioFile "music.mp3" resolves to
						' Show\A\music.mp3.
						xml = IO.Path.Combine(File.DirectoryName, tt.TrackAudioFile)
						Dim filex As New FileInfo(xml)
						If filex.Exists Then
							tt.objAudio = New FennoZa.BassAudioStream
							' The second argument is True exactly when no wave images are wanted.
							tt.objAudio.LoadFromFile(filex, CreateVisibleAudioImages = False)
							If CreateVisibleAudioImages Then tt.TempAudioBitmap = tt.objAudio.CreateWaveImagesMono(10000)
							retMessage = "Audio loading success!"
						Else
							retMessage = "Audiofile not exist or error by loading : " & filex.FullName
						End If
					ElseIf tt.TrackType = TTrackTypes.TT_Sequence Then
						'load sequence
						Dim d As New DirectoryInfo(IO.Path.Combine(File.Directory.Parent.FullName, tt.TrackSequenceFile))
						Dim filex As New FileInfo(IO.Path.Combine(d.FullName, "fullsequence.xml"))
						If filex.Exists Then
							' Each nested load raises the counter. Once it passes 10,
							' RecursionDetected is set and the whole load returns Nothing, so the
							' partly built sequence is discarded.
							RecursiveCounter += 1
							If RecursiveCounter > 10 Then
								RecursionDetected = True
								Return Nothing
							End If
							' The nested load requests no wave images and shares retMessage, so
							' its messages take the place of earlier ones.
							tt.objTrackSequence = LoadSequenceEX(filex, False, retMessage, False)
							If tt.objTrackSequence IsNot Nothing Then
								' The counter is lowered again only after a nested load returns a
								' sequence.
								RecursiveCounter -= 1
							End If
						End If
					End If
				Next
				Return tmp
			End If
			Return Nothing
		Catch ex As Exception
			retMessage &= vbNewLine & " ERROR :" & ex.Message
			Return Nothing
		Finally
			doc = Nothing
		End Try
	End Function

	''' <summary>
	''' The result depends only on OpenStream: when it returns False, the caller receives Nothing.
	''' </summary>
	Private Shared Function LoadSequence_WDS_Type(File As FileInfo, ByRef retMessage As String) As TStreamSequence
		'read sequenceobject from wds stream file
		Dim tmp As New TStreamSequence
		Dim ok As Boolean = tmp.OpenStream(File)
		If Not ok Then Return Nothing
		Return tmp
	End Function

	''' <summary>
	''' Looks for a "fountain" node in the file. Both a missing node and any exception give Nothing,
	''' with no message.
	''' </summary>
	Public Shared Function LoadFountainObject(File As FileInfo) As TFountainObject
		Dim doc As New XmlDocument
		Try
			doc.Load(File.FullName)
			Dim n As XmlNode = GetNode(doc, "fountain")
			If n IsNot Nothing Then
				Dim tmp As New TFountainObject
				' The object built by ObjectFromXML replaces the fresh instance, which is why the
				' result is never that empty object.
				tmp = ObjectFromXML(n, 0)
				Return tmp
			End If
			Return Nothing
		Catch ex As Exception
			Return Nothing
		Finally
			doc = Nothing
		End Try
	End Function

#Region "message cue"

	''' <summary>
	''' Writes a "MessageCues_V1.0" root with one "Cue" child per cue, in list order, and overwrites
	''' the target file. Any exception gives False.
	''' </summary>
	Public Shared Function StoreListMessageCues(File As FileInfo, lstMsgCue As List(Of TMsgCue)) As Boolean
		Dim doc As New XmlDocument
		Try
			Dim root As XmlNode = CreateFirstNode(doc, "MessageCues_V1.0")
			For Each cue As TMsgCue In lstMsgCue
				Dim nc As XmlNode = AddNode(root, "Cue")
				MsgCueToXML(nc, cue)
			Next
			' The root is attached to the document only after all cues have been added under it.
			doc.AppendChild(root)
			'save file
			doc.Save(File.FullName)
			Return True
		Catch ex As Exception
			Return False
		Finally
			doc = Nothing
		End Try
	End Function

	''' <summary>
	''' Never returns Nothing. A missing file or a parse error gives an empty list, and an error
	''' partway through keeps the cues already read.
	''' </summary>
	Public Shared Function LoadListMessageCues(File As FileInfo) As List(Of TMsgCue)
		Dim tmpList As New List(Of TMsgCue)
		Dim doc As New XmlDocument
		If Not File.Exists Then Return tmpList
		Try
			doc.Load(File.FullName)
			Dim n As XmlNode = GetNode(doc, "MessageCues_V1.0")
			If n IsNot Nothing Then
				' Every child of the root is passed to MsgCueFromXML, whatever its element name.
				For Each c As XmlNode In n
					Dim cue As TMsgCue = MsgCueFromXML(c)
					tmpList.Add(cue)
				Next
			End If
			Return tmpList
		Catch ex As Exception
			Return tmpList
		Finally
			doc = Nothing
		End Try
	End Function

#End Region

#Region "XML-Functions"

	''' <summary>
	''' DayLightFromXML reads back the same six attribute names, so a name changed in one of the two
	''' methods must be changed in the other.
	''' </summary>
	Private Shared Sub DayLightToXML(n As XmlNode, vData As TProject)
		AddAttribute(n, "DayLight_Latitude", vData.DayLight_Latitude)
		AddAttribute(n, "DayLight_Longitude", vData.DayLight_Longitude)
		AddAttribute(n, "DayLight_VirtualMasterID", vData.DayLight_VirtualMasterID)

		AddAttribute(n, "DayLight_UseSummertime", vData.DayLight_UseSummertime)
		AddAttribute(n, "DayLight_SunriseOffset", vData.DayLight_SunriseOffset)
		AddAttribute(n, "DayLight_Enabled", vData.DayLight_Enabled)

	End Sub

	Private Shared Sub DayLightFromXML(n As XmlNode, vData As TProject)
		GetAttribute(n, "DayLight_Latitude", vData.DayLight_Latitude)
		GetAttribute(n, "DayLight_Longitude", vData.DayLight_Longitude)
		GetAttribute(n, "DayLight_VirtualMasterID", vData.DayLight_VirtualMasterID)

		GetAttribute(n, "DayLight_UseSummertime", vData.DayLight_UseSummertime)
		GetAttribute(n, "DayLight_SunriseOffset", vData.DayLight_SunriseOffset)
		GetAttribute(n, "DayLight_Enabled", vData.DayLight_Enabled)
	End Sub

	''' <summary>
	''' LastUpdate is set to the current time before it is written, so the saved file records when
	''' it was saved.
	''' </summary>
	Private Shared Sub ProjectToXml(n As XmlNode, vData As TProject)
		vData.ProjectProperties.LastUpdate = Now
		AddAttribute(n, "ProjectName", vData.ProjectProperties.ProjectName)
		AddAttribute(n, "PatchGUID", vData.PatchGUID)
		AddAttribute(n, "SerialNumber", vData.SerialNumber)
		AddAttribute(n, "Builder", vData.ProjectProperties.Builder)
		AddAttribute(n, "CreateDate", vData.ProjectProperties.CreateDate)
		AddAttribute(n, "LastUpdate", vData.ProjectProperties.LastUpdate)
		AddAttribute(n, "ProjectMain", vData.ProjectMain)
		AddAttribute(n, "Version", vData.ProjectProperties.Version)
		AddAttribute(n, "Revision", vData.ProjectProperties.Revision)
		AddAttribute(n, "Director", vData.ProjectProperties.Director)
		AddAttribute(n, "Producer", vData.ProjectProperties.Producer)
		AddAttribute(n, "Project_Country", vData.ProjectProperties.Project_Country)
		AddAttribute(n, "Project_OpeningDate", vData.ProjectProperties.Project_OpeningDate)
		AddAttribute(n, "Project_Manufacturer", vData.ProjectProperties.Project_Manufacturer)
		AddAttribute(n, "Project_Town", vData.ProjectProperties.Project_Town)
		AddAttribute(n, "Regie", vData.ProjectProperties.Regie)
		AddAttribute(n, "Designer3D", vData.ProjectProperties.Designer3D)
		AddAttribute(n, "PatchFixInfo", vData.PatchFixInfo)

		GetAttribute(n, "pp", vData.pp)

		AddAttribute(n, "ServerControl3DView", vData.ServerControl3DView)
		AddAttribute(n, "ServerControl3DViewIPAddress", vData.ServerControl3DViewIPAddress)
		AddAttribute(n, "DayLight_Latitude", vData.DayLight_Latitude)
		AddAttribute(n, "DayLight_Longitude", vData.DayLight_Longitude)
		AddAttribute(n, "DayLight_VirtualMasterID", vData.DayLight_VirtualMasterID)
		AddAttribute(n, "DayLight_UseSummertime", vData.DayLight_UseSummertime)
		AddAttribute(n, "DayLight_SunriseOffset", vData.DayLight_SunriseOffset)
		AddAttribute(n, "DayLight_Enabled", vData.DayLight_Enabled)

		AddAttribute(n, "FixturePatchType", vData.FixturePatchType)
		' The ScenePatchType attribute holds the text from GetTeamProjectString.
		AddAttribute(n, "ScenePatchType", vData.GetTeamProjectString)

		' All container nodes are created before anything is filled, so each one exists in the
		' output even when its collection is empty.
		Dim objects As XmlNode = AddNode(n, "objects")
		Dim layers As XmlNode = AddNode(n, "layers")
		Dim profiles As XmlNode = AddNode(n, "profiles")
		Dim groups As XmlNode = AddNode(n, "groups")
		Dim userfx As XmlNode = AddNode(n, "usereffects")
		Dim matrixplanes As XmlNode = AddNode(n, "matrixplanes")
		Dim panels As XmlNode = AddNode(n, "livepanels")
		Dim netreceiver As XmlNode = AddNode(n, "netreceiver")
		Dim aggs As XmlNode = AddNode(n, "aggnames")
		Dim backs As XmlNode = AddNode(n, "editorback")
		Dim texts As XmlNode = AddNode(n, "editortext")
		Dim vm As XmlNode = AddNode(n, "vmnames")
		Dim shapes As XmlNode = AddNode(n, "shape")
		Dim modules As XmlNode = AddNode(n, "modules")
		Dim wpsaggs As XmlNode = AddNode(n, "DRADATOAggregats")
		Dim cp As XmlNode = AddNode(n, "controlpage")

		' The patch list is walked twice. Ordinary objects go straight under "objects", and
		' TFixtureModul instances are then written one per "module" element under "modules".
		For Each vObject In vData.PatchObjectList
			If TypeOf (vObject) IsNot TFixtureModul Then
				ObjectToXML(objects, vObject, True)
			End If
		Next

		For Each vObject In vData.PatchObjectList
			If TypeOf (vObject) Is TFixtureModul Then
				Dim m As XmlNode = AddNode(modules, "module")
				FixtureToXML(m, CType(vObject, TFixtureModul))
			End If
		Next

		For Each layer As TLayer In vData.Layers
			Dim l As XmlNode = AddNode(layers, "layer")
			LayerToXML(l, layer)
		Next

		For Each profile As TProfile In vData.Profiles
			Dim p As XmlNode = AddNode(profiles, "profile")
			ProfileToXML(p, profile)
		Next

		For Each group As TGroup In vData.Groups
			Dim g As XmlNode = AddNode(groups, "group")
			GroupToXML(g, group)
		Next

		For Each effect As TUserEffect In vData.UserEffects
			Dim e As XmlNode = AddNode(userfx, "userfx")
			UserEffectToXML(e, effect)
		Next

		For Each p As TLivePanelPage In vData.LivePanels
			Dim lp As XmlNode = AddNode(panels, "panel")
			LivePanelToXML(lp, p)
		Next

		For Each rec As TNetReceiverConfig In vData.NetReceiver
			Dim r As XmlNode = AddNode(netreceiver, "receiver")
			NetConfigToXML(r, rec)
		Next

		For Each txt As TTextObject In vData.TextObjects
			Dim t As XmlNode = AddNode(texts, "textobject")
			TextObjectToXML(t, txt)
		Next

		' Always writes 256 virtual master names as attributes on "vmnames"; for example, channel
		' 7 is stored as attribute "VM7".
		For ch As Integer = 0 To 255
			Dim fn As String = "VM" & ch.ToString
			Dim t As String = vData.ChannelList.VirtualMasterName(ch)
			AddAttribute(vm, fn, t)
		Next

		For Each s As TShapesX In vData.Shapes
			Dim xs As XmlNode = AddNode(shapes, "shape")
			ShapeToXML(xs, s)
		Next

		For Each agg As TWPSOld In vData.DRADATOAggregats
			Dim ragg As XmlNode = AddNode(wpsaggs, "wpsagg")
			DRADATOAggregatToXML(ragg, agg)
		Next

		' The control page writes its own content into the "controlpage" node.
		vData.ControlPage.ToXML(cp)

		' The editor background is written last, into the "editorback" node.
		BackGroundInfoToXML(backs, vData.EditorBackground)
	End Sub

#End Region


#End Region

End Class
