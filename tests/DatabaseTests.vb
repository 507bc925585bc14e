''' <summary>
''' Drives the settings dialog and the connection-string editor as a user would. Answer is called
''' just before the step that opens windows, because it only waits for forms that were not open at
''' that moment. Database tests aim the connection at the listener StartStandIn starts on a free
''' port.
''' </summary>
Public Class DatabaseTests

    <Fact>
    Public Sub ViewScriptShowsTheJoinedScripts()
        Using dialog As New ApplicationSettingsDialog(New ApplicationSettings(Nothing))
            dialog.Show()
            ' The dialog shown above is already known to Answer, so only the window that the
            ' button opens is read.
            Dim shown = Answer(Press(Nothing))
            dialog.buttonViewScript.PerformClick()
            Assert.Equal(My.Resources.FilesToaster & My.Resources.RecordsManagerProcedures & vbNewLine & My.Resources.Indexes, shown.Result.Single())
        End Using
        ' These pin the resources themselves, so the equality above cannot pass on empty scripts.
        Assert.Contains("CREATE TABLE dbo.tblIndexValues", My.Resources.FilesToaster)
        Assert.Contains("CREATE PROCEDURE", My.Resources.RecordsManagerProcedures)
        Assert.EndsWith(vbLf, My.Resources.Indexes)
    End Sub

    <Fact>
    Public Sub ConnectionStringEditorOpensTheEditedConnection()
        Dim editor As New DatabaseDialog
        Dim port As Integer = FreePort()
        Dim value As String = "Initial Catalog=DocumentServer;Data Source=127.0.0.1," & port & ";User ID=sa;Password=x;Application Name=x"
        Using standIn As Process = StartStandIn(port)
            ' The input box shows the value with Provider=SQLOLEDB.1 put in front; after OK the
            ' open succeeds, and its message is answered too.
            Dim shown = Answer(Press("OK"), Press("OK"))
            Assert.Equal("Data Source=127.0.0.1," & port & ";Initial Catalog=DocumentServer;Password=x;User ID=sa", editor.EditValue(Nothing, Nothing, value))
            Assert.Equal({"Provider=SQLOLEDB.1;" & value, "Connection opened successfully"}, shown.Result)
            standIn.Kill()
        End Using

        ' Nothing listens at this fresh port, and the short timeout keeps the failed open quick;
        ' Provider is already present, so none is added.
        Dim kept As String = "Data Source=127.0.0.1," & FreePort() & ";Connection Timeout=2"
        Dim unanswered As String = kept & ";Provider=SQLOLEDB.1"
        Dim failed = Answer(Press("OK"), Press("OK"))
        Assert.Equal(kept, editor.EditValue(Nothing, Nothing, unanswered))
        Assert.Equal({unanswered, "Connection did not opened successfully"}, failed.Result)
        ' Cancelling the failure message returns the value as passed, Provider included.
        Answer(Press("OK"), Press("Cancel"))
        Assert.Equal(unanswered, editor.EditValue(Nothing, Nothing, unanswered))
    End Sub

    <Fact>
    Public Sub UpdateCreateDatabaseRunsTheScriptsInOrder()
        Dim settings As New ApplicationSettings(Nothing)
        Dim port As Integer = FreePort()
        Using dialog As New ApplicationSettingsDialog(settings), standIn As Process = StartStandIn(port)
            dialog.Show()
            settings.ConnectionString = "Data Source=127.0.0.1," & port & ";User ID=sa;Password=x"
            Dim shown = Answer(Press("OK"))
            dialog.buttonUpdateCreateDatabase.PerformClick()
            Assert.Equal({"Database succesfully updated."}, shown.Result)
            standIn.Kill()
            Dim received As String = standIn.StandardOutput.ReadToEnd()
            ' Each entry is where that batch first appears in the printed output. Matching its
            ' sorted copy proves the order, while a missing batch gives -1, which the next line
            ' catches.
            Dim positions = {"SELECT        CONCAT(", "CREATE LOGIN [NT AUTHORITY\NETWORK SERVICE]", My.Resources.FilesToaster, My.Resources.RecordsManagerProcedures, My.Resources.Indexes}.Select(Function(batch) received.IndexOf(batch)).ToArray()
            Assert.Equal(positions.OrderBy(Function(p) p), positions)
            Assert.DoesNotContain(-1, positions)

            ' Nothing listens at the port now.
            settings.ConnectionString &= ";Connect Timeout=2"
            Dim failed = Answer(Press("OK"))
            dialog.buttonUpdateCreateDatabase.PerformClick()
            Assert.NotEqual("Database succesfully updated.", failed.Result.Single())
            ' The failed update still gives the default cursor back.
            Assert.Equal(Cursors.Default, dialog.Cursor)
        End Using
    End Sub

End Class
