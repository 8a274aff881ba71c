Imports Ixdaza.UserApi

Namespace MicroLanguageApi
    ''' <summary>
    ''' A set database as the mini-macros of a set database reach it.
    ''' </summary>
    Public Interface ISetDatabaseForMicroLang
        Inherits ISetDatabase

        ''' <summary>
        ''' Runs the macro MacroName of the set database with the legacy calling context (ByRef, as
        ''' the generated code passes it); the error comes back through e.
        ''' </summary>
        Sub RunQdvMacro(MacroName As String, ByRef e As MacroExecutionError, ByRef context As QDVAPIFunctions.CallingContext)
    End Interface
End Namespace
