Public Class TEngine
	''' <summary>
	''' Holds the current project; Project_New replaces it and Project_Dispose clears it, so it is
	''' Nothing until the first Project_New or Project_Load.
	''' </summary>
	Private _Project As TWPSProject
	''' <summary>
	''' The main loop only clocks while this is not Nothing, so it idles from construction until the
	''' first Project_New or Project_Load creates a fade engine.
	''' </summary>
	Private _FadeMath As TFadeMath
	Private _Chaser As TWPSChaser
	Private _ChannelList As New TWPSChannelList
	Private _OutputBuffer As New TOutputBuffer

	Public Property Network As TNetwork

#Region " Arbeitsthread "
	''' <summary>
	''' These flags are shared between the caller's thread and the two worker threads; the loops
	''' read them once per pass, so a change takes effect on the next pass.
	''' </summary>
	Private _ThreadIsRunning As Boolean = False
	Private _ThreadEnd As Boolean = False
	Private _ThreadPause As Boolean = False
	Private _SysTimer As Stopwatch
	''' <summary>
	''' Passes per second of the main loop, written by MainThreadLoop once per wall-clock second and
	''' read through FramesPerSecond.
	''' </summary>
	Private _FPS As Integer
#End Region

	Public Property AktLayer As TWPSLayer
	Public Property AktSequence As TEffect_Sequence

	Public Property DigitalInputs As New FennoZa.TWecsNodeConfig
	Public Property ConnectionToWECS_Active As Boolean = False

	''' <summary>
	''' The stopwatch starts before the threads so SYSTIME is valid on the first pass; the network
	''' is begun before the polling thread calls PollDevices on it.
	''' </summary>
	Public Sub New()
		_SysTimer = New Stopwatch
		_SysTimer.Start()

		Me.Network = New TNetwork(Me)
		Me.Network.Begin()

		Me.MainThread_Start()
	End Sub

	''' <summary>
	''' Signals both worker threads to stop before the project and channel list are released.
	''' </summary>
	Public Sub Dispose()
		Me.MainThread_End()

		_Project.Dispose()
		_Project = Nothing

		_FadeMath = Nothing

		_ChannelList.Dispose()
		_ChannelList = Nothing
	End Sub

#Region " Events "
	Public Event AfterSelectAggregats(sender As Object)
	Public Event RefreshAllViews(sender As Object)
	Public Event AggregatsDuplicate(sender As Object)

	Public Event CreateScene(sender As Object)
	Public Event UpdateScene(sender As Object)

	Public Event AfterEditScene(sender As Object, Scene As TEffect_Scene)

	Public Event AfterDropRdmDevice(sender As Object, mDEV As FennoZa.RDMDevice)

	Public Event AfterLoadProject(sender As Object)

	Public Event UserKeyDown(sender As Object, e As KeyEventArgs)

#Region " Damit die InvokeMember mit Raise_* nicht über den EventHandler geht "
	''' <summary>
	''' Walks each listed event's invocation list and unsubscribes every delegate, so a later
	''' Raise_* call reaches no handlers for those events.
	''' </summary>
	Sub RemoveEvents()
		If AfterSelectAggregatsEvent IsNot Nothing Then
			For Each d In AfterSelectAggregatsEvent.GetInvocationList
				RemoveHandler AfterSelectAggregats, d
			Next
		End If

		If RefreshAllViewsEvent IsNot Nothing Then
			For Each d In RefreshAllViewsEvent.GetInvocationList
				RemoveHandler RefreshAllViews, d
			Next
		End If

		If AggregatsDuplicateEvent IsNot Nothing Then
			For Each d In AggregatsDuplicateEvent.GetInvocationList
				RemoveHandler AggregatsDuplicate, d
			Next
		End If

		If CreateSceneEvent IsNot Nothing Then
			For Each d In CreateSceneEvent.GetInvocationList
				RemoveHandler CreateScene, d
			Next
		End If

		If AfterEditSceneEvent IsNot Nothing Then
			For Each d In AfterEditSceneEvent.GetInvocationList
				RemoveHandler AfterEditScene, d
			Next
		End If

		If AfterDropRdmDeviceEvent IsNot Nothing Then
			For Each d In AfterDropRdmDeviceEvent.GetInvocationList
				RemoveHandler AfterDropRdmDevice, d
			Next
		End If

		If AfterLoadProjectEvent IsNot Nothing Then
			For Each d In AfterLoadProjectEvent.GetInvocationList
				RemoveHandler AfterLoadProject, d
			Next
		End If

		If UserKeyDownEvent IsNot Nothing Then
			For Each d In UserKeyDownEvent.GetInvocationList
				RemoveHandler UserKeyDown, d
			Next
		End If
	End Sub

	Sub Raise_AfterSelect(Sender As Object)
		RaiseEvent AfterSelectAggregats(Sender)
	End Sub

	Sub Raise_RefreshAllViews(sender As Object)
		RaiseEvent RefreshAllViews(sender)
	End Sub

	Sub Raise_Aggregats_Duplicate(sender As Object)
		RaiseEvent AggregatsDuplicate(sender)
	End Sub

	Sub Raise_CreateScene(sender As Object)
		RaiseEvent CreateScene(sender)
	End Sub

	Sub Raise_UpdateScene(sender As Object)
		RaiseEvent UpdateScene(sender)
	End Sub

	Sub Raise_AfterEditScene(sender As Object, Scene As TEffect_Scene)
		RaiseEvent AfterEditScene(sender, Scene)
	End Sub

	Sub Raise_AfterDropRdmDevice(sender As Object, mDev As FennoZa.RDMDevice)
		RaiseEvent AfterDropRdmDevice(sender, mDev)
	End Sub

	Sub Raise_UserKeyDown(sender As Object, e As KeyEventArgs)
		RaiseEvent UserKeyDown(sender, e)
	End Sub
#End Region

#End Region

	''' <summary>
	''' Project_New replaces this instance, so a reference kept from before a new or loaded project
	''' points to the disposed list.
	''' </summary>
	ReadOnly Property CHANNELLIST As TWPSChannelList
		Get
			Return _ChannelList
		End Get
	End Property

	ReadOnly Property FADEMATH As TFadeMath
		Get
			Return _FadeMath
		End Get
	End Property

	ReadOnly Property CHASER As TWPSChaser
		Get
			Return _Chaser
		End Get
	End Property

	ReadOnly Property OUTPUTBUFFER As TOutputBuffer
		Get
			Return _OutputBuffer
		End Get
	End Property

	Public CurrentProjectPath As IO.DirectoryInfo

	Friend IsBlind As Boolean = False
	Public Sub SetBlindEnabled(v As Boolean)
		IsBlind = v
	End Sub

	''' <summary>
	''' Clears both Selected and HasFocus on every aggregate, then raises AfterSelect through ENGINE
	''' with the original sender.
	''' </summary>
	Public Sub DeSelectAll(Sender As Object)
		For Each agg In _Project.Aggregats
			agg.Selected = False
		Next
		ClearAggFocus()

		ENGINE.Raise_AfterSelect(Sender)
	End Sub

	Public Sub ClearAggFocus()
		For Each agg In _Project.Aggregats
			agg.HasFocus = False
		Next
	End Sub

	Public Function GetSelectedAggregatsOrderBySelection() As List(Of TWPSAggregat)
		Dim RetVal As New List(Of TWPSAggregat)
		For Each a In Me._Project.Aggregats
			If a.Selected Then RetVal.Add(a)
		Next

		' LINQ Order By is stable, so aggregates with equal SelectedIndex keep their project
		' order.
		Return (From q As TWPSAggregat In RetVal  _
				Order By q.SelectedIndex Ascending  _
				Select q).ToList
	End Function

	Public Function GetAllAggregats() As List(Of TWPSAggregat)
		Return _Project.Aggregats
	End Function

	Public Sub Effect_Execute(OnTime As Double, FX As TBaseEffect)
		' A fade setting of (0, 0) is passed when none is given; the overload below then decides
		' from its FadeToHome flag.
		Effect_Execute(OnTime, FX, New TEffectFadeSettings(0, 0))
	End Sub


	''' <summary>
	''' With FadeToHome off the effect is started as given; with it on, only scenes are handled and
	''' any other effect type starts nothing.
	''' </summary>
	Public Sub Effect_Execute(OnTime As Double, FX As TBaseEffect, OverwriteFade As TEffectFadeSettings)
		If OverwriteFade.FadeToHome = False Then
			Me._FadeMath.StartEffect(OnTime, FX, OverwriteFade)
		Else
			If (TypeOf FX Is TEffect_Scene) Then
				Dim stage2 As TEffect_Scene

				' The scene is cloned and given a new GUID so the original's end values stay
				' untouched and the fade engine treats the copy as a separate effect.
				stage2 = DirectCast(FX.Clone, TEffect_Scene)
				stage2.GUID = Guid.NewGuid.ToString
				For Each slotVal In stage2.Values
					Dim func As FennoZa.TFunction = Me._ChannelList.PFunction(slotVal.UID)
					If func IsNot Nothing Then
						' The target becomes the function's home value scaled by 0.003921569, e.g.
						' a Home of 255 gives about 1.0; slots whose UID has no function keep
						' their stored end value.
						slotVal.ValueEnd = (0.003921569 * func.Home)
					End If
				Next
				Me._FadeMath.StartEffect(OnTime, stage2, OverwriteFade)
			End If
		End If
	End Sub

	''' <summary>
	''' Rebuilds runtime links that XML does not store, in order: channel addresses, aggregate
	''' fixtures, preset images, sequence blocks, RDM devices, live-panel pictures, then
	''' AfterLoadProject.
	''' </summary>
	Public Sub ReorgAfterLoad(PathProject As IO.DirectoryInfo)
#Region " für jeden Slot die neue Adresse holen "
		' Each function's UID is registered against its fixture and parameter before
		' RestoreAddressList runs, because stored values refer to those IDs.
		For Each fixt In Me._ChannelList.ListPatchedFixtures
			For Each param As FennoZa.TParameter In fixt.Parameters
				For Each func As FennoZa.TFunction In param.Functions
					Me._ChannelList.SetInfo(func.UID, fixt, param, func)
				Next
			Next
		Next

		' Address-Liste serialisieren!        ...Da die ID's aus der Liste fest mit den Values verknüft sind!
		Me._ChannelList.RestoreAddressList()
#End Region

		' For each stored fixture GUID the first patched fixture with that GUID is added; a GUID
		' without a match is skipped.
		For Each agg In _Project.Aggregats
			For Each fguid In agg.FixtureGUIDs
				For Each f In _ChannelList.ListPatchedFixtures
					If f.FixGUID = fguid Then
						agg.TempListFixtures.Add(f)
						Exit For
					End If
				Next
			Next
		Next

		' Keeps the first patched fixture per FullFilename, so each fixture file is looked at once
		' however often it is patched.
		Dim listTempFixtures As New List(Of FennoZa.TFixture)
		For Each f In _ChannelList.ListPatchedFixtures
			Dim filename As String = f.FullFilename
			Dim BereitsImArray As Boolean = False
			For Each g In listTempFixtures
				If g.FullFilename = filename Then BereitsImArray = True : Exit For
			Next
			If Not BereitsImArray Then listTempFixtures.Add(f)
		Next

		Dim listOk As New List(Of FennoZa.TFixture)
		For Each g In listTempFixtures
			If InStr(g.FullFilename, "library", CompareMethod.Text) > 0 Then
				' Only a FullFilename containing "library" (in any case) is imported again; the
				' text after its first occurrence keeps its case and is appended to LibPath.
				Dim filenameshort() As String = Split(g.FullFilename, "library", -1, CompareMethod.Text)
				Dim path As String = My.Settings.LibPath & filenameshort(1)
				Dim newf As FennoZa.TFixture = FennoZa.FileIO.ImportFixture(New IO.FileInfo(path), 0)
				If newf IsNot Nothing Then listOk.Add(newf)
			End If
		Next


#Region " Bei den Presets, die Images initialisieren "
		' A preset with an image file gets its image from content; if that gives Nothing, the
		' generic image for its preset type is used.
		For Each f In _ChannelList.ListPatchedFixtures
			For Each param In f.Parameters
				For Each func In param.Functions
					For Each pre In func.Presets
						If pre.ImageFile <> "" Then
							pre.ContentImage = FennoZa.FileIO.Content.GetImage(pre.ImageFile, pre.ImageFile)
							If pre.ContentImage Is Nothing Then
								pre.ContentImage = FennoZa.FileIO.GetPresetTypeImage(pre.PresetType)
							End If
						End If
					Next
				Next
			Next
		Next
#End Region

		' Sequence blocks store only the GUID of their effect; each block is linked to the first
		' project effect with that GUID and is left unchanged if none matches.
		For Each eff In _Project.Effects
			If TypeOf eff Is TEffect_Sequence Then
				Dim Seq As TEffect_Sequence = DirectCast(eff, TEffect_Sequence)
				For Each tb In Seq.Blocks
					Dim egid As String = tb.EffectGUID
					For Each e In _Project.Effects
						If e.GUID = egid Then
							tb.Effect = e
							Exit For
						End If
					Next
				Next
			End If
		Next

#Region " Die RDM-Geräte mit den Aggregaten verdrahten "
		' A device with an empty ConnectedFixtureGUID is skipped; otherwise, within each
		' aggregate, the first fixture whose FixGUID matches gets its device list replaced by this
		' one device.
		For Each mDev In _Project.RDMDevices
			For Each agg In _Project.Aggregats
				For Each f In agg.TempListFixtures
					If mDev.ConnectedFixtureGUID <> "" Then
						If (mDev.ConnectedFixtureGUID = f.FixGUID) Then
							f.RDM_Devices.Clear()
							f.RDM_Devices.Add(mDev)
							Exit For
						End If
					End If
				Next
			Next
		Next
#End Region

		For Each LivePanelControl In _Project.LivePanelControls
			If TypeOf LivePanelControl Is TLivePanelPicture Then
				Dim tLi As TLivePanelPicture = DirectCast(LivePanelControl, TLivePanelPicture)

				' Only the file name of the stored path is used, and the picture is looked up in
				' the project folder, so projects keep working after being moved.
				Dim OldFile As New IO.FileInfo(tLi.PictureFilename)
				Try


					Dim NewFile As New IO.FileInfo(IO.Path.Combine(PathProject.FullName, OldFile.Name))
					If NewFile.Exists Then
						' The loaded image is cloned and then disposed, so only the clone is kept
						' as the control's background.
						Dim img As Image = Image.FromFile(NewFile.FullName)
						Dim newimg As Image = DirectCast(img.Clone(), Image)
						img.Dispose()
						img = Nothing

						tLi.VisibleObject.BackgroundImage = newimg
					End If
				Catch ex As Exception

				End Try
			End If
		Next

		RaiseEvent AfterLoadProject(Me)
	End Sub

	Public Sub ReloadBackgroundImage(ProjectPath As IO.DirectoryInfo)
		' The stored file name is resolved under ProjectPath; an empty name or a missing file
		' leaves the current image in place.
		If _Project.Backgroundimage_Filename <> "" Then
			Dim file As New IO.FileInfo(IO.Path.Combine(ProjectPath.FullName, _Project.Backgroundimage_Filename))
			If file.Exists Then
				_Project.BackgroundImage = Nothing
				_Project.BackgroundImage = Image.FromFile(file.FullName)
			End If
		End If
	End Sub

#Region " Arbeitsthread "
	ReadOnly Property SYSTIME As Double
		Get
			' Seconds since construction with millisecond resolution, e.g. 1500 ms gives 1.5; used
			' as the clock for sequences and fade math.
			Return _SysTimer.ElapsedMilliseconds / 1000
		End Get
	End Property

	''' <summary>
	''' Starts the clock loop, about every 25 ms, and the device poll, about every second, both as
	''' background threads.
	''' </summary>
	Private Sub MainThread_Start()
		If _ThreadIsRunning Then Exit Sub

		_ThreadEnd = False
		_ThreadPause = False

		Dim t As New Threading.Thread(AddressOf Me.MainThreadLoop)
		t.IsBackground = True
		t.Name = "MainThread"
		t.Start()

		Dim t2 As New Threading.Thread(AddressOf Me.PollThread)
		t2.IsBackground = True
		t2.Name = "Polling"
		t2.Start()
	End Sub

	Public Sub MainThread_Pause(vData As Boolean)
		If (vData) Then
			_ThreadPause = True
			' Waits 50 ms, two main-loop sleep periods, so a pass already running has time to
			' finish before the caller replaces fade or project objects.
			Threading.Thread.Sleep(50)
		Else
			_ThreadPause = False
		End If
	End Sub

	Private Sub MainThread_End()
		' Pausing first stops clocking; the end flag then makes each loop exit after its current
		' pass or poll.
		MainThread_Pause(True)
		_ThreadEnd = True
	End Sub

	Private Sub MainThreadLoop()
		Dim FPS As Integer = 0
		Dim iSeconds As Integer = 0

		_ThreadIsRunning = True

		Do
			' The sequence is read once into a local so the whole pass uses the same instance even
			' if AktSequence is changed from another thread.
			If (_ThreadPause = False) And (_FadeMath IsNot Nothing) Then
				' A playing sequence starts its blocks' effects before the fade math computes them.
				Dim seq As TEffect_Sequence = AktSequence
				If seq IsNot Nothing Then seq.Clock(SYSTIME)
				_FadeMath.Clock(SYSTIME, False)
			End If

			If _ThreadEnd Then Exit Do

			' FPS / Iterations/Sekunde ermitteln
			FPS += 1
			' Passes are counted until the wall-clock second changes; with a 25 ms sleep per pass
			' this is at most about 40.
			If iSeconds <> Now.Second Then
				iSeconds = Now.Second

				_FPS = FPS

				FPS = 0
			End If

			Threading.Thread.Sleep(25)

		Loop

		_ThreadIsRunning = False
		_ThreadPause = False
	End Sub

	Private Sub PollThread()
		Do
			' Polls before checking the end flag, so one last poll can run after MainThread_End.
			Me.Network.PollDevices()

			If _ThreadEnd Then Exit Do
			Threading.Thread.Sleep(1000)
		Loop
	End Sub
#End Region

	ReadOnly Property FramesPerSecond As Integer
		Get
			Return _FPS
		End Get
	End Property

	''' <summary>
	''' Writes the project first, then one FixtureDescriptions entry per patched fixture, the layout
	''' Project_Load reads back.
	''' </summary>
	Public Sub Project_Save(n As Xml.XmlNode)
		Me._Project.ToXML(n)

		' Fixture Descriptions wegspeichern
		Dim nodesDescr As Xml.XmlNode = FennoZa.xmlio.AddNode(n, "FixtureDescriptions")

		For Each f In _ChannelList.ListPatchedFixtures
			Dim nsub As Xml.XmlNode = FennoZa.xmlio.AddNode(nodesDescr, "entry")

			FennoZa.FileIO.ObjectToXML(nsub, f, False)
		Next
	End Sub

	Public Function Project_Load(n As Xml.XmlNode) As TWPSProject
		' Project_New pauses and resumes the loop itself, so the loop is paused again here while
		' the project and fixtures are filled.
		Me.Project_New()
		Me.MainThread_Pause(True)

		Me._Project.FromXml(n)

		' Fixture Descriptions einlesen
		Dim nodesDescr As Xml.XmlNode = FennoZa.xmlio.GetNode(n, "FixtureDescriptions")
		If nodesDescr Is Nothing = False Then
			' Entries that do not deserialize to a fixture are skipped; ReorgAfterLoad later reads
			' the fixtures and project filled here.
			For Each subN As Xml.XmlNode In nodesDescr
				Dim f As New FennoZa.TFixture
				f = DirectCast(FennoZa.FileIO.ObjectFromXML(subN, 0), FennoZa.TFixture)
				If f IsNot Nothing Then
					Me._ChannelList.ListPatchedFixtures.Add(f)
				End If
			Next
		End If

		Me.AktLayer = Nothing
		Me.MainThread_Pause(False)
		Return Me._Project
	End Function

	''' <summary>
	''' Pausing keeps the loop from clocking while the fade engine, chaser, channel list and project
	''' are replaced.
	''' </summary>
	Public Function Project_New() As TWPSProject
		Me.MainThread_Pause(True)

		Me.Project_Dispose()

		Me._Project = New TWPSProject
		Me._FadeMath = New TFadeMath(Me)
		Me._Chaser = New TWPSChaser(Me)
		Me._ChannelList = New TWPSChannelList

		' A project always starts with at least one layer; when none exists a layer named Main is
		' created and made current.
		If Me._Project.Layer.Count <= 0 Then
			Dim layer1 As New TWPSLayer
			layer1.Name = "Main"
			Me._Project.Layer.Add(layer1)
			Me.AktLayer = layer1
		End If

		Me.MainThread_Pause(False)
		Return Me._Project
	End Function

	Private Sub Project_Dispose()
		' References are cleared before disposing, so the main loop sees no fade engine and skips
		' its work.
		Me._FadeMath = Nothing
		Me._Chaser = Nothing
		Me.AktSequence = Nothing
		Me.AktLayer = Nothing

		If (Not Me._ChannelList Is Nothing) Then
			Me._ChannelList.Dispose()
		End If
		If (Not Me._Project Is Nothing) Then
			Me._Project.Dispose()
		End If

		Me._Project = Nothing
		Me._ChannelList = Nothing

	End Sub

End Class
