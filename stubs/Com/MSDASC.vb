' Stand-in for the COM class MSDASC.DataLinks (the OLE DB "Data Link Properties" dialog), which
' this machine cannot have: the connection string is edited in a plain input box.
Namespace Global.MSDASC

    Public Class DataLinks

        ''' <summary>
        ''' OK writes the edited string back to the connection and returns True; Cancel leaves it.
        ''' </summary>
        Public Function PromptEdit(ByRef connection As Object) As Boolean
            Dim edited As String = InputBox("Connection string:", "Data Link Properties", connection.ConnectionString)
            If edited = "" Then
                Return False
            End If
            connection.ConnectionString = edited
            Return True
        End Function

    End Class

End Namespace
