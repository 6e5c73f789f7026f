''' <summary>
''' DMX board: sets channels 1..1024 of FADEMATH.DMXBoardBuffer directly. The caller switches
''' DMXBoardEnabled on while the dialog is open, so these values are what the engine sends.
''' </summary>
Public Class frmDMXBoard

    ''' <summary>
    ''' Stops the track bar and the number box from echoing each other's change and from writing the
    ''' buffer while ShowCurrent only displays a value.
    ''' </summary>
    Private Lock As Boolean = False

    ''' <summary>
    ''' Channels index the array directly from 1 to 1024, so the buffer needs at least 1025
    ''' elements.
    ''' </summary>
    Private ReadOnly Property Buffer As Byte()
        Get
            Return Common.ENGINE.FADEMATH.DMXBoardBuffer
        End Get
    End Property

    Private Sub frmDMXBoard_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ShowValues()
    End Sub

    ''' <summary>
    ''' Sets channels From..To (1..1024, either order) to Value.
    ''' </summary>
    Public Sub SetChannels(ByVal FromChannel As Integer, ByVal ToChannel As Integer, ByVal Value As Byte)
        If FromChannel > ToChannel Then
            ' Swap first, then clamp: (1030, 1000) becomes 1000..1024.
            Dim t As Integer = FromChannel : FromChannel = ToChannel : ToChannel = t
        End If
        If FromChannel < 1 Then FromChannel = 1
        If ToChannel > 1024 Then ToChannel = 1024
        Dim b As Byte() = Buffer
        For ch As Integer = FromChannel To ToChannel
            ' Writes straight into the engine's buffer, so the value is live as soon as it is
            ' assigned.
            b(ch) = Value
        Next
    End Sub

    Private Sub ApplyValue(ByVal v As Integer)
        SetChannels(CInt(nudFrom.Value), CInt(nudTo.Value), CByte(v))
        ShowValues()
    End Sub

    Private Sub ShowValues()
        lstValues.BeginUpdate()
        lstValues.Items.Clear()
        Dim b As Byte() = Buffer
        For ch As Integer = 1 To 1024
            ' Only non-zero channels are listed, so an all-zero board shows an empty list.
            If b(ch) <> 0 Then lstValues.Items.Add(ch & ": " & b(ch))
        Next
        lstValues.EndUpdate()
    End Sub

    Private Sub ShowCurrent()
        ' The value of the first channel of the range is shown.
        Lock = True
        ' The From box value is used as the array index, so its range must stay within 1..1024.
        Dim v As Integer = Buffer(CInt(nudFrom.Value))
        tbValue.Value = v
        nudValue.Value = v
        Lock = False
    End Sub

    Private Sub nudFrom_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudFrom.ValueChanged
        ' Pushing To up keeps From <= To; the To handler then finds the order intact and does
        ' nothing.
        If nudTo.Value < nudFrom.Value Then nudTo.Value = nudFrom.Value
        ShowCurrent()
    End Sub

    Private Sub nudTo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudTo.ValueChanged
        If nudTo.Value < nudFrom.Value Then nudFrom.Value = nudTo.Value
    End Sub

    Private Sub tbValue_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbValue.Scroll
        If Lock Then Exit Sub
        Lock = True
        nudValue.Value = tbValue.Value
        Lock = False
        ' The value is applied after Lock is released; ApplyValue does not touch the value
        ' controls, so no echo follows.
        ApplyValue(tbValue.Value)
    End Sub

    Private Sub nudValue_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudValue.ValueChanged
        If Lock Then Exit Sub
        Lock = True
        tbValue.Value = CInt(nudValue.Value)
        Lock = False
        ApplyValue(CInt(nudValue.Value))
    End Sub

    Private Sub btnSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSet.Click
        ApplyValue(CInt(nudValue.Value))
    End Sub

    Private Sub btnFull_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFull.Click
        ' Setting the box raises ValueChanged only when the value actually changes, so the
        ' explicit apply covers a box that already showed 255.
        nudValue.Value = 255
        ApplyValue(255)
    End Sub

    Private Sub btnZero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZero.Click
        nudValue.Value = 0
        ApplyValue(0)
    End Sub

    Private Sub btnAllZero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAllZero.Click
        ' After clearing, ShowCurrent sets both value controls to 0 under Lock without writing
        ' again.
        SetChannels(1, 1024, 0)
        ShowCurrent()
        ShowValues()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
