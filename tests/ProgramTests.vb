Imports System.Xml.Linq

''' <summary>
''' Runs the built program under mono beside a Web.config, presses one key in its window and checks
''' the file it leaves. In both tests, the transport credential type of CustomBasicHttpBinding
''' follows UseWindowsAuthentication when the window closes, while the other appSettings keys and
''' system.web come through.
''' </summary>
Public Class ProgramTests

    ''' <summary>
    ''' {0} fills only the clientCredentialType of CustomBasicHttpBinding. OtherBinding stays Ntlm,
    ''' so a test shows whether the program touches just that one binding.
    ''' </summary>
    Private Const WebConfig As String = _
        "<configuration><appSettings><add key=""ConnectionString"" value=""Data Source=db1"" />" & _
        "<add key=""UseWindowsAuthentication"" value=""False"" /><add key=""DocumentsFolder"" value=""/srv/docs"" />" & _
        "<add key=""Other"" value=""kept"" /></appSettings><system.web /><system.serviceModel><bindings><basicHttpBinding>" & _
        "<binding name=""CustomBasicHttpBinding""><security mode=""TransportCredentialOnly"">" & _
        "<transport clientCredentialType=""{0}"" /></security></binding><binding name=""OtherBinding"">" & _
        "<security mode=""TransportCredentialOnly""><transport clientCredentialType=""Ntlm"" /></security></binding>" & _
        "</basicHttpBinding></bindings>" & _
        "</system.serviceModel></configuration>"

    <Fact>
    Public Sub CancelKeepsTheSettingsAndSetsTheCredentialType()
        ' The file says UseWindowsAuthentication False, so Escape still turns Windows into None;
        ' DeepEquals over the whole document shows nothing else changed.
        Dim config As XDocument = XDocument.Parse(RunProgram(String.Format(WebConfig, "Windows"), "", "Escape"))
        Dim expected As XDocument = XDocument.Parse(String.Format(WebConfig, "None"))
        Assert.True(XNode.DeepEquals(expected, config), config.ToString())
    End Sub

    <Fact>
    Public Sub ResetThenSaveWritesTheDefaults()
        Dim config As XDocument = XDocument.Parse(RunProgram(String.Format(WebConfig, "None"), "/reset", "Return"))
        Dim values As Dictionary(Of String, String) = config.Root.Element("appSettings").Elements("add").ToDictionary(Function(a) a.@key, Function(a) a.@value)
        Assert.Equal("Data Source=localhost;Initial Catalog=DocumentServer;Integrated Security=SSPI", values("ConnectionString"))
        Assert.Equal("True", values("UseWindowsAuthentication"))
        Assert.Equal("", values("DocumentsFolder"))
        Assert.Equal("kept", values("Other"))
        Assert.NotNull(config.Root.Element("system.web"))
        ' First() finds the CustomBasicHttpBinding transport, which comes before OtherBinding; the
        ' reset's True turns None into Windows.
        Assert.Equal("Windows", config.Descendants("transport").First().@clientCredentialType)
    End Sub

End Class
