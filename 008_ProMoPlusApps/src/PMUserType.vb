''' <summary>
''' User kinds coded 0 to 4: Application, NTGroup, Windows authentication or OIDC.
''' </summary>
Public Enum PMUserType
    None = 0
    Application = 1
    NTGroup = 2
    WindowsAuthentication = 3
    Oidc = 4
End Enum
