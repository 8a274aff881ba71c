Imports System.Net.NetworkInformation

''' <summary>
''' Licence settings kept in the registry: the user's registration data, the chosen licence code
''' and server address, the locks an administrator puts on them, the list of unlock codes, and the
''' identifier of the computer.
''' Settings are written for all users (HKEY_LOCAL_MACHINE) when the user may, else for the current
''' user; they are read in the same order.
''' </summary>
Partial Public NotInheritable Class LicenseVersion

    Private Const QDVKey As String = "SOFTWARE\QDV\MAIN"
    ''' <summary>
    ''' Password of the licence data the program stores itself (EncryptString, borrowed token).
    ''' </summary>
    Private Const LicenseDataPassword As String = "LorsaTro.Common.LicenseVersion"

    ''' <summary>
    ''' The registration data typed in the licence manager.
    ''' </summary>
    Public Shared Sub GetRegistrationData(ByRef userName As String, ByRef userCompany As String, ByRef userTelephone As String, ByRef userEmail As String)
        userName = ReadUserString("UserName")
        userCompany = ReadUserString("UserCompany")
        userTelephone = ReadUserString("UserTelephone")
        userEmail = ReadUserString("UserEmail")
    End Sub

    Private Shared Function ReadUserString(valueName As String) As String
        Dim value As Object = CommonUtility.AccessRegistry.ReadAKey(valueName)
        Return If(value Is Nothing, "", value.ToString())
    End Function

    ''' <summary>
    ''' Stores a licence setting ("LicenseCode", "ServerAddress") for all users when possible and
    ''' returns True; otherwise stores it for the current user only and returns False.
    ''' </summary>
    Public Shared Function WriteSelectedDataToRegistry(valueName As String, value As String) As Boolean
        Try
            CommonUtility.AccessRegistry.WriteAKeyToLocalMachine(valueName, value, CommonUtility.AccessRegistry.DataType.REG_SZ)
            Return True
        Catch
            CommonUtility.AccessRegistry.WriteAKey(valueName, value, CommonUtility.AccessRegistry.DataType.REG_SZ)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The licence setting for all users, else for the current user, else "".
    ''' </summary>
    Public Shared Function GetSelectedDataFromRegistry(valueName As String) As String
        Dim value As Object = CommonUtility.AccessRegistry.ReadAKeyLMQDV(QDVKey, valueName)
        If value Is Nothing OrElse value.ToString() = "" Then value = CommonUtility.AccessRegistry.ReadAKey(valueName)
        Return If(value Is Nothing, "", value.ToString())
    End Function

    ''' <summary>
    ''' Records, for all users, whether only an administrator may change the setting.
    ''' </summary>
    Public Shared Sub PreventNonAdminsFromEntering(valueName As String, prevent As Boolean)
        Try
            CommonUtility.AccessRegistry.WriteAKeyToLocalMachine(valueName & "_AdminOnly", If(prevent, 1, 0), CommonUtility.AccessRegistry.DataType.REG_DWORD)
        Catch
        End Try
    End Sub

    Public Shared Function GetPreventNonAdminFrom(valueName As String) As Boolean
        Return ReadMachineFlag(valueName & "_AdminOnly")
    End Function

    ''' <summary>
    ''' True when an administrator imposes the corporate licence.
    ''' </summary>
    Public Shared Function ReadForcedCorporateByAdmin() As Boolean
        Return ReadMachineFlag("ForcedCorporateLicense")
    End Function

    ''' <summary>
    ''' The licence server address imposed by an administrator, or "". itIsForcedAndItsCorporate
    ''' tells whether the server is then the only licence source allowed.
    ''' </summary>
    Public Shared Function ReadForcedLicenseAddressByAdmin(ByRef itIsForcedAndItsCorporate As Boolean) As String
        Dim value As Object = CommonUtility.AccessRegistry.ReadAKeyLMQDV(QDVKey, "ForcedServerAddress")
        Dim address As String = If(value Is Nothing, "", value.ToString().Trim())
        itIsForcedAndItsCorporate = address <> "" AndAlso ReadMachineFlag("ForcedServerOnly")
        Return address
    End Function

    Private Shared Function ReadMachineFlag(valueName As String) As Boolean
        Dim value As Object = CommonUtility.AccessRegistry.ReadAKeyLMQDV(QDVKey, valueName)
        Dim number As Integer = 0
        Return value IsNot Nothing AndAlso Integer.TryParse(value.ToString(), number) AndAlso number <> 0
    End Function

    ''' <summary>
    ''' Encrypts licence data the program keeps itself (the list of unlock codes).
    ''' </summary>
    Public Shared Function EncryptString(text As String) As String
        Return Crypto.EncryptData(text, LicenseDataPassword)
    End Function

    Public Shared Function DecryptString(text As String) As String
        Return Crypto.DecryptData(text, LicenseDataPassword)
    End Function

    ''' <summary>
    ''' Identifier of this computer for licence codes: the 12 upper-case hexadecimal digits of the
    ''' physical address of its first working network adapter, or "CANTIDENTIFY".
    ''' </summary>
    Public Shared Function GetUniqueIdentifierToHardware() As String
        Try
            Dim adapters = NetworkInterface.GetAllNetworkInterfaces().
                Where(Function(adapter) adapter.NetworkInterfaceType <> NetworkInterfaceType.Loopback AndAlso
                                        adapter.NetworkInterfaceType <> NetworkInterfaceType.Tunnel).
                OrderBy(Function(adapter) If(adapter.OperationalStatus = OperationalStatus.Up, 0, 1)).
                ThenBy(Function(adapter) adapter.Id, StringComparer.Ordinal)
            For Each adapter As NetworkInterface In adapters
                Dim address As Byte() = adapter.GetPhysicalAddress().GetAddressBytes()
                If address.Length = 6 AndAlso address.Any(Function(b) b <> 0) Then
                    Return BitConverter.ToString(address).Replace("-", "").ToUpperInvariant()
                End If
            Next
        Catch
        End Try
        Return "CANTIDENTIFY"
    End Function

End Class
