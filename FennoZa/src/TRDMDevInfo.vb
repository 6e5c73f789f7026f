''' <summary>
''' Holds one device's descriptive properties plus public state fields; ToString joins UniqueID and
''' SubDevID with a dot, then adds three spaces, the serial number, a space and DeviceName.
''' </summary>
Public Class TRDMDevInfo
    Public Property DeviceName As String
    Public Property Manufacturer As String
    Public Property DeviceLabel As String
    Public Property DeviceType As String
    Public Property DMXLine As Byte
    Public Property UniqueID As String
    Public Property SubDevID As Integer
    Public Property SerialNumber As String

    Public State_OnLine As Boolean = False
    Public IsIdentify As Boolean = False
    Public DMXAddress As Integer

    Public Overrides Function ToString() As String
        Return UniqueID & "." & SubDevID & "   " & SerialNumber & " " & DeviceName
    End Function
End Class
