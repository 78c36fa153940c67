Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to My Project\Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("ProCleaner.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' The RTF details of a startup entry whose file exists.
        ''' </summary>
        Friend ReadOnly Property rtfStartup() As String
            Get
                Return ResourceManager.GetString("rtfStartup")
            End Get
        End Property

        ''' <summary>
        ''' The RTF details of a startup entry whose file is missing.
        ''' </summary>
        Friend ReadOnly Property rtfStartupNotFound() As String
            Get
                Return ResourceManager.GetString("rtfStartupNotFound")
            End Get
        End Property
    End Module
End Namespace
