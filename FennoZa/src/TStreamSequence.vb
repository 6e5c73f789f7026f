' Plays a stream show file as a sequence through a TWDS_StreamPlayer for the channel data and an
' optional BassAudioStream for its soundtrack. OpenStream copies the show's metadata and loads the
' audio. PlaySequence fixes the time reference in _MFCStartTime and _SongPosition, from which each
' Clock derives the song position via GetSequenceTime. While playing, Clock starts the audio at
' its start time and copies the player's channel changes into FadeMath.memWDSStreamBuffer.
Imports System.IO
Imports VB = Microsoft.VisualBasic

Public Class TStreamSequence
	Inherits TBaseSequence

	Private WDSPlayer As New TWDS_StreamPlayer

	Private StreamIsLoading As Boolean = False

	Private RealSongPosition As Double


	Private _MFCStartTime As Double
	Private _SongPosition As Double



	Private _RealSongPosition As Double

	Private _InternalSequencesSongposition As Double
	Private _InternalSequencesOffset As Double


	Public Function OpenStream(ByVal wdsFile As FileInfo) As Boolean


		' Every play, pause and stop call does nothing while this is False, though the metadata
		' below is still copied from the player.
		StreamIsLoading = WDSPlayer.OpenStream(wdsFile)
		SequenceLenght = TimeCode.ToSeconds(WDSPlayer.ShowLength)
		Name = WDSPlayer.ShowName
		Timecode_Offset = WDSPlayer.TimeCodeOffset.ToTimeCodeString
		SMPTE_Offset = TimeCode.ToSeconds(WDSPlayer.TimeCodeOffset)
		GUID = wdsFile.Name
		SMPTE_Duration = 25

		If WDSPlayer.AudioFile <> "" And WDSPlayer.AudioSupported Then

			Dim o_File As New FileInfo(IO.Path.Combine(wdsFile.DirectoryName, WDSPlayer.AudioFile))
			If o_File.Exists = False Then
				Dim ioDir As New DirectoryInfo(wdsFile.DirectoryName)
				Dim f As FileInfo
				' When the named audio file is missing, the first file in the folder whose name
				' contains that name is used, e.g. show.mp3 matching 01_show.mp3; if none matches,
				' the missing path is loaded anyway.
				For Each f In ioDir.GetFiles
					If InStr(f.Name, o_File.Name) > 0 Then
						o_File = f
						Exit For
					End If
				Next
			End If
			Dim strFile As String = o_File.FullName

			LoadAudio(strFile)

		End If
		Return StreamIsLoading
	End Function
	Dim objAudio As BassAudioStream
	Private Sub LoadAudio(ByVal File As String)
		If objAudio IsNot Nothing Then
			objAudio.Dispose()
			objAudio = Nothing
		End If
		objAudio = New BassAudioStream
		objAudio.LoadFromFile(New System.IO.FileInfo(File), True)

	End Sub

	Public Overrides Sub PlaySequence(ByVal MFCTime As Double, ByVal SongPosition As Double, ByVal ChannelInfo As TChannelList, ByVal UsePreviouseTime As Boolean)
		If StreamIsLoading = False Then Exit Sub
		Dim LocalMFCTime As Double

		LocalMFCTime = MFCTime

		' Internal sync takes this moment's clock and song position as the reference
		' GetSequenceTime measures from; external sync takes the position from ExternalTime minus
		' the SMPTE offset.
		If SyncFromExtern = False Then
			_MFCStartTime = LocalMFCTime
			_SongPosition = SongPosition
		Else
			_SongPosition = ExternalTime - SMPTE_Offset
			If ExternalTime = 171798688 Then
				_SongPosition = 0
			End If
			_MFCStartTime = 0
			LocalMFCTime = 0
		End If

		WDSPlayer.AudioDistanceMeter = AudioDistanceInMeter
		WDSPlayer.Play(_SongPosition)

		_PlayState = TSequencePlayingState.PS_Play

		Raise_Sequence_Played()

	End Sub

	Public Overrides Sub PauseSequence()
		If StreamIsLoading = False Then Exit Sub
		WDSPlayer.Pause()
		_PlayState = TSequencePlayingState.PS_Pause

		Raise_Sequence_Paused()

	End Sub

	Public Overrides Sub StopSequence(ByVal MFCTime As Double, ByVal ChannelInfo As TChannelList, ByVal FadeMath As TFadeMath, ByVal HoldTracking As Boolean)
		If StreamIsLoading = False Then Exit Sub
		If _PlayState = TSequencePlayingState.PS_Stop Then Exit Sub
		WDSPlayer.Stop()
		_PlayState = TSequencePlayingState.PS_Stop

		Raise_Sequence_Stopped()

	End Sub

	Public Overrides Sub Dispose()

		_PlayState = TSequencePlayingState.PS_Stop
		Raise_Sequence_Stopped()
		WDSPlayer.Stop()
		WDSPlayer.Dispose()
		WDSPlayer = Nothing
		If objAudio IsNot Nothing Then
			objAudio.StopSong()
			objAudio.Dispose()
			objAudio = Nothing
		End If

	End Sub

	''' <summary>
	''' Reads the position Clock last computed; setting it does not move the player, and the next
	''' Clock overwrites it.
	''' </summary>
	Public Overrides Property SongPosition() As Double
		Get

			Return _RealSongPosition
		End Get
		Set(ByVal Value As Double)
			_RealSongPosition = Value
		End Set
	End Property

	Public Overrides Sub Clock(ByVal MFCTime As Double, ByVal FadeMath As TFadeMath, ByVal ChannelInfo As TChannelList)


		If _PlayState = TSequencePlayingState.PS_Play Then
			FadeMath.wdsInPlaying = True
		Else
			' While not playing, the buffer is replaced with a zeroed 65536-byte array on
			' every clock, and any audio that has not stopped is stopped. It stays loaded, so a
			' later play starts it again.
			FadeMath.memWDSStreamBuffer = New Byte(65535) {}
			FadeMath.wdsInPlaying = False

			If (objAudio IsNot Nothing) AndAlso objAudio.SongState <> BassAudioStream.SongPlayState.Song_Stop Then
				objAudio.StopSong()
			End If

		End If

		If _PlayState <> TSequencePlayingState.PS_Play Then Exit Sub

		Dim SequenzTime As Double = GetSequenceTime(MFCTime)

		' Sound travels about 343 m/s, so the audio distance adds run time past the sequence end,
		' e.g. 34.3 m adds 0.1 s before the sequence stops or loops.
		Dim AudioDelay As Double = (AudioDistanceInMeter / 343)
		If SequenzTime < 0 Then
			Exit Sub
		End If

		If SequenzTime > (SequenceLenght + AudioDelay) Then

			' A looping live-panel start stops and plays again from song position 0; otherwise
			' only a sequence that is not a child stops, and a child keeps clocking past its end.
			If StartByLivepanel = True And EndlessLoop = True Then
				StopSequence(MFCTime, ChannelInfo, FadeMath, False)
				PlaySequence(MFCTime, 0, ChannelInfo, False)
				Exit Sub
			Else

				If (IsChildSequence = False) Then
					StopSequence(MFCTime, ChannelInfo, FadeMath, False)
					Exit Sub
				End If

			End If
		End If


		_RealSongPosition = SequenzTime
		_InternalSequencesSongposition = 0.0
		_InternalSequencesOffset = 0.0
		' Audio is started only once the position reaches the player's audio start time and only
		' if it is not already playing; the volume is refreshed on every clock.
		If _RealSongPosition >= WDSPlayer.AudioStartTime Then
			If objAudio IsNot Nothing Then

				If objAudio.SongState <> BassAudioStream.SongPlayState.Song_Play Then
					objAudio.PlaySong(WDSPlayer.AudioVolume)
				End If

			End If
		End If
		If objAudio IsNot Nothing Then
			objAudio.AudioVolumen = CInt(WDSPlayer.AudioVolume)
		End If
		Dim SB() As Byte = WDSPlayer.Clock(_RealSongPosition)
		If SB Is Nothing Then Exit Sub

		Dim iIndex As New Int16
		Dim b As Byte
		' SB holds 3-byte entries: an Int16 buffer index, then the channel value, so on a
		' little-endian machine bytes 5, 0, 200 set buffer(5) to 200; its length is expected to be
		' a multiple of 3.
		For i As Integer = 0 To SB.Count - 1 Step 3

			iIndex = BitConverter.ToInt16(SB, i)
			b = SB(i + 2)

			FadeMath.memWDSStreamBuffer(iIndex) = b

		Next i


	End Sub


	''' <summary>
	''' Scales each VU meter by 100 and clamps it to 0..100, e.g. 0.42 gives 42; both stay 0 without
	''' loaded audio.
	''' </summary>
	Public Overrides Sub GetAudio_VUPegel(ByRef LeftPercent As Single, ByRef RightPercent As Single)
		Dim I As Integer


		Dim vL As Single = 0
		Dim vR As Single = 0

		For I = 0 To 0

			If Me.objAudio IsNot Nothing Then

				vL += (Me.objAudio.VU_Meter_Left * 100)
				vR += (Me.objAudio.VU_Meter_Right * 100)

			End If
		Next I

		LeftPercent = vL
		RightPercent = vR

		If LeftPercent > 100 Then LeftPercent = 100
		If RightPercent > 100 Then RightPercent = 100
		If LeftPercent < 0 Then LeftPercent = 0
		If RightPercent < 0 Then RightPercent = 0


	End Sub


	''' <summary>
	''' Both internal-sequence values are only ever set to 0 in this class.
	''' </summary>
	Public Overrides ReadOnly Property InternalSequencesSongposition() As Double
		Get
			Return _InternalSequencesSongposition

		End Get
	End Property

	Public Overrides ReadOnly Property InternalSequencesTimecodeOffset() As Double
		Get
			Return _InternalSequencesOffset
		End Get
	End Property

	''' <summary>
	''' Shallow copy: the clone shares this instance's player and audio objects.
	''' </summary>
	Public Overrides Function Clone() As Object

		Return Me.MemberwiseClone()
	End Function

	''' <summary>
	''' Example with internal sync: MFCTime 105, _MFCStartTime 100 and _SongPosition 20 give 25
	''' seconds; external sync and an ExternalTime of 171798688 override this.
	''' </summary>
	Private Function GetSequenceTime(ByVal MFCTime As Double) As Double

		Dim iT As Double = MFCTime - _MFCStartTime + _SongPosition
		If SyncFromExtern Then
			iT = ExternalTime - SMPTE_Offset
		End If

		If ExternalTime = 171798688 Then
			iT = 0
		End If
		Return iT
	End Function

End Class
