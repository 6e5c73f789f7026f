' Replacement (stand-in) for Un4seen Bass.Net's WMA add-on (BassWma). This replacement has no
' Windows Media decoder, so opening a WMA stream fails (handle 0) for every file, as the real
' call does for a file it cannot open; callers then go without the file.
Namespace Un4seen.Bass.AddOn.Wma

    Public NotInheritable Class BassWma

        Private Sub New()
        End Sub

        ''' <summary>No WMA codec is available here: returns 0 (failure).</summary>
        Public Shared Function BASS_WMA_StreamCreateFile(file As String, offset As Long, length As Long, flags As BASSFlag) As Integer
            Return 0
        End Function
    End Class

End Namespace
