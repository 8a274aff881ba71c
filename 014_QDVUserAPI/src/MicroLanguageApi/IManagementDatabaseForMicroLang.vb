Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.ManagementDatabase

Namespace MicroLanguageApi
    ''' <summary>
    ''' A management database as the mini-macros of a management database reach it (macro
    ''' buttons, running a macro: the members of IManagementDatabase).
    ''' </summary>
    Public Interface IManagementDatabaseForMicroLang
        Inherits IManagementDatabase
    End Interface
End Namespace
