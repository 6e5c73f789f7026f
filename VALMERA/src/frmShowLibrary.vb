' Designer-side partial of a Windows Forms window that declares its child controls and some
' private per-form state fields, and releases its component container when the form is disposed.
Imports System.Threading
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmShowLibrary
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed components are released only on an explicit dispose, not during
            ' finalization, and the container is checked because it may never have been created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form still releases its own resources even if
            ' disposing a component throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods with Handles clauses receive these controls' events; assigning a new
    ''' control to a field moves those handlers to it.
    ''' </summary>
    Friend WithEvents ListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnEnhancedChannelProps As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents nudMaxDMX As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudMinDMX As System.Windows.Forms.NumericUpDown
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents EditRDMParametersettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ImportWdsFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChangeRDMPersonalityToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Private AktGroup As TWPSEffectGroups
    Private _ImageList As ImageList
    Private LastItem As ListViewItem
    Private memX As Single
    Private memY As Single
    Private _ImageListTreeView As ImageList
    Private LockSelection As Boolean
End Class
