Imports System.IO
Imports SpreadsheetGear

Namespace Quick_Devis.NET
''' <summary>
''' What the user API asks of the estimate window (QDAPI.IMacrosFrmEstimate) and the window does
''' with the same steps as its own commands: versions, updates from the databases, the VAT rate,
''' the import of another estimate and the repaint of the report after a macro.
''' </summary>
Partial Public Class frmEstimate

#Region "Repaint of the report after a macro"
    ''' <summary>
    ''' A macro that changed the estimate asks for the report to be shown again: the repaint is
    ''' made once the macro has ended (RepaintReportTimer), so that the calls of one macro lead to a
    ''' single repaint.
    ''' </summary>
    Public Sub CheckRepaintReport() Implements QDAPI.IMacrosFrmEstimate.CheckRepaintReport
        RepaintReportTimer.Stop()
        RepaintReportTimer.Start()
    End Sub

    ''' <summary>
    ''' The data is being changed again: a repaint asked for before waits for the next
    ''' CheckRepaintReport.
    ''' </summary>
    Public Sub CancelCheckRepaintReport() Implements QDAPI.IMacrosFrmEstimate.CancelCheckRepaintReport
        RepaintReportTimer.Stop()
    End Sub
#End Region

#Region "Sharing"
    Private ReadOnly Property IMacrosFrmEstimate_Sharing As QDAPI.Sharing.IEstimateSharing Implements QDAPI.IMacrosFrmEstimate.Sharing
        Get
            Return Sharing
        End Get
    End Property
#End Region

#Region "Import of another estimate"
    ''' <summary>
    ''' The WBS and the minutes of the given estimate are added to this one (ImportContentFromEstimate).
    ''' False when the file does not exist.
    ''' </summary>
    Private Function ImportWbsAndMinutesContent(SourceEstimateFullPath As String) As Boolean Implements QDAPI.IMacrosFrmEstimate.ImportWbsAndMinutesContent
        If Not File.Exists(SourceEstimateFullPath) Then Return False
        ImportContentFromEstimate(SourceEstimateFullPath)
        Return True
    End Function
#End Region

#Region "Versions and progress statements"
    Private Function CreateNewVersionFromUserAPI(ClosingComment As String, OpeningComment As String, SaveBoQ As Boolean, SaveWordTemplates As Boolean) As Boolean Implements QDAPI.IMacrosFrmEstimate.CreateNewVersion
        Return CreateVersionFromUserAPI(0, ClosingComment, OpeningComment, SaveBoQ, SaveWordTemplates)
    End Function

    Private Function CreateNewProgressFromUserAPI(ClosingComment As String, OpeningComment As String, SaveBoQ As Boolean, SaveWordTemplates As Boolean) As Boolean Implements QDAPI.IMacrosFrmEstimate.CreateNewProgress
        Return CreateVersionFromUserAPI(1, ClosingComment, OpeningComment, SaveBoQ, SaveWordTemplates)
    End Function

    ''' <summary>
    ''' The steps of the buttons of the versions window (btnNewVersion / btnNewProgress), without its
    ''' questions and messages: Type 0 closes the current version, 1 the current progress statement.
    ''' </summary>
    Private Function CreateVersionFromUserAPI(Type As Integer, ClosingComment As String, OpeningComment As String, SaveBoQ As Boolean, SaveWordTemplates As Boolean) As Boolean
        Using Versions As New frmVersions(Me, False)
            Versions.LoadGrid()
            Dim FreezeDate As Date
            If Versions.CreateNewVersion(FreezeDate, Type, True, ClosingComment, OpeningComment, SaveBoQ, SaveWordTemplates, True) Then
                Reindex()
                Return True
            End If
        End Using
        Return False
    End Function

    Private Function FreezeVersionFromUserAPI(ClosingComment As String) As Boolean Implements QDAPI.IMacrosFrmEstimate.FreezeVersion
        Using Versions As New frmVersions(Me, False)
            Versions.LoadGrid()
            Return Versions.FreezeVersion(True, ClosingComment, True)
        End Using
    End Function
#End Region

#Region "Updates from the databases"
    ''' <summary>
    ''' Reads again from their databases the articles of the selected minute rows (of the whole
    ''' estimate when Whole) and writes the given fields, as frmUpdateRows does. The articles are
    ''' found by CheckFields (by default the matching fields stored in the estimate, else the
    ''' reference); IdentifyOn holds the fields left out, as the dialog builds it.
    ''' </summary>
    Private Sub UpdateRowsFromUserAPI(Whole As Boolean, FieldsToBeUpdated As List(Of String), Optional CheckFields As List(Of String) = Nothing, Optional RestrictToDatabases As List(Of String) = Nothing) Implements QDAPI.IMacrosFrmEstimate.UpdateRows
        Dim Fields As New Dictionary(Of String, Object)
        For Each field As String In FieldsToBeUpdated
            Fields(field) = Nothing
        Next

        If CheckFields Is Nothing Then
            CheckFields = If(MatchingFields = "", New List(Of String) From {"Reference"}, MatchingFields.Split(","c).ToList)
        End If
        Dim IdentifyOn As Integer = 0
        If Not CheckFields.Contains("Reference") Then IdentifyOn += 1
        If Not CheckFields.Contains("Description") Then IdentifyOn += 2
        If Not CheckFields.Contains("Family") Then IdentifyOn += 4
        If Not CheckFields.Contains("Manufacturer") Then IdentifyOn += 8
        If Not CheckFields.Contains("UserDefinedField") Then IdentifyOn += 16

        Dim TaskIndex As String = "All"
        Dim FirstRow As Integer = 0
        Dim LastRow As Integer = 0
        If Not Whole Then
            Dim NrOfRows As Integer
            If clMinutes Is Nothing OrElse Not clMinutes.GetRowsForUpdate(TaskIndex, FirstRow, NrOfRows, False) Then Exit Sub
            LastRow = FirstRow + NrOfRows - 1
        End If

        MatchingEstimate.UpdateRows(TaskIndex, FirstRow, LastRow, Fields, IdentifyOn, Nothing, Nothing, 0, "", Nothing, RestrictToDatabases)
        clUndo.InitUndoStack()
        RepaintCurrentView(True, True)
    End Sub

    Private Function UpdateSetsFromUserAPI(EntireEstimate As Boolean, RestrictToDatabases As List(Of String), DontUpdateEmptyFields As Boolean, RemoveBoqReferences As Boolean) As IWorkbook Implements QDAPI.IMacrosFrmEstimate.UpdateSets
        Return UpdateSets(EntireEstimate, RestrictToDatabases, DontUpdateEmptyFields, RemoveBoqReferences)
    End Function

    ''' <summary>
    ''' Replaces each set of the minute rows FromRow to ToRow of the task (of every task for "All")
    ''' by its current content in its set database (a database of RestrictToDatabases when given).
    ''' Returns the report of the sets that could not be updated, or Nothing when all were.
    ''' </summary>
    Public Function UpdateSetsExtended(TaskID As String, FromRow As Integer, ToRow As Integer, RestrictToDatabases As List(Of String),
                                       DontUpdateEmptyFields As Boolean, RemoveBoqReferences As Boolean) As IWorkbook Implements QDAPI.IMacrosFrmEstimate.UpdateSetsExtended
        CreateUpdateSetsReport()

        Dim Tasks As New List(Of String)
        If TaskID = "All" Then
            Dim cmd As New SQLite.SQLiteCommand("Select Distinct TaskIndex From Minutes Where ProgressStatementItBelongs = @Version And LineNumber > 0", MatchingEstimate.EstimateConnection)
            cmd.Parameters.AddWithValue("@Version", MatchingEstimate.ProgressStatement)
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    Tasks.Add(CStr(reader(0)))
                End While
            End Using
        Else
            Tasks.Add(TaskID)
        End If

        Dim UpdatedSets As Integer = 0
        For Each Task As String In Tasks
            ' The sets are listed first (main header row, last row, database and reference), and
            ' handled from the bottom, so that the line numbers of the sets above stay valid.
            Dim Sets As New List(Of Tuple(Of Integer, Integer, Integer, String, String, Double))
            Dim cmd As New SQLite.SQLiteCommand("Select LineNumber, DatabasePath, DatabaseSource, Reference, Quantity From Minutes Where ProgressStatementItBelongs = @Version And TaskIndex = @Task And LineNumber > 0 Order By LineNumber", MatchingEstimate.EstimateConnection)
            cmd.Parameters.AddWithValue("@Version", MatchingEstimate.ProgressStatement)
            cmd.Parameters.AddWithValue("@Task", Task)
            Dim Rows As New DataTable
            Using adapter As New SQLite.SQLiteDataAdapter(cmd)
                adapter.Fill(Rows)
            End Using
            For Each row As DataRow In Rows.Rows
                Dim LineNumber As Integer = CInt(row("LineNumber"))
                If TaskID <> "All" AndAlso (LineNumber < FromRow OrElse (ToRow >= FromRow AndAlso LineNumber > ToRow)) Then Continue For
                Dim DatabaseSource As String = If(IsDBNull(row("DatabaseSource")), "", CStr(row("DatabaseSource")))
                If Not DatabaseSource.ToLower.EndsWith(".grp") Then Continue For
                Dim MainHeaderLineNr As Integer, NrOfDetailLines As Integer
                If MatchingEstimate.GetMainHeaderRowOfSet(Task, LineNumber, MainHeaderLineNr, NrOfDetailLines) <> LineNumber Then Continue For
                If RestrictToDatabases IsNot Nothing AndAlso RestrictToDatabases.Count > 0 AndAlso
                    Not RestrictToDatabases.Contains(DatabaseSource, StringComparer.OrdinalIgnoreCase) Then Continue For
                Sets.Add(Tuple.Create(LineNumber, LineNumber + Math.Max(NrOfDetailLines, 1) - 1, CInt(row("DatabasePath")), DatabaseSource,
                                      If(IsDBNull(row("Reference")), "", CStr(row("Reference"))), If(IsDBNull(row("Quantity")), 1.0, CDbl(row("Quantity")))))
            Next
            Sets.Reverse()

            For Each SetToUpdate In Sets
                Dim LineNumber As Integer = SetToUpdate.Item1
                Dim LastLineNr As Integer = SetToUpdate.Item2
                ' The set as its database holds it now, as DbaseInsertSetReference takes it from
                ' the Groups table: one article standing for the set, expanded by CreateGroups.
                Dim Groupimage As New QDAPI.ArticleDatabase.ArticlesImage
                Try
                    Dim DatabaseInfo As QDAPI.QDVDatabaseInfo = MyAPI.GetDatabaseInfo(SetToUpdate.Item3, SetToUpdate.Item4)
                    Dim SetRows As New DataSet
                    Dim adapter As System.Data.Common.DbDataAdapter = DatabaseInfo.ConnectionManager.CreateDataAdapter("Select * from Groups Where Upper(Reference) = '" & SetToUpdate.Item5.ToUpper.Replace("'", "''") & "'")
                    adapter.Fill(SetRows)
                    adapter.Dispose()
                    If SetRows.Tables(0).Rows.Count = 0 Then
                        AddRecordToUpdateSetsReport(My.Resources.Resources.SetNotUpdated, My.Resources.Resources.TheShownSetDoesNotExist, Task, LineNumber)
                        Continue For
                    End If
                    Dim SetRow As DataRow = SetRows.Tables(0).Rows(0)
                    Dim SetArticle As New QDAPI.ArticleDatabase.ArticlesImage.ArticlesImg
                    SetArticle.Description = CStr(SetRow("Description"))
                    SetArticle.Reference = CStr(SetRow("Reference"))
                    SetArticle.Manufacturer = CStr(SetRow("Manufacturer"))
                    SetArticle.UserDefinedField = CStr(SetRow("UserDefinedField"))
                    SetArticle.Family = CStr(SetRow("Family"))
                    SetArticle.Quantity = SetToUpdate.Item6
                    SetArticle.RowID = CLng(SetRow("RowID"))
                    SetArticle.Path = DatabaseInfo.PathNo
                    SetArticle.DatabaseName = DatabaseInfo.Name
                    Groupimage.Articles.Add(SetArticle)
                Catch ex As Exception
                    AddRecordToUpdateSetsReport(My.Resources.Resources.SetNotUpdated, ex.Message, Task, LineNumber)
                    Continue For
                End Try
                If clMinutes.CreateGroups(Groupimage, Task, LineNumber, True, LastLineNr, False, True, DontUpdateEmptyFields, RemoveBoqReferences) Then
                    UpdatedSets += 1
                End If
            Next
        Next

        If UpdatedSets > 0 Then
            Reindex(True)
            clMinutes.MustInitialize()
            RepaintCurrentView(True, True)
        End If
        ' Only the header row: every set was updated.
        If UpdateSetsRow = 0 Then Return Nothing
        Return UpdateSetsWbook
    End Function
#End Region

#Region "Options"
    ''' <summary>
    ''' The VAT rate of the estimate, as the options window stores it; the VAT rows of the BoQ follow.
    ''' </summary>
    Private Sub SetVatRate(VatRate As Double) Implements QDAPI.IMacrosFrmEstimate.SetVatRate
        Me.VATRate = VatRate
        MatchingEstimate.SetInformation("VATRate", VatRate, "", False, True)
        clBoq.ShowVAT(VATEnabled)
    End Sub
#End Region

#Region "Database of the estimate"
    ''' <summary>
    ''' Every minute row of the estimate loses its link to its database.
    ''' </summary>
    Private Function DisconnectFromBaseFromUserAPI(WithMessages As Boolean) As Boolean Implements QDAPI.IMacrosFrmEstimate.DisconnectFromBase
        Return clMinutes.DisconnectFromBase(True, True, WithMessages)
    End Function

    ''' <summary>
    ''' The database of the estimate was removed: its tab and its tree go.
    ''' </summary>
    Private Sub RefreshTreeViewAfterRemovalOfDbOfEstimate() Implements QDAPI.IMacrosFrmEstimate.RefreshTreeViewAfterRemovalOfDbOfEstimate
        MatchingEstimate.MustAdaptDbaseTree = True
        HideOrShowTabPages()
        RepaintTreeView3()
    End Sub
#End Region

#Region "Shorter calls of the window"
    ''' <summary>
    ''' Saves the estimate to its own file (the window's commands save without naming one).
    ''' </summary>
    Public Function SaveEstimate() As Boolean
        Return SaveEstimate("")
    End Function

    ''' <summary>
    ''' Re-indexes the estimate without forcing its synchronisation with the project management.
    ''' </summary>
    Public Function ReIndexAll() As Integer
        Return ReIndexAll(False)
    End Function
#End Region

#Region "Report as a PDF document"
    ''' <summary>
    ''' The report of a profile as a PDF document (the bytes of the file), built without a visible
    ''' report window as GetReport builds its workbook (the estimate is opened from EstimateFile
    ''' when es is Nothing), then printed to PDF with its page setup. Nothing when no report could
    ''' be built.
    ''' </summary>
    Public Function GetPDFFromReport(MyAPI As QDAPI.Common, es As QDAPI.Estimate, EstimateFile As String, Profile As String, Optional ProfileInfo As Dictionary(Of String, Object) = Nothing) As Byte() Implements QDAPI.IMacrosFrmEstimate.GetPDFFromReport
        Dim Workbook As SpreadsheetGear.IWorkbook = clReportsBase.GetReport(MyAPI, es, EstimateFile, Profile, ProfileInfo, QDAPI.IExportType.Normal, False)
        If Workbook Is Nothing Then Return Nothing
        Dim XlsxFile As String = MyAPI.GetQdvTempFileName(".xlsx", "QDVtemp_", False)
        Dim PdfFile As String = MyAPI.GetQdvTempFileName(".pdf", "QDVtemp_", False)
        Try
            Workbook.SaveAs(XlsxFile, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            GemBox.Spreadsheet.SpreadsheetInfo.SetLicense("YOUR-GEMBOX-SPREADSHEET-KEY")
            Dim Document As GemBox.Spreadsheet.ExcelFile = GemBox.Spreadsheet.ExcelFile.Load(XlsxFile, GemBox.Spreadsheet.LoadOptions.XlsxDefault)
            Document.Save(PdfFile, GemBox.Spreadsheet.SaveOptions.PdfDefault)
            Return IO.File.ReadAllBytes(PdfFile)
        Finally
            Workbook.Close()
            Try
                If IO.File.Exists(XlsxFile) Then IO.File.Delete(XlsxFile)
                If IO.File.Exists(PdfFile) Then IO.File.Delete(PdfFile)
            Catch ex As Exception
                ' A temporary file still in use is left to the cleaning of the temporary folder.
            End Try
        End Try
    End Function
#End Region

End Class
End Namespace
