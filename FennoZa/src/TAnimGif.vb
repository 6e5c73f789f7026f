' Loads an image file once and hands out its frames as bitmaps, picked either by frame index or by
' turning elapsed time and a frame rate into a frame number that loops. The constructor fills
' every field that the accessors and both GetBitmap overloads read.
Imports System.IO
Imports System.Drawing.Imaging

Public Class TAnimGif

    Dim img As Image = Nothing
    Dim NumFrames As Integer = 0
    Dim CanAnim As Boolean = False
    Dim FrameDim As FrameDimension

    Public Property Name As String

    Public Sub New(ByVal File As FileInfo)
        img = Image.FromFile(File.FullName)
        CanAnim = ImageAnimator.CanAnimate(img)

        Dim dimids() = img.FrameDimensionsList
        ' Frames are counted and selected along the first frame dimension that the image reports.
        FrameDim = New FrameDimension(dimids(0))
        NumFrames = img.GetFrameCount(FrameDim)
    End Sub

    Public ReadOnly Property IsAnimatedGif As Boolean
        Get
            Return CanAnim
        End Get
    End Property

    Public ReadOnly Property FrameCount As Integer
        Get
            Return NumFrames
        End Get
    End Property

    Public Function GetBitmap(ByVal FrameNo As Integer) As Bitmap
        ' The bitmap returned is the shared image itself, so selecting a frame also changes what
        ' earlier callers hold.
        Dim bm As Bitmap = img
        bm.SelectActiveFrame(FrameDim, FrameNo)
        Return bm
    End Function

    Public Function GetBitmap(ByVal RunTime As Double, ByVal FPS As Integer) As Bitmap
        Dim i As Long = Int(RunTime * FPS)
        ' Example: RunTime 2.5 at 4 FPS gives 10, and with 4 frames 10 Mod 4 loops back to frame
        ' 2.
        i = i Mod FrameCount
        Return GetBitmap(i)
    End Function

End Class
