' Stand-in for the COM class ADODB.Connection (Microsoft ActiveX Data Objects), which this
' machine cannot have: it opens the connection string, less its OLE DB-only Provider key,
' through System.Data.SqlClient.
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace Global.ADODB

    Public Class Connection

        Private mConnection As SqlConnection

        Public Property ConnectionString As String

        Public Sub Open()
            Dim builder As New DbConnectionStringBuilder
            builder.ConnectionString = ConnectionString
            builder.Remove("Provider")
            mConnection = New SqlConnection(builder.ConnectionString)
            mConnection.Open()
        End Sub

        Public Sub Close()
            mConnection.Close()
        End Sub

    End Class

End Namespace
