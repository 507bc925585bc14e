' Exception raised by the settings code, for instance when a property value cannot be turned into
' text.
Imports System
''' <summary>
''' Exception type used in the DocumentServer.Configure framework
''' </summary>
''' <remarks></remarks>
<Serializable()> Public Class ApplicationSettingsException

    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    ''' <summary>
    ''' Rebuilds a serialized instance, as the Serializable mark needs.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class
