Imports Ixdaza.DynamicCompilation
Namespace Global.Ixdaza
    ''' <summary>
    ''' Version de l'API à utiliser pour compiler une macro
    ''' </summary>
    Public Enum UserApiVersion
        ''' <summary>
        ''' Macro écrite avec l'API 1
        ''' </summary>
        Api1 = 0
        ''' <summary>
        ''' Macro écrite avec l'API 2
        ''' </summary>
        Api2 = 1
    End Enum
End Namespace
