''' <summary>
''' How to reach the Windows domain whose users and groups the program uses. The texts are kept
''' encrypted with Crypto.EncryptData, as they are stored in settings files.
''' </summary>
<Serializable()>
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
    ''' <summary>
    ''' A System.DirectoryServices.AccountManagement.ContextType value: 0 machine, 1 domain,
    ''' 2 application directory.
    ''' </summary>
    Public Property ContextType As Integer = 1
    Public Property DomainName As String = ""
    Public Property ContainerName As String = ""
    Public Property UserName As String = ""
    Public Property Password As String = ""
    ''' <summary>
    ''' The names of System.DirectoryServices.AccountManagement.ContextOptions, comma separated
    ''' (for example "Negotiate, Signing").
    ''' </summary>
    Public Property ContextOptions As String = ""
End Class
