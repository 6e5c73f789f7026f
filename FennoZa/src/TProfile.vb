''' <summary>
''' Maps each input byte to an output byte through a 256-entry table that starts as the identity.
''' GetXMLString saves the table as semicolon-separated hex, and CreateFromXMLString reads that form
''' back into it.
''' </summary>
Public Class TProfile
    Public Property GUID As String = System.Guid.NewGuid.ToString()
    Public Property Name As String = "Linear_Profile"
    ''' <summary>
    ''' An upper bound of 255 gives 256 slots, so any Byte value is a valid index.
    ''' </summary>
    Private mBuffer(255) As Byte

    Public Sub New()
        For i As Integer = 0 To 255
            mBuffer(i) = i
        Next
    End Sub

    Public Sub SetValue(ByVal InValue As Byte, ByVal TransformValue As Byte)
        mBuffer(InValue) = TransformValue
    End Sub

    Public Function GetValue(ByVal InValue As Byte) As Byte
        Return mBuffer(InValue)
    End Function

    Public Function GetXMLString() As String
        Dim mResult As String = ""
        For i As Integer = 0 To 255
            ' Hex adds no leading zero, so 10 is written as "A" and 255 as "FF". Base-16 parsing
            ' reads both forms back.
            mResult = mResult & Hex(mBuffer(i))
            If (i < 255) Then mResult = mResult & ";"
        Next

        Return mResult
    End Function

    Public Sub CreateFromXMLString(ByVal xmlString As String)
        Dim xmlArray() As String
        Dim mValue As Integer

        ' On any error, entries already written keep their new values and the rest keep their old
        ' ones. With fewer than 256 items the tail stays unchanged, and with more, the 257th item
        ' throws here.
        Try
            xmlArray = Split(xmlString, ";")
            For i As Integer = 0 To xmlArray.Length - 1
                mValue = Convert.ToInt32(xmlArray(i), 16)
                ' A parsed value above 255 overflows the Byte conversion and ends the loop.
                mBuffer(i) = mValue
            Next
        Catch ex As Exception

        End Try

    End Sub

    Public Function Clone() As Object
        ' The copy gets its own buffer, so SetValue on it leaves the original alone. The GUID is
        ' copied unchanged, because loading links profiles by GUID.
        Dim C As TProfile = MemberwiseClone()
        C.mBuffer = mBuffer.Clone
        Return C
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
