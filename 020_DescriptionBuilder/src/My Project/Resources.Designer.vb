' Strongly typed access to the part's string resources (My Project\Resources.resx).
Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The string resources of the part, read from the embedded Description_Builder.Resources.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Description_Builder.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property DragButtonMinutes() As String
            Get
                Return ResourceManager.GetString("DragButtonMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DragButtonWBS() As String
            Get
                Return ResourceManager.GetString("DragButtonWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcelWronglyDefined() As String
            Get
                Return ResourceManager.GetString("ExcelWronglyDefined", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Level() As String
            Get
                Return ResourceManager.GetString("Level", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotClickable() As String
            Get
                Return ResourceManager.GetString("NotClickable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoTextFound() As String
            Get
                Return ResourceManager.GetString("NoTextFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoTextToInsert() As String
            Get
                Return ResourceManager.GetString("NoTextToInsert", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
