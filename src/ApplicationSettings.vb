Imports System.ComponentModel
Imports System.Drawing.Design

''' <summary>
''' The web service's settings, read from and written to the appSettings of its Web.config
''' </summary>
''' <remarks></remarks>
Public Class ApplicationSettings
    Inherits ApplicationSettingsBase

    Public Sub New(ByVal settingsFilePath As String)
        MyBase.New(settingsFilePath)
    End Sub

    <Editor(GetType(DatabaseDialog), GetType(UITypeEditor))> _
    Public Property ConnectionString As String

    Public Property UseWindowsAuthentication As Boolean

    <Editor(GetType(FolderPathEditor), GetType(UITypeEditor))> _
    Public Property DocumentsFolder As String

    Public Overrides Sub Reset()
        ConnectionString = "Data Source=localhost;Initial Catalog=DocumentServer;Integrated Security=SSPI"
        UseWindowsAuthentication = True
        DocumentsFolder = ""
    End Sub

End Class
