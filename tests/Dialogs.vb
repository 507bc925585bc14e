Imports System.Reflection
Imports System.Threading.Tasks

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the windows that a job opens, as a user would, from a thread of the test's own, and
''' starts the built programs as a user starts them.
''' </summary>
Friend Module Dialogs

    ''' <summary>
    ''' Waits for each next window that was not open before, runs its answer on the window's own
    ''' thread, and gives back what each answer returned.
    ''' </summary>
    Function Answer(ByVal ParamArray answers() As Func(Of Form, String)) As Task(Of String())
        Dim seen As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Return Task.Run(Function()
                            Dim results As New List(Of String)
                            Dim deadline As Date = Now.AddSeconds(60)
                            While results.Count < answers.Length AndAlso Now < deadline
                                Threading.Thread.Sleep(300)
                                Dim form As Form = Nothing
                                Try
                                    form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso Not seen.Contains(f))
                                Catch ex As InvalidOperationException
                                    ' The list changed while it was read; read it again.
                                End Try
                                If form IsNot Nothing Then
                                    seen.Add(form)
                                    results.Add(CStr(form.Invoke(answers(results.Count), form)))
                                End If
                            End While
                            Return results.ToArray()
                        End Function)
    End Function

    ''' <summary>
    ''' Reads what a window shows (a message box's message, else its text boxes' text), then clicks
    ''' the button of that text, or closes the window when there is none.
    ''' </summary>
    Function Press(ByVal buttonText As String) As Func(Of Form, String)
        Return Function(form)
                   Dim controls As List(Of Control) = AllControls(form)
                   Dim message As FieldInfo = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                   Dim shown As String = If(message IsNot Nothing, CStr(message.GetValue(form)), _
                       String.Join(vbLf, controls.OfType(Of TextBoxBase).Select(Function(t) t.Text)))
                   Dim button As Button = controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = buttonText)
                   If button Is Nothing Then
                       form.Close()
                   Else
                       button.PerformClick()
                   End If
                   Return shown
               End Function
    End Function

    Private Function AllControls(ByVal parent As Control) As List(Of Control)
        Dim found As New List(Of Control)
        For Each child As Control In parent.Controls
            found.Add(child)
            found.AddRange(AllControls(child))
        Next
        Return found
    End Function

    ''' <summary>
    ''' Starts the built program under mono from a folder of its own, beside the given Web.config,
    ''' presses the key in its window and returns the Web.config it leaves.
    ''' </summary>
    Function RunProgram(ByVal webConfig As String, ByVal arguments As String, ByVal key As String) As String
        Dim built As String = AppDomain.CurrentDomain.BaseDirectory
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        For Each file As String In Directory.GetFiles(built, "System.*.dll").Concat(Directory.GetFiles(built, "DocumentServerConfigure.exe*"))
            IO.File.Copy(file, Path.Combine(folder, Path.GetFileName(file)))
        Next
        IO.File.WriteAllText(Path.Combine(folder, "Web.config"), webConfig)
        Using program As Process = Start("mono", """" & Path.Combine(folder, "DocumentServerConfigure.exe") & """ " & arguments)
            Dim window As String = Start("timeout", "30 xdotool search --sync --onlyvisible --name ""Web Service Configuration""").StandardOutput.ReadLine()
            Start("xdotool", "key --window " & window & " " & key).WaitForExit()
            Assert.True(program.WaitForExit(30000), "The window did not close.")
        End Using
        Return IO.File.ReadAllText(Path.Combine(folder, "Web.config"))
    End Function

    ''' <summary>
    ''' Starts the SQL Server stand-in at the port and waits until it listens.
    ''' </summary>
    Function StartStandIn(ByVal port As Integer) As Process
        Dim standIn As Process = Start("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServerStandIn.exe") & """ " & port)
        standIn.StandardOutput.ReadLine()
        Return standIn
    End Function

    Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function

    Private Function Start(ByVal fileName As String, ByVal arguments As String) As Process
        Return Process.Start(New ProcessStartInfo(fileName, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
    End Function

End Module
