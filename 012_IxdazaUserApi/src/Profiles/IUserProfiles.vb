' Profiles of one estimate, with the active and default profile, lookup by ID, and Refresh.
Imports System.Collections.Generic
Imports Ixdaza.CommonApi

Namespace Profiles
Public Interface IUserProfiles

    ReadOnly Property Estimate As IEstimate

    ReadOnly Property Profiles As IEnumerable(Of IUserProfile)
    ReadOnly Property ActiveProfile As IUserProfile
    ReadOnly Property DefaultProfile As IUserProfile

    Function GetProfileByID(ByVal profileID As String) As IUserProfile

    Sub Refresh()
End Interface
End Namespace
