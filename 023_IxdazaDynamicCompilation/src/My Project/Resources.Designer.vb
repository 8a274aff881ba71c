' Strongly typed access to the part's string resources (My Project\Resources.resx).
Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The string resources of the part, read from the embedded Ixdaza.DynamicCompilation.Resources.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Ixdaza.DynamicCompilation.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property CannotCompile() As String
            Get
                Return ResourceManager.GetString("CannotCompile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeContainsMacrosCall() As String
            Get
                Return ResourceManager.GetString("CodeContainsMacrosCall", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeContainsWorkbookAccess() As String
            Get
                Return ResourceManager.GetString("CodeContainsWorkbookAccess", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EntryPointMustBeLike() As String
            Get
                Return ResourceManager.GetString("EntryPointMustBeLike", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EntryPointNotFound() As String
            Get
                Return ResourceManager.GetString("EntryPointNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanguageNotSupported() As String
            Get
                Return ResourceManager.GetString("LanguageNotSupported", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
