' Stores a waveform as one Single per whole degree from 0 to 360 (361 samples, meant to lie in
' -1..1), read and written through the default indexer. The samples round-trip through a
' colon-separated string and are plotted into a thumbnail. Shared factories fill them with sine,
' cosine, rectangle and saw shapes.
Imports System.Drawing.Drawing2D
Public Class TUserEffect

    Private mFX(360) As Single

    Public Property GUID as String =System.Guid.NewGuid.ToString
    Public Property Name As String = "Unknow Function"
    Public Property IsSpline As Boolean = True

    ''' <summary>
    ''' Indexed by whole degree with no range check, so an angle outside 0 to 360 throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Default Public Property FX(ByVal Winkel As Integer) As Single
        Get
            Return (mFX(Winkel))
        End Get
        Set(ByVal value As Single)
            mFX(Winkel) = value
        End Set
    End Property

    Public Function GetXMLString() As String
        Dim tmp As String = ""
        ' Appends every sample with a colon, then Mid drops the last one: samples 0 and 1 give
        ' "0:1:" and then "0:1". Both this & conversion and CSng below follow the current culture.
        For K As Integer = 0 To mFX.Length - 1
            tmp &= mFX(K) & ":"
        Next
        tmp = Mid(tmp, 1, tmp.Length - 1)
        Return (tmp)
    End Function

    Public  Sub CreateFXfromXMLString(ByVal xmlText As String)

        ' Parts fill samples from index 0 in order, and fewer than 361 parts leave the rest
        ' unchanged. More than 361 parts, or a non-numeric one, makes the loop throw.
        Dim tmp() As String = Split(xmlText, ":")
        For K As Integer = 0 To tmp.Length - 1
            mFX(K) = CSng(tmp(K))
        Next
    End Sub

    Public Function Clone() As Object
        Dim c As TUserEffect = CType(MemberwiseClone(), TUserEffect)
        ' The sample array is cloned because MemberwiseClone would share it.
        c.mFX = CType(mFX.Clone(), Single())
        Return c
    End Function
    Public Overrides Function ToString() As String
        Return (Name)
    End Function

    Public Function CreateThumbnailImage(ByVal width As Integer, ByVal height As Integer) As Image

        Dim size As New Size(width, height)
        Dim tmpImage As Image = New Bitmap(size.Width, size.Height)
        Dim g As Graphics = Graphics.FromImage(tmpImage)
        With g
            .CompositingQuality = CompositingQuality.HighQuality
            .InterpolationMode = InterpolationMode.HighQualityBilinear
            .SmoothingMode = SmoothingMode.AntiAlias

        End With
        Dim Oldx As Single
        Dim Oldy As Single
        For K As Integer = 0 To size.Width - 1
            ' Each pixel column maps to a degree: with width 100, column 50 gives 180 and column
            ' 99 gives 356, so degree 360 is never drawn.
            Dim Winkel As Integer = Int(360 / size.Width * K)
            Dim Amp As Single = mFX(Winkel)
            If Amp > 1 Then Amp = 1
            If Amp < -1 Then Amp = -1

            ' Amplitude 0..2 after the shift is scaled to 0..height, capped at height - 1, then
            ' flipped because image y grows downward. With height 50, amplitude 1 gives y 0, 0
            ' gives y 24 and -1 gives y 49.
            Dim ay As Integer = Int((size.Height / 2) * (Amp + 1))
            If ay > size.Height - 1 Then ay = size.Height - 1


            Dim y As Single = size.Height - 1 - ay
            If K > 0 Then
                g.DrawLine(Pens.White, Oldx, Oldy, K, y)
            End If
            Oldx = K
            Oldy = y
        Next
        g.Dispose()
        Return (tmpImage)

    End Function

    Public Shared Function CreateSinus() As TUserEffect
        Dim FN As New TUserEffect
        FN.Name = "Sinus"


        For Winkel As Integer = 0 To 360
            ' 57.2957... is degrees per radian, so the degree becomes radians: 90 gives 1.
            FN.FX(Winkel) = Math.Sin((Winkel / 57.295779513082323))
        Next
        FN.IsSpline = True

        Return (FN)
    End Function

    Public Shared Function CreateCosinus() As TUserEffect
        Dim FN As New TUserEffect
        FN.Name = "Cosinus"
        For Winkel As Integer = 0 To 360
            FN.FX(Winkel) = System.Math.Cos((Winkel / 57.295779513082323))
        Next
        FN.IsSpline = True

        Return (FN)
    End Function

    Public  Shared Function CreateRect() As TUserEffect
        Dim FN As New TUserEffect
        FN.Name = "Rect"

        ' Halb Rechteck abwärts
        For K As Integer = 0 To 180
            FN.FX(K) = -1
        Next
        For K As Integer = 181 To 360
            FN.FX(K) = 1
        Next
        FN.IsSpline = False
        Return (FN)
    End Function

    Public Shared Function CreateSawUp() As TUserEffect
        Dim FN As New TUserEffect
        FN.Name = "SawUp"
        For K As Integer = 0 To 360
            ' Rises linearly: 0 gives -1, 180 gives 0, 360 gives 1.
            FN.FX(K) = ((1 / 180) * K) - 1
        Next
        FN.IsSpline = False

        Return (FN)
    End Function

    Public Shared Function CreateSawDown() As TUserEffect
        Dim FN As New TUserEffect
        FN.Name = "SawDn"
        For K As Integer = 0 To 360
            FN.FX(K) = (((1 / 180) * K) - 1) * -1
        Next
        FN.IsSpline = False

        Return (FN)
    End Function

    Public Shared Function CreateSaw() As TUserEffect
        Dim FN As New TUserEffect
        FN.Name = "Saw"


        ' Triangle: rises from -1 at 0 to 1 at 180, then the second loop falls back to -1 at 360.
        ' Index 180 is written twice, both times with 1.
        For K As Integer = 0 To 180
            FN.FX(K) = ((1 / 90) * K) - 1
        Next
        For K As Integer = 0 To 180
            FN.FX(K + 180) = 1 - ((1 / 90) * K)
        Next
        FN.IsSpline = False

        Return (FN)
    End Function
End Class
