' Declares one license check, hidden from IntelliSense by EditorBrowsable Never.
Imports System.ComponentModel
<EditorBrowsable(EditorBrowsableState.Never)>
Public Interface ILicenseManager
    Sub CheckLicense()
End Interface
