''' <summary>
''' Starts the example by running MainForm, which places the jalveza controls at fixed bounds, fills
''' the orb menu, timeline and list with sample entries, and sends each control's events to Report
''' so the top label shows the last one. The LP_ controls sit inside a ScalePanel, and a plain
''' button switches its width between 420 and 500. The gauge is started only when the form's Shown
''' event fires.
''' </summary>
Module Program
    Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New MainForm())
    End Sub
End Module

''' <summary>Every jalveza control on one form; the label at the top shows the last event raised.</summary>
Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' The label is 28 px high and every other control starts at y 40 or below, so nothing is drawn
    ''' over it.
    ''' </summary>
    Private ReadOnly lblEvent As New Label With {.Dock = DockStyle.Top, .Height = 28, .BackColor = Color.Black, .ForeColor = Color.Yellow, .Text = "Events appear here"}
    Private ReadOnly btn As New dradatoButton With {.Bounds = New Rectangle(10, 40, 89, 84), .ButtonText = "Toggle"}
    Private ReadOnly metro As New dradatoButtonMetroStyle With {.Bounds = New Rectangle(110, 40, 317, 114)}
    Private ReadOnly fader As New dradatoFader With {.Bounds = New Rectangle(440, 40, 80, 300)}
    Private ReadOnly hFader As New dradatoHorFader With {.Bounds = New Rectangle(530, 40, 326, 32)}
    Private ReadOnly upDown As New dradatoUpDownControl With {.Bounds = New Rectangle(530, 90, 114, 27), .Enabled = True}
    Private ReadOnly gauge As New dradatoGauge With {.Bounds = New Rectangle(530, 130, 238, 29)}
    Private ReadOnly border As New dradatoShadowBorder With {.Bounds = New Rectangle(530, 170, 326, 170)}
    Private ReadOnly orb As New dradatoOrbMenu With {.Bounds = New Rectangle(870, 40, 220, 200), .MenuTitle = "Orb menu", .ForeColor = Color.White}
    Private ReadOnly scaler As New ScalePanel With {.Bounds = New Rectangle(10, 170, 420, 170), .BackColor = Color.DimGray}
    Private ReadOnly btnScale As New Button With {.Bounds = New Rectangle(870, 300, 220, 30), .Text = "Resize the ScalePanel"}
    Private ReadOnly timeLine As New dradatoTimeline With {.Bounds = New Rectangle(10, 350, 1080, 200), .BackColor = Color.FromArgb(40, 40, 40)}
    Private ReadOnly list As New HVListBox With {.Bounds = New Rectangle(10, 560, 1080, 140), .BackColor = Color.FromArgb(60, 60, 60), .ForeColor = Color.White}
    ''' <summary>
    ''' This LP_ control is kept in a field so its mouse events can be wired; the other LP_ controls
    ''' are created inline when they are added to the ScalePanel.
    ''' </summary>
    Private ReadOnly lpButton As New LP_Button With {.Location = New Point(10, 10), .ButtonText = "LP_Button"}

    Public Sub New()
        Text = "jalveza example"
        ClientSize = New Size(1100, 710)
        orb.Items.Add(New dradatoOrbMenuEntry("Open", Nothing, "open", dradatoOrbMenuEntry.dradatoOrbMenuEntryTypes.Text))
        ' A splitter entry, with empty text and an empty key.
        orb.Items.Add(New dradatoOrbMenuEntry("", Nothing, "", dradatoOrbMenuEntry.dradatoOrbMenuEntryTypes.Splitter))
        orb.Items.Add(New dradatoOrbMenuEntry("Save", Nothing, "save", dradatoOrbMenuEntry.dradatoOrbMenuEntryTypes.Text))
        orb.Unlock()
        For i = 1 To 4
            ' The markers fall at 2, 4, 6 and 8; the last argument is True for Cue 1 to 3 and
            ' False for Cue 4.
            timeLine.CueMarker.Add(New dradatoTimeline.dradatoTimeLineMarker(i * 2, "Cue " & i, "cue" & i, i <> 4))
        Next
        ' AddHorizontalArea returns the new area, and the loop adds fifteen keyed items to it.
        Dim area = list.AddHorizontalArea("Items", "items")
        For i = 1 To 15
            area.AddItem("Item " & i, Nothing, "item" & i)
        Next
        ' These locations are relative to the ScalePanel, not to the form.
        scaler.Controls.AddRange(New Control() {lpButton, New LP_Fader With {.Location = New Point(120, 10)},
            New LP_Gauge With {.Location = New Point(160, 10)}, New LP_LED With {.Location = New Point(200, 10), .BackColor = Color.Lime},
            New LP_Label With {.Location = New Point(240, 10)}, New LP_Picture With {.Location = New Point(330, 10), .BackColor = Color.SteelBlue}})
        Controls.AddRange(New Control() {btn, metro, fader, hFader, upDown, gauge, border, orb, scaler, btnScale, timeLine, list, lblEvent})

        ' The handler flips Checked itself, then reports the new state.
        AddHandler btn.UserMouseClick, Sub()
                                           btn.Checked = Not btn.Checked
                                           Report("dradatoButton.UserMouseClick, Checked=" & btn.Checked)
                                       End Sub
        AddHandler metro.ButtonClick, Sub() Report("dradatoButtonMetroStyle.ButtonClick")
        AddHandler fader.SliderValueChange, Sub(s, v) Report("dradatoFader.SliderValueChange " & v.ToString("0.0") & " %")
        AddHandler fader.SliderValueChanged, Sub() Report("dradatoFader.SliderValueChanged at " & fader.ValuePercent.ToString("0.0") & " %")
        AddHandler hFader.FaderScroll, Sub() Report("dradatoHorFader.FaderScroll " & hFader.Value.ToString("0.00"))
        AddHandler upDown.ValueUp, Sub() Report("dradatoUpDownControl.ValueUp")
        AddHandler upDown.ValueDown, Sub() Report("dradatoUpDownControl.ValueDown")
        AddHandler orb.MenuEntryClick, Sub(s, k) Report("dradatoOrbMenu.MenuEntryClick " & k)
        AddHandler timeLine.CueTimeChange, Sub(id, t) Report("dradatoTimeline.CueTimeChange " & id & " -> " & t.ToString("0.00") & " s")
        AddHandler timeLine.ScrollSongposition, Sub(s, t) Report("dradatoTimeline.ScrollSongposition " & t.ToString("0.00") & " s")
        AddHandler timeLine.ScrollLeftTime, Sub(s, t) Report("dradatoTimeline.ScrollLeftTime " & t.ToString("0.00") & " s")
        AddHandler list.ClickOnIcon, Sub(s, a, it) Report("HVListBox.ClickOnIcon " & it.Key)
        AddHandler lpButton.OnUserMouseDown, Sub() Report("LP_Button.OnUserMouseDown")
        AddHandler lpButton.OnUserMouseUp, Sub() Report("LP_Button.OnUserMouseUp")
        ' A width of 420 becomes 500, and any other width goes back to 420, so repeated clicks
        ' switch between the two sizes.
        AddHandler btnScale.Click, Sub() scaler.Size = If(scaler.Width = 420, New Size(500, 170), New Size(420, 170))
        ' StartGauge runs after the form is first shown, not in the constructor.
        AddHandler Shown, Sub() gauge.StartGauge()
    End Sub

    ''' <summary>
    ''' Each call overwrites the label, so only the most recent event stays visible.
    ''' </summary>
    Private Sub Report(message As String)
        lblEvent.Text = message
    End Sub
End Class
