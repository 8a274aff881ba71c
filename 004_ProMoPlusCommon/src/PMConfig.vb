''' <summary>
''' Holds remote database connection settings; replication and auto-load start as True, while the
''' other properties start as Nothing, False or zero.
''' </summary>
Public Class PMConfig

    Public Property Remote_Replicate As Boolean = True
    Public Property DatabaseType As Integer
    Public Property Remote_Address As String
    Public Property Remote_Database As String
    Public Property Remote_Login As String
    Public Property Remote_Password As String
    Public Property WindowsAuthentication As Boolean
    Public Property Remote_AutoLoad As Boolean = True

End Class
