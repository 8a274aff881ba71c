' Adds extra members to the estimate form: macro entry points, deferred handling of ribbon and
' shape clicks, mapping imported WBS minutes to BoQ rows, the overhead sheet menu, a cache of
' auto-fill databases, import from another estimate, and the Update Sets report. The auto-fill
' cache lives in the AutoFillDatabases array. GetAutoFillDatabases fills it, and AutoFillTimer
' empties it after 300000 ms (five minutes) with no restart. The Update Sets report is held in
' shared fields. CreateUpdateSetsReport must run before AddRecordToUpdateSetsReport, because each
' record moves UpdateSetsRow on by one and writes into UpdateSetsSheet.
Imports LorsaTroAPI.QDAPI
Imports My.Resources
Imports SpreadsheetGear
Imports MelneRia
Imports LorsaTro.Common
Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization.Formatters.Soap
Imports LorsaTroAPI
Imports Elegant.Ui
Imports System.Drawing.Printing
Imports LorsaTroAPI.QDVUserAPI
Imports LorsaTro.ManagementBridge
Imports Word = Microsoft.Office.Interop.Word
Imports SyveVik
Imports System.Data.SQLite
Imports PrintProperties

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements MelneRia.IEstimateOptions
    Implements IMacrosFrmEstimate
    Implements QDVUserAPI.IExecutionContextProvider


#Region "Export Minutes to Word"

    ''' <summary>
    ''' Returns "" on success or a message on failure, and writes the stored template's bytes to
    ''' FullPathToOutputFile. It runs two queries on the estimate's Environ table for progress
    ''' statement Version. The first finds the ID whose FileName matches the template name. The
    ''' second loads that row's BinaryData.
    ''' </summary>
    Public Function ExtractWordTemplate(NameOfWordTemplate As String, FullPathToOutputFile As String, Optional Version As Integer = 0) As String Implements QDAPI.IMacrosFrmEstimate.ExtractWordTemplate

        'We have to extract the file of interest from the estimate
        Dim MyCmd As New SQLite.SQLiteCommand("Select ID, FileName from Environ Where ProgressStatementItBelongs = " & Version.ToString, MatchingEstimate.EstimateConnection)
        ' The adapter runs MyCmd. Version is an integer, so it is concatenated straight into the
        ' SQL text.
        Dim SqLiteAdapter As New SQLite.SQLiteDataAdapter(MyCmd)
        Dim QueryTable As New DataTable
        SqLiteAdapter.Fill(QueryTable)

        ' An empty table gives the same message as a name that is not found, so callers cannot
        ' tell the two cases apart.
        If QueryTable.Rows.Count < 1 Then
            QueryTable.Dispose()
            MyCmd.Dispose()
            Return "No matching document found In current estimate For " & NameOfWordTemplate & " !"
        Else
            Dim ID As String = ""
            'We look for the one that matches the FileName
            For i As Integer = 0 To QueryTable.Rows.Count - 1
                ' Both sides are trimmed and lowercased, so " Minutes.DOCX " matches
                ' "minutes.docx". Exit For makes the first matching row win when names repeat.
                If CType(QueryTable.Rows(i).Item("FileName"), String).Trim.ToLower = NameOfWordTemplate.Trim.ToLower Then
                    ID = CType(QueryTable.Rows(i).Item("ID"), String)
                    Exit For
                End If
            Next i

            ' ID is still "" only when no row's FileName matched.
            If ID = "" Then
                QueryTable.Dispose()
                MyCmd.Dispose()
                Return "No matching document found In current estimate For " & NameOfWordTemplate & " !"
            Else
                QueryTable.Dispose()
                MyCmd.Dispose()
            End If


            ' Filters on both the version and the ID found above. The ID is passed as a parameter.
            Dim MyCmdGetMemberReportBinary As New SQLite.SQLiteCommand("Select BinaryData, ID from Environ Where ProgressStatementItBelongs = " & Version.ToString & " And ID = @ID", MatchingEstimate.EstimateConnection)
            MyCmdGetMemberReportBinary.Parameters.AddWithValue("@ID", ID)
            Dim SqLiteGetMemberReportBinaryAdapter As New SQLite.SQLiteDataAdapter(MyCmdGetMemberReportBinary)
            Dim WordTemplateBinaryQueryTable As New DataTable
            SqLiteGetMemberReportBinaryAdapter.Fill(WordTemplateBinaryQueryTable)
            ' The BLOB column is read as a byte array from the first returned row.
            Dim WordTemplateBinary() As Byte = CType(WordTemplateBinaryQueryTable.Rows(0).Item("BinaryData"), Byte())

            ' An existing output file is deleted first. If deletion throws, for example because
            ' another process has the file open, the method returns a message and writes nothing.
            If IO.File.Exists(FullPathToOutputFile) Then
                Try
                    IO.File.Delete(FullPathToOutputFile)
                Catch ex As Exception
                    WordTemplateBinaryQueryTable.Dispose()
                    MyCmdGetMemberReportBinary.Dispose()
                    Return "Make sure that the file '" & FullPathToOutputFile & "' is not currently in use!"
                End Try
            End If

            'We put it in the output file location
            MyAPI.MyBlobManager.ByteArrayToFile(WordTemplateBinary, FullPathToOutputFile)

            WordTemplateBinaryQueryTable.Dispose()
            MyCmdGetMemberReportBinary.Dispose()
            ' The empty string is the success signal for callers.
            Return ""
        End If

    End Function

#End Region

#Region "Get Estimate Tools"

    Public Function GetActiveMinuteWorkbook(WithoutHiddenColumns As Boolean) As SpreadsheetGear.IWorkbook Implements QDAPI.IMacrosFrmEstimate.GetActiveMinuteWorkbook
        ' Delegates to the minutes view. WithoutHiddenColumns is passed through unchanged.
        Return clMinutes.GetExportWorkbook(WithoutHiddenColumns)
    End Function

#End Region

#Region "Ribbon Timer"


    Private Sub RibbonTimer_Tick(sender As Object, e As EventArgs) Handles RibbonTimer.Tick
        ' Stopping first makes the timer one-shot, so AdaptRibbon runs once for each Start.
        RibbonTimer.Stop()
        Me.AdaptRibbon()
    End Sub


#End Region

#Region "Edit BOQ from Macro (Scripting)"

    ''' <summary>
    ''' The row and column are addressed in the expanded view. When tab 0 is active, the edit runs
    ''' with tab 1 active instead. The validation list is rebuilt after each tab switch, both before
    ''' and after the edit, so it matches the tab that is showing.
    ''' </summary>
    Public Sub EditBoQ(RowInExpanded As Integer, ColInExpanded As Integer, Value As String) Implements QDAPI.IMacrosFrmEstimate.EditBoQ
        Dim OldActiveTab As Integer = wbViewBoQ.ActiveTabIndex

        If OldActiveTab = 0 Then
            wbViewBoQ.ActiveTabIndex = 1
            Me.clBoq.CreateValidationList()
        End If
        Me.clBoq.EndEditBOQ(RowInExpanded, ColInExpanded, Value, False, True, "", Nothing, False, False)

        If OldActiveTab = 0 Then
            wbViewBoQ.ActiveTabIndex = 0
            Me.clBoq.CreateValidationList()
        End If
    End Sub

#End Region

#Region "Create Export/Reports"

    Public Function GetReport(MyAPI As QDAPI.Common, es As QDAPI.Estimate, EstimateFile As String, Profile As String, Optional ProfileInfo As Dictionary(Of String, Object) = Nothing, Optional IExportType As QDAPI.IExportType = CType(1, QDAPI.IExportType)) As SpreadsheetGear.IWorkbook Implements QDAPI.IMacrosFrmEstimate.GetReport

        ' Passes False as the final argument. The export type defaults to CType(1, IExportType).
        Return clReportsBase.GetReport(MyAPI, es, EstimateFile, Profile, ProfileInfo, IExportType, False)

    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns True if the Form is called from macros
    ''' </summary>
    Public Property _CalledFromMacros() As Boolean _
        Implements QDAPI.IMacrosFrmEstimate._CalledFromMacros
        Get
            Return CalledFromMacros
        End Get
        Set(ByVal value As Boolean)

            CalledFromMacros = value

            ' The flag is copied to the planner only when one exists. A planner created later does
            ' not pick up the current value through this setter.
            If Not Me.clPlanner Is Nothing Then
                Me.clPlanner._CalledFromMacros = value
            End If

        End Set
    End Property


#End Region

#Region "Shapes"

    ''' <summary>
    ''' One handler serves all five workbook views. Only shapes named "Outline" react. The click is
    ''' deferred to ShapeTimer, and while the timer runs, later clicks are ignored, so the first
    ''' cell stored in Tag wins.
    ''' </summary>
    Private Sub wbViewMinutes_ShapeAction(sender As Object, e As SpreadsheetGear.Windows.Forms.ShapeActionEventArgs) Handles wbViewBoQ.ShapeAction, wbViewGantt.ShapeAction, wbViewMinutes.ShapeAction, wbViewNomen.ShapeAction, wbViewWBSMinutes.ShapeAction

        If e.Shape.Name = "Outline" Then
            Dim myCell As SpreadsheetGear.IRange = e.Shape.TopLeftCell
            If ShapeTimer.Enabled = False Then
                ShapeTimer.Tag = myCell
                ShapeTimer.Start()
            End If
        End If

    End Sub

    Private Sub ShapeTimer_Tick(sender As Object, e As EventArgs) Handles ShapeTimer.Tick
        ' One-shot again: the timer is stopped before dispatching.
        ShapeTimer.Stop()
        Dim WaHere As String = WhereAmI(False, False)

        ' WhereAmI chooses the view whose ShapeAction receives the stored cell. Codes other than
        ' these five do nothing.
        Select Case WaHere
            Case "B"
                Me.clBoq.ShapeAction(ShapeTimer.Tag)
            Case "C2"
                clWBSMinutes.ShapeAction(ShapeTimer.Tag)
            Case "M"
                Me.clMinutes.ShapeAction(ShapeTimer.Tag)
            Case "N"
                Me.clNomen.ShapeAction(ShapeTimer.Tag)
            Case "P2"
                clGantt.ShapeAction(ShapeTimer.Tag)
        End Select
    End Sub


#End Region

#Region "WBS Minutes Import"

    ''' <summary>
    ''' Give the minutes in the estimate that pertain to array img. Builds a dictionary to find out which BoQ index corresponds to which minute recorded in img 
    ''' </summary>
    ''' <param name="img"></param>
    ''' <remarks>It can be that no minute pertaining to array img is present in the estimate. In such case, newly created minutes will have to be added and their boq hexindices added to the list</remarks>
    Friend Function GetAllTaskIndices(img As Dictionary(Of String, QDAPI.Estimate.ImportMinutesImage)) As Dictionary(Of String, String)
        ''We see if the minutes that we plan to import are already existing in our estimate
        ''We may also have the minute in our estimate but with "NoWBSMinute" to 1. In such case, it will not be in img anymore but 
        ''we will be processing with that one as well. Empty 'treated' tasks will need to be filled with minutes that we will create.

        Dim MyCmd As New SQLiteCommand("", MatchingEstimate.EstimateConnection)
        ' The adapter is bound to MyCmd once. The command text and parameters are reset on each
        ' pass, so the same adapter runs every label's query.
        Dim SqLiteAdapter As New SQLiteDataAdapter(MyCmd)
        Dim BoQHexIndices As New Dictionary(Of String, String)

        Try
            ' Each key of img is a BoQ label. It is looked up among minute rows (BOQISAMinute = 1)
            ' of the current progress statement.
            For Each indexInBoQ As String In img.Keys
                MyCmd.CommandText = "Select BoQHexIndex From BoQ Where ProgressStatementItBelongs = " & MatchingEstimate.ProgressStatement &
                " AND BOQLabel = @BoQLabel AND BOQISAMinute = 1"
                MyCmd.Parameters.Clear()
                MyCmd.Parameters.AddWithValue("@BoQLabel", indexInBoQ)

                Dim QueryBoQTaskIndexTable As New DataTable
                SqLiteAdapter.Fill(QueryBoQTaskIndexTable)

                ' No match: the user is asked. "No" cancels the whole mapping and returns Nothing.
                ' "Yes" skips the label, so it is left out of the result. The sheet row is shown
                ' one-based, so RowIdx 4 appears as row 5.
                If QueryBoQTaskIndexTable.Rows.Count = 0 Then
                    If MdlCommonQDV.MsgBox(String.Format(WBSItemDoesNotExist, indexInBoQ, img(indexInBoQ).Minutes.First.RowIdx + 1, img(indexInBoQ).Minutes.First.SheetName),
                          MsgBoxStyle.Question + MsgBoxStyle.YesNo,
                          General_Warning, Nothing) = MsgBoxResult.No Then
                        Return Nothing
                    End If
                ElseIf QueryBoQTaskIndexTable.Rows.Count = 1 Then
                    ' Exactly one match is the only case that adds an entry, mapping the label to
                    ' its BoQHexIndex.
                    BoQHexIndices.Add(indexInBoQ, CType(QueryBoQTaskIndexTable.Rows(0)("BoQHexIndex"), String))
                Else
                    ' Several matches: the same choice as no match. "Yes" skips the label, so no
                    ' index is recorded for it.
                    If MdlCommonQDV.MsgBox(String.Format(WBSItemExistsMoreThanOnce, indexInBoQ, img(indexInBoQ).Minutes.First.RowIdx + 1, img(indexInBoQ).Minutes.First.SheetName),
                         MsgBoxStyle.Question + MsgBoxStyle.YesNo,
                         General_Warning, Nothing) = MsgBoxResult.No Then
                        Return Nothing
                    End If
                End If
            Next

            Return BoQHexIndices
        Finally
            SqLiteAdapter.Dispose()
            MyCmd.Dispose()
        End Try

    End Function

#End Region

#Region "Print Options Table"

    Private Sub FormulaEditorToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles FormulaEditorToolStripMenuItem1.Click
        ' The formula editor works only on a single selected cell. The FormulaEditor field being
        ' set also blocks a second editor from opening.
        If wbViewOverhead.RangeSelection.CellCount > 1 Then
            Exit Sub
        End If

        If Not FormulaEditor Is Nothing Then
            Exit Sub
        End If

        FormulaEditor = New frmBoQFormulaEditor(Me, wbViewOverhead.RangeSelection, clOverhead, False)
        ' The editor is shown modeless and owned by this form.
        FormulaEditor.Show(Me)
    End Sub

    Private Sub SetPrintAreaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SetPrintAreaToolStripMenuItem.Click
        Me.clOverhead.SetPrintArea()
    End Sub

    Private Sub ClearPrintAreaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearPrintAreaToolStripMenuItem.Click
        Me.clOverhead.ClearPrintArea()
    End Sub

    Private Sub ActivateSheetToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ActivateSheetToolStripMenuItem.Click
        Dim frmsheet As MelneRia.frmActivateSheet = New MelneRia.frmActivateSheet(wbViewOverhead)
        ' Shown modally, then disposed once it closes.
        frmsheet.ShowDialog()
        frmsheet.Dispose()
    End Sub

    ''' <summary>
    ''' Each slot k holds the database opened for entry k of the fast-open path list, or Nothing.
    ''' The whole array becomes Nothing after CloseAutoFillDatabase.
    ''' </summary>
    Private AutoFillDatabases() As QDAPI.QDVDatabase

    ''' <summary>
    ''' Returns the opened auto-fill databases, or Nothing when auto-fill cannot be used. The list
    ''' merged from the FastOpenDbases field and the user's favourites is also returned through
    ''' _FastOpenDbases. A FastAccessPosition below 999 syncs only that one slot. 999 and above
    ''' syncs every slot. 1000 and above with no list gives back a one-entry placeholder list and
    ''' Nothing.
    ''' </summary>
    Public Function GetAutoFillDatabases(fieldName As String, ByRef _FastOpenDbases As List(Of String), FastAccessPosition As Integer) As QDAPI.QDVDatabase()

        ' Settings.FastAccessPosition is updated through SaveFastAccessPositionInSettings on most
        ' paths, so the chosen position is kept for later calls.
        Dim Settings As QDAPI.QDVSettingsCommon = MyAPI.CommonSettings

        'Treatment of the case where UserFavoriteDataBases are still empty (no databases opened!)
        If FastAccessPosition >= 1000 Then

            'We don't want to be prompted again and again...
            If FastAccessPosition = 1000 Then
                SaveFastAccessPositionInSettings(Settings, FastAccessPosition)
            End If

            If IsNothing(_FastOpenDbases) Then
                Dim FD As New List(Of String)
                FD.Add("Fake database")
                _FastOpenDbases = FD
                Return Nothing
            End If

        End If

        'We don't want that the message regarding the fast opening of databases comes up when user already decided to stay no fast accessing
        If FastAccessPosition = 1000 Then
            SaveFastAccessPositionInSettings(Settings, FastAccessPosition)

            If IsNothing(_FastOpenDbases) Then
                Dim FD As New List(Of String)
                FD.Add("Fake database")
                _FastOpenDbases = FD
                Return Nothing
            End If

        End If

        Try

            ' With no favourite databases there is nothing to open, so the method returns Nothing.
            If Settings.UserFavoriteDatabases.Count > 0 Then
                FastOpenDbases = FavoritesUtility.GetMixedPreferentialList(FastOpenDbases, Settings.UserFavoriteDatabases)
            Else
                Return Nothing
            End If

            'Management of the order in which the databases used for auto-fill are opened and last used databases
            'At this stage, fieldName has already been verified to be existing
            Dim EditOptions As clEditingOptions = MatchingEstimate.EditingOptions
            ' The field holds the merged list, and the ByRef argument is pointed at it for the
            ' caller.
            _FastOpenDbases = FastOpenDbases

            If FastOpenDbases.Count < 1 Then Return Nothing

            ' AndAlso binds tighter than OrElse. The method continues for "Reference" when either
            ' tag flag is set, or for a field starting with "description" (in any case) when the
            ' description tag flag is set. Any other field returns Nothing at the final Else.
            If (fieldName = "Reference" AndAlso (EditOptions.GetFlag(clEditingOptions.FL.useTagsForRefInOutOnCurrent) OrElse
                                        EditOptions.GetFlag(clEditingOptions.FL.useTagsForRefInMacros))) OrElse
                      (fieldName.ToUpperInvariant.StartsWith("description".ToUpperInvariant)) AndAlso
                      EditOptions.GetFlag(clEditingOptions.FL.useTagsForDescriInCols) Then

                'Here we need to calculate if the order of the databases that were already opened has changed
                '  We need to calculate when a database was each last time clicked upon
                Dim CurrentOrderInFast As New List(Of QDAPI.QDVDatabaseInfo)
                ' Maps each list index to the database's FullName. This is the path each slot
                ' should hold.
                Dim PositionsOfDbases As New Dictionary(Of Integer, String)
                Dim i As Integer = 0

                For Each pth As String In _FastOpenDbases
                    Dim Dbinfo As QDAPI.QDVDatabaseInfo = FavoritesUtility.GetDatabaseInfo(MyAPI, pth)
                    CurrentOrderInFast.Add(Dbinfo)
                    PositionsOfDbases.Add(i, Dbinfo.FullName)
                    i += 1
                Next

                ' A missing array, or one whose length differs from the list, is rebuilt.
                ' Everything is closed, then a fresh array of empty slots sized to the list is
                ' made. For example, 3 paths and 2 slots gives 3 empty slots.
                If IsNothing(AutoFillDatabases) OrElse AutoFillDatabases.Count <> _FastOpenDbases.Count Then
                    'A new database might have been opened/closed
                    SaveFastAccessPositionInSettings(Settings, FastAccessPosition)
                    CloseAutoFillDatabase()
                    ReDim AutoFillDatabases(_FastOpenDbases.Count - 1)
                End If

                ' A snapshot of the path held in each slot, with "" for an empty slot. It is taken
                ' before any slot is closed or reopened below.
                Dim PositionsOfAutoFillDbases As New Dictionary(Of Integer, String)
                Dim z As Integer = 0

                For Each DbAutoFill As QDAPI.QDVDatabase In AutoFillDatabases
                    If Not IsNothing(DbAutoFill) Then
                        PositionsOfAutoFillDbases.Add(z, DbAutoFill.FullPathToDb)
                    Else
                        PositionsOfAutoFillDbases.Add(z, "")
                    End If
                    z += 1
                Next

                If FastAccessPosition < 999 Then
                    ' Lowercased and trimmed for comparison. A position beyond the list throws
                    ' here, and the outer Catch then returns Nothing.
                    Dim FastAccessPositionDbase As String = PositionsOfDbases(FastAccessPosition).Trim.ToLower
                    'Here no need to verify if the order of databases has changed

                    If PositionsOfAutoFillDbases(FastAccessPosition) <> "" AndAlso FastAccessPositionDbase <> "" AndAlso PositionsOfAutoFillDbases(FastAccessPosition).Trim.ToLower = FastAccessPositionDbase Then
                        ' The fast-access slot already holds the wanted path, so the array is
                        ' returned without opening anything.
                        SaveFastAccessPositionInSettings(Settings, FastAccessPosition)
                        Return AutoFillDatabases
                    Else

                        'Close here all the others databases
                        If FastAccessPositionDbase <> "" Then
                            ' Any other slot that holds the same fast-access path is closed, so
                            ' that path stays open in its own slot only. A different database
                            ' held in the fast-access slot itself is closed as well.
                            For Each pos As KeyValuePair(Of Integer, String) In PositionsOfAutoFillDbases
                                If (pos.Value.Trim.ToLower = FastAccessPositionDbase AndAlso pos.Key <> FastAccessPosition) OrElse (pos.Key = FastAccessPosition AndAlso pos.Value <> "") Then
                                    Try
                                        AutoFillDatabases(pos.Key).Close()
                                    Catch ex As Exception
                                    Finally
                                        AutoFillDatabases(pos.Key) = Nothing
                                    End Try
                                End If
                            Next
                        End If

                        'We need to re-open the FastAccess database
                        If FastAccessPositionDbase.Trim.ToUpper.EndsWith(".QDB") Then
                            'Article Database
                            AutoFillDatabases(FastAccessPosition) = MyAPI.OpenArticleDatabase(FastAccessPositionDbase.Trim, True, True)
                        Else
                            'Normal Database
                            AutoFillDatabases(FastAccessPosition) = MyAPI.OpenGroupDatabase(FastAccessPositionDbase.Trim, True)
                        End If

                        'This will be closed and set to nothing at exit (or later)
                        SaveFastAccessPositionInSettings(Settings, FastAccessPosition)
                        ' Only the fast-access slot is guaranteed to be reopened here, with the
                        ' lowercased path. A path ending in .QDB opens as an article database, and
                        ' any other as a group database. The other slots keep what they held.
                        Return AutoFillDatabases

                    End If

                End If

                'It is possible that, with only one database, the new order is as follows
                '   DboD
                '   DbO
                '   baseD
                'Hence we need to verify that DbO and BaseD aren't the same to proceed. In such case,
                'we need to keep the valid one.

                Dim FirstAccessedDatabases As New List(Of String)

                ' A slot whose snapshot path equals the list path at its index is kept and
                ' recorded. Any other slot is emptied and reopened from the list. For example,
                ' with list [a.qdb, b.mdb] and slots [a.qdb, Nothing], slot 0 is kept and slot 1
                ' opens b.mdb through OpenGroupDatabase.
                For Each pos As KeyValuePair(Of Integer, String) In PositionsOfAutoFillDbases
                    If PositionsOfDbases(pos.Key).Trim.ToLower = pos.Value.Trim.ToLower AndAlso pos.Value.Trim <> "" Then
                        FirstAccessedDatabases.Add(pos.Value.Trim.ToLower)
                    Else

                        ' A non-empty slot is closed when it holds a different path, or one
                        ' already kept in an earlier slot.
                        If pos.Value.Trim <> "" AndAlso (PositionsOfDbases(pos.Key).Trim.ToLower <> pos.Value.Trim.ToLower OrElse FirstAccessedDatabases.Contains(pos.Value.Trim.ToLower)) Then
                            Try
                                AutoFillDatabases(pos.Key).Close()
                            Catch ex As Exception
                            Finally
                                AutoFillDatabases(pos.Key) = Nothing
                            End Try
                        End If

                        'Close here all the others that aren't fast access databases

                        For Each pos2 As KeyValuePair(Of Integer, String) In PositionsOfAutoFillDbases
                            ' Runs only for a slot that was non-empty. It closes every slot whose
                            ' snapshot path equals the path this slot is about to reopen.
                            If pos.Value.Trim <> "" AndAlso pos2.Value.Trim.ToLower = PositionsOfDbases(pos.Key).Trim.ToLower Then
                                Try
                                    AutoFillDatabases(pos2.Key).Close()
                                Catch ex As Exception
                                Finally
                                    AutoFillDatabases(pos2.Key) = Nothing
                                End Try
                            End If
                        Next


                        'We need to re-open all the databases that aren't opened yet
                        'Here we don't re-open all the databases, only the one that wasn't opened yet

                        If PositionsOfDbases(pos.Key).Trim.ToUpper.EndsWith(".QDB") Then
                            'Article Database
                            AutoFillDatabases(pos.Key) = MyAPI.OpenArticleDatabase(PositionsOfDbases(pos.Key).Trim.ToLower, True, True)
                        Else
                            'Normal Database
                            AutoFillDatabases(pos.Key) = MyAPI.OpenGroupDatabase(PositionsOfDbases(pos.Key).Trim.ToLower, True)
                        End If

                    End If
                Next

                'This will be closed and set to nothing at exit (or later)
                SaveFastAccessPositionInSettings(Settings, FastAccessPosition)

                ' Every slot handled in the loop has either been kept or reopened. The outer Catch
                ' turns any failure during this work into Nothing.
                Return AutoFillDatabases

            Else
                Return Nothing
            End If

        Catch ex As Exception
            'Something here went wrong
            'Impossible to find a database to use for auto-fill
            Return Nothing
        End Try

    End Function

    Private Function SaveFastAccessPositionInSettings(Settings As QDAPI.QDVSettingsCommon, FastAccessPosition As Integer) As Object
        ' Writes only on change, which avoids needless updates to the settings.
        If Settings.FastAccessPosition <> FastAccessPosition Then Settings.FastAccessPosition = FastAccessPosition
    End Function

    Public Sub StartAutoFillTimer()
        ' 300000 ms is five minutes. Stop then Start restarts the countdown, so each call pushes
        ' back the automatic close.
        AutoFillTimer.Interval = 300000
        AutoFillTimer.Stop()
        AutoFillTimer.Start()
    End Sub

    Private Sub AutoFillTimer_Tick(sender As Object, e As EventArgs) Handles AutoFillTimer.Tick
        ' Disabled before closing so the close runs once. The next GetAutoFillDatabases call finds
        ' the array Nothing and rebuilds it.
        AutoFillTimer.Enabled = False
        Me.CloseAutoFillDatabase()
    End Sub

    Private Sub CloseAutoFillDatabase()
        Try
            If Not IsNothing(AutoFillDatabases) Then
                For Each Db As QDAPI.QDVDatabase In AutoFillDatabases
                    If Not IsNothing(Db) Then
                        Try
                            ' A failure to close one database is reported through MyError without
                            ' a prompt, and the loop goes on to the others.
                            Db.Close()
                        Catch ex As Exception
                            MyError(ex, False)
                        Finally
                            Db = Nothing
                        End Try
                    End If
                Next
            End If

            ' Cleared even if some closes failed.
            AutoFillDatabases = Nothing
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

#End Region

#Region "Import Content from Another Estimate"

    Public Sub ImportContentFromEstimate(ByVal SourceEstimateFile As String)
        ' A missing source file does nothing and reports nothing.
        If File.Exists(SourceEstimateFile) = True Then

            ' Content is imported into the estimate data first. The views are refreshed only after
            ' that.
            Me.MatchingEstimate.ImportContentFromEstimate(SourceEstimateFile)

            If Not GanttDataGrid1 Is Nothing Then
                ' The Gantt grid is detached from its control before reindexing.
                Me.GanttDataGrid1.GanttControl = Nothing
            End If

            ' Reindex and the BoQ ReInit run at once. The other views are only flagged to
            ' reinitialise, and each optional one only if it exists.
            Me.Reindex(True)
            Me.clBoq.ReInit()
            Me.clMinutes.MustInitialize()
            Me.clNomen.MustInitialize()

            If Not clGantt Is Nothing Then
                Me.clGantt.MustInitialize()
            End If

            If Not clWBSMinutes Is Nothing Then
                Me.clWBSMinutes.MustInitialize()
            End If

            If Not Me.clPlanner Is Nothing Then
                Me.clPlanner.MustInitialize()
            End If

            ' A single repaint at the end shows the imported content.
            Me.RepaintCurrentView(True, True, True)
        End If
    End Sub

#End Region

#Region "Update Sets"

    ''' <summary>
    ''' Works out the task scope and minute row range, then delegates to UpdateSetsExtended. The
    ''' whole estimate uses "All" with both indices 0. Otherwise the range comes from the current
    ''' minutes selection.
    ''' </summary>
    Public Overloads Function UpdateSets(EntireEstimate As Boolean,
                                         Optional RestrictToDatabases As List(Of String) = Nothing,
                                         Optional KeepUpdateWhenBlankFields As Boolean = True,
                                         Optional DestroyPossibleBoQreferences As Boolean = False) As SpreadsheetGear.IWorkbook

        Dim GroupTaskIndex As String = ""

        Dim MinutesIndexFromH As Integer = 0
        Dim MinutesIndexToH As Integer = 0

        If EntireEstimate = True Then
            GroupTaskIndex = "All"
        Else

            If Not clMinutes Is Nothing Then
                ' A False result from the row query aborts the update with Nothing.
                If Me.clMinutes.GetRowsForUpdate(GroupTaskIndex, MinutesIndexFromH, MinutesIndexToH, False) = False Then
                    Return Nothing
                End If
                MinutesIndexFromH = MinutesIndexFromH
                ' The second value is treated as a row count and turned into an inclusive end. For
                ' example, start 10 and count 3 gives rows 10 to 12.
                MinutesIndexToH = MinutesIndexFromH + MinutesIndexToH - 1
            Else
                ' Without a minutes view no range can be found, so no update is run.
                Return Nothing
            End If
        End If

        Return UpdateSetsExtended(GroupTaskIndex, MinutesIndexFromH, MinutesIndexToH, RestrictToDatabases, KeepUpdateWhenBlankFields, DestroyPossibleBoQreferences)

    End Function


    ''' <summary>
    ''' Starts a new report workbook in the current culture and writes the header row on row 0.
    ''' Remark and Reason are the first two headings. The next four are the shown names of WBS_Item,
    ''' LineNumber, Description and Reference from the column map. Each of these keys must exist in
    ''' that map.
    ''' </summary>
    Private Sub CreateUpdateSetsReport()

        UpdateSetsWbook = Factory.GetWorkbook(Application.CurrentCulture)
        UpdateSetsSheet = UpdateSetsWbook.Worksheets.Item(0)
        ' Reset to 0 so that the first record, after its increment, lands on row 1 under the
        ' header.
        UpdateSetsRow = 0
        UpdateSetsError = ""
        UpdateSetsInfo = ""

        Dim myMap As Dictionary(Of String, ColumnDefiner) = MatchingEstimate.GetColumnDefinitionMap(QDAPI.Estimate.View.UndefinedDefaultView, False, "")

        UpdateSetsSheet.Cells(0, 0).Value = Remark
        UpdateSetsSheet.Cells(0, 1).Value = Reason
        UpdateSetsSheet.Cells(0, 2).Value = myMap("WBS_Item").ShownFieldNameL("")
        UpdateSetsSheet.Cells(0, 3).Value = myMap("LineNumber").ShownFieldNameL("")
        UpdateSetsSheet.Cells(0, 4).Value = myMap("Description").ShownFieldNameL("")
        UpdateSetsSheet.Cells(0, 5).Value = myMap("Reference").ShownFieldNameL("")

        ' The Reason column is widened to 40 because it holds the longest text.
        UpdateSetsSheet.Cells(0, 1).EntireColumn.ColumnWidth = 40

    End Sub

    ''' <summary>
    ''' Appends one row to the report built by CreateUpdateSetsReport. The row is found by task
    ''' index and line number. The columns match the header order.
    ''' </summary>
    Friend Sub AddRecordToUpdateSetsReport(Remark As String, Reason As String, Taskindex As String, Linenumber As Integer)

        ' The row is incremented before writing, so records never overwrite the header on row 0.
        UpdateSetsRow += 1

        Dim valuesToGet As New Dictionary(Of String, Object)
        valuesToGet.Add("TaskIndex", Nothing)
        valuesToGet.Add("LineNumber", Nothing)
        valuesToGet.Add("WBS_Item", Nothing)
        valuesToGet.Add("Description", Nothing)
        valuesToGet.Add("Reference", Nothing)

        ' Only the keys in valuesToGet are filled. TaskIndex is requested but is not written to
        ' the sheet.
        MatchingEstimate.GetRowInfo(Taskindex, Linenumber, QDAPI.Estimate.GetRowInfoMode.FindByTaskindex, valuesToGet, False, 0, True, True, Nothing, True)

        UpdateSetsSheet.Cells(UpdateSetsRow, 0).Value = Remark
        UpdateSetsSheet.Cells(UpdateSetsRow, 1).Value = Reason

        UpdateSetsSheet.Cells(UpdateSetsRow, 2).Value = valuesToGet("WBS_Item")
        ' The line number comes from the argument, not from the lookup result.
        UpdateSetsSheet.Cells(UpdateSetsRow, 3).Value = Linenumber
        UpdateSetsSheet.Cells(UpdateSetsRow, 4).Value = valuesToGet("Description")
        UpdateSetsSheet.Cells(UpdateSetsRow, 5).Value = valuesToGet("Reference")

    End Sub

#End Region

End Class
End Namespace
