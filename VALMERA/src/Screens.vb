''' <summary>
''' Screens creates eight tool forms and lends each form's pnScreen panel to one of the main form's
''' four splitter areas. InitScreens builds every form, GetScreen maps a ScreenTypes value to that
''' form's panel, GetArea maps a ScreenAreas value to a splitter panel of Common.MainForm, and
''' ShowScreen swaps what an area shows. DisposeScreens empties all four areas first, then closes
''' and disposes each form and its panel and clears its field. Common.MainForm must be set before
''' any area is used, and a new set of screens is built only after the old one has been disposed.
''' </summary>
Module Screens

    Public Enum ScreenTypes
        Programmer = 0
        Sequencer = 1
        TopView = 2
        ShowLib = 3
        DMXPatch = 4
        Dayplaner = 5
        Weekplaner = 6
        Yearplaner = 7
    End Enum

    Private Screen_Programmer As frmProgrammer
    Private Screen_Sequencer As frmSequencer
    Private Screen_TopView As frmTopView
    ''' <summary>
    ''' Unlike the other screen fields this one is Public, so other modules can reach the library
    ''' form directly; it is Nothing between DisposeScreens and the next InitScreens.
    ''' </summary>
    Public Screen_ShowLib As frmShowLibrary
    Private Screen_DMXPatch As frmDMXPatch
    Private Screen_Dayplan As frmDayplan
    Private Screen_Weekplan As frmWeekPlan
    Private Screen_Yearplan As frmYearPlan


    ''' <summary>
    ''' Earlier forms are not disposed here; callers run DisposeScreens first.
    ''' </summary>
    Public Sub InitScreens()
        Screen_Programmer = New frmProgrammer
        Screen_Sequencer = New frmSequencer
        Screen_TopView = New frmTopView
        Screen_ShowLib = New frmShowLibrary
        Screen_DMXPatch = New frmDMXPatch

        Screen_Dayplan = New frmDayplan
        Screen_Weekplan = New frmWeekPlan
        Screen_Yearplan = New frmYearPlan

    End Sub

    Public Sub DisposeScreens()
        ' The screen panels were moved into the main form's splitter panels. They are detached
        ' here before their forms are closed and disposed.
        ShowScreen(Screens.GetArea(ScreenAreas.TopLeft), Nothing)
        ShowScreen(Screens.GetArea(ScreenAreas.TopRight), Nothing)
        ShowScreen(Screens.GetArea(ScreenAreas.BottomLeft), Nothing)
        ShowScreen(Screens.GetArea(ScreenAreas.BottomRight), Nothing)
        ' ENGINE must already exist, since events are removed before the forms are disposed.
        ENGINE.RemoveEvents()

        If Not Screen_Programmer Is Nothing Then
            Screen_Programmer.Close()
            Screen_Programmer.Dispose()
            ' A panel that was moved into a splitter area is no longer a child of its form, so
            ' disposing the form does not dispose it; it is disposed on its own here. A panel that
            ' was never shown is still a child and is already disposed with its form, and
            ' disposing it again has no further effect.
            Screen_Programmer.pnScreen.Dispose()
            ' Clearing the field makes GetScreen return Nothing for this type and lets a later
            ' DisposeScreens skip the form.
            Screen_Programmer = Nothing
        End If
        If Not Screen_Sequencer Is Nothing Then
            Screen_Sequencer.Close()
            Screen_Sequencer.Dispose()
            Screen_Sequencer.pnScreen.Dispose()
            Screen_Sequencer = Nothing
        End If
        If Not Screen_TopView Is Nothing Then
            Screen_TopView.Close()
            Screen_TopView.Dispose()
            Screen_TopView.pnScreen.Dispose()
            Screen_TopView = Nothing
        End If
        If Not Screen_ShowLib Is Nothing Then
            Screen_ShowLib.Close()
            Screen_ShowLib.Dispose()
            Screen_ShowLib.pnScreen.Dispose()
            Screen_ShowLib = Nothing
        End If
        If Not Screen_DMXPatch Is Nothing Then
            Screen_DMXPatch.Close()
            Screen_DMXPatch.Dispose()
            Screen_DMXPatch.pnScreen.Dispose()
            Screen_DMXPatch = Nothing
        End If
        If Not Screen_Dayplan Is Nothing Then
            Screen_Dayplan.Close()
            Screen_Dayplan.Dispose()
            Screen_Dayplan.pnScreen.Dispose()
            Screen_Dayplan = Nothing
        End If
        If Not Screen_Weekplan Is Nothing Then
            Screen_Weekplan.Close()
            Screen_Weekplan.Dispose()
            Screen_Weekplan.pnScreen.Dispose()
            Screen_Weekplan = Nothing
        End If
        If Not Screen_Yearplan Is Nothing Then
            Screen_Yearplan.Close()
            Screen_Yearplan.Dispose()
            Screen_Yearplan.pnScreen.Dispose()
            Screen_Yearplan = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Returns Nothing before InitScreens or after DisposeScreens, which ShowScreen treats as an
    ''' empty area.
    ''' </summary>
    Public Function GetScreen(ByVal type As Screens.ScreenTypes) As Panel
        Select Case type
            Case ScreenTypes.Programmer
                If Not Screen_Programmer Is Nothing Then Return Screen_Programmer.pnScreen
            Case ScreenTypes.Sequencer
                If Not Screen_Sequencer Is Nothing Then Return Screen_Sequencer.pnScreen
            Case ScreenTypes.ShowLib
                If Not Screen_ShowLib Is Nothing Then Return Screen_ShowLib.pnScreen
            Case ScreenTypes.TopView
                If Not Screen_TopView Is Nothing Then Return Screen_TopView.pnScreen
            Case ScreenTypes.DMXPatch
                If Not Screen_DMXPatch Is Nothing Then Return Screen_DMXPatch.pnScreen
            Case ScreenTypes.Dayplaner
                If Not Screen_Dayplan Is Nothing Then Return Screen_Dayplan.pnScreen
            Case ScreenTypes.Weekplaner
                If Not Screen_Weekplan Is Nothing Then Return Screen_Weekplan.pnScreen
            Case ScreenTypes.Yearplaner
                If Not Screen_Yearplan Is Nothing Then Return Screen_Yearplan.pnScreen
        End Select
        ' Also reached when the matching form field is Nothing, because the guarded Return is
        ' skipped and control falls through past End Select.
        Return Nothing
    End Function

    Public Enum ScreenAreas
        TopLeft
        TopRight
        BottomLeft
        BottomRight
    End Enum

    ''' <summary>
    ''' The top areas belong to SplitContainer3, the bottom areas to SplitContainer2.
    ''' </summary>
    Public Function GetArea(ByVal Area As ScreenAreas) As Panel
        Select Case Area
            Case ScreenAreas.TopLeft
                ' Common.MainForm must already be set (InitAfterStart does this), or this access
                ' fails.
                Return Common.MainForm.SplitContainer3.Panel1
            Case ScreenAreas.TopRight
                Return Common.MainForm.SplitContainer3.Panel2
            Case ScreenAreas.BottomLeft
                Return Common.MainForm.SplitContainer2.Panel1
            Case ScreenAreas.BottomRight
                Return Common.MainForm.SplitContainer2.Panel2
        End Select
        ' Only a value outside the four enum members reaches this line; ShowScreen needs a real
        ' area, because it calls Controls.Clear on it at once.
        Return Nothing
    End Function

    ''' <summary>
    ''' Adding the panel moves it out of its own form, because a control has only one parent. A
    ''' Nothing screen just leaves the area empty.
    ''' </summary>
    Public Sub ShowScreen(ByVal Panel As SplitterPanel, ByVal Screen As Panel)
        ' Clear only detaches the old panel and does not dispose it; that panel is disposed later
        ' together with its form in DisposeScreens.
        Panel.Controls.Clear()
        If Not Screen Is Nothing Then
            Panel.Controls.Add(Screen)
            ' Fill sizes the panel to the area and keeps it matched when the splitters are moved
            ' or the window is resized.
            Screen.Dock = DockStyle.Fill
        End If
    End Sub

End Module
