' Lets a property grid pick a folder through a modal folder browser, starting at the current path
' when that folder exists, and returns the chosen path.
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.IO

Public Class FolderPathEditor
    Inherits UITypeEditor

    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        Dim currentValue As String = CType(value, String)
        Dim dialog As New FolderBrowserDialog
        If (Directory.Exists(currentValue)) Then
            dialog.SelectedPath = currentValue
        End If

        If dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            Return dialog.SelectedPath
        Else

            ' Cancelling leaves the value as it was.
            Return value
        End If
    End Function
End Class
