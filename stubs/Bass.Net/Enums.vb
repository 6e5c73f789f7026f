' Replacement (stand-in) for Un4seen Bass.Net: the enumerations the callers use
' (BASSInit, BASSFlag, BASSMode, BASSActive, BASSAttribute).
Namespace Un4seen.Bass

    <Flags>
    Public Enum BASSInit As Integer
        ''' <summary>
        ''' Only the default is defined; Bass.Net's BASSInit also has device option flags.
        ''' </summary>
        BASS_DEVICE_DEFAULT = 0
    End Enum

    <Flags>
    Public Enum BASSFlag As Integer
        BASS_DEFAULT = 0
        BASS_MUSIC_RAMPS = &H200
        BASS_MUSIC_POSRESET = &H8000
        BASS_STREAM_PRESCAN = &H20000
        BASS_MUSIC_PRESCAN = &H20000
        BASS_STREAM_DECODE = &H200000
        BASS_MUSIC_DECODE = &H200000
    End Enum

    Public Enum BASSMode As Integer
        BASS_POS_BYTES = 0
    End Enum

    Public Enum BASSActive As Integer
        BASS_ACTIVE_STOPPED = 0
        BASS_ACTIVE_PLAYING = 1
        BASS_ACTIVE_STALLED = 2
        BASS_ACTIVE_PAUSED = 3
    End Enum

    Public Enum BASSAttribute As Integer
        BASS_ATTRIB_VOL = 2
    End Enum

End Namespace
