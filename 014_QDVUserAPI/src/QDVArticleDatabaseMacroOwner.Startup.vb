Imports Ixdaza.DynamicCompilation

''' <summary>
''' What an article database offers as a macro owner beyond its mini-macros: nothing. It holds no
''' normal macros, so there is no startup code for them and they cannot be compiled.
''' </summary>
Partial Friend Class QdvArticleDatabaseMacroOwner

    Private _FullName As String
    Private _Name As String

    Public Overrides ReadOnly Property DefaultStartupCodeVb As String
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultStartupCodeCsharp As String
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Overrides Function CompileAndRunNormalMacro(MacroName As String, macroFolder As String, FilesToCompile() As String, MacroID As String,
                                                       MacroLanguage As String, ByRef MessageStack() As String, CalledFromForeignMacroOwner As Boolean,
                                                       PathToDLL As String, JustCompile As Boolean, LinkedLibraries As Dictionary(Of String, String),
                                                       compileOptions As CompileOptions, ByRef compilerErrors As CodeDom.Compiler.CompilerErrorCollection,
                                                       Optional ByRef ErrorMetWhileCompiling As Boolean = False, Optional AvoidLicenseMessage As Boolean = False) As Object
        Throw New NotImplementedException()
    End Function

End Class
