' Keeps the editor's window layout, sort column, filters, language and view mode as XML between
' sessions. SaveObject writes an instance with XmlSerializer and passes any failure to the common
' error handler instead of throwing. LoadObject reads the file back, adjusts older values, and
' returns a new default instance when the file does not exist.
Imports System.IO
Imports System.Xml.Serialization
Imports LorsaTro.Common
Imports MelneRia
''' <summary>
''' Holds ArticleDatabaseEditor persistent settings (available across sessions).
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class ArticleDatabaseSettings

    Public WindowSetting As WindowSetting
    ''' <summary>
    ''' Three slots, indices 0 to 2; LoadObject fills slot 1 from WindowSetting when the loaded file
    ''' leaves it empty.
    ''' </summary>
    Public WindowSettings As WindowSetting() = New WindowSetting(2) {}
    Public SortedColumnID As String = "Reference"
    Public TreeWidth As Integer
    Public TreeVisible As Boolean

    Public FilterList As New List(Of String)()
    Public TreeFilterList As New List(Of String)()
    Public EnableTreeMultiSelect As Boolean

    Public LanguageCode As String = ""
    Public CurrentViewMode As ViewMode = ViewMode.StandardView
    Public SimpleFilter As Boolean
    ''' <summary>
    ''' Stays True only for the default instance LoadObject creates when no file exists; a
    ''' successful load sets it to False.
    ''' </summary>
    <NonSerialized> Public IsDefault As Boolean = True

    Public Shared Sub SaveObject(ByVal settings As ArticleDatabaseSettings, ByVal fileName As String)
        Try
            Dim serializer As New XmlSerializer(GetType(ArticleDatabaseSettings))
            SerializationUtility.SerializeObject(fileName, serializer, settings)
        Catch e As Exception
            CommonUtility.HandleGeneralError(e, True, "An error occurred in Serialize file")
        End Try
    End Sub

    Public Shared Function LoadObject(fileName As String) As ArticleDatabaseSettings
        Dim settings As ArticleDatabaseSettings = Nothing
        If File.Exists(fileName) = True Then
            Dim serializer As New XmlSerializer(GetType(ArticleDatabaseSettings))
            settings = CType(SerializationUtility.DeserializeObject(fileName, serializer), ArticleDatabaseSettings)

            'Handle obsolete language code while loading previous settings file.
            settings.LanguageCode = DatabaseLanguage.GetFixedSettingsLanguageCode(settings.LanguageCode)
            ' A file that stores only the single WindowSetting leaves slot 1 empty, so that value
            ' is reused there.
            If settings.WindowSettings(1) Is Nothing Then
                settings.WindowSettings(1) = settings.WindowSetting
            End If
            settings.IsDefault = False
        End If

        If settings Is Nothing Then
            settings = New ArticleDatabaseSettings()
        End If

        Return settings
    End Function

End Class
