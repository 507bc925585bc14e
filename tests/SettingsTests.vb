Imports System.Xml.Linq

''' <summary>
''' Checks the settings objects and their editors directly. The Defaults button writes Reset's
''' values into the settings it was given, and the folder editor returns a chosen or passed folder.
''' A settings file is read and saved through SafeLoad and Save, by key and independent of culture.
''' </summary>
Public Class SettingsTests

    ''' <summary>
    ''' ConnStr is the file key for ConnectionString, and Rate adds a Decimal whose text form could
    ''' depend on culture.
    ''' </summary>
    Private Class KeyedSettings
        Inherits ApplicationSettingsBase

        Public Sub New(ByVal settingsFilePath As String)
            MyBase.New(settingsFilePath)
        End Sub

        <ApplicationSettingsKey("ConnStr")> _
        Public Property ConnectionString As String

        Public Property Rate As Decimal

        Public Overrides Sub Reset()
            ConnectionString = "default"
        End Sub
    End Class

    <Fact>
    Public Sub DefaultsButtonPutsTheDefaultsBack()
        Dim settings As New ApplicationSettings(Nothing)
        settings.ConnectionString = "Data Source=db1"
        settings.UseWindowsAuthentication = False
        settings.DocumentsFolder = "/srv/docs"
        Using dialog As New ApplicationSettingsDialog(settings)
            dialog.Show()
            ' The assertions run after the dialog is disposed, so the button must have changed the
            ' settings object itself.
            dialog.buttonDefaults.PerformClick()
        End Using
        Assert.Equal("Data Source=localhost;Initial Catalog=DocumentServer;Integrated Security=SSPI", settings.ConnectionString)
        Assert.True(settings.UseWindowsAuthentication)
        Assert.Equal("", settings.DocumentsFolder)
    End Sub

    <Fact>
    Public Sub FolderEditorReturnsTheChosenFolder()
        Dim editor As New FolderPathEditor
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Dim missing As String = Path.Combine(folder, "missing")
        ' An existing folder with OK comes back as it was, and Cancel on a missing folder returns
        ' the passed value.
        Answer(Press("OK"))
        Assert.Equal(folder, editor.EditValue(Nothing, Nothing, folder))
        Answer(Press("Cancel"))
        Assert.Equal(missing, editor.EditValue(Nothing, Nothing, missing))
        ' A missing folder opens the dialog where an empty value does.
        Answer(Press("OK"))
        Dim fromEmpty As Object = editor.EditValue(Nothing, Nothing, "")
        Answer(Press("OK"))
        Assert.Equal(fromEmpty, editor.EditValue(Nothing, Nothing, missing))
    End Sub

    <Fact>
    Public Sub SettingsFileRules()
        Dim file As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim settings As New KeyedSettings(file)
        settings.ConnectionString = "changed"
        ' No file exists at this random path yet, so SafeLoad leaves Reset's value in place of the
        ' change.
        settings.SafeLoad()
        Assert.Equal("default", settings.ConnectionString)

        ' Both keys are written, so the test shows that ConnStr, not the property's name, is the
        ' one read.
        IO.File.WriteAllText(file, "<configuration><appSettings><add key=""ConnStr"" value=""by key"" />" & _
            "<add key=""ConnectionString"" value=""by name"" /><add key=""Rate"" value=""2.5"" /></appSettings><system.web /></configuration>")
        ' A file reads and writes the same under another regional culture.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE writes decimals with a comma, so reading 2.5 as 2.5D and saving it back as 2.5
        ' shows the culture is not used.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        settings.SafeLoad()
        Assert.Equal("by key", settings.ConnectionString)
        Assert.Equal(2.5D, settings.Rate)

        settings.ConnectionString = "saved"
        settings.Save()
        Threading.Thread.CurrentThread.CurrentCulture = culture
        Dim saved As XDocument = XDocument.Load(file)
        ' Save updates ConnStr in place and keeps the by-name entry and the order of entries as
        ' they were.
        Assert.Equal({"ConnStr=saved", "ConnectionString=by name", "Rate=2.5"}, saved.Root.Element("appSettings").Elements().Select(Function(a) a.@key & "=" & a.@value))
        Assert.NotNull(saved.Root.Element("system.web"))
    End Sub

End Class
