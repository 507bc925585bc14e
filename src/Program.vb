''' <summary>
''' Hands the command-line arguments to Configure.Main.Run on an STA thread.
''' </summary>
Module Program

    <STAThread()> _
    Sub Main(ByVal arguments() As String)
        Configure.Main.Run(arguments)
    End Sub

End Module
