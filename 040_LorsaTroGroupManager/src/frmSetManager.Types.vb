Imports System.IO
Imports System.Xml.Serialization
Imports LorsaTro.Common

Partial Public Class frmSetManager

    ''' <summary>
    ''' The main window the manager belongs to (its ribbon, its Word and zoom services, the macro editor
    ''' connector); given to the constructor.
    ''' </summary>
    Friend MainForm As Elegant.Ui.MainForm

    ''' <summary>
    ''' The set database shown: its full path, its path number and its file name.
    ''' </summary>
    Public Structure _CurrentDbase
        Dim fullpath As String
        Dim path As Integer
        Dim filename As String
    End Structure

    ''' <summary>
    ''' What the consistency check of the set being edited found: NOK keeps the user on the set, OK means
    ''' nothing had to be done, OKButNotStored and OKStored tell whether the set still has to be stored.
    ''' </summary>
    Friend Enum ConsistencyResult
        NOK
        OK
        OKButNotStored
        OKStored
    End Enum

    ''' <summary>
    ''' How the manager runs: on its own (a window of the program).
    ''' </summary>
    Friend Enum mode
        StandAlone
    End Enum

    ''' <summary>
    ''' The layout of the manager kept across sessions, per set database: one view settings record per
    ''' view mode, the filters typed, the language of the columns and the last view other than editing.
    ''' </summary>
    <Serializable()>
    Public Class Settings

        ''' <summary>
        ''' The window of one view mode: size, position, panel widths and visibility, tree shown or not
        ''' and the column the sets are sorted by. A width of 0 means nothing stored yet.
        ''' </summary>
        <Serializable()>
        Public Class ViewSettings
            Public size As Size
            Public location As Point
            Public width1 As Integer
            Public width2 As Integer
            Public width3 As Integer
            Public Panel1Visible As Boolean = False
            Public Panel2Visible As Boolean = True
            Public Panel3Visible As Boolean = True
            Public showtree As Boolean = False
            Public SortColumnId As String = "Description"
        End Class

        ''' <summary>
        ''' Indexed by view mode: Reduced (0), Standard (1), Editing (2).
        ''' </summary>
        Public myViewSettings As ViewSettings() = {New ViewSettings, New ViewSettings, New ViewSettings}
        Public Filters As List(Of String)
        Public LanguageCode As String = ""
        Public LastNonEditViewMode As ViewMode = ViewMode.Standard

        Public Shared Sub SaveObject(ByVal settings As Settings, ByVal fileName As String)
            Try
                Dim serializer As New XmlSerializer(GetType(Settings))
                SerializationUtility.SerializeObject(fileName, serializer, settings)
            Catch e As Exception
                CommonUtility.HandleGeneralError(e, True, "An error occurred in Serialize file")
            End Try
        End Sub

        ''' <summary>
        ''' A missing or unreadable file gives fresh defaults.
        ''' </summary>
        Public Shared Function LoadObject(ByVal fileName As String) As Settings
            Dim loaded As Settings = Nothing
            If File.Exists(fileName) Then
                Try
                    Dim serializer As New XmlSerializer(GetType(Settings))
                    loaded = CType(SerializationUtility.DeserializeObject(fileName, serializer), Settings)
                Catch ex As Exception
                    loaded = Nothing
                End Try
            End If
            If loaded Is Nothing Then loaded = New Settings
            ' A file of another layout may lack view records: every view mode gets one.
            If loaded.myViewSettings Is Nothing OrElse loaded.myViewSettings.Length < 3 Then
                Dim views(2) As ViewSettings
                For i As Integer = 0 To 2
                    views(i) = If(loaded.myViewSettings IsNot Nothing AndAlso i < loaded.myViewSettings.Length, loaded.myViewSettings(i), New ViewSettings)
                Next
                loaded.myViewSettings = views
            End If
            Return loaded
        End Function

    End Class

End Class
