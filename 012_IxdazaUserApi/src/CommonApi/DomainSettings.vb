Imports System.DirectoryServices.AccountManagement

Namespace Global.Ixdaza.CommonApi

    ''' <summary>
    ''' How to reach the Windows domain whose users and groups are read, as a macro gives it (plain
    ''' texts; the program keeps its own settings encrypted).
    ''' </summary>
    Public Class DomainSettings

        ''' <summary>
        ''' 0 for settings written before the version existed, 1 for default settings, 2 for given
        ''' ones.
        ''' </summary>
        Public Property Version As Byte = 0

        ''' <summary>
        ''' True: the domain of the current user, with his own rights; the other values are not used.
        ''' </summary>
        Public Property DefaultSettings As Boolean = True

        Public Property ContextType As ContextType = ContextType.Domain

        Public Property DomainName As String = ""

        Public Property ContainerName As String = ""

        Public Property UserName As String = ""

        Public Property Password As String = ""

        Public Property ContextOptions As ContextOptions = ContextOptions.Negotiate

    End Class

End Namespace
