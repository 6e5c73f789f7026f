''' <summary>
''' Sends a device configuration over DMX. It reads five numbers from the text boxes, checks each
''' against its range, packs them into a 512-byte DMX frame with XOR check bytes, and hands the
''' frame to the shared engine list. It then sets the engine's programmer-mode flag for 2.5 seconds
''' and clears it again. Any range failure raises an error, and the catch block reports the stored
''' message.
''' </summary>
Public Class frmBrinerixProgger

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click

        Dim toolong As String = ""

        Try
            Dim ii As Long = Val(txtSNr.Text)
            Dim iii As Long = Val(txtManuf.Text)
            Dim iv As Long = Val(txtVersion.Text)
            Dim v As Long = Val(txtMode.Text)
            Dim vi As UInt32 = Val(txtChannel.Text)

            ' Error 0 jumps to the Catch block; toolong carries the specific reason there.
            If ii > 4294967295L Then toolong = "Serial Number to large" : Error 0
            If ii < 0 Then toolong = "Serial Number to smal" : Error 0

            If iii > 255 Then toolong = "Manufacturer-ID to large" : Error 0
            If iii < 0 Then toolong = "Manufacturer-ID to small" : Error 0

            If iv > 255 Then toolong = "Version to large" : Error 0
            If iv < 0 Then toolong = "Version to small" : Error 0

            If v > 255 Then toolong = "Mode to large" : Error 0
            If v < 0 Then toolong = "Mode to small" : Error 0

            If vi > 65535 Then toolong = "Value to large" : Error 0
            If vi < 1 Then toolong = "Value to small" : Error 0

            Dim highestByte, HighByte, MidByte, LowByte As Double

            ' The serial is split into four bytes by repeated division. For example, 16909060
            ' gives highest 1, rest 131844, High 2, rest 772, Mid 3, Low 4.
            highestByte = Int(ii / 16777216)
            Dim rest As Double = ii - highestByte * 16777216

            HighByte = Int(rest / 65536)
            rest = rest - HighByte * 65536

            MidByte = Int(rest / 256)
            rest = rest - MidByte * 256

            LowByte = rest

            ' Upper bound 511 gives 512 bytes, one DMX line; everything after index 11 stays zero.
            Dim dataArray(511) As Byte

            ' The serial is stored low byte first at indices 0 to 3.
            dataArray(0) = LowByte
            dataArray(1) = MidByte
            dataArray(2) = HighByte
            dataArray(3) = highestByte
            ' The channel is stored low byte first, so 300 becomes 44 then 1.
            dataArray(4) = vi Mod 256
            dataArray(5) = vi \ 256
            dataArray(6) = iv
            ' Index 7 is the XOR check over the four serial bytes.
            dataArray(7) = dataArray(0) Xor dataArray(1) Xor dataArray(2) Xor dataArray(3)
            dataArray(9) = iii
            ' This line needs index 9, so the manufacturer byte is set before it.
            dataArray(8) = dataArray(4) Xor dataArray(5) Xor dataArray(6) Xor dataArray(9)
            ' Index 10 is the XOR of both check bytes.
            dataArray(10) = dataArray(7) Xor dataArray(8)
            dataArray(11) = v


            Common.ENGINE.FADEMATH.BRINERIX_DMXProgrammerData.Clear()
            Common.ENGINE.FADEMATH.BRINERIX_DMXProgrammerData.AddRange(dataArray)

            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
            Common.ENGINE.FADEMATH.BRINERIX_DMXProgrammerMode_Enabled = True

            ' The flag stays set for 2.5 seconds while this thread blocks, so the wait cursor is
            ' shown.
            System.Threading.Thread.Sleep(2500)

            Common.ENGINE.FADEMATH.BRINERIX_DMXProgrammerMode_Enabled = False
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

            MsgBox("Ready", MsgBoxStyle.Information)
        Catch ex As Exception
            ' An empty toolong means the exception came from somewhere other than a range check.
            If toolong <> "" Then
                MsgBox(toolong)
            Else
                MsgBox(ex.Message)
            End If
        End Try

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub frmBrinerixProgger_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = Windows.Forms.CloseReason.UserClosing Then
            Me.Hide()
        End If
    End Sub
End Class
