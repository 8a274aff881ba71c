' Binds a bill-of-quantities grid controller to its estimate form and supplies the helpers that
' read and reshape its two worksheets. The constructor only stores the form; Initialize then takes
' the estimate, undo stack, workbook view, condensed sheet (index 0) and expanded sheet (index 1)
' from it, and sets column visibility, cell locking, view behavior and event handlers between an
' UnprotectBOQ and a ProtectBOQ call. Most other members read the estimate and worksheet fields
' set there, so Initialize has to run first, and dispose detaches what it attached. The helpers
' load BoQ rows from the SQLite estimate database for the current progress statement, rebuild sum
' fields, copy conditional formats by row kind, collect forced-price and total-row cells, and
' rewrite field references inside formulas.
Option Explicit On

Imports LorsaTro.Common
Imports GemBox.Spreadsheet
Imports GemBox.Spreadsheet.Drawing
Imports System.Drawing
Imports System.Data.SQLite
Imports Microsoft.VisualBasic.FileIO
Imports SpreadsheetGear
Imports SpreadsheetGear.Data
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Windows.Forms
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports System.Linq
Imports KS
Imports LorsaTro.Common.DateTools
Imports MelneRia
Imports System.Runtime.InteropServices
Imports LorsaTro.ManagementBridge
Imports QDVPacker
Imports QDVUnpacker
Imports QDAPI.Estimate
Imports MSProject = Microsoft.Office.Interop.MSProject
Imports Ixdaza.CommonApi.WbsRowType
Imports Ixdaza.CommonApi
Imports Ixdaza.CommonApi.Currency
Imports QDV_GUI.QdvGuiSystem
Imports Ixdaza.EditorConnector
Imports Ixdaza.CommonApi.WbsFieldKind
Imports Ixdaza.CommonApi.BlobManagement
Imports Ixdaza.Macro

Namespace Quick_Devis.NET
Partial Public Class clBoq

    Implements ISpecialCommands


#Region "Declarations"

    Private FontImage As BoQTaskImage = New BoQTaskImage
    Private FontImageRows As BoQTaskImage = New BoQTaskImage
    Private FontsDefined As Boolean = False
    Private FontsDefinedRows As Boolean = False

    ''' <summary>
    ''' Condensed-sheet column indexes. Entries from 220 up lie beyond the 0–27 block held in
    ''' CellsImageCondensed, in the area where per-row values such as the minute flag (223) and
    ''' forced mode (229) are read in GetForcedPriceCellsInExpanded.
    ''' </summary>
    Private CondensedHeaderCols As Integer() = {2, 3, 4, 5, 7, 8, 15, 16, 18, 19, 20, 21, 22, 23, 24, 25, 26, 27, _
                                                220, 221, 222, _
                                                223, 224, 225, 229, _
                                                231}  ' il faut que les pbm soient aussi propages
    Private CondensedPricesCols As Integer() = {7, 8, 15, 16, 18, 19, 20, 21, 22, 23, 24, 25, 26, 27}
    Private CondensedGrandTotalCols As Integer() = {2, 3, 4, 5, 6, 7, 8, 15, 16, 19, 21, 23, 25, 27}

    Private CondensedKeepColsOnBranch As Integer() = {0, 1, 220, 221, 222, 223, _
                                                      224, 225, 226, 229}

    ''' <summary>
    ''' A value of -1 means the column has not been located; CopyConditionalFormat checks
    ''' ColumnOwner against -1 before reading from it.
    ''' </summary>
    Private ColumnOwner As Integer = -1
    Private ColumnGuid As Integer = -1
    Private ColumnQuantityForEvaluation As Integer = -1
    Private ColumnMergingDate As Integer = -1
    Private ColumnMergingVersion As Integer = -1
    Private ColumnSourceFile As Integer = -1
    Private ColumnHasWBSVariables As Integer = -1
    Private ColumnVariablesWorkbook As Integer = -1
    Private ColumnDocument As Integer = -1
    Private ColumnWorkbook As Integer = -1
    Private ColumnDescLanguages As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
    Private ColumnUnitLanguages As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
    Friend ColumnReturnQtyProgress As Integer = -1
    Friend ColumnReturnQtyEstimate As Integer = -1


    ''' <summary>
    ''' Highest expanded column scanned by the loops that start at column 26 in Initialize, ReFormat
    ''' and GetTotalsRowsCellsInExpanded.
    ''' </summary>
    Private MaxCol As Integer = 0
    Private MaxColRef As Integer = 0
    Private ColumnWidthMode As Boolean = False
    Private CollapsedColumns As List(Of Integer) = New List(Of Integer)

    Private WBSMinutesPrio As Dictionary(Of Integer, List(Of String)) = New Dictionary(Of Integer, List(Of String))

#End Region

#Region "Activate/Close"

    Private GlobalVarsUsedInConditionalFormatting As String = ""




    ''' <summary>
    ''' Keeps repeated Initialize calls from subscribing EstimateChanged and SizeChanged again,
    ''' which would make each event run its handler several times.
    ''' </summary>
    Private HandlersInitialized As Boolean = False

    ''' <summary>
    ''' Only the form is stored here; everything else is pulled from it in Initialize.
    ''' </summary>
    Friend Sub New(ByVal frmEstimate As frmEstimate)
        Me.frmEstimate = frmEstimate
    End Sub

    ''' <summary>
    ''' Friend entry point that keeps the existing columns; only the private overload can pass True
    ''' to rebuild them from the database first.
    ''' </summary>
    Friend Sub Initialize()
        Initialize(False)
    End Sub

    ''' <summary>
    ''' Exceptions go to MyError instead of propagating, so a failure partway leaves only the fields
    ''' assigned before it bound.
    ''' </summary>
    Private Sub Initialize(ByVal rebuildColumnsFromDB As Boolean)
        Try
            estimate = Me.frmEstimate.MatchingEstimate
            Me.clUndo = Me.frmEstimate.clUndo
            wbView = Me.frmEstimate.wbViewBoQ
            CondensedWorksheet = wbView.ActiveWorkbook.Worksheets(0)
            ExpandedWorksheet = wbView.ActiveWorkbook.Worksheets(1)
            CondensedValues = CType(CondensedWorksheet, SpreadsheetGear.Advanced.Cells.IValues)
            DetailedValues = CType(ExpandedWorksheet, SpreadsheetGear.Advanced.Cells.IValues)
            ' The condensed image spans rows 0–65535 and columns 0–27; the detailed image spans
            ' the same rows and columns 0–255.
            CellsImageCondensed = CondensedWorksheet.Range(0, 0, 65535, 27)
            CellsImageDetailed = ExpandedWorksheet.Range(0, 0, 65535, 255)
            commandLauncher = New clCommandLauncherSpecial(Me.clUndo, Me)
            commandLauncher.Workbookset = wbView.ActiveWorkbookSet

            ' The refresh runs before the sheets are unprotected and before FillColumnTables and
            ' the hiding steps, so those steps see the refreshed columns.
            If rebuildColumnsFromDB Then
                RefreshWbsWorkbookColumnsFromDB()
            End If

            ' Row and column headings are shown only while the form allows editing.
            CondensedWorksheet.WindowInfo.DisplayHeadings = Me.frmEstimate.EditEnabled
            ExpandedWorksheet.WindowInfo.DisplayHeadings = Me.frmEstimate.EditEnabled
            ' The sheets stay unprotected until ProtectBOQ further down, which covers all the
            ' hiding and locking done in between.
            Me.frmEstimate.UnprotectBOQ()
            CondensedWorksheet.WindowInfo.DisplayOutline = True
            ExpandedWorksheet.WindowInfo.DisplayOutline = False
            CondensedWorksheet.Outline.SummaryRow = SpreadsheetGear.SummaryRow.Above
            CondensedWorksheet.Cells(0, 1).EntireColumn.WrapText = True
            wbView.InitThumbnails(False, -1)

            ' IDIQ modes 0 and 3 give condensed columns 0–8 and no coefficients. Every other mode
            ' gives columns 0–16 and makes OpenRecordset select the coefficient and CoC fields.
            Select Case estimate.IdiqMode
                Case CType(0, QDAPI.Estimate.IdiqModeKind), CType(3, QDAPI.Estimate.IdiqModeKind)
                    MaxColForCoC = 8
                    MarketWithCoefficients = False
                Case Else
                    MaxColForCoC = 16
                    MarketWithCoefficients = True
            End Select

            ' An empty flag string is seeded by SaveHiddenColumns before it is split below.
            If Me.frmEstimate.BoQColumnHidden0 = "" Then
                SaveHiddenColumns(Nothing)
            End If

            ' One comma-separated flag per condensed column, where "H" means hidden. A short list
            ' is padded with "V" and saved back. Example: MaxColForCoC 16 and 9 stored flags make
            ' the loop run from 9 to 16, appending 8 entries to reach 17.
            Dim hiddenFlags As String() = Me.frmEstimate.BoQColumnHidden0.Split(","c)
            If hiddenFlags.Count() < MaxColForCoC + 1 Then
                For flagIndex As Integer = hiddenFlags.Count() To MaxColForCoC
                    Me.frmEstimate.BoQColumnHidden0 &= ",V"
                Next
                estimate.SetInformation("BoQColumnHidden0", 0, Me.frmEstimate.BoQColumnHidden0, False, True)
                hiddenFlags = Me.frmEstimate.BoQColumnHidden0.Split(","c)
            End If

            ' Only non-admin users get per-user hidden columns, read from the HiddenColumns rows
            ' for the condensed view (Expanded = 0) and deduplicated. For admins the list stays
            ' empty.
            Dim hiddenByUser As List(Of Integer) = New List(Of Integer)
            If estimate.UserProfile.Admin = False Then
                Dim cmd As SQLiteCommand = New SQLiteCommand("Select ColumnID From HiddenColumns Where User = @User AND Expanded = 0", estimate.EstimateConnection)
                cmd.Parameters.AddWithValue("@User", estimate.UserProfile.ProfileID)
                Dim adapter As SQLiteDataAdapter = New SQLiteDataAdapter(cmd)
                Dim table As DataTable = New DataTable
                adapter.Fill(table)
                For Each dataRow As DataRow In table.Rows
                    If hiddenByUser.Contains(CInt(dataRow(0))) = False Then
                        hiddenByUser.Add(CInt(dataRow(0)))
                    End If
                Next
            End If

            ' A column is hidden when any of three sources hides it: its stored "H" flag, its
            ' condensed column profile, or the user's HiddenColumns rows.
            For columnIndex As Integer = 0 To MaxColForCoC
                CondensedWorksheet.Cells(0, columnIndex).EntireColumn.Hidden = (hiddenFlags(columnIndex) = "H" OrElse GetColumnProfileCondensed(columnIndex).Visible = False OrElse hiddenByUser.Contains(columnIndex))
            Next

            FillColumnTables()
            ' Columns from MaxColForCoC + 1 to 27 are hidden whatever the flags say. In mode 0
            ' this hides columns 9–27.
            CondensedWorksheet.Cells(0, MaxColForCoC + 1, 0, 27).EntireColumn.Hidden = True
            HideColumnsBasedOnProfileAndSettings()

            ' Only the first column from 26 on whose row-7 text is "_MergeId" gets locked outside
            ' the free area, and the search stops there.
            For col As Integer = 26 To MaxCol
                If ExpandedWorksheet.Cells(7, col).Text = "_MergeId" Then
                    GetValidRange(ValidRangeType.AllExceptFreeArea, ExpandedWorksheet.Cells(0, col).EntireColumn).Locked = True
                    Exit For
                End If
            Next

            ' Locked cells only take effect once the sheet is protected again.
            Me.frmEstimate.ProtectBOQ()

            ' The cursor-move settings come from editing option flags 11 and 12. The drag, drop
            ' and link callbacks route back into this instance.
            Dim behavior As MyWorkbookView.ViewBehavior = New MyWorkbookView.ViewBehavior
            behavior.OwnEdit = True
            behavior.MoveCursorDown = estimate.EditingOptions.GetFlag(CType(11, QDAPI.clEditingOptions.FL))
            behavior.MoveCursorRight = estimate.EditingOptions.GetFlag(CType(12, QDAPI.clEditingOptions.FL))
            behavior.OnDragableObject = AddressOf OnDragableObject
            behavior.OnDropableDestination = AddressOf OnDropableDestination
            behavior.OnLinkableObject = AddressOf OnLinkableObject
            behavior.GetDragObject = AddressOf GetDragObject
            wbView.SetBehavior(behavior)

            LocalizeWBSWorkbook(wbView.ActiveWorkbook)

            If HandlersInitialized = False Then
                AddHandler estimate.EstimateChanged, AddressOf EstimateChanged
                AddHandler wbView.SizeChanged, AddressOf WorkbookView1_SizeChanged
                HandlersInitialized = True
            End If

        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Detaches the handlers attached in Initialize. The view is left alone when the API usage kind
    ''' is 5.
    ''' </summary>
    Friend Sub dispose()
        If estimate IsNot Nothing Then
            RemoveHandler estimate.EstimateChanged, AddressOf EstimateChanged
        End If

        ' A default behavior replaces the one set in Initialize, dropping its callbacks into this
        ' instance.
        Dim behavior As MyWorkbookView.ViewBehavior = New MyWorkbookView.ViewBehavior
        If wbView IsNot Nothing And QDAPI.Common.UsageOfAPI <> CType(5, QDAPI.Common.Usage) Then
            wbView.SetBehavior(behavior)
            RemoveHandler wbView.SizeChanged, AddressOf WorkbookView1_SizeChanged
        End If
    End Sub

#End Region

#Region "Macro"


#End Region

#Region "ScreenToTable"

#End Region

#Region "Others"

    Private State As ClassState = ClassState.Idle
    Private Performancetest As Boolean = False
    Private TaskToShow As String = ""
    Private LineToShow As Integer = 0
    Private ColumnToScroll As Integer = 1
    Private TaskToScroll As String = ""
    Private LineToScroll As Integer = 0
    ''' <summary>
    ''' Set in Initialize from the IDIQ mode; decides which column list OpenRecordset selects.
    ''' </summary>
    Private MarketWithCoefficients As Boolean = False

    Private Function GetFreeAreaProfile() As QDAPI.UserProfile.Profile
        Return Me.frmEstimate.clUserProfile.GetColumnProfile("B", "F", "F", "F")
    End Function

    ''' <summary>
    ''' Returns a UNION ALL of two queries. The first gives BoQ rows joined to the header line
    ''' (LineNumber 0) of their Minutes parent. The second gives BoQ rows that are not minutes. Both
    ''' are limited to the current progress statement and ordered by screen position, then hex
    ''' index. A caller's clause must contain "WHERE " because the filter is spliced in by text
    ''' replacement. Example: "WHERE BOQIsShared = 1" with statement 3 becomes "WHERE
    ''' b.ProgressStatementItBelongs = 3 And m.ProgressStatementItBelongs = 3 And m.LineNumber = 0
    ''' And BOQIsShared = 1".
    ''' </summary>
    Private Function OpenRecordset(Optional ByVal WhereClause As String = "") As DataTable

        Dim whereClauseBoqOnly As String
        If WhereClause <> "" Then
            whereClauseBoqOnly = WhereClause.Replace("WHERE ", "WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " And ")
            WhereClause = WhereClause.Replace("WHERE ", "WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " And m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " And m.LineNumber = 0 And ")
        Else
            whereClauseBoqOnly = "WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement
            WhereClause = "WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " And m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " And m.LineNumber = 0"
        End If

        ' The BoQ-only list selects literal zeros for the three flags taken from Minutes in the
        ' joined query. This keeps both halves the same width and order, as UNION ALL requires.
        Dim fieldsWithMinutes As String = ""
        Dim fieldsBoqOnly As String = ""
        Dim guidField As String = "BoQGuid"

        ' With coefficients, both lists also carry the after-coefficient prices and five CoC
        ' values.
        If MarketWithCoefficients Then
            fieldsWithMinutes = "BOQHexIndex, BoQLinkedToParent, BOQIsShared, BOQPosOnScreen, BOQLabel, BOQIsAMinute, BOQUnit, BOQQuantity, BOQIsAnOption, BOQByTotal, BOQDataMemo, BOQPricePerUnit, BOQTotalPrice, BOQSellingPricePerUnit, BOQSellingTotalPrice, BOQForcedSellingPricePerUnit, BOQForcedSellingTotalPrice, BOQForcedMode, BOQCoeff, BOQForcedCoeff, BOQTheTaskOwner, " & guidField & ", BOQSPPerUnitAfterCoeffs, BOQSPTotalAfterCoeffs, BOQCoCValue00, BOQCoCValue01, BOQCoCValue02, BOQCoCValue03, BOQCoCValue04, DataIsWrong as BOQDataIsWrong, SellingDataIsWrong as BOQSellingDataIsWrong, SumForced"
            fieldsBoqOnly = "BOQHexIndex, BoQLinkedToParent, BOQIsShared, BOQPosOnScreen, BOQLabel, BOQIsAMinute, BOQUnit, BOQQuantity, BOQIsAnOption, BOQByTotal, BOQDataMemo, BOQPricePerUnit, BOQTotalPrice, BOQSellingPricePerUnit, BOQSellingTotalPrice, BOQForcedSellingPricePerUnit, BOQForcedSellingTotalPrice, BOQForcedMode, BOQCoeff, BOQForcedCoeff, BOQTheTaskOwner, " & guidField & ", BOQSPPerUnitAfterCoeffs, BOQSPTotalAfterCoeffs, BOQCoCValue00, BOQCoCValue01, BOQCoCValue02, BOQCoCValue03, BOQCoCValue04, 0 as BOQDataIsWrong, 0 as BOQSellingDataIsWrong, 0 as SumForced"
        Else
            fieldsWithMinutes = "BOQHexIndex, BoQLinkedToParent, BOQIsShared, BOQPosOnScreen, BOQLabel, BOQIsAMinute, BOQUnit, BOQQuantity, BOQIsAnOption, BOQByTotal, BOQDataMemo, BOQPricePerUnit, BOQTotalPrice, BOQSellingPricePerUnit, BOQSellingTotalPrice, BOQForcedSellingPricePerUnit, BOQForcedSellingTotalPrice, BOQForcedMode, BOQCoeff, BOQForcedCoeff, BOQTheTaskOwner, " & guidField & ", DataIsWrong as BOQDataIsWrong, SellingDataIsWrong as BOQSellingDataIsWrong, SumForced"
            fieldsBoqOnly = "BOQHexIndex, BoQLinkedToParent, BOQIsShared, BOQPosOnScreen, BOQLabel, BOQIsAMinute, BOQUnit, BOQQuantity, BOQIsAnOption, BOQByTotal, BOQDataMemo, BOQPricePerUnit, BOQTotalPrice, BOQSellingPricePerUnit, BOQSellingTotalPrice, BOQForcedSellingPricePerUnit, BOQForcedSellingTotalPrice, BOQForcedMode, BOQCoeff, BOQForcedCoeff, BOQTheTaskOwner, " & guidField & ", 0 as BOQDataIsWrong, 0 as BOQSellingDataIsWrong, 0 as SumForced"
        End If

        Dim sql As String = "SELECT " & fieldsWithMinutes & " FROM BoQ b INNER JOIN Minutes m ON b.BoQLinkedToParent = m.TaskIndex " & WhereClause
        ' The caller's condition, already spliced in, also applies to this half, which adds the
        ' BoQIsAMinute = 0 filter.
        sql = sql & " UNION ALL SELECT " & fieldsBoqOnly & " FROM BoQ b " & whereClauseBoqOnly & " AND BoQIsAMinute = 0"
        ' The ORDER BY sorts the combined result, not only the second half.
        sql &= " ORDER BY BOQPosOnScreen, BOQHexIndex"

        Dim table As DataTable = New DataTable
        Dim adapter As SQLiteDataAdapter = New SQLiteDataAdapter(sql, estimate.EstimateConnection)
        adapter.Fill(table)
        Return table

    End Function

    ''' <summary>
    ''' Uses the same splicing as OpenRecordset, on BoQ alone. An empty clause becomes "WHERE
    ''' ProgressStatementItBelongs = n".
    ''' </summary>
    Friend Function CountRecordsInBOQ(Optional ByVal WhereClause As String = "") As Integer
        If WhereClause <> "" Then
            WhereClause = WhereClause.Replace("WHERE ", "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND ")
        Else
            WhereClause = "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement
        End If
        Return estimate.GetCount(" FROM `BoQ` " & WhereClause)
    End Function

#End Region

#Region "Design"

    Private Invalidated As Boolean = True

    ''' <summary>
    ''' Rebuilds sum fields across expanded columns 26 to MaxCol. The Finally block puts protection
    ''' back even when a column fails.
    ''' </summary>
    Private Sub ReFormat()
        Try
            Me.frmEstimate.UnprotectBOQ()
            For col As Integer = 26 To MaxCol
                ' Columns whose row-6 text contains "W" get sum fields built with the flag set to
                ' True. User columns get them with False, except special column types 1 and
                ' 2.
                If ExpandedWorksheet.Cells(6, col).Text.Contains("W") Then
                    CreateSumFields(col, True)
                Else
                    If GetContextOfCol(col, False) = QDAPI.Common.Context.ColumnInUser Then
                        Dim specialParameter As String = ""
                        Dim specialType As frmSpecialColumn.SpecialColumnType = frmSpecialColumn.GetSpecialColumnType(ExpandedWorksheet.Cells(7, col).Text, specialParameter)
                        If specialType <> frmSpecialColumn.SpecialColumnType.DescriptionLanguage AndAlso specialType <> frmSpecialColumn.SpecialColumnType.UnitLanguage Then
                            CreateSumFields(col, False)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            MyError(ex, True)
        Finally
            Me.frmEstimate.ProtectBOQ()
        End Try
    End Sub

#End Region

#Region "Selection"

#End Region

#Region "Edition"

#End Region

#Region "Construction"

    Private ChangedTasks As List(Of String) = New List(Of String)
    Private ChildTaskIndex As String = ""
    Private CreateLinkBusy As Boolean = False
    Private AssignLinkBusy As Boolean = False

#End Region

#Region "Comments"
#End Region

#Region "CondensedExpanded"

#End Region

#Region "MSProject"

#End Region

#Region "Gantt"

#End Region

#Region "Offline"

#End Region


#Region "Properties"

    Dim GanttTaskInfo As Dictionary(Of String, GanttInfo) = New Dictionary(Of String, GanttInfo)
    Dim GanttTaskInfo2 As Dictionary(Of String, GanttInfo) = New Dictionary(Of String, GanttInfo)

    Public ReadOnly Property ActualTaskIndex As String
        Get
            Return _ActualTaskIndex
        End Get
    End Property

    ''' <summary>
    ''' True exactly when clEmbed is set.
    ''' </summary>
    Public ReadOnly Property IsEmbeddedWorkbook As Boolean
        Get
            If clEmbed Is Nothing = False Then
                Return True
            End If

            Return False
        End Get
    End Property

#End Region

#Region "Form"

    Dim StoreIsBusy As Boolean = False
    Dim LastRow As Integer = 1

    ''' <summary>
    ''' Pastes the source formats (paste type 4) onto source-sheet cells at the destination's
    ''' addresses and uses them as a staging area. Then, row by row, it clears each destination
    ''' row's conditions and re-adds only those whose filter letters match the row kind.
    ''' conditionFilters is indexed by condition position. The staging cells are cleared at the end.
    ''' </summary>
    Private Sub CopyConditionalFormat(ByVal srcRange As SpreadsheetGear.IRange, ByVal destRange As SpreadsheetGear.IRange, ByVal conditionFilters As IList(Of String))

        Dim cellsForConditionalFormatting As SpreadsheetGear.IRange = Nothing

        For Each area As IRange In destRange.Areas
            Dim areafield As SpreadsheetGear.IRange = srcRange.Worksheet.Cells(area.Address)
            cellsForConditionalFormatting = RangeUnion(cellsForConditionalFormatting, areafield)
        Next

        srcRange.Copy(cellsForConditionalFormatting, CType(4, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)

        For Each row As IRange In cellsForConditionalFormatting.Rows

            Dim destAreafield As SpreadsheetGear.IRange = destRange.Worksheet.Cells(row.Address)

            ' Merged destination rows keep their existing conditions.
            If destAreafield.MergeCells = True Then
                Continue For
            End If

            destAreafield.FormatConditions.Delete()

            Dim minuteRow As Boolean = False
            Dim boqRow As Boolean = False
            Dim totalRow As Boolean = False

            ' Only rows whose column-0 text is 24 characters long and that pass the market test
            ' get a kind. The test passes with no user path, with transparency off, or when the
            ' owner column starts with the user path. Column 1 equal to "1" marks a minute;
            ' otherwise ItsATotalRow separates totals from BoQ rows. Rows with no kind end up with
            ' no conditions.
            Dim contextLine As Integer = row.Row
            If ExpandedWorksheet.Cells(contextLine, 0).Text.Length = 24 Then
                'Apply conditions according markets
                If (estimate.UserPath = "" OrElse estimate.Transparency = False OrElse (ColumnOwner <> -1 AndAlso ExpandedWorksheet.Cells(contextLine, ColumnOwner).Text.StartsWith(estimate.UserPath))) Then
                    If ExpandedWorksheet.Cells(contextLine, 1).Text = "1" Then
                        minuteRow = True
                    Else
                        If ItsATotalRow(contextLine) = False Then
                            boqRow = True
                        Else
                            totalRow = True
                        End If
                    End If
                End If
            End If

            For conditionIndex As Integer = 0 To row.FormatConditions.Count - 1

                Dim name As String = conditionFilters(conditionIndex)
                name = name.ToUpper()

                ' An empty filter becomes "BMT", so the condition applies to all three row kinds.
                If name.Length = 0 Then
                    name = "BMT"
                End If


                ' Example: filter "bt" becomes "BT" and is re-added on BoQ and total rows but not
                ' on minute rows.
                If (name.Contains("B") AndAlso boqRow <> 0) OrElse
                    (name.Contains("M") AndAlso minuteRow <> 0) OrElse
                    (name.Contains("T") AndAlso totalRow <> 0) Then

                    Dim condition As SpreadsheetGear.IFormatCondition = row.FormatConditions(conditionIndex)

                    AddConditionalFormat(destAreafield, condition)

                End If

            Next
        Next
        cellsForConditionalFormatting.Clear()

    End Sub

    ''' <summary>
    ''' Recreates the condition on the target with both formulas converted to the current culture.
    ''' Only the font's bold, color, italic, strikethrough and underline and the interior's pattern
    ''' and colors are copied.
    ''' </summary>
    Private Sub AddConditionalFormat(ByVal destRange As SpreadsheetGear.IRange, ByVal condition As SpreadsheetGear.IFormatCondition)

        Dim formula1 As String = condition.Formula1
        Dim formula2 As String = condition.Formula2

        formula1 = QDAPI.Common.FormatFormulaToCurrentCulture(formula1)
        formula2 = QDAPI.Common.FormatFormulaToCurrentCulture(formula2)

        Dim formatCondition As SpreadsheetGear.IFormatCondition = destRange.FormatConditions.Add(condition.Type, condition.Operator, formula1, formula2)

        formatCondition.Font.Bold = condition.Font.Bold
        formatCondition.Font.Color = condition.Font.Color
        formatCondition.Font.Italic = condition.Font.Italic
        formatCondition.Font.Strikethrough = condition.Font.Strikethrough
        formatCondition.Font.Underline = condition.Font.Underline
        formatCondition.Interior.Pattern = condition.Interior.Pattern
        formatCondition.Interior.PatternColor = condition.Interior.PatternColor
        formatCondition.Interior.Color = condition.Interior.Color

    End Sub

    ''' <summary>
    ''' Defaults to the current selection. The result is the forced-price cells found by
    ''' GetForcedPriceCellsInExpanded.
    ''' </summary>
    Private Function GetSpecialCellsInExpanded(ByVal range As SpreadsheetGear.IRange) As SpreadsheetGear.IRange

        If range Is Nothing Then
            range = wbView.RangeSelection
        End If

        Dim listOfCells As SpreadsheetGear.IRange = Nothing

        Dim ctxt As QDAPI.Common.Context = GetContext(range)

        listOfCells = RangeUnion(listOfCells, GetForcedPriceCellsInExpanded(range))

        Return listOfCells

    End Function


    ''' <summary>
    ''' Looks only at cells inside the used range, in columns tied to a condensed column whose
    ''' context is 6, 7 or 8. Forced mode 1 keeps context 6. Mode 2 keeps 8 for minutes and 7
    ''' otherwise. Any other mode compares against 0, so nothing is kept. Example: mode 2 with a
    ''' non-zero minute flag keeps a context-8 cell and skips a context-7 one.
    ''' </summary>
    Private Function GetForcedPriceCellsInExpanded(ByVal range As SpreadsheetGear.IRange) As SpreadsheetGear.IRange

        If range Is Nothing Then
            range = wbView.RangeSelection
        End If

        range = range.Intersect(range.Worksheet.UsedRange)
        If range Is Nothing Then
            Return Nothing
        End If

        Dim listOfCells As SpreadsheetGear.IRange = Nothing

        For Each cell As SpreadsheetGear.IRange In range.Cells

            Dim colCurrent As Integer = cell.Column
            Dim rowCurrent As Integer = cell.Row

            Dim CondensedRow As Integer

            Dim cellCtx As QDAPI.Common.Context = GetContextOfCol(colCurrent, False)
            If cellCtx = QDAPI.Common.Context.ColumnInCondensed AndAlso CondensedRefs.ContainsKey(colCurrent) Then
                Dim ContextInCondensed As Integer = CondensedRefs(colCurrent)

                If ContextInCondensed = 6 OrElse ContextInCondensed = 7 OrElse ContextInCondensed = 8 Then
                    CondensedRow = GetRowInCondensed(rowCurrent)
                    ' A negative result means the expanded row has no condensed row, so the cell
                    ' is skipped.
                    If CondensedRow >= 0 Then
                        Dim myIsAMinute As Boolean = If(CondensedValues.Item(CondensedRow, 223).Number = 0, False, True)
                        Dim myForcedMode As Integer = CInt(CondensedValues.Item(CondensedRow, 229).Number)
                        Dim TotalContextToTestInCondensed As Integer = 0

                        Select Case myForcedMode
                            Case 1
                                TotalContextToTestInCondensed = 6

                            Case 2
                                TotalContextToTestInCondensed = If(myIsAMinute, 8, 7)

                        End Select
                        If ContextInCondensed = TotalContextToTestInCondensed Then
                            listOfCells = RangeUnion(listOfCells, cell)
                        End If
                    End If
                End If
            End If
        Next

        Return listOfCells
    End Function

    ''' <summary>
    ''' Condensed column 228 holds an expanded row number, and one is subtracted to get the row
    ''' index: 42 selects row 41. These rows are added as whole rows, along with the three rows
    ''' starting at the total header. Columns 26 to MaxCol of rows 10–11 and of the option header
    ''' row are also added.
    ''' </summary>
    Private Function GetTotalsRowsCellsInExpanded() As SpreadsheetGear.IRange
        Dim lignestotaux As List(Of Integer) = New List(Of Integer)

        Dim rowsInfo As RowInfo = GetRowsInfo()

        For i = rowsInfo.FirstRowInCondensed To rowsInfo.LastRowInCondensed
            If CondensedValues(i, 228) IsNot Nothing AndAlso IsNumeric(CondensedValues(i, 228).Number) = True AndAlso CondensedValues(i, 228).Number <> 0 Then
                lignestotaux.Add(CInt(CondensedValues(i, 228).Number) - 1)
            End If
        Next

        Dim listOfCells As SpreadsheetGear.IRange = Nothing


        ' Lignes concernées dans l'étendu

        For Each row As Integer In lignestotaux
            If row <> rowsInfo.TotalHeaderRow Then
                listOfCells = RangeUnion(listOfCells, ExpandedWorksheet.Cells(row, 0).EntireRow)
            End If
        Next

        For headerRow As Integer = rowsInfo.TotalHeaderRow To rowsInfo.TotalHeaderRow + 2
            listOfCells = RangeUnion(listOfCells, ExpandedWorksheet.Cells(headerRow, 0).EntireRow)
        Next

        listOfCells = RangeUnion(listOfCells, ExpandedWorksheet.Cells(10, 26, 11, MaxCol))
        listOfCells = RangeUnion(listOfCells, ExpandedWorksheet.Cells(rowsInfo.TotalHeaderRow, 26, rowsInfo.TotalHeaderRow + 2, MaxCol))
        listOfCells = RangeUnion(listOfCells, ExpandedWorksheet.Cells(rowsInfo.OptionHeaderRow, 26, rowsInfo.OptionHeaderRow, MaxCol))

        Return listOfCells

    End Function

    ''' <summary>
    ''' Treats Nothing as an empty range, so accumulators can start at Nothing. When both inputs are
    ''' Nothing, it returns Nothing.
    ''' </summary>
    Private Function RangeUnion(ByVal range1 As SpreadsheetGear.IRange, ByVal range2 As SpreadsheetGear.IRange) As SpreadsheetGear.IRange
        If range1 Is Nothing = True Then
            Return range2
        ElseIf range2 Is Nothing = True Then
            Return range1
        Else
            Return range1.Union(range2)
        End If
    End Function

    ''' <summary>
    ''' Returns an empty string when the column's numeric id has no field in the repository.
    ''' </summary>
    Private Function GetColumnMnemonicForFormulasInExpanded(ByVal column As Integer) As String

        Dim ExpandedColId As Integer = GetColumnNumericIdInExpanded(column)
        Dim wbsField As WbsField = WbsFieldsRepository.GetField(ExpandedColId)

        If wbsField IsNot Nothing Then
            Return wbsField.GetMnemonicForFormulas()
        End If

        Return ""
    End Function

    Private Function ConvertConditionalFormulaToOldFormat(formula As String, fieldConstructedId As String) As String

        Dim parts As String() = fieldConstructedId.Split("+"c)
        fieldConstructedId = parts(0)

        Dim columnDefiner As ColumnDefiner = Nothing
        If MinutesFields.TryGetValue(fieldConstructedId, columnDefiner) = False Then
            columnDefiner = CreateFakeColumnDefiner(fieldConstructedId)
        End If

        Dim FieldReferenced As List(Of String) = estimate.GetReferencedFields(columnDefiner, formula, False)

        For Each fieldIdInFormula As String In FieldReferenced
            Dim mnemonic = fieldIdInFormula
            Dim pos As Integer = mnemonic.IndexOf("|"c)
            If pos >= 0 Then
                mnemonic = mnemonic.Substring(0, pos)
            End If
            Dim field As WbsField = WbsFieldsRepository.GetFieldByMnemonic(mnemonic)
            If field IsNot Nothing Then
                Dim useNumericId As Boolean = False
                ' Breakdown fields always use the numeric form. Progress field references use it only
                ' when the second "+" part of their constructed id contains "C". A NumericID of 42 gives
                ' "[#42]".
                Select Case field.Kind
                    Case WbsFieldKind.BreakdownField
                        useNumericId = True
                    Case WbsFieldKind.ProgressFieldReference
                        Dim constructedIdParts As String() = field.ConstructedID.Split("+"c)
                        If constructedIdParts.Length > 1 AndAlso constructedIdParts(1).Contains("C") Then
                            useNumericId = True
                        End If
                End Select
                Dim newIdInFormula As String
                If useNumericId Then
                    newIdInFormula = String.Format("#{0}", field.NumericID.ToString())
                Else
                    newIdInFormula = field.PartialColumnIdFromRow7
                End If

                ' String.Replace swaps every occurrence of the bracketed reference. References
                ' already in the target form are skipped.
                If fieldIdInFormula.Equals(newIdInFormula) = False Then
                    formula = formula.Replace("[" & fieldIdInFormula & "]", "[" & newIdInFormula & "]")
                End If
            End If
        Next

        Return formula

    End Function

#End Region

End Class
End Namespace
