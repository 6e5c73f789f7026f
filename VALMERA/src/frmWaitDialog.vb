''' <summary>
''' Progress window with two ShowInfo overloads. The first shows a percentage and the second shows a
''' device counter. Both set the progress bar from Percent and repaint so the change becomes
''' visible.
''' </summary>
Public Class frmWaitDialog

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    Public Sub ShowInfo(ByVal InfoText As String, ByVal Percent As Single)
        Dim P As Integer
        ' Int truncates for the label, while CInt rounds for the bar, so 42.7 shows "42%" but sets
        ' the bar to 43.
        P = CInt(Int(Percent))

        lblInfo.Text = InfoText
        lblPercent.Text = CStr(P) & "%"

        ' Percent must lie within the bar's Minimum..Maximum, or setting Value throws.
        PB1.Value = CInt(Percent)

        If Val(lblPercent.Text) <> P Then
            lblInfo.Refresh()
            lblPercent.Refresh()
        End If

        Refresh()
    End Sub

    Public Sub ShowInfo(ByVal InfoText As String, ByVal Percent As Single, ByVal DeviceNo As Integer, ByVal MaxDevices As Integer)
        Dim NeedRefresh As Boolean = False

        If lblInfo.Text <> InfoText Then
            NeedRefresh = True
        End If

        If PB1.Value <> Percent Then
            NeedRefresh = True
        End If

        lblInfo.Text = InfoText
        PB1.Value = CInt(Percent)

        Dim NewStatus As String
        NewStatus = "Device " & DeviceNo & " / " & MaxDevices

        ' The labels are repainted only when the device text actually changes.
        If lblPercent.Text <> NewStatus Then
            lblPercent.Text = NewStatus
            lblInfo.Refresh()
            lblPercent.Refresh()
        End If

        If NeedRefresh Then Refresh()
    End Sub

End Class
