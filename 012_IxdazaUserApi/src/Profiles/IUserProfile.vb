' One user profile: ID, full name and NTGroup.
Namespace Profiles
Public Interface IUserProfile

    ReadOnly Property ID As String
    ReadOnly Property FullName As String
    ReadOnly Property NTGroup As String

End Interface
End Namespace
