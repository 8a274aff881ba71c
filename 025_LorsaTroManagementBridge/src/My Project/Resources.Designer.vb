Namespace My.Resources

    ''' <summary>
    ''' The strings of the library, read from Resources.resx (embedded as LorsaTro.ManagementBridge.Resources).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("LorsaTro.ManagementBridge.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property DirectoryNotExists() As String
            Get
                Return ResourceManager.GetString("DirectoryNotExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileDialog_SelectEstimate_Filter() As String
            Get
                Return ResourceManager.GetString("FileDialog_SelectEstimate_Filter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileDialog_SelectEstimate_Title() As String
            Get
                Return ResourceManager.GetString("FileDialog_SelectEstimate_Title", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
