' Saves and loads a user's local client preferences as XML through XmlSerializer. Serialize first
' writes to a temporary file and then copies it over the target, so the target is replaced only
' after serialization has finished. Any failure is passed to HandleGeneralError instead of being
' thrown. Deserialize returns a default PMUserSettings when the file is missing, so callers always
' get an instance. PMUserSettings and ColumnSetting expose public fields, which are what
' XmlSerializer writes and reads back.
Imports ProMoPlus.Common
Imports System.IO

Public Class PMUserSettingsLoader
    Public Shared Sub Serialize(ByVal us As PMUserSettings, ByVal fileName As String)
        Try
            Dim srx As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(GetType(PMUserSettings))
            ' Serializing into a temp file means a failure part-way does not leave a half-written
            ' settings file at fileName.
            Dim dicFile As String = Path.GetTempFileName
            Using fs As New FileStream(dicFile, FileMode.Create, FileAccess.Write)
                Using writer As StreamWriter = New StreamWriter(fs)
                    srx.Serialize(writer, us)
                End Using
            End Using

            File.Copy(dicFile, fileName, True)

            ' The temp file is removed only after the copy succeeds.
            SafeDeleteFile(dicFile, False)
        Catch ex As Exception
            HandleGeneralError(ex, True, "An error occurred in PM user settings saving.")
        End Try
    End Sub

    Public Shared Function Deserialize(ByVal settingsFile As String) As PMUserSettings
        WriteToLog("->Load PM user settings")

        Dim us As PMUserSettings = Nothing
        If File.Exists(settingsFile) Then
            WriteToLog(settingsFile)
            Dim srx As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(GetType(PMUserSettings))
            Using fs As New FileStream(settingsFile, FileMode.Open, FileAccess.Read)
                Using reader As StreamReader = New StreamReader(fs)
                    us = DirectCast(srx.Deserialize(reader), PMUserSettings)
                    reader.Close()
                End Using
            End Using
        End If

        WriteToLog("<-Load PM user settings")
        ' A missing file yields new default settings instead of Nothing.
        Return If(us, New PMUserSettings)
    End Function
End Class

<Serializable()> _
Public Class PMUserSettings
    Public WhatsNewRead As Boolean       ' when True, when user opens PM (with AcceptUpgrade) the new release note is automatically displayed only once

    ''' <summary>
    ''' The initializers on these fields are the defaults used for a user with no settings file.
    ''' </summary>
    Public ConnectionConfig_IsDefault As Boolean = True
    Public ConnectionConfig As New Common.PMConfig
    Public LicensingConfig As New Common.PMConfig
    Public DomainSettings As New LorsaTro.Common.DomainSettings
    Public ConnectLogin As String
    Public ConnectPassword As String
    Public ConnectRemember As Boolean = True    ' 200120
    Public UserType As PMUserType = PMUserType.Application
    Public SplitterDistanceList As New List(Of Integer)
    Public ColumnSettings As New List(Of ColumnSetting)
    Public WindowSettings As New List(Of LorsaTro.Common.WindowSetting) ' 200228
    Public Language As String = "en-US"
    Public PMappLanguage As String = "en"

    Public DisplayTooltips As Boolean = True                ' 200514
    Public DisplayOneListOnly As Boolean = True             ' 190306
    Public CloseListOnSelectData As Boolean = True
    Public DisplayHasDocument As Boolean                    ' 200910
    Public DisplayNumberOfDocuments As Boolean              ' 201111
    Public FullScreenDetail As Boolean = True               ' 201118

    Public AddDocumentInitialDirectory As String            ' 201231
    Public AddDirectoryInitialDirectory As String            ' 201231
    Public SaveDocumentInitialDirectory As String            ' 201231
    Public AddReportInitialDirectory As String            ' 201231
End Class

<Serializable()> _
Public Class ColumnSetting
    Public ColumnName As String
    Public Position As Integer
    Public Width As Integer

    ''' <summary>
    ''' XmlSerializer requires a public parameterless constructor to recreate instances on load.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal name As String, ByVal pos As Integer, ByVal width As Integer)

        ColumnName = name
        Me.Position = pos
        Me.Width = width
    End Sub

    Public Overrides Function ToString() As String
        ' Used for display, for example "Amount (Pos: 2)".
        Return String.Format("{0} (Pos: {1})", ColumnName, Position)
    End Function
End Class
