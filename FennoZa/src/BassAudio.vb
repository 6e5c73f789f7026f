' Wraps the global BASS audio state. Initialize opens the default output device at 44100 Hz and
' Dispose releases it. The two volume methods convert between a 0–100 scale and BASS's 0–1 master
' volume.
Imports Un4seen.Bass
Imports Un4seen.BassWasapi
Imports Un4seen.Bass.AddOn.Wma
Public Class BassAudio

    Public Shared Function Initialize(appHwnd As IntPtr) As Boolean
        'Initialisierung der Bass.dll
        Un4seen.Bass.BassNet.Registration("YOUR_BASS_REGISTRATION_EMAIL", "YOUR_BASS_REGISTRATION_KEY")
        ' Device -1 picks the system default output; a False result lets the caller stop before
        ' any stream is created.
        If (Not Un4seen.Bass.Bass.BASS_Init(-1, 44100, BASSInit.BASS_DEVICE_DEFAULT, appHwnd)) Then
            Return False
        End If
        Return True
    End Function

    Public Shared Sub SetMasterVolumen(Volumen As Single)
        ' Example: 75 becomes 0.75, while 150 is clamped to 1.0 and -5 to 0.
        Dim Vol As Single = 0.01 * Volumen
        If Vol < 0.0F Then Vol = 0.0F
        If Vol > 1.0F Then Vol = 1.0F
        Un4seen.Bass.Bass.BASS_SetVolume(Vol)
    End Sub

    Public Shared Function GetMasterVolumen() As Single
        Dim Vol As Single = Un4seen.Bass.Bass.BASS_GetVolume
        If Vol < 0.0F Then Vol = 0.0F
        If Vol > 1.0F Then Vol = 1.0F
        Return Vol * 100.0F
    End Function

    Public Shared Sub Dispose()
        Un4seen.Bass.Bass.BASS_Free()
    End Sub
End Class
