Imports Ixdaza.UserApi
Imports QDVUserAPI.MicroLanguageApi
Imports QDAPI
Imports System.IO
Imports System.Windows.Forms

<Obsolete("Use Qdv.UserApi.IArticleDatabase instead.")>
Partial Public Class QDVArticleDatabase
    Implements ILegacyQDVArticleDatabase
    Implements IArticleDatabase
    Implements IArticleDatabaseForMicroLang

    Private API_Common As Common = Nothing
    Friend _CurrentArticleDatabase As ArticleDatabase = Nothing
    Private articlesDictionary As New Dictionary(Of Long, QdvArticleInfo)
    Private _FamilyTree As IDatabaseTree = Nothing
    Private _ChangedFieldsCount As Integer = 0

#Region "Properties"

    ''' <summary>
    ''' Obtains the managed connection to the article database.
    ''' </summary>
    Public ReadOnly Property DbConnection As Data.Common.DbConnection Implements Ixdaza.UserApi.IArticleDatabase.DbConnection
        Get
            Return _CurrentArticleDatabase.ConMgr.Connection
        End Get
    End Property

    Friend ReadOnly Property FamilyTree As IDatabaseTree Implements IArticleDatabase.FamilyTree
        Get
            If _FamilyTree Is Nothing Then
                Dim articleTree = New ArticleDatabaseTree(_CurrentArticleDatabase)
                articleTree.Initialize()
                _FamilyTree = articleTree
            End If
            Return _FamilyTree
        End Get
    End Property

    Public ReadOnly Property IdentifyWithReferenceOnly As Boolean Implements IArticleDatabase.IdentifyWithReferenceOnly
        Get
            Return _CurrentArticleDatabase.GetTechnicalInformation().ReferenceRecognitionFlag
        End Get
    End Property

    ''' <summary>
    ''' This property shows how many times we set the value of a field (for writting).
    ''' </summary>
    Public ReadOnly Property ChangedFieldsCount As Integer Implements ILegacyQDVArticleDatabase.ChangedFieldsCount,
                                                                       IArticleDatabase.ChangedFieldsCount
        Get
            Return _ChangedFieldsCount
        End Get
    End Property

    Public ReadOnly Property FullPathToDatabase As String Implements IArticleDatabase.FullPathToDatabase
        Get
            Return _CurrentArticleDatabase.FullPathToDb
        End Get
    End Property

#End Region

#Region "New"

    ''' <summary>
    ''' Constructor for article database when no direct reference to an estimate exists.
    ''' This method is obsolete. Instead, use:
    '''     Qdv.UserApi.IArticleDatabaseFactory.GetArticleDatabase(String, [Boolean])
    '''     The factory can be obtained from the QdvManager class via property. The full code is:
    '''     context.QdvManager.ArticleDatabaseFactory.GetArticleDatabase(String, [Boolean]).
    ''' </summary>
    ''' <param name="FilePath">Filepath for Article Database file.</param>
    ''' <param name="GetExclusiveLock">Flag indicating Exclusive-access opening (obsolete parameter)</param>
    ''' <remarks>From QDSYS4.HLP - Routine New for Article database
    ''' </remarks>
    <Obsolete("Instead, use Qdv.UserApi.IArticleDatabaseFactory.GetArticleDatabase(String, [Boolean])
    The factory can be obtained from the QdvManager class via property. The full code is:
    context.QdvManager.ArticleDatabaseFactory.GetArticleDatabase(String, [Boolean]).")>
    Public Sub New(FilePath As String,
                   Optional GetExclusiveLock As Boolean = False)
        'Create interface with Quick+Devis functions
        Dim API_Common = QDAPI.Common.SingleAPI
        If IsNothing(API_Common) Then
            ErrorHandling.SetGlobalErrorMessageIfEmpty("New",
                                                       My.Resources.CannotInitializeInterface)
            Exit Sub
        End If

        Try
            'Open Database
            Dim tmpCurrentArticleDatabase As ArticleDatabase = Nothing
            If Not String.IsNullOrWhiteSpace(FilePath) Then
                tmpCurrentArticleDatabase = API_Common.OpenArticleDatabase(FilePath, Not GetExclusiveLock, False)
            End If

            If tmpCurrentArticleDatabase IsNot Nothing Then _CurrentArticleDatabase = tmpCurrentArticleDatabase
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("New",
                                                       $"Cannot open article database: {FilePath}" & vbNewLine & vbNewLine & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Initializes a new instance of the QDVArticleDatabase class.
    ''' </summary>
    ''' <param name="filePath">The path to the article database.</param>
    ''' <param name="qdvApi">A refecence to an ARTICLES instance, including the full API to the LorsaTro Common's class.</param>
    ''' <param name="getExclusiveLock">Flag for opening the database in exclusive-access mode.</param>
    Friend Sub New(filePath As String,
                   qdvApi As Common,
                   Optional getExclusiveLock As Boolean = False)
        If qdvApi Is Nothing Then _
            Throw New InvalidOperationException(My.Resources.CannotInitializeInterface)

        Try
            'Open Database
            Dim tmpCurrentArticleDatabase As ArticleDatabase = Nothing
            If Not String.IsNullOrWhiteSpace(filePath) Then
                tmpCurrentArticleDatabase = qdvApi.OpenArticleDatabase(filePath, Not getExclusiveLock, False)
            End If

            If tmpCurrentArticleDatabase IsNot Nothing Then _CurrentArticleDatabase = tmpCurrentArticleDatabase
        Catch ex As Exception
            Throw New QdvApiException($"Cannot open article database: {filePath}",
                                      10865,
                                      ex)
        End Try

    End Sub

    Friend Sub New(articleDatabase As ArticleDatabase)
        If articleDatabase Is Nothing Then _
            Throw New NullReferenceException(NameOf(articleDatabase))

        _CurrentArticleDatabase = articleDatabase
    End Sub

#End Region

#Region "Close"

    ''' <summary>
    ''' Close the actual article database.
    ''' </summary>
    ''' <remarks>From QDSYS4.HLP - Routine Close for Article database</remarks>
    Public Sub CloseArticleDatabase() Implements ILegacyQDVArticleDatabase.CloseArticleDatabase, IArticleDatabase.Close
        If Not (IsNothing(_CurrentArticleDatabase)) Then
            Try
                'Close Current database
                _CurrentArticleDatabase.Close()
            Catch ex As Exception
                ErrorHandling.SetGlobalErrorMessageIfEmpty("CloseArticleDatabase",
                                                           $"Cannot close article database: {_CurrentArticleDatabase.FullPathToDb}" &
                                       vbNewLine & vbNewLine & ex.Message)
            End Try


        End If

    End Sub

#End Region

#Region "Other"

    ''' <summary>
    ''' <para>This function has been archived.</para>
    ''' <para>Shows a message in a box incorporating an icon.</para>
    ''' </summary>
    ''' <param name="MessageToBePosted">Text of the message. (String)</param>
    ''' <param name="Icon">Number of one of the following constants: 0 = none,
    '''  1 = Stop sign, 2 = Information sign, 3 = Question mark, 4 = Exclamation point</param>
    ''' <remarks>From QDSYS4.HLP - Routine PostMessageWithIcon for VBA interface
    ''' </remarks> 
    <Obsolete("Use System.Windows.Forms.MessageBox.Show instead.")>
    Public Sub PostMessageWithIcon(MessageToBePosted As String, Icon As IconType)

        Select Case Icon

            Case IconType.Critical
                MessageBox.Show(MessageToBePosted, "", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Case IconType.Information
                MessageBox.Show(MessageToBePosted, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case IconType.Question
                MessageBox.Show(MessageToBePosted, "", MessageBoxButtons.OK, MessageBoxIcon.Question)
            Case IconType.Exclamation
                MessageBox.Show(MessageToBePosted, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Case Else
                MessageBox.Show(MessageToBePosted, "", MessageBoxButtons.OK)
        End Select

    End Sub

    Private Sub IArticleDatabaseForMicroLang_PostMessageWithIcon(MessageToBePosted As String,
                                                                 Icon As Ixdaza.UserApi.IconType
                                                                 ) Implements IArticleDatabaseForMicroLang.PostMessageWithIcon

        'Divide Implementations
        Dim tmpLookUpIcon As IconType = Converter.ConvertEnumByValue(Of IconType)(Icon)

        PostMessageWithIcon(MessageToBePosted, tmpLookUpIcon)

    End Sub

    ''' <summary>
    ''' Exports an entire Article database into an Excel file.
    ''' </summary>
    ''' <param name="FileToExportTo">The Excel's file path. MUST BE *.xlsx.</param>
    ''' <remarks>From QDSYS4.HLP - Routine ExportToExcel for the ARTICLES interface</remarks>
    Public Sub ExportToExcel(FileToExportTo As String) _
        Implements ILegacyQDVArticleDatabase.ExportToExcel, IArticleDatabase.ExportToExcel

        Try
            If Path.GetExtension(FileToExportTo).ToLower = ".xlsx" Then
                'Export to Excel
                _CurrentArticleDatabase.ExportToExcel(FileToExportTo)
            Else
                ErrorHandling.SetGlobalErrorMessageIfEmpty("ExportToExcel",
                                                           $"Cannot export to Excel XLS files. Must use XLSX format! See: {FileToExportTo}")
            End If

        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ExportToExcel",
                                                       $"Cannot export article database to Excel file: {FileToExportTo}" & vbNewLine & vbNewLine & ex.Message)
        End Try

    End Sub

#Region "Add Records"

    ''' <summary>
    ''' Extracting the requested field from the estimate and writing it to the article database.
    ''' This way the linking between both will be possible.
    ''' </summary>
    ''' <param name="est">The estimate the article will be extracted from.</param>
    ''' <param name="task">The task in which the article is stored.</param>
    ''' <param name="linenr">The article's line in the QDV document.</param>
    ''' <remarks>From QDSYS4.HLP - Routine RecordArticle for the ARTICLES interface</remarks>
    Private Sub IArticleDatabase_RecordArticle(est As IEstimate,
                                               task As ITask,
                                               linenr As Integer,
                                               Optional overwriteIfExist As Boolean = True) _
    Implements IArticleDatabase.RecordArticle

        est.RecordArticle(task,
                          linenr,
                          _CurrentArticleDatabase.DatabaseInfo.PathNo,
                          _CurrentArticleDatabase.DatabaseInfo.Name,
                          overwriteIfExist)
    End Sub

#End Region

    ''' <summary>
    ''' A code which resets the flag/ counter which counts how many times we changed the data (values)
    ''' toll through setting an article's field.
    ''' </summary>
    ''' <remarks>From QDSYS4.HLP - Routine ResetChangedDataCount for the ARTICLES interface</remarks>
    Public Sub ResetChangedDataCount() Implements ILegacyQDVArticleDatabase.ResetChangedDataCount, IArticleDatabase.ResetChangedDataCount
        _ChangedFieldsCount = 0
    End Sub

#End Region

#Region "Pre Load"

    ''' <summary>
    ''' <para>Receives a list of all rows.</para>
    ''' </summary>
    ''' <returns> Returns a list of info (Rows).</returns>
    Public Function GetAllArticleRowIDs() As IList(Of Long) Implements ILegacyQDVArticleDatabase.GetAllArticleRowIDs,
                                                                       IArticleDatabase.GetAllArticleRowIDs
        Try
            'Return list of RowIDs from Database
            Return _CurrentArticleDatabase.GetAllArticleRowIDs()
        Catch
            Return New List(Of Long)
        End Try
    End Function

    Private Function IArticleDatabase_PreLoadAllArticles(progressTickAction As Ixdaza.UserApi.ExecutionProgressTick) As Boolean Implements IArticleDatabase.PreLoadAllArticles

        'Reinitialize article database.
        articlesDictionary = New Dictionary(Of Long, QdvArticleInfo)

        Try
            Dim rowIDs As IList(Of Long) = _CurrentArticleDatabase.GetAllArticleRowIDs()

            'Add a possibility to view how many values are processing
            Dim allRowIDsCount As Integer = rowIDs.Count()
            Dim processedRowIDsCount As Integer = 0
            Dim requestAbort As Boolean = False

            'Iterating through all RowIDs
            For Each iRowID As Integer In rowIDs

                'For each RowID, obtain rowvalues and add to dictionary collection
                'Using a FAKE dictionary in order to get ALL information from article database
                Dim fields As New Dictionary(Of String, Object)
                _CurrentArticleDatabase.GetArticleInfo(
                    iRowID,
                    fields,
                    True,
                    "",
                    False,
                    Nothing)
                Dim articleInfo As New QdvArticleInfo(iRowID, fields)

                articlesDictionary.Add(iRowID, articleInfo)

                'Indicate progress
                processedRowIDsCount += 1

                'Notify progress
                If progressTickAction IsNot Nothing Then
                    progressTickAction.Invoke(processedRowIDsCount, allRowIDsCount, requestAbort)
                    If requestAbort Then
                        Return False
                    End If
                End If

            Next

            'Return if Article Database has been successfully preloaded.
            Return True
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("PreLoadAllArticles", ex.Message)
            Return False
        End Try

    End Function

#End Region

#Region "Get Info"

    Private Function IArticleDatabase_GetArticleInfo(articleRowID As Long) As IArticleInfo Implements IArticleDatabase.GetArticleInfo
        Return Me.GetArticleInfo(articleRowID)
    End Function

    ''' <summary>
    ''' Returns the information fields for a specified row from the current article database.
    ''' This method is obsolete. Instead, use Qdv.UserApi.IArticleDatabase.GetArticleInfo(Long).
    ''' </summary>
    ''' <param name="articleRowID">The specific row to return the information for.</param>
    ''' <returns>The row 's information fields or Nothing (Nil) if the row is invalid.</returns>
    ''' <remarks>From QDSYS4.HLP - Routine GetArticleInfo for Article database</remarks>
    <Obsolete("Use Qdv.UserApi.IArticleDatabase.GetArticleInfo instead.")>
    Public Function GetArticleInfo(articleRowID As Long) As QdvArticleInfo Implements ILegacyQDVArticleDatabase.GetArticleInfo
        'Check if the current RowID is already added in the dictionary
        If articlesDictionary IsNot Nothing AndAlso articlesDictionary.ContainsKey(articleRowID) Then
            'Return QdvArticleInfo
            Return articlesDictionary.Item(articleRowID)
        Else
            Try

                'Obtain the value from SpreadSheetGear by the ArticleDatabase Interface
                Dim fields As New Dictionary(Of String, Object)
                _CurrentArticleDatabase.GetArticleInfo(
                   articleRowID,
                   fields,
                   True,
                   "",
                   False,
                   Nothing)

                Dim articleInfo As New QdvArticleInfo(articleRowID, fields)
                articlesDictionary.Add(articleRowID, articleInfo)

                'Finally returning article info
                Return articleInfo

            Catch ex As Exception
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetArticleInfo", ex.Message)
                Return Nothing
            End Try
        End If

    End Function

    ''' <summary>
    ''' Returns the information fields for the requested article.
    ''' </summary>
    ''' <returns>The row 's information fields or Nothing (Nil) if the row is invalid.</returns>
    ''' <remarks>From QDSYS4.HLP - Routine GetArticleInfo for Article database</remarks>
    Public Function GetArticleInfo(reference As String,
                                   description As String,
                                   family As String,
                                   manufacturer As String,
                                   userDefinedField As String) As IArticleInfo Implements IArticleDatabase.GetArticleInfo

        Try
            'Obtain the value from SpreadSheetGear by the ArticleDatabase Interface
            'declare this field in order to receive error message from SpreadsheetGear
            Dim fields As New Dictionary(Of String, Object)
            _CurrentArticleDatabase.GetArticleInfo(reference, description, family, manufacturer, userDefinedField,
                                                   fields, True, "", False)

            'Definine the Row
            Dim articleRowID As Long = CLng(fields("RowID"))

            'Return ArticleInfo
            Return New QdvArticleInfo(articleRowID, fields)

        Catch ex As QDAPIException
            'Throw particular exception depending on the error number of the article database.
            Dim errorCode As Integer = ErrorIDs.CannotFindArticle
            Dim errorMessage As String = "Couldn't find the specified article."
            Select Case ex.ErrorNumber
                Case 30112, 30167
                    'The search fields are not specified at all.
                    errorCode = 10868
                    errorMessage = "One field must be provided at least."
                Case 30114
                    'The reference is missing but IdentifyWithReferenceOnly is True.
                    errorCode = 10869
                    errorMessage = "Article reference must be provided when IdentifyWithReferenceOnly is True."
            End Select
            Throw New QdvApiException(errorMessage,
                                      errorCode,
                                      ex)
        Catch ex As Exception
            'Throw general exception inside the program for all other exceptions
            Throw New QdvApiException("Couldn't find the specified article.",
                                      10867,
                                      ex)
        End Try

    End Function

    Private Function IArticleDatabase_CreateArticle(reference As String,
                                                    description As String,
                                                    family As String,
                                                    manufacturer As String,
                                                    userDefinedField As String) As IArticleInfo Implements IArticleDatabase.CreateArticle
        Return CreateArticle(reference, description, family, manufacturer, userDefinedField)
    End Function

    ''' <summary>
    ''' Creates a new Row in the article database
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>From QDSYS4.HLP - Routine CreateArticle for Article database</remarks>
    Public Function CreateArticle(reference As String,
                                  description As String,
                                  family As String,
                                  manufacturer As String,
                                  userDefinedField As String) As QdvArticleInfo

        Dim newRowID As Long = _CurrentArticleDatabase.CreateArticle(reference, description, family, manufacturer, userDefinedField)

        Return Me.GetArticleInfo(newRowID)

    End Function

#End Region

#Region "Work with Fields"

    Public Function GetArticleFieldValue(articleRowID As Long, columnName As String) As Object Implements ILegacyQDVArticleDatabase.GetArticleFieldValue,
                                                                                                          IArticleDatabase.GetArticleFieldValue

        Dim ErrorMessage As String = ""
        Return GetArticleFieldValue(articleRowID, columnName, ErrorMessage)

    End Function

    ''' <summary>
    ''' Returns the value of the requested field from the Article database for the specified row.
    ''' </summary>
    ''' <param name="articleRowID">Row of the record in the database.</param>
    ''' <param name="columnName">Used to specify the database column (field name) of interest.</param>
    ''' <returns>The value of the requested field or an Empty String ("") in case of an Error (To be aligned with Macro, a zero length string is returned, could also return Nothing (Nil)).</returns>
    ''' <remarks>From QDSYS4.HLP - Routine GetArticleFieldValue for Article database</remarks>
    Private Function GetArticleFieldValue(articleRowID As Long,
                                          columnName As String,
                                          ByRef ErrorMessage As String) As Object

        Try

            Dim info = Me.GetArticleInfo(articleRowID)

            If info.Fields.ContainsKey(columnName) Then
                'Value from SSG
                ErrorMessage = ""
                Dim FieldValueFromSSG As Object = info.Fields.Item(columnName)

                'If no value, return a zero length string
                If FieldValueFromSSG Is Nothing Then
                    Return ""
                End If

                Return FieldValueFromSSG
            Else
                'Throw Error
                If ErrorMessage = "RETURNMESSAGE" Then
                    ErrorMessage = columnName
                Else
                    ErrorHandling.SetGlobalErrorMessageIfEmpty("GetArticleFieldValue",
                                    My.Resources.ErrorReadingField & " " & columnName)
                End If
            End If

        Catch ex As Exception
            'Throw Error
            If ErrorMessage = "RETURNMESSAGE" Then
                ErrorMessage = columnName & vbNewLine & ex.Message
            Else
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetArticleFieldValue",
                                My.Resources.ErrorReadingField & " " & columnName & vbNewLine & ex.Message)
            End If

        End Try

        'To be aligned with Macro, a zero length string is returned, could also return Nothing (Nil)
        Return ""

    End Function

    ''' <summary>
    ''' Writes the value of the requested field to the Article database for the specified row.
    ''' </summary>
    ''' <param name="value">Value to be written to the Article database.</param>
    ''' <remarks>From QDSYS4.HLP - Routine SetArticleFieldValue for Article database</remarks>
    Public Sub SetArticleFieldValue(articleRowID As Long,
                                    columnName As String,
                                    value As Object) Implements ILegacyQDVArticleDatabase.SetArticleFieldValue,
                                                                IArticleDatabase.SetArticleFieldValue
        Try

            'Preparing errormessage
            'Using a syntax, which can be returned to the function in order to 
            'see more details about errors.
            Dim ErrorMessage As String = "RETURNMESSAGE"
            Dim oldValueFromSSG As Object = GetArticleFieldValue(articleRowID,
                                                                 columnName,
                                                                 ErrorMessage)

            If ErrorMessage = "" Then
                'Only write new value, if this is different from the old one.
                'Otherwise the document will become dirty with nothing changing
                If Not oldValueFromSSG.Equals(value) Then

                    'New solution with Articleinfo.Fields
                    Dim specificArticle As QdvArticleInfo = Me.GetArticleInfo(articleRowID)
                    specificArticle.Fields(columnName) = value
                    Dim Fields As New Dictionary(Of String, Object)(specificArticle.Fields)
                    If Not Fields.ContainsKey("RowID") Then
                        Fields.Add("RowID", articleRowID)
                    End If
                    _CurrentArticleDatabase.WriteArticleInfo(Fields, False)

                End If

                'Count how many times we set values, even if we have no change of the values
                _ChangedFieldsCount += 1

            Else
                'Throw Error
                ErrorHandling.SetGlobalErrorMessageIfEmpty("SetArticleFieldValue",
                                    My.Resources.ErrorWrittingToField & " " & ErrorMessage)
            End If
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetArticleFieldValue",
                            My.Resources.ErrorWrittingToField & " " & columnName & vbNewLine & ex.Message)


            'don increase ChangedFieldsCount
            'Because, if it ist not included, then in case of error,
            'ChangedFieldsCount can not set to 0.
        End Try


    End Sub
    ''' <summary>
    ''' This function set the values of  article database's fields to be cover from a dictionary
    ''' </summary>
    ''' <param name="articleRowID">the specific article to be set </param>
    ''' <param name="fields">a dictionary with the fields and their new values to be set </param>
    ''' <remarks> </remarks>
    Public Sub SetArticleFieldValues(articleRowID As Long,
                                    fields As IDictionary(Of String, Object)) Implements IArticleDatabase.SetArticleFieldValues
        Try


            Dim specificArticle As QdvArticleInfo = Me.GetArticleInfo(articleRowID)
            If specificArticle IsNot Nothing Then

                ' count how many article's cells  are set with the new values
                Dim countSetAbleField As Integer = 0
                For Each key In fields.Keys
                    Dim oldFieldValue As Object = Nothing
                    If specificArticle.Fields.TryGetValue(key, oldFieldValue) Then

                        Dim newFieldValue As Object = fields.Item(key)
                        If Not Object.Equals(oldFieldValue, newFieldValue) Then
                            specificArticle.Fields(key) = newFieldValue
                            countSetAbleField += 1
                        End If
                    End If

                Next
                'if something changed
                'write the fileds in the database
                If countSetAbleField > 0 Then


                    Dim newFieldsValuesDictionary As New Dictionary(Of String, Object)(specificArticle.Fields)
                    If Not newFieldsValuesDictionary.ContainsKey("RowID") Then
                        newFieldsValuesDictionary.Add("RowID", articleRowID)
                    End If
                    _CurrentArticleDatabase.WriteArticleInfo(newFieldsValuesDictionary, False)

                    'Count how many times we set values
                    _ChangedFieldsCount += countSetAbleField

                End If
            End If
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetArticleFieldValues",
                            My.Resources.ErrorWrittingToField & vbNewLine & ex.Message)


        End Try


    End Sub
    ''' <summary>
    ''' Accessor functions for wrapped properties of the Article database
    ''' </summary>
    ''' <param name="columnName">Used to specify the database column (field name) of interest.</param>
    ''' <remarks></remarks>
    Public Property ArticleFieldValue(articleRowID As Long, ByVal columnName As String) As Object _
        Implements ILegacyQDVArticleDatabase.ArticleFieldValue, IArticleDatabaseForMicroLang.ArticleFieldValue
        Get
            Return GetArticleFieldValue(articleRowID, columnName)
        End Get
        Set(value As Object)
            SetArticleFieldValue(articleRowID, columnName, value)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Deleting a specific article, without using the macro language.
    ''' </summary>
    ''' <param name="articleRowID">The specific article row.</param>
    ''' <remarks>From QDSYS4.HLP - Routine DeleteArticle for the ARTICLES interface</remarks>
    Public Sub DeleteArticle(articleRowID As Long) Implements ILegacyQDVArticleDatabase.DeleteArticle, IArticleDatabase.DeleteArticle
        Try
            'Clears row values
            Me._CurrentArticleDatabase.DeleteArticle(
                     String.Empty, String.Empty, String.Empty, String.Empty,
                     String.Empty, articleRowID)

            'By deleting the article from the database, refresh the dictionary!
            Me.articlesDictionary.Remove(articleRowID)

        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty(
                    "DeleteArticle",
                     My.Resources.CannotClearRowValuesFromMacro _
                & vbNewLine & vbNewLine & ex.Message)
        End Try

    End Sub

    <Obsolete("Use Qdv.UserApi.IArticleDatabase.RecordArticle instead.")>
    Public Sub RecordArticle(est As QDVEstimate,
                             taskindex As String,
                             linenr As Integer,
                             Optional overwriteIfExist As Boolean = True)

        est.RecordArticle(taskindex,
                          linenr,
                          _CurrentArticleDatabase.DatabaseInfo.PathNo,
                          _CurrentArticleDatabase.DatabaseInfo.Name,
                          overwriteIfExist)
    End Sub

    <Obsolete("Use Qdv.UserApi.IArticleDatabase.PreLoadAllArticles instead.")>
    Public Function PreLoadAllArticles(progressTickAction As ExecutionProgressTick) As Boolean
        If progressTickAction Is Nothing Then Return Me.IArticleDatabase_PreLoadAllArticles(Nothing)
        Return Me.IArticleDatabase_PreLoadAllArticles(DirectCast([Delegate].CreateDelegate(GetType(Ixdaza.UserApi.ExecutionProgressTick),
                                                                                            progressTickAction.Target,
                                                                                            progressTickAction.Method),
                                                                 Ixdaza.UserApi.ExecutionProgressTick))
    End Function

End Class
