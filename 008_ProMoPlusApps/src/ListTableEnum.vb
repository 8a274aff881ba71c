''' <summary>
''' Identifies list tables by fixed integer codes running from 4 through 10.
''' </summary>
Public Enum ListTableEnum
    UsersForAdmin = 4
    users = 5
    xlreports = 6
    embededdocuments = 7
    custom = 8
    ntaccount = 9
    UsersForProjects = 10
End Enum
