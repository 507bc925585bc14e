' Loads the settings stored in the Web.config beside the executable and lets the user edit them in
' a dialog. It then rewrites the transport credential type of one WCF binding in that same file to
' match the chosen authentication mode. Run keeps a fixed order: load, optional reset, dialog,
' save on OK, then the XML update. The update loads the file after the save, so it works on the
' saved contents.
Imports System.IO
Imports System.Xml

Public Class Main

    Private Const SettingsFilePath As String = "Web.config"
    Private Const WindowsAuthenticationTypeString As String = _
        "DocumentServer.WebServiceInterface.WindowsAuthUsernameTokenManager, App_Code"
    Private Const UsernameAuthenticationTypeString As String = _
        "DocumentServer.WebServiceInterface.ServerUsernameTokenManager, App_Code"
    Private Const SecurityTokenManagerNodeXPath As String = _
        "/config:configuration/config:microsoft.web.services3/config:security/config:securityTokenManager/config:add"

    <STAThread()> _
    Public Shared Sub Run(ByVal arguments() As String)

        ' Load application settings
        Dim assemblyPath As String = Application.ExecutablePath
        Dim settingsPath As String = Path.Combine(Path.GetDirectoryName(assemblyPath), SettingsFilePath)
        Dim appSettings As New ApplicationSettings(settingsPath)
        appSettings.SafeLoad()

        ' Reset if requested
        If (arguments.Length > 0) AndAlso (arguments(0) = "/reset") Then
            appSettings.Reset()
        End If

        ' Configure application via GUI
        Dim appSettingsForm As New ApplicationSettingsDialog(appSettings)
        appSettingsForm.StartPosition = FormStartPosition.CenterScreen
        appSettingsForm.ShowInTaskbar = True
        ' Changes are saved only on OK; a cancelled dialog leaves the stored settings as they were
        ' loaded or reset.
        If appSettingsForm.ShowDialog = DialogResult.OK Then
            appSettings.Save()
        End If
        Try
            ' This runs even after Cancel, using the in-memory value. For example, after "/reset"
            ' and then Cancel, the reset authentication choice is still written into the binding.
            UpdateTokenManagerConfiguration(settingsPath, appSettings.UseWindowsAuthentication)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub
    Private Shared Sub UpdateTokenManagerConfiguration(ByVal configFilePath As String, ByVal useWindowsAuthentication As Boolean)
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(configFilePath)
            Dim configurationNode = xmlDoc.DocumentElement
            ' Each step takes the first matching child element, so the path configuration >
            ' system.serviceModel > bindings > basicHttpBinding must exist. If a step is missing,
            ' First throws, the handler below reports it, and the file is not saved.
            Dim systemServiceModelNode = _
                (From c In configurationNode.ChildNodes _
                    Where Not TypeOf c Is XmlComment AndAlso TypeOf c Is XmlElement AndAlso CType(c, XmlElement).Name = "system.serviceModel" _
                    ).Cast(Of XmlElement).ToList.First
            Dim bindingsNode = _
                (From c In systemServiceModelNode.ChildNodes _
                    Where Not TypeOf c Is XmlComment AndAlso TypeOf c Is XmlElement AndAlso CType(c, XmlElement).Name = "bindings" _
                    ).Cast(Of XmlElement).ToList.First
            Dim basicHttpBindingNode = _
                (From c In bindingsNode.ChildNodes _
                    Where Not TypeOf c Is XmlComment AndAlso TypeOf c Is XmlElement AndAlso CType(c, XmlElement).Name = "basicHttpBinding" _
                    ).Cast(Of XmlElement).ToList.First

            Dim bindingNodes = _
                (From c In basicHttpBindingNode.ChildNodes _
                    Where Not TypeOf c Is XmlComment AndAlso TypeOf c Is XmlElement AndAlso CType(c, XmlElement).Name = "binding" _
                    ).Cast(Of XmlElement).ToArray

            For Each bindingNode In bindingNodes
                ' A binding element without a name attribute gets Nothing here, which throws and
                ' ends the update before the save.
                If bindingNode.Attributes("name").Value = "CustomBasicHttpBinding" Then

                    Dim securityNodes = _
                        (From c In bindingNode.ChildNodes _
                            Where Not TypeOf c Is XmlComment AndAlso TypeOf c Is XmlElement AndAlso CType(c, XmlElement).Name = "security" _
                            ).Cast(Of XmlElement).ToArray

                    For Each securityNode In securityNodes
                        ' Only security elements in TransportCredentialOnly mode are changed;
                        ' other modes under the same binding are left alone.
                        If securityNode.Attributes("mode").Value = "TransportCredentialOnly" Then

                            Dim transportNode = _
                                (From c In securityNode.ChildNodes _
                                    Where Not TypeOf c Is XmlComment AndAlso TypeOf c Is XmlElement AndAlso CType(c, XmlElement).Name = "transport" _
                                    ).Cast(Of XmlElement).ToList.First

                            ' True writes "Windows" and False writes "None". The
                            ' clientCredentialType attribute must already exist, because it is
                            ' assigned, not created.
                            If useWindowsAuthentication Then
                                transportNode.Attributes("clientCredentialType").Value = "Windows"
                            Else
                                transportNode.Attributes("clientCredentialType").Value = "None"
                            End If

                        End If
                    Next
                End If
            Next

            ' The file is written back even when no binding matched, in which case its content is
            ' unchanged.
            xmlDoc.Save(configFilePath)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub
End Class
