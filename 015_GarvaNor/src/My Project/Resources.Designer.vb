' Strongly typed access to the part's string resources (My Project\Resources.resx).
Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The string resources of the part, read from the embedded GarvaNor.Resources.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("GarvaNor.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property CannotWriteToLocation() As String
            Get
                Return ResourceManager.GetString("CannotWriteToLocation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileWasWrittenSuccess() As String
            Get
                Return ResourceManager.GetString("FileWasWrittenSuccess", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidDate() As String
            Get
                Return ResourceManager.GetString("InvalidDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MSProjectNotInstalled() As String
            Get
                Return ResourceManager.GetString("MSProjectNotInstalled", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property XMLFilesQuery() As String
            Get
                Return ResourceManager.GetString("XMLFilesQuery", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
