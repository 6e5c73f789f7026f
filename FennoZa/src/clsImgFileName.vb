Imports System.ComponentModel
Imports System.Drawing.Design

''' <summary>
''' Property-grid editor for image file names: opens a file dialog and returns the picked file.
''' Cancel keeps the old value.
''' </summary>
Public Class clsImgFileName
    Inherits UITypeEditor

    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        Using dlg As New System.Windows.Forms.OpenFileDialog
            dlg.Filter = "Images|*.png;*.jpg;*.jpeg;*.bmp;*.gif|All files|*.*"
            If value IsNot Nothing AndAlso CStr(value) <> "" Then dlg.FileName = CStr(value)
            If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then Return dlg.FileName
        End Using
        Return value
    End Function
End Class
