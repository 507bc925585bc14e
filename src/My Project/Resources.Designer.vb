Namespace My.Resources

    ''' <summary>
    ''' The SQL Server scripts of My Project\Resources.resx
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("DocumentServer.Configure.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property FilesToaster() As String
            Get
                Return ResourceManager.GetString("FilesToaster")
            End Get
        End Property

        Friend ReadOnly Property RecordsManagerProcedures() As String
            Get
                Return ResourceManager.GetString("RecordsManagerProcedures")
            End Get
        End Property

        Friend ReadOnly Property Indexes() As String
            Get
                Return ResourceManager.GetString("Indexes")
            End Get
        End Property

    End Module

End Namespace
