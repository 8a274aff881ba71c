' Extends IGlobalVariables with a by-name lookup that returns the value as Object.
Imports Ixdaza.UserApi

Namespace MicroLanguageApi
    Public Interface IGlobalVariablesForMicroLang
        Inherits IGlobalVariables

        Function GetVariableValueForMicroLang(VariableName As String) As Object
    End Interface
End Namespace
