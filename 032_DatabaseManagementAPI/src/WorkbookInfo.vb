' Keeps one spreadsheet view in step with a database file. The view shows either the estimates
' list (BelongsToID 0) or the rows of one BelongsToID, and a child sheet shows the children of a
' chosen parent row. SetBook attaches the view. Refresh rebuilds it through AddColumns,
' AddToEstimates or AddToWorkbook, AddSubTotal and the total routines, and ChangeDisplayReference
' then sets the visible area; estimates are rebuilt on a background task under a lock, database
' rows on the calling thread. Column 0 holds each row's identifier, column 1 the +/- expand
' marker, and on the estimates sheet column 2 the layer letter. Every write sits inside
' Begin/Endd, a counted pair that unprotects the sheet on the outermost Begin and protects it
' again on the matching Endd.
Imports System.Data.SQLite
Imports NLog
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Advanced.Cells
Imports MelneRia

''' <summary>
''' Holds the view state of one sheet: sort, filter, colour, freeze and zoom settings, the cached
''' rows and counts, and the formula bookkeeping for shown estimate layers. List links it to the
''' other open sheets, so GetSubInfo can find a child sheet.
''' </summary>
Public Class WorkbookInfo
    ''' <summary>
    ''' Serializes RefreshEstimates, which runs on a background task, so two overlapping refreshes
    ''' cannot interleave their writes to the sheet.
    ''' </summary>
    Dim lockObj As New Object
    Public Name As String
    ''' <summary>
    ''' Sheet row of the row being edited; CurrentRowIdEdited reads column 0 of this row, and a
    ''' value of 0 or below makes it return 0.
    ''' </summary>
    Public RowEdited As Integer = 0
    Public Book As MyWorkbookView
    ''' <summary>
    ''' Nesting depth of Begin/Endd. Only the step from 0 to 1 unprotects the sheet and only the
    ''' return to 0 protects it again, so every Begin needs exactly one matching Endd or the sheet
    ''' stays unprotected.
    ''' </summary>
    Public TotalOpens As Integer
    Public ColumnWidthMode As Boolean = False
    Dim filename As String
    ''' <summary>
    ''' Set to True only while the code itself switches ActiveTabIndex or reads the active sheet's
    ''' cells, and set back to False right after, so the flag marks those programmatic moments.
    ''' </summary>
    Public rChanged = False
    ''' <summary>
    ''' When True, EstimateRowObjects takes its rows from CurrentFilter, and ColPrim, ColSec and the
    ''' subtotal flags read the filter's settings.
    ''' </summary>
    Public FilterOn = False
    Public CurrentFilter As Filter = Nothing
    ''' <summary>
    ''' Shapes on a database-rows sheet; RefreshDatabaseRows deletes each one and empties the list
    ''' before it writes the rows again.
    ''' </summary>
    Dim lstShapes As New List(Of IShape)
    ''' <summary>
    ''' Culture list separator that joins the per-layer sheet references in ChangeDisplayReference;
    ''' the formula builders declare their own local separator instead.
    ''' </summary>
    Dim ListSeparator As Char = My.Application.Culture.TextInfo.ListSeparator
    ''' <summary>
    ''' Parent row whose children a child sheet shows. RefreshDatabaseRows sets it, and
    ''' ClearWorksheet, ChangeDisplayReference and new rows in EditUnderExcelDone read it.
    ''' </summary>
    Dim parentRow As DatabaseRow = Nothing
    Public cols As Columns
    ''' <summary>
    ''' Stored ARGB colour of the sheet; -1 means unset, and the Color getter then replaces it with
    ''' a fixed default.
    ''' </summary>
    Public colorValue As Integer = -1
    Dim condition As IFormatCondition
    ''' <summary>
    ''' HasSub result cached by the last RefreshDatabaseRows; AddToWorkbook writes +/- markers only
    ''' when it is True.
    ''' </summary>
    Dim hasSubValue = False
    ''' <summary>
    ''' Text of the last exception during a refresh. RefreshEstimates passes it to the host through
    ''' DoThis as "Error: ..." after the sheet is finished, then clears it.
    ''' </summary>
    Dim Erreur As String = ""
    ''' <summary>
    ''' Guids of the estimates whose layers are currently shown; column 2, the layer letter, is
    ''' hidden whenever this list is empty.
    ''' </summary>
    Dim lstProjectsExpanded As New List(Of String)
    ''' <summary>
    ''' BelongsToID of the parent sheet, or 0 when there is none; HasParent and GetSubInfo test it.
    ''' </summary>
    Public ParentBelongToId As Integer = 0
    Dim belongsToIdValue = -1
    ''' <summary>
    ''' Cached database rows for this sheet. LstDRows fills and re-sorts it, and DeleteDatabaseRow
    ''' and EditUnderExcelDone keep it in step.
    ''' </summary>
    Dim lstDRowsValue As New List(Of IDatabaseRow)
    ''' <summary>
    ''' List of all opened workbooks
    ''' </summary>
    Public List As WorkbookInfos
    ''' <summary>
    ''' Shapes keyed by estimate sheet row; RefreshEstimates deletes each entry except the one keyed
    ''' by rowClicked.
    ''' </summary>
    Dim dictEstimateShapes As New Dictionary(Of Integer, IShape)
    ''' <summary>
    ''' Number of sheet rows the estimates list takes, counting expanded layer rows and subtotals.
    ''' It stays -1 until the first refresh, is at least 1 after it, and ChangeDisplayReference
    ''' shifts it when layers open or close.
    ''' </summary>
    Dim estCount = -1
    ''' <summary>
    ''' Row count of the database-rows sheet; -1 until RefreshDatabaseRows sets it.
    ''' </summary>
    Dim rowCountValue = -1
    ''' <summary>
    ''' Formula tail holding one " - &lt;price letter&gt;&lt;row&gt;" term per shown old-layer row.
    ''' It is appended to the price total so that the inserted layer rows are taken back out of the
    ''' sum; the next field does the same for the estimate-price column.
    ''' </summary>
    Dim substractLayersPrice = ""
    Dim substractLayersEstimatePrice = ""
    ''' <summary>
    ''' One-based sheet rows of the shown layer rows, one per term in the two tail strings;
    ''' ShowLayers rewrites the list and both strings together when rows move.
    ''' </summary>
    Dim substractLayersPriceList As New List(Of Integer)
    ''' <summary>
    ''' Estimate whose layers are open while subtotals exist; ShowLayers closes it before it opens
    ''' another.
    ''' </summary>
    Dim substractLayer As Estimate2
    ''' <summary>
    ''' Sheet row of the last estimate whose layers were toggled; its shape survives
    ''' RefreshEstimates.
    ''' </summary>
    Public rowClicked As Integer = -1
    ''' <summary>
    ''' Host callback that receives text commands: "RefreshEstimates", "StopAllProcesses", "Error: "
    ''' with details, and "EstNrToSelect" followed by a number.
    ''' </summary>
    Private DoThis As DoThisByTextEventHandler
    ''' <summary>
    ''' Tab index for the next old layer while RefreshEstimates copies layers; 1 means only tab 0
    ''' has been written so far.
    ''' </summary>
    Private layerChildren = 1
    ''' <summary>
    ''' Copies of the time-tracking and reading-depth settings, taken at the start of
    ''' RefreshEstimates; layer tabs are written only when both allow it.
    ''' </summary>
    Private trackEnabled = False
    Private readingDepth = False
    Public Property FreezeColumn = 0
    Public Property FreezeRow = 0
    ''' <summary>
    ''' True sorts descending: rows are ordered ascending by ColumnSort and then reversed, and the
    ''' header shows "&gt;&gt; ".
    ''' </summary>
    Public Property SortOrder As Boolean = True
    ''' <summary>
    ''' Column to sort by, or Nothing to keep the source order.
    ''' </summary>
    Public ColumnSort As Column
    ''' <summary>
    ''' Next sheet row RefreshEstimates writes to; it starts at 2, the first data row under the two
    ''' header rows.
    ''' </summary>
    Dim row As Integer = 1
    Dim cellsRange As IRange
    ''' <summary>
    ''' Target of SetText, SetNumber and SetFormula in the fill routines. It is reassigned whenever
    ''' the active tab changes, so writes land on the current sheet.
    ''' </summary>
    Dim cells As IValues
    Private Shared logger As NLog.Logger = NLog.LogManager.GetCurrentClassLogger()
    Dim in1 = "0"
    Dim in2 = "0"
    Dim in3 = "0"
    Dim in4 = "0"
    Dim in5 = "0"
    Dim in6 = "0"
    Dim in7 = "0"
    Dim in8 = "0"
    Dim in9 = "0"
    Dim in10 = "0"
    Dim in11 = "0"
    Dim in12 = "0"
    Dim in13 = "0"
    Dim in14 = 0
    ''' <summary>
    ''' Raw multi-language text behind the BelongsTo property.
    ''' </summary>
    Public BelongsToAll As String
    ''' <summary>
    ''' Estimate number the host should select after the next RefreshEstimates; it is sent through
    ''' DoThis and then cleared.
    ''' </summary>
    Public EstNrToSelect As String
    Dim colSorting As Column

    ''' <summary>
    ''' Signature of the host callback; the argument is the command text.
    ''' </summary>
    Public Delegate Sub DoThisByTextEventHandler(ByVal order As String)

    ''' <summary>
    ''' Minimal instance that knows only its BelongsToID; no file, view or column list is set.
    ''' </summary>
    Sub New(ByVal BelongsToID As Integer)
        belongsToIdValue = BelongsToID
    End Sub


    ''' <summary>
    ''' Restores a saved view. The sort column is looked up by RowID in the file's column list, and
    ''' it stays Nothing when sortColumn is 0 or less or no column matches. A sortOrder of 1 means
    ''' descending; any other value means ascending.
    ''' </summary>
    Sub New(ByVal filename As String, ByVal BelongsToID As Integer, ByVal belongsTo As String, ByVal tabPosition As Integer, ByVal color As Integer, ByVal parentTabId As Integer,
            ByVal zoom As Integer, ByVal freezeColumn As Integer, ByVal freezeRow As Integer, ByVal sortColumn As Integer, ByVal sortOrder As Integer)
        Me.filename = filename
        Me.ParentBelongToId = parentTabId
        belongsToIdValue = BelongsToID
        Me.BelongsToAll = belongsTo
        Me.TabPosition = tabPosition
        colorValue = color
        Me.Zoom = zoom
        Me.FreezeColumn = freezeColumn
        Me.FreezeRow = freezeRow
        If sortColumn > 0 Then
            Dim lstColumns = DB_API.DB_APIShared(filename).LstColumns
            If lstColumns IsNot Nothing Then
                Dim col = lstColumns.FirstOrDefault(Function(c) c.RowID = sortColumn)
                ColumnSort = col
            End If
        End If
        Me.SortOrder = (sortOrder = 1)
    End Sub

    ''' <summary>
    ''' Must run before any refresh, as every fill routine works through Book. It closes the
    ''' workbooks in the view's set and adds a new one, then turns off background calculation and
    ''' the built-in editing tools. It also hides tabs and headings, sets the header row height to
    ''' 30, hides column 0 and loads the column list.
    ''' </summary>
    Public Sub SetBook(ByVal book As MyWorkbookView, ByVal DoThis As DoThisByTextEventHandler)
        Try
            Me.DoThis = DoThis

            Me.Book = book
            Begin(True)
            Book.ActiveWorkbookSet.Workbooks.Close()
            Book.ActiveWorkbookSet.Workbooks.Add()
            Book.BackgroundCalculation = False
            Book.AllowEditCommands = False
            Book.AllowRangeExplorer = False
            Book.AllowShapeExplorer = False
            Book.AllowWorkbookDesigner = False
            Book.AllowWorkbookExplorer = False
            Book.ActiveWorkbookWindowInfo.DisplayWorkbookTabs = False
            Book.ActiveWorksheetWindowInfo.DisplayHeadings = False
            ' Estimates use header row 1 under a group row 0; database rows have their only header
            ' in row 0.
            If Me.BelongsToID = 0 Then
                Book.ActiveWorksheet.Cells(1, 1).RowHeight = 30
            Else
                Book.ActiveWorksheet.Cells(0, 0).RowHeight = 30
            End If
            ' Column 0 holds the row identifiers and stays hidden.
            Book.ActiveWorksheet.Cells(1, 0).EntireColumn.Hidden = True
            Endd(True)
            cols = Columns.LstColumns(BelongsToID, filename)
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' The BelongsToID that handles all info for this workbook 
    ''' </summary>
    Public ReadOnly Property BelongsToID As Integer
        Get
            Return belongsToIdValue
        End Get
    End Property

    ''' <summary>
    ''' String representing where it belongs to (Estimates or a project path...)
    ''' </summary>
    ''' <returns>String</returns>
    Public Property BelongsTo As String
        Get
            Try
                ' Picks the part of the multi-language BelongsToAll string for the current
                ' interface language; any failure is logged and Nothing is returned.
                Dim set_ = QDAPI.Common.SingleAPI.CommonSettings
                Return QDAPI.LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(BelongsToAll, set_.UserInterfaceLanguageCode, False)
            Catch ex As Exception
                MyError(ex, False)
            End Try
            Return Nothing
        End Get
        Set(ByVal value As String)
            BelongsToAll = value
        End Set
    End Property

    ''' <summary>
    ''' Setting object
    ''' </summary>
    ''' <returns>Setting object</returns>
    Public ReadOnly Property Setting() As Settings
        Get
            Return DB.Setting
        End Get
    End Property


    ''' <summary>
    ''' DB Object
    ''' </summary>
    Public ReadOnly Property DB() As DB_API
        Get
            ' One shared DB_API per file name, so every sheet of the same file works on the same
            ' data.
            Return DB_API.DB_APIShared(filename)
        End Get
    End Property

    Public ReadOnly Property HasParent As Boolean
        Get
            Return ParentBelongToId > 0
        End Get
    End Property

    ''' <summary>
    ''' Get the sub id (integer) for this work book (rows that belong to this book have this belongstoid)
    ''' </summary>
    ''' <value>
    ''' Integer
    ''' </value>
    ''' <returns>id of sub file or 0 if no sub file is present</returns>
    Public ReadOnly Property GetSubId As Integer
        Get
            ' Resolved through GetSubInfo, so the result is the child sheet's BelongsToID, or 0
            ' when no child is open.
            Return SubId(BelongsToID)
        End Get
    End Property


    ''' <summary>
    ''' Get the workbookinfo of sub file
    ''' </summary>
    ''' <value>
    ''' WorkBookInfo
    ''' </value>
    ''' <returns>WorkbookInfo</returns>
    Public ReadOnly Property GetSubInfo As WorkbookInfo
        Get
            Try
                ' First open sheet whose ParentBelongToId equals this sheet's BelongsToID. The
                ' result is Nothing when none is open, and also when List is not set, in which
                ' case the exception is logged.
                Return List.Values.FirstOrDefault(Function(inf) inf.ParentBelongToId = BelongsToID)
            Catch ex As Exception
                MyError(ex, False)
            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property HasSub() As Boolean
        Get
            Return GetSubId > 0
        End Get
    End Property

    Public ReadOnly Property EstimateRowObjects() As List(Of Object)
        Get
            ' When a filter is on, the list may mix Estimate2 and SubTotal objects in sheet order;
            ' RefreshEstimates tells them apart by type.
            Dim rtvalue = New List(Of Object)
            If FilterOn Then
                rtvalue.AddRange(CurrentFilter(ColumnSort, SortOrder))
            Else
                ' Without a filter only layer-0 estimates are listed; older layers are reached
                ' through each estimate.
                Dim estimateList = DB_API.DB_APIShared(filename).LstEstimates.GetEstimatesFromLayer(0)
                If ColumnSort IsNot Nothing Then
                    Dim isDate = False
                    ' Sorts ascending on the column value and reverses for descending. For
                    ' example, values 3, 1, 2 become 1, 2, 3, and with SortOrder True they become
                    ' 3, 2, 1.
                    estimateList = Estimates.ToEstimates(estimateList.OrderBy(Function(est) est.GetFieldValue(ColumnSort, isDate)).ToList)
                    If SortOrder Then
                        estimateList.Reverse()
                    End If
                End If
                rtvalue = Estimates.ToObjectArray(estimateList)
            End If
            Return rtvalue
        End Get
    End Property

    Public ReadOnly Property ColPrim As Column
        Get
            Try
                ' Order of preference: colSorting, then the bound date column when no filter is
                ' on, then the filter's primary subtotal column; otherwise Nothing.
                If colSorting IsNot Nothing Then
                    Return colSorting
                ElseIf Not FilterOn Then
                    Return Columns.GetBoundDateTimeColumn(filename)
                ElseIf CurrentFilter.ColPrimSub IsNot Nothing Then
                    Return CurrentFilter.ColPrimSub.Col
                End If
            Catch ex As Exception
                MyError(ex, False)
            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ColSec As Column
        Get
            Try
                ' There is no secondary column without a filter.
                If Not FilterOn Then
                    Return Nothing
                ElseIf CurrentFilter.ColSecSub IsNot Nothing Then
                    Return CurrentFilter.ColSecSub.Col
                End If
            Catch ex As Exception
                MyError(ex, False)
            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property PrimSub As Boolean
        Get
            Try
                If Not FilterOn Then Return False
                ' Primary subtotals need both the filter's flag and its column's UsePrimSubTotals.
                Return CurrentFilter.IsPrimSub AndAlso CurrentFilter.ColPrimSub.UsePrimSubTotals
            Catch ex As Exception
                MyError(ex, False)
            End Try
            Return False
        End Get
    End Property

    Public ReadOnly Property SecSub As Boolean
        Get
            Try
                If Not FilterOn Then Return False
                Return CurrentFilter.IsSecSub AndAlso CurrentFilter.ColSecSub.UseSecSubTotals
            Catch ex As Exception
                MyError(ex, False)
            End Try
            Return False
        End Get
    End Property

    Public ReadOnly Property BothSub As Boolean
        Get
            Try
                If Not FilterOn Then Return False
                ' BothSub changes how AddSubTotal builds its formulas.
                Return CurrentFilter.IsBothSub
            Catch ex As Exception
                MyError(ex, False)
            End Try
            Return False
        End Get
    End Property

    Public ReadOnly Property CurrentRowId As Integer
        Get
            Dim rtvalue = 0
            Try
                Begin(True)
                ' Column 0 of the selected row holds the row identifier written by the fill
                ' routines.
                rtvalue = Book.ActiveWorksheet.Cells(Book.RangeSelection.Row, 0).Value
                Endd(True)
            Catch ex As Exception
                MyError(ex, False)
            End Try
            Return rtvalue
        End Get
    End Property

    Public ReadOnly Property CurrentRowIdEdited As Integer
        Get
            Dim rtvalue = 0
            Try
                If RowEdited > 0 Then
                    Begin(True)
                    rtvalue = Book.ActiveWorksheet.Cells(RowEdited, 0).Value
                    Endd(True)
                End If
            Catch ex As Exception
                MyError(ex, False)
            End Try
            Return rtvalue
        End Get
    End Property

    Public Function LstDRows(Optional ByVal refresh As Boolean = False) As List(Of IDatabaseRow)
        Try
            ' AndAlso binds tighter than OrElse. The list is reloaded when refresh is asked for,
            ' or when the cache is empty on a database-rows sheet. For estimates only the shared
            ' estimate list is refreshed, and the returned cache is not touched.
            If refresh OrElse lstDRowsValue.Count = 0 AndAlso BelongsToID <> 0 Then
                If BelongsToID = 0 Then
                    DB_API.DB_APIShared(filename).LstEstimates.Refresh(filename)
                ElseIf parentRow Is Nothing OrElse refresh Then
                    lstDRowsValue = DB_API.DB_APIShared(filename).GetDBRows(BelongsToID, refresh)
                End If
            End If
            If ColumnSort IsNot Nothing Then
                ' Date columns are compared as dates. The sorted copy replaces the cache, so later
                ' calls see the sorted order.
                Dim isDate = ColumnSort.UseWhatEnum = UseWhat.datum
                lstDRowsValue = lstDRowsValue.OrderBy(Function(r) r.GetFieldValue(ColumnSort, isDate)).ToList
                If SortOrder Then
                    lstDRowsValue.Reverse()
                End If
            End If
        Catch ex As Exception
            MyError(ex, False)
        End Try
        Return lstDRowsValue
    End Function

    Public ReadOnly Property ColEstNr() As Column
        Get
            Try
                ' RowID 3 is also the column EditUnderExcelDone reads as the estimate number.
                Return cols.FirstOrDefault(Function(c) c.RowID = 3)
            Catch ex As Exception
                MyError(ex, False)
            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property RowCount() As Integer
        Get
            ' Estimates and database rows track their counts separately; both stay -1 until the
            ' first refresh.
            If belongsToIdValue = 0 Then
                Return estCount
            Else
                Return rowCountValue
            End If
        End Get
    End Property

    Public Property TabPosition As Integer

    Public Property MaxColumnPosition As Integer = 0

    Public Property ColorBrush As SolidBrush
        Get
            Try
                ' Built on each call from Color, so it always reflects the current stored value.
                Return New SolidBrush(System.Drawing.Color.FromArgb(Me.Color))
            Catch ex As Exception
                MyError(ex, False)
            End Try
            Return Nothing
        End Get
        Set(value As SolidBrush)
            Try
                Me.Color = value.Color.ToArgb
            Catch ex As Exception
                MyError(ex, False)
            End Try
        End Set
    End Property

    Public Property Color As Integer
        Get
            Try
                ' The first read of an unset colour stores the default RGB (176, 224, 230), so
                ' later reads return the same value.
                If colorValue = -1 Then
                    Dim c = System.Drawing.Color.FromArgb(176, 224, 230)
                    colorValue = c.ToArgb
                End If
            Catch ex As Exception
                MyError(ex, False)
            End Try
            Return colorValue
        End Get
        Set(value As Integer)
            colorValue = value
        End Set
    End Property


    ''' <summary>
    ''' Zoom percentage of Worksheet
    ''' </summary>
    Public Property Zoom As Integer = 100


    ''' <summary>
    ''' Only the outermost call acts: it unprotects the active sheet and, when hardLock is False,
    ''' also suspends view updates. The hardLock value of a nested call has no effect.
    ''' </summary>
    Public Sub Begin(Optional ByVal hardLock As Boolean = True)
        Try
            If TotalOpens = 0 Then
                If Not hardLock Then Book.BeginUpdate()
                Book.ActiveWorksheet.Unprotect("")
            End If
            TotalOpens += 1
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Decrements first. On reaching zero it protects the sheet if it is still unprotected and,
    ''' with hardLock False, resumes view updates. A caller that used Begin(False) outermost must
    ''' pass False here too, or EndUpdate is never called.
    ''' </summary>
    Public Sub Endd(Optional ByVal hardLock As Boolean = True)
        Try
            TotalOpens -= 1
            If TotalOpens = 0 Then
                If Not Book.ActiveWorksheet.ProtectContents Then
                    Book.ActiveWorksheet.Protect("")
                End If
                If Not hardLock Then Book.EndUpdate()
            End If
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    Public Sub UpdateMainFormattingCondition(ByVal cellsRange As IRange)
        Try
            ' Removes all conditional formats from the given range.
            cellsRange.FormatConditions.Delete()
            Dim nr = cellsRange.FormatConditions.Count
            Dim rc = cellsRange.RowCount
            Dim cc = cellsRange.ColumnCount
            Dim formula = " + (COLUMN() <> 2)"
            Dim ncCounter = 2
            For Each col In cols
                If col.colorValue <> -8000 Then
                    formula &= " + (COLUMN() <> " & col.Position + 1 & ")"
                    ncCounter += 1
                End If
            Next
            If ncCounter > 1 Then
                formula &= " = " & ncCounter
            End If
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    Public Shared Function Lighten(ByVal inColor As System.Drawing.Color, ByVal inAmount As Double) As System.Drawing.Color
        Try
            ' Adds inAmount × 255 to each colour channel, caps it at 255 and keeps alpha. For
            ' example, R 100 with inAmount 0.2 becomes 100 + 51 = 151.
            Return System.Drawing.Color.FromArgb(inColor.A, CInt(Math.Min(255, inColor.R + 255 * inAmount)), CInt(Math.Min(255, inColor.G + 255 * inAmount)), CInt(Math.Min(255, inColor.B + 255 * inAmount)))
        Catch ex As Exception
            MyError(ex, False)
        End Try
        Return Nothing
    End Function

    Public Shared Function InterpolateColors(ByVal color1 As System.Drawing.Color, ByVal percentage As Double) As System.Drawing.Color
        Dim aOffset As Double = color1.A / 255.0
        Dim rOffset As Double = color1.R / 255.0
        Dim gOffset As Double = color1.G / 255.0
        Dim bOffset As Double = color1.B / 255.0

        Dim aOffset2 As Double = color1.A / 255.0
        Dim rOffset2 As Double = color1.R / 255.0
        Dim gOffset2 As Double = color1.G / 255.0
        Dim bOffset2 As Double = color1.B / 255.0

        Dim _a As Byte = Convert.ToByte((aOffset + (aOffset2 - aOffset) * percentage) * 255)
        Dim _r As Byte = Convert.ToByte((rOffset + (rOffset2 - rOffset) * percentage) * 255)
        Dim _g As Byte = Convert.ToByte((gOffset + (gOffset2 - gOffset) * percentage) * 255)
        Dim _b As Byte = Convert.ToByte((bOffset + (bOffset2 - bOffset) * percentage) * 255)

        Return System.Drawing.Color.FromArgb(_a, _r, _g, _b)
    End Function

    ''' <summary>
    ''' Returns the row without column 1, also without column 2 on the estimates sheet, and without
    ''' each column whose Color is not -8000.
    ''' </summary>
    Public Function GetRowWhite(ByVal row As Integer) As IRange
        Try
            Dim rangef As IRange = Book.ActiveWorksheet.Cells(row, 0).EntireRow
            rangef = rangef.Subtract(rangef(0, 1))
            If BelongsToID = 0 Then
                rangef = rangef.Subtract(rangef(0, 2))
            End If
            For Each col In cols
                If col.Color <> -8000 Then rangef = rangef.Subtract(rangef(0, col.Position))
            Next
            Return rangef
        Catch ex As Exception
            MyError(ex, False)
        End Try
        Return Nothing
    End Function

    Public Sub ClearWorksheet()
        Try
            ' Clears from row 1 and column 2 onward, so columns 0 and 1 are kept. The cleared area
            ' is at least two rows. A child sheet adds its parent's child count; any other sheet
            ' uses the used range while that is under 1000 columns and 1,000,000 rows.
            Dim lastRow As Integer = rowCountValue
            If lastRow < 2 Then lastRow = 2
            Dim colCount = 2 + cols.Count
            If HasParent Then
                If parentRow IsNot Nothing Then
                    lastRow += parentRow.Childs.Count
                End If
            ElseIf Book.ActiveWorksheet.Cells.ColumnCount < 1000 AndAlso Book.ActiveWorksheet.Cells.RowCount < 1000000 Then
                lastRow = Book.ActiveWorksheet.UsedRange.RowCount
                colCount = Book.ActiveWorksheet.UsedRange.ColumnCount
            End If
            Begin()
            Book.ActiveWorksheet.Cells(1, 2, lastRow, colCount).Clear()
            Endd()
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Estimates are rebuilt on a background task, and this call returns before the sheet is done;
    ''' completion and errors reach the host through DoThis. Database rows are rebuilt on the
    ''' calling thread. rowToSelect is kept in _rowToSelect and selected at the end of either path.
    ''' </summary>
    Public Sub Refresh(Optional ByVal refresh As Boolean = False, Optional ByVal parentRow As DatabaseRow = Nothing, Optional ByVal rowToSelect As IDatabaseRow = Nothing)
        Try
            Erreur = ""
            logger.Info("Refresh BelongsToID: " + BelongsToID.ToString())
            _rowToSelect = rowToSelect
            If BelongsToID = 0 Then
                Task.Factory.StartNew(Function() RefreshEstimates(refresh))
            Else
                RefreshDatabaseRows(refresh, parentRow)
            End If
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    Public Shared Function Lerp(ByVal [start] As Double, ByVal [endc] As Double, ByVal amount As Double) As Double
        ' Linear interpolation: Lerp(100, 200, 0.25) gives 100 + 100 × 0.25 = 125.
        Dim i As Double = endc - [start]
        Dim j As Double = i * amount
        Return [start] + j
    End Function

    ''' <summary>
    ''' Blends each RGB channel from colour toward to2 by amount. Alpha is not carried over, so the
    ''' result is opaque. Blending R 176 toward white (255) by 0.3 gives 176 + 79 × 0.3 = 199.7,
    ''' which converts to the byte 200.
    ''' </summary>
    Public Shared Function Lerp2(ByVal [colour] As System.Drawing.Color, ByVal to2 As System.Drawing.Color, ByVal amount As Double) As System.Drawing.Color
        ' start colours
        Dim sr As Double = [colour].R, sg As Double = [colour].G, sb As Double = [colour].B

        ' end colours
        Dim er As Double = to2.R, eg As Double = to2.G, eb As Double = to2.B

        Dim r As Byte = Lerp(sr, er, amount), g As Byte = Lerp(sg, eg, amount), b As Byte = Lerp(sb, eb, amount)

        Return System.Drawing.Color.FromArgb(r, g, b)
    End Function

    ''' <summary>
    ''' Full rebuild of the estimates sheet under lockObj. It resets the layer and subtotal state
    ''' and formats the header, then writes each estimate (with its old layers on the layer tabs) or
    ''' subtotal from EstimateRowObjects, then the totals. The second Try runs even when the fill
    ''' failed: it restores automatic calculation, sets the display area, closes the Begin and
    ''' reports errors and the selection to the host.
    ''' </summary>
    Private Function RefreshEstimates(Optional ByVal refresh As Boolean = False) As Object
        SyncLock lockObj
            Try
                ' Subtotals are collected again as they are written, so ShowLayers and the totals
                ' see only this refresh's rows.
                lstSubs.Clear()
                ' Tells the host that a rebuild has started.
                DoThis.Invoke("RefreshEstimates")
                trackEnabled = DB.Setting.timeTrackingEnabled
                readingDepth = DB.Setting.readingDepth
                substractLayersPrice = ""
                substractLayersEstimatePrice = ""
                substractLayersPriceList.Clear()
                substractLayer = Nothing
                ' Begin(False) also calls BeginUpdate. The matching Endd(False) sits in the Try
                ' block after the fill, so it runs whether or not the fill throws.
                Begin(False)
                ' Calculation stays manual while rows and formulas are written. It is set back to
                ' Automatic after the fill, before the display reference is recalculated.
                Book.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
                ' Refreshes the shared estimate list before EstimateRowObjects reads it.
                LstDRows(refresh)
                Dim br = Book.IsAccessible
                Dim bea = TotalOpens
                Dim bool = Book.ActiveWorksheet.ProtectContents
                Dim lst = EstimateRowObjects
                ' All estimates start collapsed, so CountRowsEstObjectList counts one row each and
                ' the layer tail strings, just emptied, match the sheet.
                For Each val As Object In lst
                    If TypeOf val Is Estimate2 Then
                        val.Expanded = False
                    End If
                Next
                ' estCount counts estimates and subtotals; AddColumns and the totals place the
                ' total row from it.
                estCount = CountRowsEstObjectList(lst)
                cols = Columns.LstColumns(0, filename)
                Dim rangeUsed As IRange = Book.ActiveWorksheet.UsedRange
                ' Clears the used area from row 2 down and leaves the two header rows; for an
                ' oversized used range only row 2 is cleared.
                If rangeUsed.ColumnCount < 1000 AndAlso rangeUsed.RowCount < 1000000 Then
                    Book.ActiveWorksheet.Cells(2, 0, rangeUsed.RowCount + 1, rangeUsed.ColumnCount + 1).Clear()
                Else
                    Book.ActiveWorksheet.Cells(2, 0, 2, cols.Count + 1).Clear()
                End If
                row = 2
                Dim lstkeysDelete As New List(Of Integer)
                ' Deletes every estimate shape except the one on rowClicked. Keys are collected
                ' first because a dictionary cannot change while it is enumerated.
                For Each EstKey In dictEstimateShapes
                    If EstKey.Key <> rowClicked Then
                        EstKey.Value.Delete()
                        lstkeysDelete.Add(EstKey.Key)
                    End If
                Next
                For Each delete In lstkeysDelete
                    dictEstimateShapes.Remove(delete)
                Next
                Dim countEstimates = 0
                Dim BcolumnLetter = ""
                Dim EstimateColumnLetter = ""
                rChanged = True
                ' Writing starts on tab 0, the Layer0 sheet.
                Book.ActiveTabIndex = 0
                rChanged = False
                Dim sheetCells = Book.ActiveWorksheet.Cells
                lstProjectsExpanded.Clear()
                ' Headers and column formatting come before the rows, since AddColumns clears the
                ' area it formats.
                AddColumns(estCount)
                Me.cells = Book.ActiveWorksheet
                ' Each object gets its own Try, so one bad estimate only records its error in
                ' Erreur. The Finally advances row even then, which keeps later objects on their
                ' own rows.
                For Each OBJ In lst
                    Try
                        Try
                            If TypeOf OBJ Is Estimate2 Then
                                countEstimates += 1
                                layerChildren = 1

                                AddToEstimates(OBJ, row)
                                ' Each old layer, up to readingDepth of them, is written on its
                                ' own tab at the same row, so tab n holds layer n of every
                                ' estimate in line with tab 0.
                                If trackEnabled AndAlso readingDepth > 0 Then
                                    Dim lsts = New List(Of Estimate2)
                                    If trackEnabled Then
                                        lsts = OBJ.LstOldEstimateLayers
                                    End If
                                    Dim count = 1
                                    For Each track In lsts
                                        If count <= readingDepth Then
                                            rChanged = True
                                            Dim dr = Book.DisplayReference
                                            Book.ActiveTabIndex = layerChildren
                                            rChanged = False
                                            layerChildren += 1
                                            cells = Book.ActiveWorksheet
                                            AddToEstimates(track, row)
                                            count += 1
                                        End If
                                        in14 += 1
                                    Next
                                    If layerChildren > 1 Then
                                        rChanged = True
                                        Book.ActiveTabIndex = 0
                                        rChanged = False
                                        cells = Book.ActiveWorksheet
                                        layerChildren = 1
                                    End If
                                    If OBJ.Expanded Then
                                        For Each track2 In lsts
                                            row += 1
                                            If substractLayersPrice = "" Then
                                                Dim colPrice = Columns.GetPriceColumn(filename)
                                                Dim colEstimatePrice = Columns.GetEstimatePriceColumn(filename)
                                                BcolumnLetter = DB_API.ColumnLetter(colPrice.Position)
                                                EstimateColumnLetter = DB_API.ColumnLetter(colEstimatePrice.Position)
                                            End If
                                            substractLayersPrice &= " - " & BcolumnLetter & row + 1
                                            substractLayersEstimatePrice &= " - " & EstimateColumnLetter & row + 1
                                            AddToEstimates(track2, row, True)
                                        Next
                                    End If
                                End If
                                ' Back to tab 0 for the next object.
                                rChanged = True
                                Book.ActiveTabIndex = 0
                                rChanged = False
                            ElseIf TypeOf OBJ Is SubTotal Then
                                ' SheetRow is one-based; AddSubTotal receives the zero-based row.
                                OBJ.SheetRow = row + 1
                                lstSubs.Add(OBJ)
                                AddSubTotal(OBJ, row)
                            End If
                        Catch ex As Exception
                            MyError(ex, False)
                            Erreur = ex.ToString
                        End Try
                    Finally
                        row += 1
                    End Try
                Next
                ' Resets the row height of all written rows.
                sheetCells.Cells(2, 2, row, 2).RowHeight = 14.95
                Dim co = lst.Count
                Dim nsheet = Book.ActiveWorksheet.Name
                ' At least one row is assumed, so the total row and the display area stay below
                ' the header.
                If estCount = 0 Then estCount = 1
                ' Totals come last because the total formula refers to the subtotal rows collected
                ' in lstSubs and to the full data range.
                RefreshTotalEstimates()
                RefreshTotalFreeColumns()
            Catch ex As Exception
                MyError(ex, False)
                Erreur = ex.ToString
            End Try
        Try
            ' Automatic calculation resumes only now, so formulas written during the fill are not
            ' recalculated after each write.
            Book.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
            ChangeDisplayReference()
            Endd(False)
            If Erreur <> "" Then
                DoThis.Invoke("Error: " & Erreur)
                Erreur = ""
            End If
            DoThis.Invoke("StopAllProcesses")
            ' The host is asked to select this estimate number, and the request is then cleared so
            ' that it is not repeated.
            If EstNrToSelect <> "" Then
                DoThis.Invoke("EstNrToSelect" + EstNrToSelect)
                EstNrToSelect = ""
            End If
            ' The row remembered by Refresh is selected through the sheet row that AddToEstimates
            ' stored in WSNumber.
            If _rowToSelect IsNot Nothing Then
                Dim est = CType(_rowToSelect, Estimate2)
                Book.ActiveWorksheet.Cells(est.WSNumber, 0).Select()
                _rowToSelect = Nothing
            End If
        Catch ex As Exception
            MyError(ex, False)
            DoThis.Invoke("Error: " & ex.ToString)
        End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Row to select once the current refresh finishes; it is cleared after use.
    ''' </summary>
    Dim _rowToSelect As IDatabaseRow = Nothing
    ''' <summary>
    ''' Subtotals written by the last RefreshEstimates. SheetRow is one-based, and ShowLayers shifts
    ''' it as layer rows are inserted or removed.
    ''' </summary>
    Dim lstSubs As New List(Of SubTotal)

    ''' <summary>
    ''' Opens or closes the old layers of one estimate in place, without a full refresh, following
    ''' the current value of estimate.Expanded. Opening inserts one row per layer below rowClicked,
    ''' and closing deletes them. Both keep the subtraction tails and the SheetRow of each later
    ''' subtotal in step. ChangeDisplayReference then moves estCount by layercount and rewrites the
    ''' subtotals and the total.
    ''' </summary>
    Public Sub ShowLayers(ByVal estimate As Estimate2, ByVal rowClicked As Integer)
        Try
            Me.rowClicked = rowClicked
            Begin(True)
            Dim lstOld = estimate.LstOldEstimateLayers
            Dim startLayers = rowClicked
            ' Signed row change for ChangeDisplayReference: plus the layer count on open, minus it
            ' on close.
            Dim layercount = lstOld.Count
            If estimate.Expanded = False Then
                layercount *= -1
            End If
            Dim BcolumnLetter = ""
            Dim EstimateColumnLetter = ""
            If estimate.Expanded Then
                ' With subtotals present only one estimate stays open. The previous one is first
                ' closed through a recursive call. If it sat above this one, its removed rows move
                ' this estimate up by its layer count.
                If lstSubs.Count > 0 AndAlso substractLayer IsNot Nothing Then
                    substractLayer.Expanded = False
                    If substractLayer.WSNumber < estimate.WSNumber Then
                        startLayers -= substractLayer.LstOldEstimateLayers.Count
                    End If
                    ShowLayers(substractLayer, substractLayer.WSNumber)
                End If
                substractLayer = estimate
                Dim normalCols = Columns.LstColumnsNormalList(0, filename)
                ' The marker changes to "-" and column 2 gets the estimate's layer letter.
                Book.ActiveWorksheet.Cells(startLayers, 1).Value = "-"
                Book.ActiveWorksheet.Cells(startLayers, 2).Value = estimate.LayerColumn
                If Not lstProjectsExpanded.Contains(estimate.Guid) Then
                    lstProjectsExpanded.Add(estimate.Guid)
                End If

                If BcolumnLetter = "" Then
                    Dim colPrice = Columns.GetPriceColumn(filename)
                    Dim colEstimatePrice = Columns.GetEstimatePriceColumn(filename)
                    BcolumnLetter = DB_API.ColumnLetter(colPrice.Position)
                    EstimateColumnLetter = DB_API.ColumnLetter(colEstimatePrice.Position)
                End If
                ' Layer rows already listed below the click point move down by the new layer
                ' count. Each is taken out of the tails and added again with its new row, from the
                ' bottom up. For example, with 2 new layers an entry of 12 becomes 14.
                If substractLayersPriceList.Count > 0 AndAlso lstOld.Count > 0 Then
                    Dim price = ""
                    Dim priceEs = ""
                    For Each sp In substractLayersPriceList.Where(Function(p) p > startLayers).Reverse().ToList()
                        Dim moveTo = sp + lstOld.Count
                        substractLayersPrice = substractLayersPrice.ToString().Replace(" - " & BcolumnLetter & sp, "")
                        substractLayersEstimatePrice = substractLayersEstimatePrice.ToString().Replace(" - " & EstimateColumnLetter & sp, "")
                        price &= " - " & BcolumnLetter & moveTo
                        priceEs &= " - " & EstimateColumnLetter & moveTo
                        substractLayersPriceList(substractLayersPriceList.LastIndexOf(sp)) = moveTo
                    Next
                    substractLayersPrice &= price
                    substractLayersEstimatePrice &= priceEs
                End If


                ' For each layer: insert a row below, write the layer there in grey, add its
                ' one-based row to the tails and the list, and push every later subtotal down one
                ' row. For example, an estimate clicked at row 4 with two layers fills rows 5 and
                ' 6 and adds the terms for rows 6 and 7.
                For Each est In lstOld
                    startLayers += 1
                    If Book IsNot Nothing Then
                        Dim sheet = Book.ActiveWorksheet
                    End If
                    Try
                        Book.ActiveWorksheet.Cells(startLayers, 0).EntireRow.Insert(InsertShiftDirection.Down)
                    Catch ex As Exception
                        MyError(ex, False)
                    End Try
                    AddToEstimates(est, startLayers, True)
                    substractLayersPrice &= " - " & BcolumnLetter & startLayers + 1
                    substractLayersEstimatePrice &= " - " & EstimateColumnLetter & startLayers + 1
                    substractLayersPriceList.Add(startLayers + 1)
                    For Each subtotal In lstSubs
                        If subtotal.SheetRow > startLayers Then
                            subtotal.SheetRow += 1
                        End If
                    Next
                Next


            Else
                ' Closing sets the marker back to "+" and deletes the layer rows directly below
                ' one by one; each delete pulls the next row up.
                substractLayer = Nothing
                Book.ActiveWorksheet.Cells(rowClicked, 1).Value = "+"
                lstProjectsExpanded.Remove(estimate.Guid)
                For i = 1 To lstOld.Count
                    Book.ActiveWorksheet.Cells(rowClicked + 1, 0).EntireRow.Delete(DeleteShiftDirection.Up)
                Next
                If BcolumnLetter = "" Then
                    Dim colPrice = Columns.GetPriceColumn(filename)
                    Dim colEstimatePrice = Columns.GetEstimatePriceColumn(filename)
                    BcolumnLetter = DB_API.ColumnLetter(colPrice.Position)
                    EstimateColumnLetter = DB_API.ColumnLetter(colEstimatePrice.Position)
                End If
                ' Removes the tail terms of the closed rows, from one-based row rowClicked + 2
                ' onward, and moves each later subtotal up one row per removed row.
                For Each d In lstOld
                    startLayers += 1
                    substractLayersPrice = substractLayersPrice.ToString().Replace(" - " & BcolumnLetter & startLayers + 1, "")
                    substractLayersEstimatePrice = substractLayersEstimatePrice.ToString().Replace(" - " & EstimateColumnLetter & startLayers + 1, "")
                    substractLayersPriceList.Remove(startLayers + 1)

                    For Each subtotal In lstSubs
                        If subtotal.SheetRow > startLayers Then
                            subtotal.SheetRow -= 1
                        End If
                    Next
                Next

                ' Listed rows below the closed block move up by the layer count, the reverse of
                ' the shift done when opening.
                If substractLayersPriceList.Count > 0 AndAlso lstOld.Count > 0 Then
                    Dim price = ""
                    Dim priceEs = ""
                    For Each sp In substractLayersPriceList.Where(Function(p) p > startLayers).Reverse().ToList()
                        Dim moveTo = sp - lstOld.Count
                        substractLayersPrice = substractLayersPrice.ToString().Replace(" - " & BcolumnLetter & sp, "")
                        substractLayersEstimatePrice = substractLayersEstimatePrice.ToString().Replace(" - " & EstimateColumnLetter & sp, "")
                        price &= " - " & BcolumnLetter & moveTo
                        priceEs &= " - " & EstimateColumnLetter & moveTo
                        substractLayersPriceList(substractLayersPriceList.LastIndexOf(sp)) = moveTo
                    Next
                    substractLayersPrice &= price
                    substractLayersEstimatePrice &= priceEs
                End If
            End If
            ' Column 2 shows only while at least one estimate is open.
            Book.ActiveWorksheet.Cells(0, 2).EntireColumn.Hidden = lstProjectsExpanded.Count = 0
            ChangeDisplayReference(Nothing, layercount)
            Endd(True)
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one subtotal row at a zero-based row. The label goes in the visible column left of
    ''' whichever price column comes first. The row is filled with the sheet colour lightened toward
    ''' white: 30 % and bold for a primary subtotal, 75 % for a secondary one. Both price columns
    ''' get a sum over the subT.Rows rows above.
    ''' </summary>
    Private Sub AddSubTotal(ByVal total As Object, ByVal row As Integer)
        Try
            Dim subT As SubTotal = total
            Begin(True)
            ' A row of 0 falls back to the estimate count.
            If row = 0 Then row = DB.LstEstimates.Count
            Dim cells As IRange = Book.ActiveWorkbook.ActiveWorksheet.Cells
            Dim colPrice = Columns.GetPriceColumn(filename)
            Dim colEstimatePrice = Columns.GetEstimatePriceColumn(filename)
            Dim lstCols = Columns.LstColumns(0, filename).LstColumnsVisible
            Dim prPos As Integer = lstCols.IndexOf(colPrice)
            Dim estPos As Integer = lstCols.IndexOf(colEstimatePrice)
            Dim _FindPos As Integer = prPos
            ' Example: visible columns [number, description, price, estimate price] give prPos 2
            ' and estPos 3, so the label goes in the column at index 1, the description.
            If prPos < 0 OrElse (estPos > 0 AndAlso estPos < prPos) Then
                _FindPos = estPos
            End If
            If estPos = 0 AndAlso _FindPos = 1 Then
                _FindPos = 0
            End If
            ' The subtotal row without the marker column and the layer column.
            Dim c As IRange = cells(row, 0).EntireRow.Subtract(cells(row, 1)).Subtract(cells(row, 2))
            If _FindPos > 0 Then
                Dim col = lstCols.ElementAt(_FindPos - 1)
                c.Clear()
                Dim sortName = subT.SortingName
                If sortName = "" Then sortName = "None"
                cells(row, col.Position).Value = "Sub total: " & sortName
                cells(row, col.Position).HorizontalAlignment = HorizontalAlignment.Center
                cells(row, col.Position).Subtract(cells(row, 1)).EntireRow.Font.Size = 12
            End If
            c.Borders.LineStyle = LineStyle.Continuous
            c.Borders.Weight = BorderWeight.Hairline
            Dim onr = ColorBrush.Color
            Dim bri As System.Drawing.Color
            If subT.IsPrim Then
                c.Font.Bold = True
                bri = Lerp2(onr, System.Drawing.Color.White, 0.3)
            Else
                bri = Lerp2(onr, System.Drawing.Color.White, 0.75)
            End If
            c.Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(bri)
            c.Borders.LineStyle = LineStyle.Continuous
            c.Borders.Weight = BorderWeight.Hairline
            Dim BcolumnLetter = DB_API.ColumnLetter(colPrice.Position)
            Dim EstimateColumnLetter = DB_API.ColumnLetter(colEstimatePrice.Position)
            Dim BelsumFormula = ""
            Dim estSumFormula = ""
            ' The currency-checked form is used for primary subtotals when there are no secondary
            ' ones, and for secondary subtotals when both kinds are on. Otherwise a plain SUM is
            ' written, and it is halved when BothSub is on.
            If subT.IsPrim AndAlso Not BothSub OrElse ((Not subT.IsPrim) AndAlso BothSub) Then
                Dim substractLayersBeforeRowCount = 0
                Dim activeLayer = 0
                ' Counts the listed layer rows above this subtotal and after the nearest earlier
                ' subtotal. activeLayer holds that subtotal's one-based SheetRow. The SUM range is
                ' widened by the counted rows.
                For Each layer In substractLayersPriceList
                    If layer < row + 1 Then
                        If activeLayer = 0 Then
                            Dim subsBefore = lstSubs.Where(Function(s1) s1.SheetRow <= row)
                            If subsBefore.Count > 0 Then
                                activeLayer = subsBefore.Select(Function(s) s.SheetRow).Max
                            End If
                        End If
                        If activeLayer < layer Then
                            substractLayersBeforeRowCount += 1
                        End If
                    End If
                Next
                Dim ListSeparator As Char = QDAPI.Common.ListSeparator
                Dim EstimateCurCol = DB_API.ColumnLetter(Columns.GetEstimatedPriceCurrencyColumn(filename).Position)
                ' The range ends at the one-based row just above the subtotal. For a zero-based
                ' row 10 with 4 rows and one layer row inside, the sum runs from 11 − 4 − 1 = 6 to
                ' 10.
                Dim startSubRow = row + 1 - subT.Rows - substractLayersBeforeRowCount
                Dim rngEstimatedCurr = EstimateCurCol & row + 1 - subT.Rows & ":" & EstimateCurCol & row

                ' The FREQUENCY/MATCH part counts distinct values in the currency column range.
                ' Anything other than exactly one currency shows "#Currency!" instead of the sum.
                BelsumFormula = "=IF(SUM(IF(FREQUENCY(MATCH(" & rngEstimatedCurr & ListSeparator & rngEstimatedCurr & ListSeparator & "0)" & ListSeparator & "MATCH(" & rngEstimatedCurr & ListSeparator & rngEstimatedCurr & ListSeparator & "0))>0" & ListSeparator & "1))<>1" & ListSeparator & """#Currency!""" & ListSeparator & "SUM(" & BcolumnLetter & startSubRow & ":" & BcolumnLetter & row & ")"
                estSumFormula = "=IF(SUM(IF(FREQUENCY(MATCH(" & rngEstimatedCurr & ListSeparator & rngEstimatedCurr & ListSeparator & "0)" & ListSeparator & "MATCH(" & rngEstimatedCurr & ListSeparator & rngEstimatedCurr & ListSeparator & "0))>0" & ListSeparator & "1))<>1" & ListSeparator & """#Currency!""" & ListSeparator & "SUM(" & EstimateColumnLetter & startSubRow & ":" & EstimateColumnLetter & row & ")"
                ' Without secondary subtotals, the listed layer rows chosen below are subtracted.
                ' With no earlier subtotal these are the rows above this one; otherwise they are
                ' the rows after the earlier subtotal.
                If Not BothSub Then
                    Dim startB = ""
                    Dim startE = ""
                    For Each sp In substractLayersPriceList
                        If (activeLayer = 0 AndAlso sp < row) OrElse (activeLayer > 0 AndAlso activeLayer < sp) Then
                            startB &= " - " & BcolumnLetter & sp
                            startE &= " - " & EstimateColumnLetter & sp
                        End If
                    Next
                    BelsumFormula &= startB
                    estSumFormula &= startE
                End If
                BelsumFormula &= ")"
                estSumFormula &= ")"
            Else
                BelsumFormula = "=SUM(" & BcolumnLetter & row + 1 - subT.Rows & ":" & BcolumnLetter & row & ")"
                estSumFormula = "=SUM(" & EstimateColumnLetter & row + 1 - subT.Rows & ":" & EstimateColumnLetter & row & ")"
                If BothSub Then
                    BelsumFormula &= "/2"
                    estSumFormula &= "/2"
                End If
            End If
            cells(row, colPrice.Position).Formula = BelsumFormula
            cells(row, colEstimatePrice.Position).Formula = estSumFormula
            Dim bel = cells(row, colPrice.Position).HasFormula
            cells(row, 0).RowHeight = 16
            ' "-1" in column 0 marks a row that has no database record.
            cells(row, 0).Value = "-1"
            ' A column's number format is copied only when it is not "general".
            If colPrice.NumberFormat <> "general" Then
                cells(row, colPrice.Position).NumberFormat = colPrice.NumberFormat
            End If
            If colEstimatePrice.NumberFormat <> "general" Then
                cells(row, colEstimatePrice.Position).NumberFormat = colEstimatePrice.NumberFormat
            End If
            Endd(True)
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub


    ''' <summary>
    ''' Writes one estimate or old layer to the current cells target at a zero-based row and records
    ''' that row in est.WSNumber. Column 0 gets the RowID, column 1 gets the +/- marker of a
    ''' top-level estimate with layers, and column 2 the layer letter. isexpanded greys the row from
    ''' column 2 to the last visible column.
    ''' </summary>
    Public Sub AddToEstimates(ByVal est As Estimate2, ByVal row As Integer, Optional ByVal isexpanded As Boolean = False)
        Try
            If row = 0 Then row = DB.LstEstimates.Count
            If isexpanded Then
                Dim range = Book.ActiveWorksheet.Cells
                Dim aColor As SpreadsheetGear.Color = Colors.LightGray
                Dim maxCol = cols.Where(Function(c2) c2.IsVisible).Max(Function(c) c.Position)
                range(row, 2, row, maxCol).Interior.Color = aColor
            End If
            ' A collapsed top estimate with layers shows "+" and its letter, a layer-0 estimate
            ' without layers shows "A", and any other row leaves the marker empty.
            If est.Layer = 0 AndAlso est.LayerCount > 1 Then
                If est.Expanded = True Then
                    cells.SetText(row, 1, "-")
                Else
                    cells.SetText(row, 1, "+")
                    cells.SetText(row, 2, est.LayerColumn)
                End If
            Else
                If est.Layer = 0 Then
                    cells.SetText(row, 2, "A")
                End If
                cells.SetText(row, 1, "")
            End If
            If est.Layer > 0 OrElse (est.LayerCount > 1 AndAlso est.Expanded) Then
                cells.SetText(row, 2, est.LayerColumn)
            End If
            ' Columns without a formula come first, as False sorts before True, so formula columns
            ' are evaluated against a row whose plain values are already written.
            For Each col In cols.OrderBy(Function(c) c.Formula <> "")
                Try
                    Dim field = est.GetFieldValue(col, False)
                    Try
                        If field IsNot Nothing Then
                            Select Case col.RowID
                                ' RowID 6 and 7 are written as numbers.
                                Case 6, 7
                                    cells.SetNumber(row, col.Position, field)
                                Case Else
                                    If col.UseWhatEnum = UseWhat.common Then
                                        Try
                                            ' On a top estimate a formula column gets its formula
                                            ' further down instead of the stored value.
                                            If col.Formula = "" OrElse Not est.IsTop Then
                                                cells.SetNumber(row, col.Position, field)
                                            End If
                                        Catch ex As Exception
                                            MyError(ex, False)
                                        End Try
                                    ElseIf col.UseWhatEnum = UseWhat.datum Then
                                        ' Doubles are Julian day numbers, converted to the sheet's
                                        ' date serial. Date values that are unset or before 1901
                                        ' are not written.
                                        If TypeOf field Is Double Then
                                            Dim oadate = Settings.JulianToOA(field)
                                            If Not oadate Is Nothing Then cells.SetNumber(row, col.Position, oadate)
                                        ElseIf TypeOf field Is Date Then
                                            Dim RefDate As Date = field
                                            If RefDate > Nothing AndAlso RefDate.Year > 1900 Then
                                                Dim oadate = Book.ActiveWorkbook.DateTimeToNumber(field)
                                                cells.SetNumber(row, col.Position, oadate)
                                            End If
                                        End If
                                    Else
                                        Dim a = field.ToString()
                                        cells.SetText(row, col.Position, a)
                                    End If
                            End Select
                        End If
                    Catch ex As Exception
                        MyError(ex, False)
                    End Try
                    ' The formula is rewritten for the one-based row, evaluated and written to the
                    ' cell. If the stored free-field value differs from the evaluated one, the
                    ' estimate's field is updated; "VALUE" stands for a missing result on either
                    ' side.
                    If col.Formula <> "" AndAlso est.IsTop Then
                        Dim formula = col.GetFormulaReal(row + 1)
                        Dim v = Book.ActiveWorksheet.EvaluateValue(formula)
                        If v Is Nothing Then
                            v = "VALUE"
                        End If
                        Try
                            If formula.Contains("Layer") Then
                                cells.SetFormula(row, col.Position, formula)
                            Else
                                cells.SetFormula(row, col.Position, formula)
                            End If
                        Catch ex As Exception
                            ' A rejected formula leaves a message naming the column in Erreur.
                            Erreur = "Value in col " & col.FirstHeader & " is wrong!"
                        End Try
                        Dim f = est.GetFreeFieldValue(col, False)
                        If f Is Nothing Then
                            f = "VALUE"
                        End If
                        If f.ToString <> v.ToString Then
                            est.SetFieldValue(col, v.ToString)
                        End If
                    End If
                Catch ex As Exception
                    MyError(ex, False)
                    Erreur = ex.ToString
                End Try
            Next
            cells.SetText(row, 0, est.RowID)
            est.WSNumber = row
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the total row for each numeric free column at zero-based row estC + 3. With estC 10
    ''' the data sit in one-based rows 3 to 12 and the total in row 14. Sum writes
    ''' SUM(&lt;col&gt;3:&lt;col&gt;12), Result writes the column's formula for row 14, and None
    ''' empties the cell.
    ''' </summary>
    Public Sub RefreshTotalFreeColumns()
        Try
            Begin(True)
            For Each colFree In Columns.LstColumns(0, filename).LstColumnsFree
                If colFree.UseWhatEnum <> UseWhat.common Then
                    Continue For
                End If
                Dim cells As IRange = Book.ActiveWorkbook.ActiveWorksheet.Cells
                ' A count of 0 is treated as 1, keeping the total below the header.
                Dim estC = CountRowsEstObjectList(EstimateRowObjects)
                If estC = 0 Then estC = 1
                If colFree.WhichTotalEnum = WhichTotal.None Then
                    cells(estC + 3, colFree.Position).Value = ""

                ElseIf colFree.WhichTotalEnum = WhichTotal.Result Then

                    cells(estC + 3, colFree.Position).Formula = "=" & colFree.GetFormulaReal(estC + 4)
                ElseIf colFree.WhichTotalEnum = WhichTotal.Sum Then
                    Dim BelSumL = DB_API.ColumnLetter(colFree.Position)
                    Dim BelsumFormula = "=SUM(" & BelSumL & "3:" & BelSumL & estC + 2 & ")"
                    cells(estC + 3, colFree.Position).Formula = BelsumFormula
                End If
                If colFree.NumberFormat <> "general" Then
                    cells(estC + 3, colFree.Position).NumberFormat = colFree.NumberFormat
                End If
            Next
            Endd(True)
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the bold total row at zero-based row estCount + 3 for the price and estimate-price
    ''' columns; nothing happens when the file has no price column.
    ''' </summary>
    Public Sub RefreshTotalEstimates()
        Try
            Dim columnPrice = Columns.GetPriceColumn(filename)
            Dim columnEstimate = Columns.GetEstimatePriceColumn(filename)
            Dim columnEstimateCurr = Columns.GetEstimatedPriceCurrencyColumn(filename)
            If columnPrice IsNot Nothing Then
                Begin(True)
                Dim cellsc As IRange = Book.ActiveWorkbook.ActiveWorksheet.Cells
                If estCount = 0 Then estCount = 1
                Dim maxCol = cols.Where(Function(c2) c2.IsVisible).Max(Function(c) c.Position)
                Dim range = cellsc(estCount + 3, 3, estCount + 3, maxCol)
                range.Clear()
                range.RowHeight = 28
                range.Font.Bold = True
                Dim BcolumnLetter = DB_API.ColumnLetter(columnPrice.Position)
                Dim EstimateColumnLetter = DB_API.ColumnLetter(columnEstimate.Position)
                Dim EstimateCurColumnLetter = DB_API.ColumnLetter(columnEstimateCurr.Position)
                Dim estrngCurrency As String = EstimateCurColumnLetter & "3"
                Dim aLastCell = EstimateCurColumnLetter & estCount + 2
                Dim aRngData = estrngCurrency & ":" & aLastCell

                Dim ListSeparator As Char = QDAPI.Common.ListSeparator
                Dim totalB As String = ""
                Dim totalE As String = ""

                ' Without subtotals the formula checks the currency column, sums one-based rows 3
                ' to estCount + 2 and subtracts each listed layer row. With subtotals only the
                ' primary subtotal cells are added; primaries at SheetRow 6 and 11 give =SUM(P6 +
                ' P11) for price letter P.
                If lstSubs.Count = 0 Then
                    totalB = "=IF(SUM(IF(FREQUENCY(MATCH(" & aRngData & ListSeparator & aRngData & ListSeparator & "0)" & ListSeparator & "MATCH(" & aRngData & ListSeparator & aRngData & ListSeparator & "0))>0" & ListSeparator & "1))<>1" & ListSeparator & """#Currency!""" & ListSeparator & "SUM(" & BcolumnLetter & "3:" & BcolumnLetter & estCount + 2 & ")"
                    totalE = "=IF(SUM(IF(FREQUENCY(MATCH(" & aRngData & ListSeparator & aRngData & ListSeparator & "0)" & ListSeparator & "MATCH(" & aRngData & ListSeparator & aRngData & ListSeparator & "0))>0" & ListSeparator & "1))<>1" & ListSeparator & """#Currency!""" & ListSeparator & "SUM(" & EstimateColumnLetter & "3:" & EstimateColumnLetter & estCount + 2 & ")"
                    If substractLayersPrice <> "" Then
                        totalB &= substractLayersPrice
                        totalE &= substractLayersEstimatePrice
                    End If
                    totalB &= ")"
                    totalE &= ")"
                Else
                    Dim totBs = ""
                    Dim totEs = ""
                    For Each sub1 In lstSubs
                        If sub1.IsPrim Then
                            If totBs <> "" Then
                                totBs &= " + "
                                totEs &= " + "
                            End If
                            totBs &= BcolumnLetter & sub1.SheetRow
                            totEs &= EstimateColumnLetter & sub1.SheetRow

                        End If
                    Next
                    totalB = "=SUM(" & totBs & ")"
                    totalE = "=SUM(" & totEs & ")"
                End If
                If columnPrice.NumberFormat <> "general" Then
                    cellsc(estCount + 3, columnPrice.Position).NumberFormat = columnPrice.NumberFormat
                End If
                If columnEstimate.NumberFormat <> "general" Then
                    cellsc(estCount + 3, columnEstimate.Position).NumberFormat = columnEstimate.NumberFormat
                End If
                range.Borders.LineStyle = LineStyle.Continuous
                range.Borders.Weight = BorderWeight.Hairline
                cellsc(estCount + 3, columnPrice.Position).Formula = totalB
                cellsc(estCount + 3, columnEstimate.Position).Formula = totalE
                ' "-1" marks a row without a record.
                cellsc(estCount + 3, 0).Value = "-1"
                range.Locked = True
                range.Font.Size = 13
                range.Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(ColorBrush.Color)
                range.VerticalAlignment = VAlign.Center
                Endd(True)
            End If
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds a database-rows sheet on the calling thread. It clears the sheet, removes the
    ''' shapes, then writes the rows from row 1 down. A child sheet shows parentRow's children, and
    ''' stays empty while no parent is chosen. When a child sheet is open, each row gets that
    ''' sheet's BelongsToID in childBelongsToID.
    ''' </summary>
    Private Sub RefreshDatabaseRows(Optional ByVal refresh As Boolean = False, Optional ByVal parentRow As DatabaseRow = Nothing)
        Try
            Dim stopwatch As Stopwatch = New Stopwatch()
            stopwatch.Start()
            ' ClearWorksheet runs before parentRow is replaced, so it sizes the cleared area with
            ' the previous parent's child count.
            ClearWorksheet()

            Me.parentRow = parentRow
            For Each shape In lstShapes
                shape.Delete()
            Next
            lstShapes.Clear()
            Dim rowNumber = 1
            Begin()
            cellsRange = Book.ActiveWorksheet.Cells
            Dim nr = cellsRange.FormatConditions.Count
            Dim rc = cellsRange.RowCount
            Dim cc = cellsRange.ColumnCount
            Dim sp = stopwatch.ElapsedMilliseconds.ToString()

            Dim lstR = LstDRows(refresh)
            If parentRow IsNot Nothing Then
                lstR = parentRow.Childs
            End If
            If HasParent AndAlso parentRow Is Nothing Then
                lstR = New List(Of IDatabaseRow)
            End If
            cols = Columns.LstColumns(BelongsToID, filename)
            rowCountValue = lstR.Count
            ' rowCountValue must be set first, since AddColumns uses the larger of it and the
            ' passed count.
            AddColumns(lstR.Count)
            sp = stopwatch.ElapsedMilliseconds.ToString()
            If lstR.Count > 0 AndAlso cols.Count > 0 Then
                sp = stopwatch.ElapsedMilliseconds.ToString()
                hasSubValue = HasSub
                If hasSubValue Then
                    Dim inf = DB_API.DB_APIShared(filename).LstWorkBooks.Values.FirstOrDefault(Function(c) c.ParentBelongToId = BelongsToID)
                    sp = stopwatch.ElapsedMilliseconds.ToString()
                    If inf IsNot Nothing Then
                        For Each r As DatabaseRow In lstR
                            r.childBelongsToID = inf.BelongsToID
                        Next
                    End If
                End If
                sp = stopwatch.ElapsedMilliseconds.ToString()
            End If
            cells = Book.ActiveWorksheet
            For Each dbRow As DatabaseRow In lstR
                AddToWorkbook(dbRow, rowNumber)
                rowNumber += 1
            Next
            ' Endd comes before ChangeDisplayReference, which opens and closes its own pair.
            Endd()
            sp = stopwatch.ElapsedMilliseconds.ToString()
            ChangeDisplayReference(parentRow)
            If _rowToSelect IsNot Nothing Then
                Dim est = CType(_rowToSelect, DatabaseRow)
                Book.ActiveWorksheet.Cells(est.WSRowNr, 0).Select()
                _rowToSelect = Nothing
            End If
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one database row at rowNr to the current cells target. It writes the markers when a
    ''' child sheet exists, each non-null field by column type, and the Guid in column 0, and stores
    ''' rowNr in row.WSRowNr for later selection. Date fields that are neither Double (Julian) nor
    ''' DateTime are skipped. With throwOnError the logged exception is rethrown.
    ''' </summary>
    Public Sub AddToWorkbook(ByVal row As DatabaseRow, ByVal rowNr As Integer, Optional ByVal throwOnError As Boolean = False)
        Try
            If hasSubValue Then
                If row.Childs.Count > 0 Then
                    cells.SetText(rowNr, 1, "+")
                Else
                    cells.SetText(rowNr, 1, "")
                End If
            End If
            For Each col In cols
                Dim field = row.GetFieldValue(col, False)
                If field IsNot Nothing Then
                    If col.UseWhatEnum = UseWhat.common Then
                        cells.SetNumber(rowNr, col.Position, field)
                    ElseIf col.UseWhatEnum = UseWhat.datum Then
                        Dim c = col.NumberFormat
                        If TypeOf field Is Double Then
                            Dim oadate = Settings.JulianToOA(field)
                            If Not oadate Is Nothing Then cells.SetNumber(rowNr, col.Position, oadate)
                        ElseIf TypeOf field Is DateTime Then
                            cells.SetNumber(rowNr, col.Position, Book.ActiveWorkbook.DateTimeToNumber(CDate(field)))
                        Else
                            Continue For
                        End If
                    Else
                        cells.SetText(rowNr, col.Position, field.ToString)
                    End If
                End If
            Next
            cells.SetText(rowNr, 0, row.Guid)
            row.WSRowNr = rowNr
        Catch ex As Exception
            MyError(ex, False)
            If throwOnError Then Throw
        End Try
    End Sub

    ''' <summary>
    ''' Sets the visible area after a fill or a layer toggle. On the estimates sheet addRows first
    ''' adjusts estCount. The area runs from B1 to the last column position and down to row estCount
    ''' + 4, or row 3 with no rows. It covers Layer0 and, when tracking is on, each layer tab up to
    ''' readingDepth. For example, estCount 10 gives B1:&lt;last&gt;14 on each sheet.
    ''' </summary>
    Public Sub ChangeDisplayReference(Optional ByVal parentRow As DatabaseRow = Nothing, Optional ByVal addRows As Integer = 0)
        Try
            If BelongsToID = 0 Then
                Dim lstCols = Columns.LstColumns(0, filename)
                Dim maxCol = lstCols.Max(Function(c) c.Position)
                Dim maxC = DB_API.ColumnLetter(maxCol)
                estCount += addRows
                Dim slast As Object = estCount
                Dim endrow As Integer = 0
                If slast = 0 Then
                    endrow = 3
                Else
                    endrow = slast + 4
                End If
                Dim aDisplayReference = "B1" & ":" & maxC & endrow
                MaxColumnPosition = maxCol

                ' Every branch starts the reference again from Layer0, and the layer tabs are
                ' appended below.
                If Book.DisplayReference.Contains("Layer") Then
                    Dim first = Book.DisplayReference
                    Dim end1 = Book.DisplayReference
                    If first.Contains(ListSeparator) Then
                        first = first.Substring(0, first.IndexOf(ListSeparator) + 1)
                        end1 = end1.Replace(first, "")
                        Book.DisplayReference = "'Layer0'!" & aDisplayReference
                    Else
                        Book.DisplayReference = "'Layer0'!" & aDisplayReference
                    End If
                Else
                    Book.DisplayReference = "'Layer0'!" & aDisplayReference
                End If
                Dim readingDepth = DB.Setting.readingDepth
                Dim timeTrackingEnabled = DB.Setting.timeTrackingEnabled
                Dim i = 0
                While timeTrackingEnabled AndAlso i < readingDepth
                    i += 1
                    Book.DisplayReference &= ListSeparator & "'Layer" & i & "'!" & "B1" & ":" & maxC & endrow
                End While
                rChanged = True
                Dim t = Book.ActiveWorksheet?.Cells
                rChanged = False
                ' After a layer toggle, the subtotal formulas and the total are rewritten because
                ' their row ranges moved. SheetRow − 1 turns the one-based row back into the
                ' zero-based row that AddSubTotal takes.
                If addRows <> 0 Then
                    For Each substotal In lstSubs
                        AddSubTotal(substotal, substotal.SheetRow - 1)
                    Next
                    RefreshTotalEstimates()
                End If
            Else
                Dim lstCols = Columns.LstColumns(BelongsToID, filename)
                Dim maxColBel = lstCols.Max(Function(c) c.Position)
                If parentRow IsNot Nothing Then
                    rowCountValue = parentRow.Childs.Count
                End If
                ' Database sheets show from A1 down to row rowCountValue + 2: the header, the rows
                ' and one row more. That last row is then locked, together with the marker column
                ' 1.
                Book.DisplayReference = "A1" & ":" & DB_API.ColumnLetter(maxColBel) & rowCountValue + 2
                MaxColumnPosition = maxColBel
                Begin()
                rChanged = True
                Dim cls = Book.ActiveWorksheet.Cells
                rChanged = False
                cls(rowCountValue + 1, 1).EntireRow.Locked = True
                cls(0, 1).EntireColumn.Locked = True
                Endd()
            End If
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Clears and formats the header and column area for rowCount rows, at least the current
    ''' estCount or rowCountValue and at least 1. On the estimates sheet row 0 holds the
    ''' parent-column group names and row 1 the headers; elsewhere row 0 is the header. Group cells
    ''' in row 0 are unmerged, then merged again across runs of columns that share a ParentColumn.
    ''' </summary>
    Public Sub AddColumns(Optional ByVal rowCount As Integer = 1, Optional ByVal clearAll As Boolean = True)
        Try
            Begin()
            Dim cls As IRange = Book.ActiveWorkbook.ActiveWorksheet.Cells
            If cols Is Nothing Then cols = Columns.LstColumns(BelongsToID, filename)
            Dim firstc = cols.First
            If belongsToIdValue = 0 AndAlso estCount > rowCount Then
                rowCount = estCount
            ElseIf belongsToIdValue > 0 And rowCountValue > rowCount Then
                rowCount = rowCountValue
            End If
            If rowCount = 0 Then
                rowCount = 1
            End If
            Dim headRow = 1
            If BelongsToID > 0 Then headRow = 0

            Try

                If clearAll Then
                    ' Below 10,000 rows a fixed block up to row 10002 and cols.Count + 20 columns
                    ' is cleared, which also removes what a longer earlier fill left behind.
                    If rowCount < 10000 Then
                        cls(headRow, 0, 10002, cols.Count + 20).Clear()
                    Else
                        cls(headRow, 0, rowCount + 2, cols.Count + 2).Clear()
                    End If
                End If
                Dim maxc = cols.Max(Function(c) c.Position)

                cls(headRow, 0, headRow, maxc + 1).HorizontalAlignment = HorizontalAlignment.Center
                cls(headRow, 0, headRow, maxc + 1).VerticalAlignment = VAlign.Center
                cls(headRow, 0).EntireColumn.Hidden = True
                cls(headRow, 2, headRow, maxc).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(ColorBrush.Color)

                If BelongsToID = 0 Then
                    cls(0, 2, 0, maxc).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(System.Drawing.Color.FromArgb(242, 242, 242))
                End If
                With cls(0, 2, 0, maxc).Borders
                    .LineStyle = LineStyle.Continuous
                    .Weight = BorderWeight.Hairline
                End With
                With cls(headRow + 1, 2, rowCount + 2, 2)
                    .Borders.LineStyle = LineStyle.Dot
                    .Borders.Weight = BorderWeight.Thin
                End With
                With cls(0, 1, rowCount + 3, 1).Borders
                    .Color = Colors.Black
                    .LineStyle = LineStyle.Continuous
                    .Weight = BorderWeight.Hairline
                End With

                With cls(headRow + 1, 1, rowCount + 2, 1)
                    .ColumnWidth = 3
                    .HorizontalAlignment = HorizontalAlignment.Center
                End With

                cls(0, 1, rowCount + 3, 1).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(SpreadsheetGear.Drawing.Color.FromArgb(230, 230, 230))
                ' The layer-letter column 2 starts hidden; ShowLayers shows it while an estimate
                ' is open.
                If belongsToIdValue = 0 Then
                    With cls(0, 2, rowCount + 3, 2)
                        .ColumnWidth = 3
                        .EntireColumn.Hidden = True
                        .HorizontalAlignment = HorizontalAlignment.Center
                        .Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(SpreadsheetGear.Drawing.Color.FromArgb(211, 211, 211))
                        With .Borders
                            .Color = Colors.Black
                            .LineStyle = LineStyle.Continuous
                            .Weight = BorderWeight.Hairline
                        End With
                    End With
                End If
                ' colCounter counts the columns of the current group after its first;
                ' colParentName is the group being collected.
                colCounter = 0
                colParentName = ""
                ' Existing merges in row 0 are undone first, so the grouping is rebuilt from the
                ' current columns.
                For Each co In cols
                    If co.Position > 0 Then
                        Dim r = cls(0, co.Position, 0, co.Position).EntireMergeArea

                        If r.ColumnCount > 1 Then
                            r.UnMerge()
                        End If
                    End If
                Next

                For Each c In cols
                    FormatColumn(c, rowCount)

                    ' Example: positions 3, 4 and 5 under "Cost", and 6 under another name. At 3
                    ' the group starts with the counter at 0, and 4 and 5 raise it to 2. At 6 the
                    ' cells from 6 − 1 − 2 = 3 to 5 are merged and labelled "Cost".
                    If BelongsToID = 0 AndAlso c.IsVisible Then
                        If colParentName <> "" AndAlso colParentName <> c.ParentColumn Then
                            If colCounter > 0 Then
                                Dim curCoIndex = c.Position - 1
                                Dim r = cls(0, curCoIndex - colCounter, 0, curCoIndex)
                                r.Merge()
                                r.Value = colParentName
                                r.Font.Bold = True
                                r.HorizontalAlignment = HorizontalAlignment.Center
                            Else
                                Dim r = cls(0, c.Position, 0, c.Position).EntireMergeArea
                                If r.ColumnCount > 1 Then
                                    r.UnMerge()
                                End If
                                r.Value = c.ParentColumn
                            End If
                            colParentName = c.ParentColumn
                            colCounter = 0
                        ElseIf colParentName = c.ParentColumn Then
                            colCounter += 1
                            Dim r = cls(0, c.Position, 0, c.Position).EntireMergeArea
                            If r.ColumnCount > 1 Then
                                r.UnMerge()
                            End If
                        Else
                            If colParentName = "" Then
                                colCounter = 0
                            End If
                            colParentName = c.ParentColumn
                            cls(0, c.Position, 0, c.Position).HorizontalAlignment = HorizontalAlignment.Center
                        End If
                    Else
                        ' Hidden columns still count toward the width of the group.
                        colCounter += 1
                    End If
                Next
            Catch ex As Exception
                MyError(ex, False)
            End Try
            Endd()

        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Applies one column's styling to a single row, as FormatColumn does for the whole column;
    ''' columns whose Mnemonic is "None" only get alignment.
    ''' </summary>
    Public Sub ApplyRowFormatting(ByVal row As Integer)
        Dim c As IRange = Book.ActiveWorkbook.ActiveWorksheet.Cells
        Begin()
        For Each col In cols
            Dim cells As IRange = c(row, col.Position)
            ' GetHashCode of the alignment enum yields its numeric value.
            cells.HorizontalAlignment = col.Alignment.GetHashCode()
            If col.Mnemonic <> "None" Then
                cells.Font.Name = col.FontFamily
                cells.Font.Bold = col.Bold
                cells.Font.Italic = col.Italic
                cells.Font.Strikethrough = col.Strike
                If col.Underline Then
                    cells.Font.Underline = UnderlineStyle.Single
                Else
                    cells.Font.Underline = UnderlineStyle.None
                End If
                cells.Font.Size = col.FontSize
                If col.NumberFormat <> "general" Then
                    cells.NumberFormat = col.NumberFormat
                End If
                If cells.Borders IsNot Nothing Then
                    cells.Borders.LineStyle = LineStyle.Dot
                    cells.Borders.Weight = BorderWeight.Thin
                End If
                Try
                    cells.Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(col.ColorBrush.Color)
                    cells.Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(col.FontColorBrush.Color)
                Catch ex As Exception
                    MyError(ex, False)
                End Try
            End If
        Next
        Endd()
    End Sub

    ''' <summary>
    ''' Header cell style: hairline borders and bold, wrapped 10-point text.
    ''' </summary>
    Private Sub FormatColumnHeader(ByVal cells As IRange)
        Try
            If cells.Borders IsNot Nothing Then
                cells.Borders.LineStyle = LineStyle.Continuous
                cells.Borders.Weight = BorderWeight.Hairline
            End If
            cells.Font.Bold = True
            cells.WrapText = True
            cells.Font.Size = 10
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shared with the grouping loop in AddColumns, which resets both before use.
    ''' </summary>
    Private colCounter = 0

    Private colParentName = ""
    ''' <summary>
    ''' Formats one column. Data cells run from the row under the header to rowTotal + 1, and the
    ''' number format reaches rowTotal + 3, which covers the total row. The header gets "&gt;&gt; "
    ''' (descending) or "&lt;&lt; " and a line break when this is the sort column or, with no sort
    ''' column, the filter's primary order column. EditUnderExcelDone strips these marks again, and
    ''' a column that is not visible is hidden.
    ''' </summary>
    Private Sub FormatColumn(ByVal col As Column, ByVal rowTotal As Integer)
        Try
            Dim c As IRange = Book.ActiveWorkbook.ActiveWorksheet.Cells

            Dim headRow = 1
            If BelongsToID > 0 Then headRow = 0
            Dim cells = c(headRow + 1, col.Position, rowTotal + 1, col.Position)
            cells.HorizontalAlignment = col.Alignment.GetHashCode()
            FormatColumnHeader(c(headRow, col.Position))
            If col.Mnemonic <> "None" Then
                cells.Font.Name = col.FontFamily
                cells.Font.Bold = col.Bold
                cells.Font.Italic = col.Italic
                cells.Font.Strikethrough = col.Strike
                If col.Underline Then
                    cells.Font.Underline = UnderlineStyle.Single
                Else
                    cells.Font.Underline = UnderlineStyle.None
                End If
                cells.Font.Size = col.FontSize
                If col.NumberFormat <> "general" Then
                    c(headRow + 1, col.Position, rowTotal + 3, col.Position).NumberFormat = col.NumberFormat
                End If
                If cells.Borders IsNot Nothing Then
                    cells.Borders.LineStyle = LineStyle.Dot
                    cells.Borders.Weight = BorderWeight.Thin
                End If
                Try
                    cells.Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(col.ColorBrush.Color)
                    cells.Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(col.FontColorBrush.Color)
                Catch ex As Exception
                    MyError(ex, False)
                End Try
                c(headRow, col.Position).WrapText = True
                c(headRow, col.Position).ColumnWidth = col.Width
                If BelongsToID = 0 Then
                    ' Estimates also write the parent group name into row 0 above the header.
                    c(headRow - 1, col.Position).Value = col.ParentColumn
                    c(headRow - 1, col.Position).Font.Bold = True
                End If
                If Me.ColumnSort Is col OrElse (ColumnSort Is Nothing AndAlso FilterOn AndAlso CurrentFilter.ColPrimOrder IsNot Nothing AndAlso CurrentFilter.ColPrimOrder.Col.RowID = col.RowID) Then
                    If SortOrder Then
                        c(headRow, col.Position).Value = ">> " & vbCrLf & col.FirstHeader
                    Else
                        c(headRow, col.Position).Value = "<< " & vbCrLf & col.FirstHeader
                    End If
                Else
                    c(headRow, col.Position).Value = col.FirstHeader
                End If
                c.Item(headRow, col.Position).EntireColumn.Hidden = Not col.IsVisible
            End If
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Number of sheet rows the list takes: an expanded estimate counts itself plus its old layers,
    ''' and every other object counts one. For example, [expanded estimate with 2 layers, subtotal,
    ''' collapsed estimate] gives 3 + 1 + 1 = 5. Nothing means EstimateRowObjects.
    ''' </summary>
    Public Function CountRowsEstObjectList(ByVal lstObjs As List(Of Object)) As Integer
        Dim rtvalue = 0
        Try
            If lstObjs Is Nothing Then
                lstObjs = EstimateRowObjects
            End If
            For Each OBJ In lstObjs
                If TypeOf OBJ Is Estimate2 Then
                    Dim est As Estimate2 = OBJ
                    If est.Expanded Then
                        rtvalue += est.LstOldEstimateLayers.Count + 1
                    Else
                        rtvalue += 1
                    End If
                Else
                    rtvalue += 1
                End If
            Next
        Catch ex As Exception
            MyError(ex, False)
        End Try
        Return rtvalue
    End Function

    ''' <summary>
    ''' Reads an externally edited workbook back. Row 0 is matched to columns by header text and
    ''' must contain a "Unique Identifier" column. Each later row whose identifier is known updates
    ''' its estimate or database row, saving it when a field changed. A row without a known
    ''' identifier creates a database row when an identifier field is filled, or an estimate when
    ''' its number is new. The sheet is then refreshed if anything was saved, and message boxes
    ''' report the outcome.
    ''' </summary>
    Public Function EditUnderExcelDone(ByVal wb As IWorkbook) As Object
        Dim showBoxError = False
        Dim edited = False
        Dim rowsSkipped = 0
        Dim rowDubbel As DatabaseRow = Nothing
        Dim rowDubbelEst As Estimate2 = Nothing
        Try
            Dim cells As IValues = wb.ActiveWorksheet
            ' Each column can be matched only once; a second header naming the same column makes
            ' Add throw, which the outer Catch logs, and the import ends there.
            Dim lstHeaders = New Dictionary(Of Column, Integer)
            Dim allCols = Columns.LstColumns(BelongsToID, filename).ToList
            Dim idRow = -1
            For col = 0 To wb.ActiveWorksheet.UsedRange.ColumnCount
                Dim cell = cells(0, col)
                Dim firstHeader As String = ""
                If cell IsNot Nothing Then
                    firstHeader = If(cell.Text, "")
                End If
                If firstHeader IsNot Nothing AndAlso firstHeader = "Unique Identifier" Then
                    idRow = col
                End If
                Dim headerWithoutSortMark = firstHeader
                If firstHeader.Contains("<< ") OrElse firstHeader.Contains(">> ") Then
                    headerWithoutSortMark = firstHeader.Replace("<< ", "").Replace(">> ", "").Trim()
                End If
                ' A header matches on its exact text or on its text without "<< "/">> ", so a
                ' sheet exported with a sort mark still lines up.
                Dim c = allCols.FirstOrDefault(Function(c2) (c2.FirstHeader = firstHeader) OrElse (c2.FirstHeader = headerWithoutSortMark))
                If c IsNot Nothing Then
                    lstHeaders.Add(c, col)
                End If

            Next
            Dim dsRows = LstDRows(False)
            Dim lstEst = EstimateRowObjects
            If idRow = -1 Then
                MsgBox("No column header named 'Unique Identifier' was found")
            Else
                For row = wb.ActiveWorksheet.UsedRange.Row To wb.ActiveWorksheet.UsedRange.Row + wb.ActiveWorksheet.UsedRange.RowCount
                    Dim cell = cells(row, idRow)
                    Dim uid As String = ""
                    If cell IsNot Nothing AndAlso cell.Type = SpreadsheetGear.Advanced.Cells.ValueType.Text Then
                        uid = cell.Text
                    End If
                    ' Repeated header rows inside the data are passed over.
                    If uid <> "Unique Identifier" Then

                        Dim dr As IDatabaseRow = Nothing
                        If uid <> "" Then
                            ' Estimates are found by RowId and database rows by Guid, in the lists
                            ' loaded above.
                            If BelongsToID = 0 Then
                                dr = lstEst.FirstOrDefault(Function(r) r.RowId = uid)
                            Else
                                dr = dsRows.FirstOrDefault(Function(r) r.Guid = uid)
                            End If
                        End If
                        If dr IsNot Nothing Then
                            Dim skip = True
                            ' Old-layer estimates, with Layer above 0, are left unchanged.
                            If BelongsToID = 0 AndAlso CType(dr, Estimate2).Layer > 0 Then
                                skip = False
                            End If
                            If skip Then
                                Dim changed = False
                                For Each header In lstHeaders
                                    Dim value = cells(row, header.Value)
                                    Dim val As Object = Nothing
                                    Dim allowed = True
                                    ' Numbers and text are applied, and any other cell type is
                                    ' ignored for that column; an empty cell passes Nothing on to
                                    ' SetFieldValue.
                                    If value IsNot Nothing Then
                                        If value.Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                                            val = value.Number
                                        ElseIf value.Type = SpreadsheetGear.Advanced.Cells.ValueType.Text Then
                                            val = value.Text
                                        Else
                                            allowed = False
                                        End If
                                    End If
                                    If allowed Then
                                        ' Date cells hold OA date serials and are stored as Julian
                                        ' day numbers.
                                        If header.Key.UseWhatEnum = UseWhat.datum AndAlso TypeOf val Is Double Then
                                            val = Settings.JulianDayFromDateTime(DateTime.FromOADate(val))
                                        End If
                                        ' SetFieldValue reports whether the value changed, and the
                                        ' record is saved only then.
                                        If dr.SetFieldValue(header.Key, val) Then
                                            changed = True
                                        End If

                                    End If
                                Next
                                If changed Then
                                    edited = True
                                    If BelongsToID = 0 Then
                                        DB_API.DB_APIShared(filename).Save(CType(dr, Estimate2), Nothing, False)
                                    Else
                                        DB_API.DB_APIShared(filename).SaveDatabaseRow(CType(dr, DatabaseRow), Nothing, False)
                                    End If
                                    rowsSkipped += 1
                                End If
                            End If
                        ElseIf BelongsToID > 0 Then 'row does not exist
                            ' A new database row needs a filled identifier field; a value of "1"
                            ' in an identifier column that has list box data does not count. A row
                            ' with values but no such identifier sets showBoxError.
                            Dim checkBestaatals = False
                            Dim hasValues = False
                            For Each header In lstHeaders
                                Dim value = cells(row, header.Value)
                                Dim val As Object = Nothing
                                If value IsNot Nothing Then
                                    If value.Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                                        val = value.Number
                                    ElseIf value.Type = SpreadsheetGear.Advanced.Cells.ValueType.Text Then
                                        val = value.Text
                                    End If
                                End If
                                If header.Key.IsIdentifier AndAlso Not val Is Nothing AndAlso val.ToString <> "" Then
                                    If val.ToString <> "1" OrElse header.Key.ListBoxData.Length <= 0 Then
                                        checkBestaatals = True
                                        Exit For
                                    End If
                                End If
                                If val IsNot Nothing Then
                                    hasValues = True
                                End If
                            Next
                            If checkBestaatals Then
                                edited = True
                                Dim guidparent = ""
                                If parentRow IsNot Nothing Then
                                    guidparent = parentRow.Guid
                                End If
                                ' The new row gets a fresh Guid and, on a child sheet, the
                                ' parent's Guid; it joins the cache only when a parent row is set.
                                Dim newRow As New DatabaseRow(filename)
                                newRow.BelongsToID = BelongsToID
                                newRow.Guid = Guid.NewGuid.ToString()
                                newRow.GUIDParent = guidparent
                                For Each header In lstHeaders
                                    Dim value = cells(row, header.Value)
                                    Dim val As Object = Nothing
                                    If Not value Is Nothing Then
                                        If value.Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                                            val = value.Number
                                        ElseIf value.Type = SpreadsheetGear.Advanced.Cells.ValueType.Text Then
                                            val = value.Text
                                        End If
                                    End If
                                    If Not val Is Nothing Then
                                        newRow.SetFieldValue(header.Key, val)
                                    End If
                                Next
                                newRow.Save(False)
                                rowsSkipped += 1
                                If parentRow IsNot Nothing Then
                                    lstDRowsValue.Add(newRow)
                                End If
                            ElseIf hasValues Then
                                showBoxError = True
                            End If
                        Else
                            ' Estimates are created by estimate number, the column with RowID 3. A
                            ' number is checked case-insensitively against layer-0 estimates and
                            ' then in the database. An existing one is kept in rowDubbelEst for a
                            ' single warning at the end, and the last such row wins.
                            Dim firstc = lstHeaders.FirstOrDefault(Function(kv) kv.Key.RowID = 3)

                            If firstc.Key IsNot Nothing Then
                                Dim estNr = wb.ActiveWorksheet.Cells(row, firstc.Value).Value
                                If estNr IsNot Nothing AndAlso estNr.ToString() <> "" Then
                                    Dim est = DB.LstEstimates.GetEstimatesFromLayer(0).FirstOrDefault(Function(d) d.EstimateNumber.ToLower() = estNr.ToString().ToLower())
                                    Dim checkExist = est IsNot Nothing
                                    If Not checkExist Then
                                        checkExist = DB.CheckEstExist(estNr.ToString)
                                    End If
                                    If Not checkExist Then
                                        edited = True
                                        Dim e As New Estimate2(filename)
                                        For Each header In lstHeaders
                                            Dim c = header.Key
                                            ' Columns with a non-zero IDToShow are not set on new
                                            ' estimates.
                                            If c.IDToShow <> 0 Then Continue For
                                            Dim fieldCell = cells(row, header.Value)
                                            Dim val As Object = Nothing
                                            If fieldCell IsNot Nothing Then
                                                If fieldCell.Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                                                    val = fieldCell.Number
                                                ElseIf fieldCell.Type = SpreadsheetGear.Advanced.Cells.ValueType.Text Then
                                                    val = fieldCell.Text
                                                End If
                                            End If
                                            ' A list box column reads the cell as a one-based
                                            ' index into its list: "2" picks the second entry, and
                                            ' text that is not a whole number picks the first.
                                            If c.ListBoxData.Length > 0 Then
                                                Dim num = -1
                                                Dim succeeded = Integer.TryParse(val, num)
                                                Dim v = ""
                                                If succeeded Then
                                                    v = c.ListBoxDataList.ElementAt(val - 1)
                                                Else
                                                    v = c.ListBoxDataList.ElementAt(0)
                                                End If
                                                val = v
                                            End If

                                            If val IsNot Nothing Then
                                                ' Dates are read from the cell's number, an OA
                                                ' serial, and stored as a Julian day.
                                                If c.UseWhatEnum = UseWhat.datum Then
                                                    Dim cLast = cells(row, header.Value)
                                                    Dim rvalue As Object = If(cLast IsNot Nothing, cLast.Number, 0)
                                                    rvalue = Settings.OAToJulian(rvalue)
                                                    e.SetFieldValue(c, rvalue)
                                                Else
                                                    e.SetFieldValue(c, val)
                                                End If
                                            End If
                                        Next
                                        DB.Save(e, Nothing, False)
                                        DB.Save(e.LstFreeFields)
                                    Else
                                        rowDubbelEst = est
                                    End If

                                ElseIf Not showBoxError Then
                                    For Each header In lstHeaders
                                        If {6, 7}.Contains(header.Key.RowID) Then
                                            Continue For
                                        End If
                                        Dim fieldCell = cells(row, header.Value)
                                        Dim value As Object = Nothing
                                        If fieldCell IsNot Nothing Then
                                            If fieldCell.Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                                                value = fieldCell.Number
                                            ElseIf fieldCell.Type = SpreadsheetGear.Advanced.Cells.ValueType.Text Then
                                                value = fieldCell.Text
                                            End If
                                            If value IsNot Nothing AndAlso value.ToString() <> "" Then
                                                showBoxError = True
                                                Exit For
                                            End If
                                        End If

                                    Next
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            MyError(ex, False)
        End Try
        Try
            ' Only a saved change triggers a refresh. For estimates the refresh runs on a
            ' background task, so the sheet may still be filling when the boxes below appear.
            If edited Then Refresh(True, parentRow)
        Catch ex As Exception
            MyError(ex, False)
        End Try
        ' Tells the host the import is done.
        DoThis.Invoke("StopAllProcesses")

        If edited Then
            MsgBox("Successfull update")
        Else
            MsgBox("Nothing needed to be updated")
        End If
        If showBoxError Then
            If BelongsToID = 0 Then
                MsgBox("Some rows are skipped because of no Estimate Number was filled in.")
            Else
                MsgBox("Some rows are skipped because of no single required identifier field was filled in.")
            End If
        End If
        If rowDubbel IsNot Nothing Then
            ShowIdentifierWarningBox(rowDubbel, True)
        ElseIf rowDubbelEst IsNot Nothing Then
            ShowIdentifierWarningBox(rowDubbelEst, True)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Value of column col in the active cell's row, or Nothing on failure.
    ''' </summary>
    Public Function GetCellValue(ByVal col As Integer) As String
        Try
            Begin(True)
            Dim value = Book.ActiveWorksheet.UsedRange.EntireRow.Cells(Book.ActiveCell.Row, col).Value
            Endd(True)
            Return value
        Catch ex As Exception
            MyError(ex, False)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' BelongsToID of the open child sheet found by GetSubInfo, or 0 when none is open or the
    ''' lookup fails.
    ''' </summary>
    Public Function SubId(ByVal id As Integer) As Integer
        Try
            Dim dbInfo As WorkbookInfo = GetSubInfo
            If dbInfo Is Nothing Then
                Return 0
            End If
            Return dbInfo.BelongsToID
        Catch ex As Exception
            MyError(ex, False)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Deletes through the shared DB_API and drops the row from the cache. A failure is rethrown
    ''' when asked, and also when the caller passes its own command, so that caller sees the
    ''' failure.
    ''' </summary>
    Public Sub DeleteDatabaseRow(ByVal row As DatabaseRow, Optional ByVal cmd As SQLiteCommand = Nothing, Optional ByVal throwOnError As Boolean = False)
        Try
            DB_API.DB_APIShared(filename).DeleteDatabaseRow(row, cmd, throwOnError)
            lstDRowsValue.Remove(row)
        Catch ex As Exception
            MyError(ex, False)
            If throwOnError OrElse cmd IsNot Nothing Then Throw
        End Try
    End Sub

    ''' <summary>
    ''' Warns about a duplicate: for estimates it names the number, for database rows it lists the
    ''' identifier column headers in position order joined with "+". Nothing is shown when the sheet
    ''' has no identifier columns.
    ''' </summary>
    Public Sub ShowIdentifierWarningBox(ByVal rowF As IDatabaseRow, Optional ByVal editunderExel As Boolean = False)
        Try
            If rowF Is Nothing Then Exit Sub
            If rowF.BelongsToID = 0 Then
                Dim est = CType(rowF, Estimate2)
                MsgBox("Another row with the same EstimateNr (" + est.EstimateNumber + ") was detected.", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            Dim cls = Columns.LstColumns(rowF.BelongsToID, filename)
            Dim cols = (From c1 In cls Where c1.IsIdentifier Order By c1.Position)

            If cols.Count Then
                logger.Trace("")
                Dim un As String = ""
                For Each col2 In cols
                    If un.Length > 0 Then
                        un &= "+" & col2.FirstHeader
                    Else
                        un = col2.FirstHeader
                    End If
                Next
                Dim message As String = "Be carefull, more then one row with the same unique identifiers is detected. (ID= {0})."
                If editunderExel Then
                    message = "More then one row with the same unique identifiers was detected so 1 or more duplicate rows were not inserted (ID= {0})."
                End If
                MsgBox(String.Format(message, un), MsgBoxStyle.Exclamation)
            End If

        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub


End Class
