' Declares the controls of a Windows Forms form (buttons, text boxes, track bars, labels, a combo
' box, a panel and a VALMERA.Fader) along with a few private state fields, and frees the
' designer's component container when the form is disposed. WithEvents lets methods with Handles
' clauses bind to these controls' events.
Imports FennoZa

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmProgrammer
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents bArr7 As System.Windows.Forms.Button
    Friend WithEvents bArr8 As System.Windows.Forms.Button
    Friend WithEvents txtRpM As System.Windows.Forms.TextBox
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtPhase As System.Windows.Forms.TextBox
    Friend WithEvents txtAmplit As System.Windows.Forms.TextBox
    Friend WithEvents txtNumFig As System.Windows.Forms.TextBox
    Friend WithEvents tbRPM As System.Windows.Forms.TrackBar
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents tbOffset As System.Windows.Forms.TrackBar
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents tbPhase As System.Windows.Forms.TrackBar
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents tbAmplit As System.Windows.Forms.TrackBar
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tbNumFig As System.Windows.Forms.TrackBar
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbFX As System.Windows.Forms.ComboBox
    Friend WithEvents Fader1 As VALMERA.Fader
    Friend WithEvents btnSync As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lc9 As System.Windows.Forms.Label
    Friend WithEvents lc8 As System.Windows.Forms.Label
    Friend WithEvents lc7 As System.Windows.Forms.Label
    Friend WithEvents lc6 As System.Windows.Forms.Label
    Friend WithEvents lc5 As System.Windows.Forms.Label
    Friend WithEvents lc4 As System.Windows.Forms.Label
    Friend WithEvents lc3 As System.Windows.Forms.Label
    Friend WithEvents lc2 As System.Windows.Forms.Label
    Friend WithEvents lc1 As System.Windows.Forms.Label
    Friend WithEvents FaderButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnRecordScene As System.Windows.Forms.Button

    Friend WithEvents Button1 As System.Windows.Forms.Button

#Region "Klassendeklaration"

    ''' <summary>
    ''' Declared without New, so it stays Nothing until something assigns a list; reading it earlier
    ''' raises a NullReferenceException.
    ''' </summary>
    Private lstChannelButton As List(Of ChannelPresetButton)

    Private AktSelectedFunction As TFunctionList

    ''' <summary>
    ''' One declaration gives both fields the type Single; each starts at 0.
    ''' </summary>
    Private CurX, CurY As Single
    ''' <summary>
    ''' Point is a structure, so this starts as (0, 0), never Nothing.
    ''' </summary>
    Private MemoCursor As Point

#End Region

    ''' <summary>
    ''' The debugger steps over this method rather than into it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Dispose run even if disposing the container throws.
        Try
            ' AndAlso skips the check on components when disposing is False, and the Nothing test
            ' keeps the call from failing when no container was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
