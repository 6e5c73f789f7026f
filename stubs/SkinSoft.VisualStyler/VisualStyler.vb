' Stand-in for the SkinSoft VisualStyler component, which cannot be had here.
' It keeps the settings it is given and applies no skin: forms keep the standard look.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace SkinSoft.VisualStyler

    Public Enum ToolStripRenderStyle
        Default_Color_Table_Normalized
    End Enum

    Public Class VisualStyler
        Inherits Component
        Implements ISupportInitialize

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property HookVisualStyles As Boolean
        Public Property HostForm As Form
        Public Property License As Licensing.VisualStylerLicense
        Public Property ShowFocusCues As Boolean = True
        Public Property ToolStripStyle As ToolStripRenderStyle

        ''' <summary>No skin is loaded: the standard look stays.</summary>
        Public Sub LoadVisualStyle(ByVal assembly As Object, ByVal styleName As String)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace SkinSoft.VisualStyler.Licensing

    Public Class VisualStylerLicense
    End Class

End Namespace
