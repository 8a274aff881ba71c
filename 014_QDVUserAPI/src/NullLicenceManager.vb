' Implements the license check as an empty method, so checking never fails.
Imports Ixdaza.UserApi

Class NullLicenceManager
    Implements ILicenseManager

    Public Sub CheckLicense() Implements ILicenseManager.CheckLicense
    End Sub
End Class
