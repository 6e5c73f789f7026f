' Converts between a Bitmap and a raw pixel byte array using LockBits and Marshal.Copy. The array
' keeps each row's stride padding, so GetBitmapFromArray needs the same width, height and format
' that produced it. Nothing as input returns Nothing.
Imports System.Drawing.Imaging
Public Class BitmapHelper
    Public Shared Function BitmapToArray(bmp As System.Drawing.Bitmap, Format As System.Drawing.Imaging.PixelFormat) As Byte()

        If bmp Is Nothing Then Return Nothing
        Dim d As Byte() = Nothing
        Dim startPos As IntPtr = IntPtr.Zero
        Dim binfo As System.Drawing.Imaging.BitmapData = bmp.LockBits(New System.Drawing.Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.[ReadOnly], Format)
        startPos = binfo.Scan0

        ' Kopiere die Daten
        Dim len As Integer = binfo.Stride * binfo.Height
        ' The length includes row padding: a 10-pixel-wide 24-bit row of 30 bytes has a stride of
        ' 32, so 5 rows take 160 bytes.
        d = New Byte(len - 1) {}
        System.Runtime.InteropServices.Marshal.Copy(startPos, d, 0, len)
        bmp.UnlockBits(binfo)

        Return d

    End Function
    Public Shared Function GetBitmapFromArray(Data As Byte(), Width As Integer, Height As Integer, Format As System.Drawing.Imaging.PixelFormat) As System.Drawing.Bitmap
        If Data Is Nothing Then Return Nothing

        Dim bmp As New System.Drawing.Bitmap(Width, Height, Format)
        Dim binfo As System.Drawing.Imaging.BitmapData = bmp.LockBits(New System.Drawing.Rectangle(0, 0, Width, Height), ImageLockMode.WriteOnly, Format)

        System.Runtime.InteropServices.Marshal.Copy(Data, 0, binfo.Scan0, binfo.Stride * binfo.Height)
        bmp.UnlockBits(binfo)


        Return bmp

    End Function

End Class
