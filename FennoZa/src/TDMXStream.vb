' Records and plays back a file of fixed-size DMX records at 25 frames per second, each record an
' 8-byte frame number followed by channel bytes. Recording runs BeginRecord, then WriteData per
' frame, then EndRecord. Playback runs BeginPlay, then repeated GetFrame calls, then EndPlay, all
' through the one FStream field. The trim methods open the file for playback, locate a cut frame
' with FindPositionInStream and rewrite the file through a temporary copy.
Imports System.IO
Public Class TDMXStream

	''' <summary>
	''' One record is 521 bytes: the Int64 frame number in BitConverter byte order, then 513 channel
	''' bytes; every reader steps through the file in exactly this size.
	''' </summary>
	Const NumBytes As Integer = 512 + 8 + 1  '(Frame = Int64 + Byte(uv(512) ) 

	Dim FStream As System.IO.Stream = Nothing
	Dim LastPosition As Long = 0
	Dim LastDMXData() As Byte
	''' <summary>
	''' Set while FindPositionInStream or GetFrame is reading FStream; a second caller arriving
	''' meanwhile gets -1 or the last frame instead of moving the stream position.
	''' </summary>
	Dim LOCK As Boolean = False
	Dim MustEnd As Boolean = False

	Public CHECK_ISPLAYING As Boolean

	Public Sub New()


	End Sub

	Public Sub BeginRecord(ByVal Filename As FileInfo)
		If FStream IsNot Nothing Then
			FStream.Close()
			FStream = Nothing
		End If
		Dim strFilename As String = Filename.ToString
		FStream = New System.IO.FileStream(strFilename, IO.FileMode.CreateNew)

	End Sub

	Public Sub EndRecord()
		If FStream IsNot Nothing Then
			FStream.Close()
		End If
		FStream = Nothing
	End Sub


	''' <summary>
	''' Writes the frame number followed by mData as one record; since readers step in 521-byte
	''' records, mData must be 513 bytes long to keep later records aligned. Nothing is written
	''' without an open recording, and any write error is swallowed.
	''' </summary>
	Public Sub WriteData(ByVal FrameNumber As Long, ByVal mData() As Byte)

		Try


			If (mData IsNot Nothing) Then
				Dim ls As New List(Of Byte)
				ls.AddRange(BitConverter.GetBytes(FrameNumber))
				ls.AddRange(mData)
				Dim DmxData As Byte() = ls.ToArray
				If FStream IsNot Nothing Then
					FStream.Write(DmxData, 0, DmxData.Length)
				End If

			End If


		Catch ex As Exception

		End Try
	End Sub


	Public Function LeftTrimStream(ByVal Filename As FileInfo, ByVal OnTime As Double) As Boolean

		Try

			Dim f_temp As String = IO.Path.Combine(Filename.DirectoryName, "TempStream.dat")

			' Seconds become a whole frame count at 25 fps, e.g. OnTime 2.5 gives Int(62.5) = 62.
			Dim offsetFrame As Long = Int(OnTime * 25)

			BeginPlay(Filename, OnTime)
			Dim bolSuccess As Boolean = False
			' Byte offset of the first record at or after the cut frame; -1 means nothing to keep,
			' and the file is left untouched.
			Dim PosInFile As Long = FindPositionInStream(Int(OnTime * 25))
			If PosInFile > -1 Then
				' CreateNew throws if a TempStream.dat is already in the folder, which the catch
				' turns into a False result.
				Dim str As IO.Stream = New System.IO.FileStream(f_temp, IO.FileMode.CreateNew)


				FStream.Position = PosInFile
				str.Position = 0

				Dim b() As Byte
				Dim i As Long
				For i = PosInFile To FStream.Length - 1 Step NumBytes

					Dim mData() As Byte = New Byte(NumBytes - 1) {}
					FStream.Position = i
					FStream.Read(mData, 0, mData.Length)
					Dim Frame As Long = BitConverter.ToInt64(mData, 0)
					' Frame numbers are shifted so the kept part starts near zero, e.g. frame 70
					' with a cut at 62 becomes 8.
					Dim neueFrame As Long = Frame - offsetFrame
					b = BitConverter.GetBytes(neueFrame)
					mData(0) = b(0)
					mData(1) = b(1)
					mData(2) = b(2)
					mData(3) = b(3)
					mData(4) = b(4)
					mData(5) = b(5)
					mData(6) = b(6)
					mData(7) = b(7)

					str.Write(mData, 0, mData.Length)

				Next i

				str.Close()
				bolSuccess = True

			End If

			EndPlay()

			If bolSuccess Then
				Filename.Delete()
				FileSystem.Rename(f_temp, Filename.ToString)
			End If
			LeftTrimStream = bolSuccess

		Catch ex As Exception

			Return False
		End Try
	End Function

	Public Function RightTrimStream(ByVal Filename As FileInfo, ByVal OnTime As Double) As Boolean

		Try


			Dim f_temp As String = IO.Path.Combine(Filename.DirectoryName, "TempStream.dat")

			Dim offsetFrame As Long = Int(OnTime * 25)

			BeginPlay(Filename, OnTime)
			Dim bolSuccess As Boolean = False
			Dim PosInFile As Long = FindPositionInStream(Int(OnTime * 25))
			If PosInFile > -1 Then
				Dim str As IO.Stream = New System.IO.FileStream(f_temp, IO.FileMode.CreateNew)


				FStream.Position = PosInFile
				str.Position = 0

				Dim i As Long
				' PosInFile is a multiple of 521, so the record found at the cut is copied too;
				' frame numbers are kept as they are.
				For i = 0 To PosInFile Step NumBytes

					Dim mData() As Byte = New Byte(NumBytes - 1) {}
					FStream.Position = i
					FStream.Read(mData, 0, mData.Length)

					str.Write(mData, 0, mData.Length)

				Next i

				str.Close()
				bolSuccess = True

			End If

			EndPlay()

			If bolSuccess Then
				Filename.Delete()
				FileSystem.Rename(f_temp, Filename.ToString)
			End If
			RightTrimStream = bolSuccess

		Catch ex As Exception

			Return False
		End Try
	End Function



	Public Sub BeginPlay(ByVal Filename As FileInfo, ByVal OnTime As Double)
		' Raises MustEnd so a GetFrame still running on another thread leaves its loop, and gives
		' it 100 ms to do so before the stream is replaced.
		If LOCK Then
			MustEnd = True
			System.Threading.Thread.Sleep(100)
		End If

		If FStream IsNot Nothing Then
			EndPlay()
		End If

		Dim strFilename As String = Filename.ToString
		FStream = New System.IO.FileStream(strFilename, IO.FileMode.Open)

		' A start past the last record gives -1, and GetFrame then steps from the first record.
		LastPosition = Math.Max(0, FindPositionInStream(Int(OnTime * 25)))
		LastDMXData = Nothing
		MustEnd = False
	End Sub

	Public Sub EndPlay()
		If LOCK Then
			MustEnd = True
			System.Threading.Thread.Sleep(100)
		End If

		If FStream IsNot Nothing Then
			FStream.Close()
		End If
		FStream = Nothing
	End Sub

	''' <summary>
	''' Linear scan from offset 0 that returns the offset of the first record whose frame is &gt;=
	''' Frame, e.g. frames 0 to 3 and Frame 3 give 3 * 521 = 1563; returns -1 when locked, unopened
	''' or failing.
	''' </summary>
	Private Function FindPositionInStream(ByVal Frame As Long) As Long
		If LOCK Then Return -1
		Try

			LOCK = True
			If FStream IsNot Nothing Then

				Dim i As Long = 0


				Do

					If i < 0 Or i >= FStream.Length - NumBytes Then
						Return -1
					Else
						Dim mData() As Byte = New Byte(NumBytes - 1) {}
						FStream.Position = i
						FStream.Read(mData, 0, mData.Length)
						Dim FrameNow As Long = BitConverter.ToInt64(mData, 0)
						If FrameNow < Frame Then
							i += NumBytes
						Else
							Return i
						End If

					End If
				Loop
			Else
				Return -1
			End If

		Catch ex As Exception
			Return -1
		Finally
			LOCK = False
		End Try
	End Function

	''' <summary>
	''' Walks LastPosition one record at a time from where the previous call left it toward
	''' FrameNumber, and returns the 513 channel bytes on an exact match; a locked, unopened or
	''' ended stream returns LastDMXData instead.
	''' </summary>
	Public Function GetFrame(ByVal FrameNumber As Long) As Byte()

		If LOCK Then Return LastDMXData


		If FrameNumber < 0 Then
			Return Nothing
		End If

		LOCK = True


		Try

			If FStream Is Nothing Then
				Return LastDMXData
			Else


				Dim ok As Boolean
				Dim DmxFrame As Long
				Dim VorRückUndSpringen As Boolean = False
				Dim RückVorUndSpringen As Boolean = False
				Do
					ok = False
					Dim mData() As Byte = New Byte(NumBytes - 1) {}
					If MustEnd Then
						Return LastDMXData
					End If

					If FStream IsNot Nothing Then
						If LastPosition + mData.Length > FStream.Length Then
							Return LastDMXData
						End If

						If LastPosition >= 0 And LastPosition < FStream.Length - (NumBytes - 1) Then
							FStream.Position = LastPosition
							FStream.Read(mData, 0, mData.Length)
						End If
					End If

					If mData Is Nothing Then
						Return Nothing
					End If

					DmxFrame = BitConverter.ToInt64(mData, 0)

					If DmxFrame < FrameNumber Then
						LastPosition += NumBytes
						ok = True
						VorRückUndSpringen = True
					End If

					If DmxFrame > FrameNumber Then
						LastPosition -= NumBytes
						ok = True

						RückVorUndSpringen = True
					End If


					If DmxFrame = FrameNumber Then

						Dim L As New List(Of Byte)
						L.AddRange(mData)
						Dim RestList As List(Of Byte) = L.GetRange(8, L.Count - 8)
						LastDMXData = L.GetRange(8, L.Count - 8).ToArray
						CHECK_ISPLAYING = True
						Return LastDMXData

					End If

					' Having stepped both ways means the frame is missing, e.g. records 10 and 12
					' with FrameNumber 11: forward past 10, back from 12, then stop and return the
					' previous frame's data.
					If VorRückUndSpringen And RückVorUndSpringen Then
						ok = False
					End If

				Loop Until Not ok
				Return LastDMXData
			End If
		Catch ex As Exception
			Return LastDMXData

		Finally
			LOCK = False
			MustEnd = False
		End Try
	End Function

End Class
