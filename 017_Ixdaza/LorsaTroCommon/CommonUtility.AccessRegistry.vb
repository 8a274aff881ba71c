Imports Microsoft.Win32

Partial Public NotInheritable Class CommonUtility

    ''' <summary>
    ''' The program's values in the registry: per user under HKEY_CURRENT_USER\Software\QDV\MAIN,
    ''' for all users (written by an administrator) under HKEY_LOCAL_MACHINE\SOFTWARE\QDV\MAIN.
    ''' </summary>
    Public NotInheritable Class AccessRegistry

        Private Const QDVKey As String = "SOFTWARE\QDV\MAIN"
        Private Const ProMoPlusKey As String = "SOFTWARE\ProMoPlus"
        ''' <summary>
        ''' Optional text file beside the program, "name=value" per line, through which an
        ''' installation fixes the update settings for everybody.
        ''' </summary>
        Private Const UpdateSettingsFileName As String = "UpdateSettings.inf"

        ''' <summary>
        ''' The registry value kinds, under the names the callers use.
        ''' </summary>
        Public Enum DataType
            REG_SZ = 1
            [String] = 1
            DT_String = 1
            vbstring = 1
            REG_DWORD = 4
            Number = 4
            DT_DWord = 4
        End Enum

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The per-user value, or Nothing when it does not exist or cannot be read.
        ''' </summary>
        Public Shared Function ReadAKey(valueName As String) As Object
            Return ReadValue(Registry.CurrentUser, QDVKey, valueName)
        End Function

        ''' <summary>
        ''' Writes the per-user value. Returns False when it cannot be written.
        ''' </summary>
        Public Shared Function WriteAKey(valueName As String, value As Object, type As DataType) As Boolean
            Return WriteValue(Registry.CurrentUser, QDVKey, valueName, value, type)
        End Function

        ''' <summary>
        ''' Writes the value for all users; needs administrator rights (the failure is thrown).
        ''' </summary>
        Public Shared Sub WriteAKeyToLocalMachine(valueName As String, value As Object, type As DataType)
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(QDVKey)
                key.SetValue(valueName, ConvertValue(value, type), ToValueKind(type))
            End Using
        End Sub

        ''' <summary>
        ''' The value set for all users when there is one (disable is then set: the user may not
        ''' change it), else the per-user value, else Nothing.
        ''' </summary>
        Public Shared Function ReadAKeyCUandLM(valueName As String, ByRef disable As Boolean) As Object
            Dim value As Object = ReadValue(Registry.LocalMachine, QDVKey, valueName)
            If value IsNot Nothing Then
                disable = True
                Return value
            End If
            Return ReadValue(Registry.CurrentUser, QDVKey, valueName)
        End Function

        ''' <summary>
        ''' A value of any key of HKEY_LOCAL_MACHINE, or Nothing.
        ''' </summary>
        Public Shared Function ReadAKeyLMQDV(subKey As String, valueName As String) As Object
            Return ReadValue(Registry.LocalMachine, subKey, valueName)
        End Function

        Public Shared Function ReadAKeyLMProMoPlus(valueName As String) As String
            Dim value As Object = ReadValue(Registry.LocalMachine, ProMoPlusKey, valueName)
            Return If(value Is Nothing, "", value.ToString())
        End Function

        Public Shared Function WriteAKeyLMProMoPlus(valueName As String, value As Object, type As DataType) As Boolean
            Return WriteValue(Registry.LocalMachine, ProMoPlusKey, valueName, value, type)
        End Function

        ''' <summary>
        ''' Major version of the installed Excel (16 for "Excel.Application.16"), 0 when none is
        ''' registered.
        ''' </summary>
        Public Shared Function GetExcelVersionFromRegistry() As Integer
            Return GetOfficeVersion("Excel.Application\CurVer")
        End Function

        Public Shared Function GetWordVersionFromRegistry() As Integer
            Return GetOfficeVersion("Word.Application\CurVer")
        End Function

        ''' <summary>
        ''' The update status fixed by the installation, or "".
        ''' </summary>
        Public Shared Function ReadUpdateStatusFromFile() As String
            Return ReadUpdateSetting("UpdateStatus")
        End Function

        ''' <summary>
        ''' The update address fixed by the installation, or "".
        ''' </summary>
        Public Shared Function ReadUpdateAddressFromFile() As String
            Return ReadUpdateSetting("UpdateAddress")
        End Function

        Private Shared Function ReadUpdateSetting(settingName As String) As String
            Try
                Dim fileName As String = Path.Combine(ApplicationStartupPath(), UpdateSettingsFileName)
                If Not File.Exists(fileName) Then Return ""
                For Each line As String In File.ReadAllLines(fileName)
                    Dim position As Integer = line.IndexOf("="c)
                    If position > 0 AndAlso String.Equals(line.Substring(0, position).Trim(), settingName, StringComparison.OrdinalIgnoreCase) Then
                        Return line.Substring(position + 1).Trim()
                    End If
                Next
            Catch
            End Try
            Return ""
        End Function

        Private Shared Function GetOfficeVersion(subKey As String) As Integer
            Dim value As Object = ReadValue(Registry.ClassesRoot, subKey, "")
            If value Is Nothing Then Return 0
            Dim text As String = value.ToString()
            Dim version As Integer
            If Integer.TryParse(text.Substring(text.LastIndexOf("."c) + 1), version) Then Return version
            Return 0
        End Function

        Private Shared Function ReadValue(root As RegistryKey, subKey As String, valueName As String) As Object
            Try
                Using key As RegistryKey = root.OpenSubKey(subKey, False)
                    If key Is Nothing Then Return Nothing
                    Return key.GetValue(valueName)
                End Using
            Catch
                Return Nothing
            End Try
        End Function

        Private Shared Function WriteValue(root As RegistryKey, subKey As String, valueName As String, value As Object, type As DataType) As Boolean
            Try
                Using key As RegistryKey = root.CreateSubKey(subKey)
                    key.SetValue(valueName, ConvertValue(value, type), ToValueKind(type))
                End Using
                Return True
            Catch
                Return False
            End Try
        End Function

        Private Shared Function ConvertValue(value As Object, type As DataType) As Object
            If type = DataType.REG_DWORD Then Return If(value Is Nothing, 0, CInt(value))
            Return If(value Is Nothing, "", value.ToString())
        End Function

        Private Shared Function ToValueKind(type As DataType) As RegistryValueKind
            If type = DataType.REG_DWORD Then Return RegistryValueKind.DWord
            Return RegistryValueKind.String
        End Function
    End Class

End Class
