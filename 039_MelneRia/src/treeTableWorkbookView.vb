' Spreadsheet editor for the items of one family tree table, built on a SpreadsheetGear
' WorkbookView. Row 0 is a locked header, and each data row holds the family value in column A,
' its localized text in B, the database row ID in C, a modified mark in D and the multi-language
' text in E, while DisplayReference shows only A:B. LoadTreeTable fills the sheet from the
' TreeTable database table, or from a sheet copied in by the worksheet constructor. RangeChanged
' marks edited rows and deletes blank ones, and SaveAll writes marked rows and queued deletions in
' one transaction. The mInProgress flag keeps RangeChanged from reacting while code is changing
' the sheet.
Imports System.Transactions
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports System.Windows.Forms.Keys
Imports System.Drawing

Imports QDAPI
Imports LorsaTro.Common
Imports LorsaTro.Data

Imports QDAPI.QDVDatabase

<ComponentModel.ToolboxItem(False)>
Public Class clTreeTableWorkbookView
    Inherits WorkbookView

    ''' <summary>
    ''' All colIndexes are 0 based.
    ''' </summary>
    Private Const C_HEADER_ROWIDX As Integer = 0

    ''' <summary>
    ''' Query settings for the TreeTable table; Init fills them only when a connection manager
    ''' exists.
    ''' </summary>
    Private Datasource As DatasourceStructure
    Private ws As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' Set while code changes the sheet, so RangeChanged ignores those changes.
    ''' </summary>
    Private mInProgress As Boolean
    Private mTreeStructureBound As IndexFields

    ''' <summary>
    ''' Row IDs of blanked rows, created on first use and deleted from the database by SaveAll.
    ''' </summary>
    Private mDeletedItems As Generic.List(Of Long)
    ''' <summary>
    ''' Set by Import so that SaveAll replaces the whole tree instead of applying single deletions.
    ''' </summary>
    Private mTreeTableImported As Boolean
    Private _conMgr As ConnectionManager
    Private _treeID As Integer
    Private _langCode As String

    Public Sub New(ArtDB As ArticleDatabase, langCode As String)
        MyBase.New()
        _conMgr = ArtDB.ConMgr
        Init(langCode)
    End Sub

    Public Sub New(GroupDB As GroupDatabase, langCode As String)
        MyBase.New()
        _conMgr = GroupDB.ConMgr

        Init(langCode)
    End Sub

    ''' <summary>
    ''' Without a database, _conMgr stays Nothing, so LoadTreeTable and SaveAll take their
    ''' sheet-only branches. The used range of the given sheet is copied to A1 of this view.
    ''' </summary>
    Public Sub New(TreeSheet As SpreadsheetGear.IWorksheet, langcode As String)
        MyBase.New()

        TreeSheet.UsedRange.Copy(Me.ActiveWorksheet.Cells(0, 0),
                                 SpreadsheetGear.PasteType.AllUsingSourceTheme,
                                 SpreadsheetGear.PasteOperation.None,
                                 False, False)

        ' An empty language code falls back to EN.
        Init(If(langcode = "", "EN", langcode))
    End Sub

    Public Sub Init(langCode As String)
        _langCode = langCode
        Me.BackgroundCalculation = False

        Me.ActiveWorkbookWindowInfo.DisplayWorkbookTabs = False
        Me.ActiveWorkbookWindowInfo.DisplayHorizontalScrollBar = False
        Me.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.ContextMenu = Nothing
        ContextMenuStrip = Nothing

        ws = Me.ActiveWorksheet
        ws.WindowInfo.DisplayHeadings = False
        ' Unlocking every cell before turning on protection leaves all cells editable. Only cells
        ' locked later, such as the header row in InitializeHeader, are protected.
        ws.Cells.Locked = False

        ws.ProtectContents = True
        ' Columns A and B use text format, so entries are kept as typed instead of being converted
        ' to numbers.
        ws.Cells("A:B").NumberFormat = "@"

        If _conMgr IsNot Nothing Then
            ' Datasource is a structure field, so With edits it in place. The column order
            ' FamilyValue, FamilyText, RowID lands in sheet columns A, B and C when LoadTreeTable
            ' inserts the rows.
            With Datasource
                .Connection = _conMgr.Connection
                .TableName = "TreeTable"
                .Columns = "FamilyValue, FamilyText, RowID"
                .PrimaryKey = _conMgr.IDColName
                .SortedColumnName = "FamilyValue"
                .RowCountLimit = Integer.MaxValue
            End With
        End If
    End Sub

    Public Property TreeStructureBound As IndexFields
        Get
            Return mTreeStructureBound
        End Get
        Set
            ' Protection is lifted only around the header write, because A1 is in the header row
            ' that InitializeHeader locks.
            ws.ProtectContents = False
            mTreeStructureBound = Value
            ' The header text is the EDITTREE_FAMILYVALUE resource, filled with the resource named
            ' DETAILS_VIEW_ plus the upper-case enum name.
            ws.Cells(0, 0).Value = String.Format(My.Resources.EDITTREE_FAMILYVALUE, Utility.GetResourceString("DETAILS_VIEW_" & Value.ToString().ToUpper()))
            ws.ProtectContents = True
        End Set
    End Property

    Private Sub MyWorkbookView_RangeChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs) Handles MyBase.RangeChanged
        ' Ignores changes made by code, changes to the header row and multi-area ranges.
        If mInProgress Then Return
        If e.Range.Row = 0 Then Return

        If e.Range.AreaCount > 1 Then
            Return
        End If
        'Check empty lines
        mInProgress = True
        Dim FirstChanged As Integer = e.Range.Row
        Dim LastChanged As Integer = Utility.RangeLastRow(e.Range)

        ' Walks from the last changed row upward, so deleting a row does not shift rows that are
        ' still to be visited.
        For rowIdx As Integer = LastChanged To FirstChanged Step -1
            Dim obj As TreeTableItem = getObjectOnRow(rowIdx)
            If String.IsNullOrEmpty(obj.FamilyText) AndAlso String.IsNullOrEmpty(obj.FamilyValue) Then
                ' Rows with an ID already exist in the database, so their ID is queued for
                ' SaveAll; new rows with ID 0 are simply removed.
                If obj.RowID > 0 Then
                    If mDeletedItems Is Nothing Then mDeletedItems = New Generic.List(Of Long)
                    mDeletedItems.Add(obj.RowID)
                End If
                ws.ProtectContents = False
                ' A1 row numbers are one-based: rowIdx 4 gives "5:5".
                ws.Cells(String.Format("{0}:{0}", rowIdx + 1)).Delete()
                ws.Cells("A2").Activate()
                ws.ProtectContents = True
            Else
                ' Any changed row that is not blank is marked for SaveAll in column D.
                ws.Cells(rowIdx, 3).Formula = "1"
            End If
        Next

        ' Manage the display Reference
        Dim lastUsedRowIdx As Integer = ws.UsedRange.RowCount - 1
        ' The visible area is reset only when the last used row holds data, so that it again ends
        ' one row below that row.
        If lastUsedRowIdx > 0 Then
            Dim lastObject As TreeTableItem = getObjectOnRow(lastUsedRowIdx)
            If (Not String.IsNullOrEmpty(lastObject.FamilyText)) OrElse (Not String.IsNullOrEmpty(lastObject.FamilyValue)) Then
                SetDisplayReference()
            End If

        End If

        mInProgress = False
    End Sub

    Private Sub MyWorkbookView_ShowError(sender As Object, e As SpreadsheetGear.Windows.Forms.ShowErrorEventArgs) Handles MyBase.ShowError
        ' Marking the event as handled keeps SpreadsheetGear from showing its own error message.
        e.Handled = True
    End Sub

    Public Sub LoadTreeTable(TreeID As Integer)
        If _conMgr IsNot Nothing Then
            Dim rowCount As Integer
            Dim ColumnCount As Integer
            Dim totalCount As Integer
            Dim Criteria As String

            _treeID = TreeID
            Criteria = String.Format("FROM {0} {1}", Datasource.TableName, If(TreeID > -1, "WHERE TreeID = " & TreeID.ToString(), ""))

            ' A TreeID of -1 or less loads every row of the table. For TreeID 5 the command reads:
            ' SELECT COUNT(*) FROM TreeTable WHERE TreeID = 5;SELECT FamilyValue, FamilyText,
            ' RowID FROM TreeTable WHERE TreeID = 5 ORDER BY FamilyValue.
            Dim SqlCmdText As String = String.Format("SELECT COUNT(*) {0};SELECT {1} {0} ORDER BY {2}", Criteria, Datasource.Columns, Datasource.SortedColumnName, "ASC")

            '' Note: in order to avoid unnecessary instantiation creation,
            ''       the user of the current function can uses the rowcount and/or colcount
            ''       on the array to preset its own internal variables (eg. List).
            Dim data As Object(,) = Nothing
            Utility.GetValues(_conMgr, Datasource, SqlCmdText, "ASC", data, ColumnCount, rowCount, totalCount)
            ' Set before the inserts so the writes below are not handled by RangeChanged.
            mInProgress = True
            ' Rows are inserted from row 1, below the header.
            Utility.InsertNewRange(ws, 1, data)

            SetDisplayReference()

            ws.Cells(1, 0).Activate()
            ' Column B first holds the stored multi-language text. It is kept in column E, and B
            ' is replaced by the text for _langCode.
            For rowIdx As Integer = 1 To Utility.RangeLastRow(ws.UsedRange())
                Dim Family As String = CStr(ws.Cells(rowIdx, 1).Value)
                ws.Cells(rowIdx, 4).Value = Family
                ws.Cells(rowIdx, 1).Value = LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(Family, _langCode, False)
            Next
            InitializeHeader()
            mInProgress = False
        Else
            mInProgress = True

            SetDisplayReference()

            ws.Cells(1, 0).Activate()
            For rowIdx As Integer = 1 To Utility.RangeLastRow(ws.UsedRange())
                ' Without a database, the multi-language text is already in column E of the copied
                ' sheet, so only column B is rebuilt from it.
                Dim Family As String = CStr(ws.Cells(rowIdx, 4).Value)
                ws.Cells(rowIdx, 1).Value = LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(Family, _langCode, False)
            Next
            InitializeHeader()
            mInProgress = False
        End If
    End Sub

    Public Sub SaveAll()
        If _conMgr IsNot Nothing Then
            Using _conMgr
                _conMgr.OpenConnection()
                Using scope As TransactionScope = _conMgr.BeginTranScope()
                    ' After an import, every item of the tree is deleted first, and then all rows,
                    ' each marked by Import, are written again.
                    If mTreeTableImported Then
                        TreeTable.DeleteAllTreeItems(_conMgr, _treeID)
                        mTreeTableImported = False
                    ElseIf mDeletedItems IsNot Nothing Then
                        For Each id As Long In mDeletedItems
                            TreeTable.DeleteTreeItem(_conMgr, id)
                        Next
                        mDeletedItems.Clear()
                    End If
                    For rowIdx As Integer = 1 To ws.UsedRange.RowCount - 1
                        ' Only rows marked in column D are written: an existing row is deleted and
                        ' then saved again if it still has a family value.
                        If ws.Cells(rowIdx, 3).Formula = "1" Then
                            Dim TreeTableItem As TreeTableItem = getObjectOnRow(rowIdx)
                            If TreeTableItem.RowID > 0 Then
                                TreeTable.DeleteTreeItem(_conMgr, TreeTableItem.RowID)
                            End If
                            If Not String.IsNullOrEmpty(TreeTableItem.FamilyValue) Then
                                TreeTable.SetTreeItem(_conMgr, TreeTableItem)
                            End If
                        End If
                    Next
                    ' Complete is reached only if every step succeeded; otherwise leaving the
                    ' scope rolls the transaction back.
                    scope.Complete()
                End Using
            End Using
        Else
            mInProgress = True
            ' Without a database, saving only clears the modified marks.
            For rowIdx As Integer = 1 To ws.UsedRange.RowCount - 1
                If ws.Cells(rowIdx, 3).Formula = "1" Then
                    Dim TreeTableItem As TreeTableItem = Me.getObjectOnRow(rowIdx)
                    ws.Cells(rowIdx, 3).Formula = ""
                End If
            Next
            mInProgress = False
        End If
    End Sub

    Public Sub Export()
        Dim path As String = CommonUtility.GetQdvTempFileName("xls", "QDVTempFilesMain", "QDVtemp_", False)
        With DirectCast(ws.CopyBefore(Me.ActiveWorkbook.Worksheets(0)), SpreadsheetGear.IWorksheet)
            .ProtectContents = False
            ' Drops the ID, MODIFIED and multi-language columns, so the file holds only the family
            ' value and text.
            .Cells("C:E").Delete()
            .WindowInfo.DisplayHeadings = True
            ' Excel8 writes the Excel 97-2003 format, matching the xls extension. The copy is then
            ' deleted from this workbook, and the saved file is opened with its associated
            ' program.
            .SaveAs(path, SpreadsheetGear.FileFormat.Excel8)
            .Delete()
            Process.Start(path)
        End With
    End Sub

    Public Function GetExportWorkSheet() As SpreadsheetGear.IWorksheet
        Dim WB As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook()
        WB.WorkbookSet.BackgroundCalculation = False

        ' Same column cleanup as Export, but the copy goes into a new workbook and is returned
        ' instead of saved.
        Dim exportSheet As SpreadsheetGear.IWorksheet = DirectCast(ws.CopyBefore(WB.Worksheets(0)), SpreadsheetGear.IWorksheet)
        With exportSheet
            .ProtectContents = False
            .Cells("C:E").Delete()
            .WindowInfo.DisplayHeadings = True
        End With
        Return exportSheet
    End Function

    Public Sub Import(fileName As String)
        Try
            Me.mInProgress = True

            ws.ProtectContents = False
            ' Removes all data rows below the header; the range reaches one row past the used
            ' range.
            ws.Cells("2:" & CStr(ws.UsedRange.RowCount + 1)).Delete()
            Dim wb As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook(fileName, Globalization.CultureInfo.CurrentCulture)
            wb.WorkbookSet.BackgroundCalculation = False
            With wb.Worksheets(0)
                ' Only columns A and B are copied, from the second row down, from the file's first
                ' sheet.
                .Cells(1, 0, .UsedRange.RowCount, 1).Copy(ws.Cells(1, 0),
                                                          SpreadsheetGear.PasteType.AllUsingSourceTheme,
                                                          SpreadsheetGear.PasteOperation.None,
                                                          False, False)
            End With
            ' Imported rows get ID 0 and the modified mark, so SaveAll inserts each of them as a
            ' new item.
            ws.Cells(1, 2, Utility.RangeLastRow(ws.UsedRange), 2).Value = 0
            ws.Cells(1, 3, Utility.RangeLastRow(ws.UsedRange), 3).Formula = "1"
            mTreeTableImported = True

            SetDisplayReference()
        Finally
            Me.mInProgress = False
            ws.ProtectContents = True
        End Try
    End Sub

    Private Sub InitializeHeader()
        ws.ProtectContents = False
        ws.Cells("A1:D1").Interior.Color = Colors.Aqua
        ' Locks the header row; with protection on, this is the only read-only row.
        ws.Cells("1:1").Locked = True
        ws.Cells(C_HEADER_ROWIDX, 1).Value = My.Resources.EDITTREE_FAMILYTEXT
        ws.Cells(C_HEADER_ROWIDX, 2).Formula = "ID"
        ws.Cells(C_HEADER_ROWIDX, 3).Formula = "MODIFIED"
        ws.Cells("A:A").HorizontalAlignment = SpreadsheetGear.HAlign.Center
        Me.ActiveWorksheet.Cells(C_HEADER_ROWIDX, 0).EntireColumn.ColumnWidth = 25
        Me.ActiveWorksheet.Cells(C_HEADER_ROWIDX, 1).EntireColumn.ColumnWidth = 255

        Dim wsi As SpreadsheetGear.IWorksheetWindowInfo
        wsi = ws.WindowInfo

        ' Freezes the header row and column A, then scrolls back to the top-left.
        wsi.SplitRows = 1
        wsi.SplitColumns = 1
        wsi.FreezePanes = True
        wsi.ScrollRow = 0
        wsi.ScrollColumn = 0

        ws.ProtectContents = True
    End Sub

    ''' <summary>
    ''' Get the current tree table object according to the selected cell.
    ''' </summary>
    Private Function getCurrentObject() As TreeTableItem
        Return getObjectOnRow(Me.ActiveCell.Row)
    End Function

    ''' <param name="rowIdx">Give the row Index on the treeTable WorkSheet page. Not applied to a clIndexItemType Object</param>
    Private Function getObjectOnRow(rowIdx As Integer) As TreeTableItem
        ' Offsets in .Cells are relative to column A of the row: 0 is the value, 1 the text, 2 the
        ' ID and 4 the multi-language text.
        With ws.Cells(rowIdx, 0)
            Dim item As New TreeTableItem
            ' An empty ID cell becomes 0, which marks a row that is not yet in the database.
            item.RowID = CLng(Utility.GetDftValueIfNull(.Cells(0, 2).Value, "0"))
            item.FamilyValue = CStr(If(.Cells(0, 0).Value, ""))
            item.FamilyText = CStr(If(.Cells(0, 1).Value, ""))
            item.TreeID = Me._treeID
            ' Merges the current text for _langCode into the multi-language string from column E
            ' and writes the result back, so each call updates column E.
            item.ShownNameFull = LocaliseUserSettingsAPI.WriteLocalizedStringToMultiLanguage(item.FamilyText, CStr(If(.Cells(0, 4).Value, "")), _langCode, True)
            .Cells(0, 4).Value = item.ShownNameFull
            Return item
        End With
    End Function

    Private Sub SetDisplayReference()
        ' Shows columns A and B up to one row past the used range. With rows 0 to 9 used, RowCount
        ' 10 gives A1:B11, leaving an empty row where a new item can be typed.
        Me.DisplayReference = "A1:B" & CStr(ws.UsedRange.RowCount + 1)
    End Sub

End Class

''' <summary>
''' Pairs a column ID with a position; the one-argument constructor sets Position to 0.
''' </summary>
Public Structure VarInfo
    Public ColumnID As String
    Public Position As Integer

    Public Sub New(ColumnID As String)
        Me.ColumnID = ColumnID
        Me.Position = 0
    End Sub

    Public Sub New(ColumnID As String, Position As Integer)
        Me.ColumnID = ColumnID
        Me.Position = Position
    End Sub
End Structure
