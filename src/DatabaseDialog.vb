' Edits a connection string from a property grid in a modal step. It hands the current value to
' the OLE DB data link dialog and keeps a fixed set of key=value pairs from the edited string. It
' then tries to open a connection and returns the kept pairs, sorted and joined with semicolons.
Imports System.Drawing.Design
Imports System.ComponentModel
Public Class DatabaseDialog
    Inherits UITypeEditor
    Private cn As ADODB.Connection
    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Dim connectionArray As New List(Of String)
        Try
            Dim objDataLinks As MSDASC.DataLinks = New MSDASC.DataLinks
            cn = New ADODB.Connection
            ' A string with no Provider key gets the SQL Server OLE DB provider put in front for
            ' the dialog; the provider is later left out of the result.
            If Not (value.ToString.Contains("Provider=")) Then
                cn.ConnectionString = "Provider=SQLOLEDB.1;" & value.ToString
            Else
                cn.ConnectionString = value.ToString
            End If

            objDataLinks.PromptEdit(cn)
            Dim parts() As String = cn.ConnectionString.Split(";")
            For Each pair As String In parts
                ' Keys must match exactly: "Data Source=srv" is kept whole, while the Provider
                ' value is only written to the console.
                Dim keyValue() As String = pair.Split("=")
                Dim key As String = keyValue(0)
                Select Case key
                    Case "Provider"
                        Console.WriteLine(keyValue(1))
                    Case "Integrated Security", "Persist Security Info", "Initial Catalog", "Data Source", "User ID", "Password", "Connection Timeout"
                        connectionArray.Add(pair)
                End Select
            Next
            cn.Open()
            MsgBox("Connection opened successfully")
            cn.Close()
            connectionArray.Sort()
            Return MyBase.EditValue(context, provider, Join(connectionArray.ToArray, ";"))

        Catch ex As Exception
            ' On OK, the pairs gathered so far are returned, which is empty if the error came
            ' before parsing. Cancel keeps the old value.
            Select Case MsgBox("Connection did not opened successfully", MsgBoxStyle.OkCancel + MsgBoxStyle.Critical)

                Case vbOK
                    Return MyBase.EditValue(context, provider, Join(connectionArray.ToArray, ";"))
                Case vbCancel
                    Return value
            End Select

        End Try
        Return Nothing
    End Function
End Class
