Imports System.Security.Cryptography
Imports System.Xml.Serialization

''' <summary>
''' Settings of a ClickOnce deployment: the administrator who publishes the program can make the
''' registration data mandatory, impose and lock the kind of licence, and enforce some user
''' settings. They come with the deployment in ClickOnceSettings.xml beside the program; a program
''' that was not deployed that way has no such file, and nothing is enforced.
''' </summary>
Public Module mdlClickOnceStuff

    Private Const SettingsFileName As String = "ClickOnceSettings.xml"
    Private Const IntegrityFileName As String = "checkintegrity.dat"

    ''' <summary>
    ''' The kind of licence a deployment imposes.
    ''' </summary>
    Public Enum License
        HomeBusinessLicense = 0
        ServerLicense = 1
        CorporateLicense = 2
    End Enum

    ''' <summary>
    ''' The content of ClickOnceSettings.xml.
    ''' </summary>
    <Serializable()>
    Public Class ServerSettings
        Public EnableClickOnce As Boolean = False
        Public MakeNameTelephoneMandatory As Boolean = False
        Public BlockLicenseSettings As Boolean = False
        Public TypeOfLicense As License = License.HomeBusinessLicense
        ''' <summary>
        ''' The user settings to enforce, as "~SettingName{#}[CHECKED]" items.
        ''' </summary>
        Public CheckedXMLItems As New List(Of String)
    End Class

    Private _settings As ServerSettings
    Private _settingsRead As Boolean = False

    ''' <summary>
    ''' Set once the files of the deployment have been checked successfully.
    ''' </summary>
    Public IntegrityOfFilesCheckedAndSuccess As Boolean = False

    ''' <summary>
    ''' Reads ClickOnceSettings.xml; Nothing when the program was not deployed with it or the file
    ''' cannot be read.
    ''' </summary>
    Public Function DeserializeClickOnceEnforcing() As ServerSettings
        Dim fileName As String = Path.Combine(CommonUtility.ApplicationStartupPath(), SettingsFileName)
        If Not File.Exists(fileName) Then Return Nothing
        Try
            Return CType(SerializationUtility.DeserializeObject(fileName, New XmlSerializer(GetType(ServerSettings))), ServerSettings)
        Catch
            Return Nothing
        End Try
    End Function

    Private Function Settings() As ServerSettings
        If Not _settingsRead Then
            _settings = DeserializeClickOnceEnforcing()
            _settingsRead = True
        End If
        Return _settings
    End Function

    Public ReadOnly Property EnableClickOnce As Boolean
        Get
            Return Settings() IsNot Nothing AndAlso Settings().EnableClickOnce
        End Get
    End Property

    Public ReadOnly Property MakeNameTelephoneMandatory As Boolean
        Get
            Return EnableClickOnce AndAlso Settings().MakeNameTelephoneMandatory
        End Get
    End Property

    Public ReadOnly Property BlockLicenseSettings As Boolean
        Get
            Return EnableClickOnce AndAlso Settings().BlockLicenseSettings
        End Get
    End Property

    Public ReadOnly Property TypeOfLicense As License
        Get
            If Not EnableClickOnce Then Return License.HomeBusinessLicense
            Return Settings().TypeOfLicense
        End Get
    End Property

    ''' <summary>
    ''' Checks the deployed files against checkintegrity.dat (one "relative path|MD5" per line, the
    ''' checksum being optional). Returns False with the missing or altered files listed in
    ''' message.
    ''' </summary>
    Public Function CheckIntegrityOfFiles(ByRef message As String) As Boolean
        message = ""
        Dim folder As String = CommonUtility.ApplicationStartupPath()
        Dim listName As String = Path.Combine(folder, IntegrityFileName)
        If Not File.Exists(listName) Then
            message = IntegrityFileName
            Return False
        End If
        Dim failures As New List(Of String)
        For Each line As String In File.ReadAllLines(listName)
            If line.Trim() = "" Then Continue For
            Dim parts As String() = line.Split("|"c)
            Dim relativeName As String = parts(0).Trim()
            Dim fileName As String = Path.Combine(folder, relativeName.Replace("\"c, Path.DirectorySeparatorChar))
            If Not File.Exists(fileName) Then
                failures.Add(relativeName)
            ElseIf parts.Length > 1 AndAlso parts(1).Trim() <> "" Then
                Using md5Algorithm As MD5 = MD5.Create()
                    Using stream As FileStream = File.OpenRead(fileName)
                        Dim checksum As String = BitConverter.ToString(md5Algorithm.ComputeHash(stream)).Replace("-", "")
                        If Not String.Equals(checksum, parts(1).Trim(), StringComparison.OrdinalIgnoreCase) Then failures.Add(relativeName)
                    End Using
                End Using
            End If
        Next
        message = String.Join(", ", failures)
        Return failures.Count = 0
    End Function
End Module
