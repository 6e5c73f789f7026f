''' <summary>
''' Each RalleTix control in its own cell, with a label under it that shows the value the
''' control reports or the last event it raised.
''' </summary>
Public Class DemoForm : Inherits Form

    ''' <summary>
    ''' The outer panel fills the form and takes one cell per Add call; AutoScroll lets cells that
    ''' do not fit the 1040 x 720 client area be scrolled into view.
    ''' </summary>
    Private ReadOnly grid As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True, .BackColor = Color.FromArgb(30, 30, 30)}

    Public Sub New()
        Text = "RalleTix example"
        ClientSize = New Size(1040, 720)
        Controls.Add(grid)

        ' A 27 x 50 bitmap used as the fader thumb, with a white line across its middle at y 25.
        Dim knob As New Bitmap(27, 50)
        Using g = Graphics.FromImage(knob)
            g.Clear(Color.SteelBlue)
            g.DrawLine(Pens.White, 0, 25, 27, 25)
        End Using

        ' R1 xFaderVertical
        Dim fader As New xFaderVertical With {.Size = New Size(40, 220), .BackColor = Color.Black, .FaderButton = knob, .Value = 128}
        ' The label gets its first text here because the handler below only updates it when the
        ' fader scrolls.
        Dim lFader = Add("R1 xFaderVertical", fader)
        lFader.Text = "Value " & fader.Value
        AddHandler fader.OnScrollFader, Sub(s) lFader.Text = "Value " & fader.Value

        ' R2 VirtualMasterFader
        Dim master As New VirtualMasterFader With {.MasterName = "Master", .MasterNumber = 1, .Value = 200}
        Dim lMaster = Add("R2 VirtualMasterFader", master)
        lMaster.Text = "Value " & master.Value
        AddHandler master.FaderScroll, Sub(s, v) lMaster.Text = "FaderScroll " & v
        AddHandler master.AfterChangeValue, Sub(s) lMaster.Text &= " (released)"

        ' R3 xDrehCoder
        Dim dreh As New xDrehCoder With {.Size = New Size(120, 120), .Value = 50}
        Dim lDreh = Add("R3 xDrehCoder", dreh)
        lDreh.Text = "Value 50"
        ' The lambda reads dreh.RastIndex when the event fires, so the label shows the index that
        ' matches the reported value.
        AddHandler dreh.ChangedValue, Sub(s, v) lDreh.Text = $"Value {v:0.0}, index {dreh.RastIndex}"

        ' R4 EncoderRad
        Dim enc As New EncoderRad With {.Size = New Size(120, 120)}
        Dim lEnc = Add("R4 EncoderRad", enc)
        ' The lambda captures total and keeps it between events, so it holds the sum of every
        ' delta since the form was built.
        Dim total As Single = 0
        AddHandler enc.EncoderChange, Sub(s, d)
                                          total += d
                                          lEnc.Text = $"delta {d}, total {total}"
                                      End Sub

        ' R5 VUMeter and R6 VMeter follow the fader of R1.
        Dim vu As New VUMeter With {.Size = New Size(30, 220), .NumberOfLEDs = 16}
        Dim lVu = Add("R5 VUMeter", vu)
        Dim vm As New VMeter With {.Size = New Size(30, 220), .Min = 0, .Max = 255}
        Dim lVm = Add("R6 VMeter", vm)
        Dim follow = Sub()
                         ' Scales the fader's 0 to 255 range to percent. Example: 128 * 100 / 255
                         ' is about 50.2, which the label shows as "50 %".
                         vu.ValuePercent = fader.Value * 100.0F / 255
                         vm.Value = fader.Value
                         lVu.Text = $"{vu.ValuePercent:0} % (drag R1)"
                         lVm.Text = $"Value {vm.Value} (drag R1)"
                     End Sub
        ' This is a second handler on the same event, so both labels update on each scroll; the
        ' direct call below sets the first state before any scroll.
        AddHandler fader.OnScrollFader, Sub(s) follow()
        follow()

        ' R7 xLED follows the check button of R8.
        Dim led As New xLED With {.Size = New Size(40, 40)}
        Dim lLed = Add("R7 xLED", led)
        lLed.Text = "Off (click R8)"

        ' R8 xButton
        Dim btn As New xButton With {.Size = New Size(130, 50), .Button_Text = "Check", .IsCheckbutton = True, .ShowMirrorLight = True, .IsRounded = True}
        Dim lBtn = Add("R8 xButton", btn)
        lBtn.Text = "Checked False"
        ' Each click copies the check state to the LED, so R7 always shows what R8 reports after
        ' its click.
        AddHandler btn.ButtonClick, Sub(s, e)
                                        lBtn.Text = "ButtonClick, Checked " & btn.Checked
                                        led.Led_On = btn.Checked
                                        lLed.Text = If(led.Led_On, "On", "Off") & " (click R8)"
                                    End Sub

        ' R9 exButton
        Dim exb As New exButton With {.Size = New Size(150, 60), .ButtonText = "Press", .ForeColor = Color.White,
                                      .Image_NotPressed = Plain(Color.DimGray), .Image_Pressed = Plain(Color.DarkOrange)}
        Dim lExb = Add("R9 exButton", exb)
        ' A counter captured by the lambda, so it increases by one for each MouseButtonClick.
        Dim exClicks = 0
        AddHandler exb.MouseButtonClick, Sub(s, e)
                                             exClicks += 1
                                             lExb.Text = "MouseButtonClick x" & exClicks
                                         End Sub

        ' R10 SNPanel
        Dim sn As New SNPanel With {.Size = New Size(150, 90)}
        Dim lSn = Add("R10 SNPanel", sn)
        lSn.Text = "gradient panel"

        ' R11 ScreenPanel: scrolls by its bar, not by the wheel.
        Dim sp As New ScreenPanel With {.Size = New Size(150, 120), .AutoScroll = True, .BackColor = Color.FromArgb(50, 50, 60)}
        sp.Controls.Add(New Label With {.Text = "top", .ForeColor = Color.White, .Location = New Point(5, 5)})
        ' This label sits at y 300 inside a panel 120 px high, which gives AutoScroll a range to
        ' scroll through.
        sp.Controls.Add(New Label With {.Text = "bottom", .ForeColor = Color.White, .Location = New Point(5, 300)})
        Dim lSp = Add("R11 ScreenPanel", sp)
        lSp.Text = "wheel ignored"
        ' AutoScrollPosition.Y is zero or negative, so negating it shows the scrolled offset as a
        ' positive number.
        AddHandler sp.Scroll, Sub(s, e) lSp.Text = "scrolled to " & -sp.AutoScrollPosition.Y
    End Sub

    ''' <summary>Puts the control and a value label into one cell of the grid; returns the label.</summary>
    Private Function Add(title As String, c As Control) As Label
        ' TopDown with WrapContents off keeps title, control and value label in one column, and
        ' AutoSize makes the cell fit them.
        Dim cell As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True, .WrapContents = False, .Margin = New Padding(8)}
        Dim value As New Label With {.AutoSize = True, .ForeColor = Color.LightGreen}
        cell.Controls.Add(New Label With {.Text = title, .AutoSize = True, .ForeColor = Color.White})
        cell.Controls.Add(c)
        cell.Controls.Add(value)
        grid.Controls.Add(cell)
        Return value
    End Function

    ''' <summary>
    ''' Returns a solid bitmap the size of the R9 button, used here for both its pressed and
    ''' not-pressed images.
    ''' </summary>
    Private Shared Function Plain(col As Color) As Bitmap
        Dim b As New Bitmap(150, 60)
        Using g = Graphics.FromImage(b)
            g.Clear(col)
        End Using
        Return b
    End Function

End Class
