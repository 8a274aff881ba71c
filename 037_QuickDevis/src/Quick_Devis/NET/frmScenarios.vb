' Turns a copy of the estimate's WBS workbook into a grid of editable scenario columns. A timer
' tick after construction reshapes the first worksheet into hidden helper columns 0 to 25, a
' locked block of WBS columns from 26 and 257 free columns, then MixBothWorkbooks merges in a
' previously saved scenario workbook. Each free column has a mode in row 0, a heading in row 1, a
' name in row 2 and data from row 3. Edits are deferred to timers that propagate formulas through
' the view's clScenariosCommandManager. Saving writes column metadata to a second sheet and stores
' the workbook in the estimate.
Imports SpreadsheetGear.Windows.Forms

Namespace Quick_Devis.NET
Public Class frmScenarios
    'Constantes liés à la view
    Dim formloaded As Boolean = False

    ''' <summary>
    ''' Zero-based index of the first data row. Row 0 holds the mode selectors, row 1 the headings,
    ''' and row 2 the scenario names and formula comments, so data starts at index 3 (displayed as
    ''' row 4).
    ''' </summary>
    Dim startingDataRow As Integer = 3 ' hard coded value in all scripts
    ''' <summary>
    ''' First free scenario column, equal to 26 plus the number of WBS columns: 31 with the default
    ''' five. MixBothWorkbooks, InsertWBSColumn, the WBS column delete and the layout reset all move
    ''' it, and every range over the free area is computed from it.
    ''' </summary>
    Dim startingFreeColumn As Integer = 31 'changing value
    ''' <summary>
    ''' Last free column, reset to startingFreeColumn + 256 each time the start moves (31 + 256 =
    ''' 287 by default), so the free area spans 257 columns and shifts with startingFreeColumn.
    ''' </summary>
    Dim endingFreeColumn = 287 'changing value
    ''' <summary>
    ''' Zero-based row of the column headings. The merge and unmerge commands only act on single-row
    ''' selections in this row.
    ''' </summary>
    Dim rowForTitles = 1 'If the columns are inserted in future versions, a methode will convert the HC "1" to the apropriate row

    'items in the clipboard
    Dim wholeColumnInBuffer As Boolean = False

    'Propagation d'une formule dans toute une colonne
    Dim theFormulaToPropagate As SpreadsheetGear.IRange = Nothing
    ''' <summary>
    ''' Set once the Anything warning has been shown, so TimerWarnOnAnything_Tick displays it only
    ''' the first time during the life of this form.
    ''' </summary>
    Dim warningAnythingShown As Boolean = False

    Dim theWorkbook As SpreadsheetGear.IWorkbook = Nothing 'The workbook created to represent the scenarios in Q-Devis
    Dim theEstimate As QDAPI.Estimate
    ''' <summary>
    ''' Cleared before each save attempt and set only when SaveToEstimate completes. Button1_Click
    ''' and CheckNeedToSave use it to learn whether the save went through.
    ''' </summary>
    Dim fileIsSaved As Boolean = True
    ''' <summary>
    ''' Scenario workbook previously stored in the estimate, or Nothing. MixBothWorkbooks reads its
    ''' first sheet for zoom and WBS headings and its second sheet for column metadata and figures,
    ''' then closes it.
    ''' </summary>
    Dim theWorkbookStored As SpreadsheetGear.IWorkbook = Nothing

    ''' <summary>
    ''' Every column that can be shown in the WBS block, keyed by mnemonic: the visible WBS fields
    ''' plus the four computed columns ISCHAPTER, ISOPTION, DEPTHLEVEL and ISTOTAL. It is filled
    ''' once in TimerStart_Tick and read by WriteToHeading, FeedColumn and InsertWBSColumn.
    ''' </summary>
    Dim listOfAvailableColumns As New Dictionary(Of String, headingOfColumns)

    ''' <summary>
    ''' The estimate's WBS workbook as captured in the constructor. Its first sheet supplies row
    ''' flags and condensed values, and its second sheet supplies expanded field values; this form
    ''' only reads from it.
    ''' </summary>
    Dim initialWBSWorkbook As SpreadsheetGear.IWorkbook = Nothing

    ''' <summary>
    ''' Set from the estimate's BranchesOnly editing option and handed to the command manager when
    ''' it is created.
    ''' </summary>
    Dim quantitiesMustBeOneInBranches As Boolean = False
    ''' <summary>
    ''' Edited range waiting for TimerSetValuesInBranches_Tick. CellEndEdit sets it, and the tick
    ''' clears it after use.
    ''' </summary>
    Dim rangeToSetValuesInBranches As SpreadsheetGear.IRange = Nothing

    ''' <summary>
    ''' Zero-based row, in the final layout, of the first row whose column 1 value is 1; 0 means
    ''' none was found. It is the model row from which Formula columns are copied down, and it is
    ''' saved as FIRSTMINUTEROW.
    ''' </summary>
    Dim firstRowWhichIsAMinute As Integer = 0

    ''' <summary>
    ''' Raised after a scenario has been applied to the quantity column with at least partial
    ''' success. Because it is public, code holding this form can read it.
    ''' </summary>
    Public someApplied As Boolean = False

    ''' <summary>
    ''' Forces the save prompt and the save button even when the workbook is not marked modified, as
    ''' after MixBothWorkbooks had to set rows aside. A successful save clears it, and so does
    ''' Button2.
    ''' </summary>
    Private _mustSaveAnyway As Boolean = False

    ''' <summary>
    ''' Stores the three workbooks and switches both workbook sets to manual calculation. This keeps
    ''' the heavy restructuring in TimerStart_Tick from recalculating after every step; calculation
    ''' is set back to automatic at the end of that tick.
    ''' </summary>
    Public Sub New(ByRef workbook As SpreadsheetGear.IWorkbook, ByRef estimate As QDAPI.Estimate, ByRef workBokStored As SpreadsheetGear.IWorkbook)
        MyBase.New()
        InitializeComponent()
        theWorkbook = workbook
        theWorkbook.WorkbookSet.BackgroundCalculation = False
        theWorkbook.WorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
        theEstimate = estimate
        theWorkbookStored = workBokStored
        If Not IsNothing(workBokStored) Then
            theWorkbookStored.WorkbookSet.BackgroundCalculation = False
            theWorkbookStored.WorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
        End If
        ' The estimate's current WBS workbook is captured now and used as the source of all WBS
        ' column values and formats.
        Me.initialWBSWorkbook = theEstimate.WBSWorkbook
        ' The save button and the open-as-file button stay disabled while the grid is built.
        ' Button3 is enabled at the end of TimerStart_Tick, and Button1 once there is something to
        ' save.
        Me.Button1.Enabled = False
        Me.Button3.Enabled = False
    End Sub

    ''' <summary>
    ''' Builds the whole view once; the timer disables itself first so the tick never repeats. Order
    ''' matters here. Columns are deleted and inserted before the free area is formatted, and the
    ''' command manager exists before MixBothWorkbooks remaps formulas. Protection and automatic
    ''' calculation come last.
    ''' </summary>
    Private Sub TimerStart_Tick(sender As Object, e As EventArgs) Handles TimerStart.Tick
        TimerStart.Enabled = False
        Me.Text = My.Resources.Resources.ScenariosManager
        'We create a scenario worksheet.
        Dim theWorkbook As SpreadsheetGear.IWorkbook = Me.theWorkbook
        ' Only the first worksheet is kept. Its second sheet is deleted below, and SaveToEstimate
        ' later recreates a second sheet for metadata.
        Dim theWorkSheet As SpreadsheetGear.IWorksheet = theWorkbook.Worksheets(0)

        'Patch: la colonne 0 hidden
        theWorkSheet.Range(0, 0, 0, 16383).EntireColumn.Hidden = False

        'Clearing  the useless columns
        theWorkSheet.Range(0, 0, theWorkSheet.UsedRange.RowCount - 1, 3).Copy(theWorkSheet.Range(0, 0, theWorkSheet.UsedRange.RowCount - 1, 3), SpreadsheetGear.PasteType.Values)
        ' The values-only copy of columns 0 to 3 onto themselves, just above, turns their formulas
        ' into constants before the second worksheet is deleted here.
        theWorkbook.Worksheets(1).Delete()
        'Experience: options management
        If theEstimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.BranchesOnly) Then
            ' The flag only travels to the command manager's constructor further down.
            quantitiesMustBeOneInBranches = True
        End If

        'Formulating the list of available columns
        Dim wbsFieldsRepository As QDAPI.WbsFieldsRepository = theEstimate.WbsFieldsRepository
        ' AdaptFieldsPositions runs before the fields are read, so the ColumnPosition values
        ' stored as colInExpanded below are those in effect after that call.
        wbsFieldsRepository.AdaptFieldsPositions(-1)

        ' Builds one entry per mnemonic. Multicolumn breakdown master fields and fields hidden in
        ' both estimate and progress are skipped, and the first field met with a given mnemonic
        ' wins.
        For Each wbsfield As QDAPI.WbsField In wbsFieldsRepository.GetAllFields
            If Not wbsfield.IsMulticolumnBreakdownMasterField Then
                If wbsfield.VisibleInEstimate Or wbsfield.VisibleInProgress Then
                    If Not listOfAvailableColumns.ContainsKey(wbsfield.Mnemonic) Then
                        Dim toptext As String = wbsFieldsRepository.EvaluateLocalizedFormula(wbsfield.FieldName)
                        ' Header texts are flattened to one line: line feeds become spaces,
                        ' carriage returns and commas are removed, and the result is trimmed. For
                        ' example, "Total" + vbCrLf + "cost" becomes "Total cost".
                        toptext = toptext.Trim.Replace(vbLf, " ").Replace(vbCr, "").Replace(",", "").Trim
                        Dim bottomtext As String = wbsFieldsRepository.EvaluateLocalizedFormula(wbsfield.SubHeader)
                        bottomtext = bottomtext.Trim.Replace(vbLf, " ").Replace(vbCr, "").Replace(",", "").Trim
                        Dim hoc As New headingOfColumns
                        ' Three layouts are possible. Equal non-empty texts give one merged
                        ' heading. Two different non-empty texts give a two-line heading listed as
                        ' "top / bottom {MNEMONIC}". Any other case keeps only the top text, so an
                        ' empty top with a non-empty bottom gives an empty heading and the list
                        ' text " {MNEMONIC}", which InsertWBSColumn leaves out.
                        If (toptext = bottomtext) AndAlso (toptext <> "") Then
                            hoc.isMergedVertically = True
                            hoc.toptext = toptext
                            hoc.bottomtext = ""
                            hoc.stringToDisplayInLists = toptext & " {" & wbsfield.Mnemonic & "}"
                        Else
                            If (toptext <> bottomtext) And (toptext <> "") And (bottomtext <> "") Then
                                hoc.isMergedVertically = False
                                hoc.toptext = toptext
                                hoc.bottomtext = bottomtext
                                hoc.stringToDisplayInLists = toptext & " / " & bottomtext & " {" & wbsfield.Mnemonic & "}"
                            Else
                                hoc.isMergedVertically = True
                                hoc.toptext = toptext
                                hoc.bottomtext = ""
                                hoc.stringToDisplayInLists = toptext & " {" & wbsfield.Mnemonic & "}"
                            End If
                        End If

                        ' Condensed fields take their values from a fixed column of the WBS
                        ' workbook's first sheet, chosen by mnemonic. A condensed mnemonic not
                        ' listed below keeps the structure default colInCondensed of 0.
                        If wbsfield.Kind = Ixdaza.CommonApi.WbsFieldKind.Condensed Then
                            hoc.isFromCondensed = True
                            Select Case (wbsfield.Mnemonic)
                                Case "WBS_Item"
                                    hoc.colInCondensed = 0
                                Case "WBS_Description"
                                    hoc.colInCondensed = 1
                                Case "WBS_Unit"
                                    hoc.colInCondensed = 2
                                Case "WBS_Quantity"
                                    hoc.colInCondensed = 3
                                Case "WBS_CostPerUnit"
                                    hoc.colInCondensed = 4
                                Case "WBS_CostTotal"
                                    hoc.colInCondensed = 5
                                Case "WBS_Incidence"
                                    hoc.colInCondensed = 6
                                Case "WBS_SellingPriceBeforeCoeffPerUnit"
                                    hoc.colInCondensed = 7
                                Case "WBS_SellingPriceBeforeCoeffTotal"
                                    hoc.colInCondensed = 8
                                Case "WBS_MarketCoeff1"
                                    hoc.colInCondensed = 9
                                Case "WBS_MarketCoeff2"
                                    hoc.colInCondensed = 10
                                Case "WBS_MarketCoeff3"
                                    hoc.colInCondensed = 11
                                Case "WBS_MarketCoeff4"
                                    hoc.colInCondensed = 12
                                Case "WBS_MarketCoeff5"
                                    hoc.colInCondensed = 13
                                Case "WBS_ResultingFactor"
                                    hoc.colInCondensed = 14
                                Case "WBS_SellingPricePerunit"
                                    hoc.colInCondensed = 15
                                Case "WBS_SellingPriceTotal"
                                    hoc.colInCondensed = 16
                                Case "WBS_Incidence2"
                                    hoc.colInCondensed = 17
                                Case "WBS_CalculatedSellingPricePerUnit"
                                    hoc.colInCondensed = 18
                                Case "WBS_CalculatedSellingPriceTotal"
                                    hoc.colInCondensed = 19
                            End Select
                            ' Number formats are rewritten for the estimate's separators, and only
                            ' the description column wraps.
                            hoc.numberFormat = Me.adaptToCulture(wbsfield.Formatting.DataFormatting.NumberFormat)
                            hoc.alignment = clBoq.ConvertInternalHAlignToSpreadsheetgear(wbsfield.Formatting.DataFormatting.HorizontalAlign)

                            Select Case (wbsfield.Mnemonic)
                                Case "WBS_Description"
                                    hoc.wordWrap = True
                                Case Else
                                    hoc.wordWrap = False
                            End Select
                        Else
                            ' Other fields are read from the second sheet at their ColumnPosition
                            ' and keep their own wrap setting.
                            hoc.isFromCondensed = False
                            hoc.numberFormat = Me.adaptToCulture(wbsfield.Formatting.DataFormatting.NumberFormat)
                            hoc.alignment = clBoq.ConvertInternalHAlignToSpreadsheetgear(wbsfield.Formatting.DataFormatting.HorizontalAlign)
                            hoc.wordWrap = wbsfield.Formatting.DataFormatting.WrapText
                        End If

                        hoc.uniqueID = wbsfield.Mnemonic
                        hoc.specialColumnID = ""
                        hoc.colWidth = wbsfield.Formatting.ColumnWidth
                        ' A width of 0 falls back to 10, the same width given to the computed
                        ' columns below.
                        If hoc.colWidth = 0 Then hoc.colWidth = 10
                        'concernent la "real view"
                        hoc.colInExpanded = wbsfield.Formatting.ColumnPosition
                        hoc.specialColumnID = ""
                        listOfAvailableColumns.Add(wbsfield.Mnemonic, hoc)
                    End If
                End If
            End If
        Next
        'Adding some items
        If Not listOfAvailableColumns.ContainsKey("ISCHAPTER") Then
            Dim hoc As New headingOfColumns
            hoc.colInExpanded = 0
            hoc.specialColumnID = "ISCHAPTER?"
            hoc.isMergedVertically = True
            hoc.toptext = My.Resources.Resources.IsChapter
            hoc.bottomtext = ""
            hoc.stringToDisplayInLists = hoc.toptext & " {ISCHAPTER}"
            hoc.colWidth = 10
            hoc.uniqueID = "ISCHAPTER"
            hoc.numberFormat = "@"
            hoc.alignment = SpreadsheetGear.HAlign.Center
            hoc.wordWrap = False
            listOfAvailableColumns.Add("ISCHAPTER", hoc)
        End If
        If Not listOfAvailableColumns.ContainsKey("ISOPTION") Then
            Dim hoc As New headingOfColumns
            hoc.colInExpanded = 0
            hoc.specialColumnID = "ISOPTION?"
            hoc.isMergedVertically = True
            hoc.toptext = "Is Option?"
            hoc.bottomtext = ""
            hoc.stringToDisplayInLists = hoc.toptext & " {ISOPTION}"
            hoc.colWidth = 10
            hoc.uniqueID = "ISOPTION"
            hoc.numberFormat = "@"
            hoc.alignment = SpreadsheetGear.HAlign.Center
            hoc.wordWrap = False
            listOfAvailableColumns.Add("ISOPTION", hoc)
        End If
        If Not listOfAvailableColumns.ContainsKey("DEPTHLEVEL") Then
            Dim hoc As New headingOfColumns
            hoc.colInExpanded = 0
            hoc.specialColumnID = "DEPTHLEVEL"
            hoc.isMergedVertically = True
            hoc.toptext = "Depth Level"
            hoc.bottomtext = ""
            hoc.stringToDisplayInLists = hoc.toptext & " {DEPTHLEVEL}"
            hoc.colWidth = 10
            hoc.uniqueID = "DEPTHLEVEL"
            hoc.numberFormat = "0"
            hoc.alignment = SpreadsheetGear.HAlign.Center
            hoc.wordWrap = False
            listOfAvailableColumns.Add("DEPTHLEVEL", hoc)
        End If
        If Not listOfAvailableColumns.ContainsKey("ISTOTAL") Then
            Dim hoc As New headingOfColumns
            hoc.colInExpanded = 0
            hoc.specialColumnID = "ISTOTAL?"
            hoc.isMergedVertically = True
            hoc.toptext = "Total Mode?"
            hoc.bottomtext = ""
            hoc.stringToDisplayInLists = hoc.toptext & " {ISTOTAL}"
            hoc.colWidth = 10
            hoc.uniqueID = "ISTOTAL"
            hoc.numberFormat = "@"
            hoc.alignment = SpreadsheetGear.HAlign.Center
            hoc.wordWrap = False
            listOfAvailableColumns.Add("ISTOTAL", hoc)
        End If

        'Clearing  the columns without structure etc
        'price per unit
        theWorkSheet.Range(0, 4, 0, 8).EntireColumn.Delete()

        ' After columns 4 to 8 are deleted, 26 blank columns are inserted at the front, so every
        ' remaining column moves right by 26. Columns 0 to 25 later become hidden helpers, and the
        ' WBS block starts at 26.
        theWorkSheet.Range(0, 0, 0, 25).EntireColumn.Insert()

        'Le reste est vide
        theWorkSheet.Range(0, 0, theWorkSheet.UsedRange.RowCount - 1, 0).NumberFormat = "@"
        ' Column 0 is formatted as text and column 1 as an integer before the five helper values
        ' are pasted in. The values-only paste keeps these destination formats.
        theWorkSheet.Range(0, 1, theWorkSheet.UsedRange.RowCount - 1, 1).NumberFormat = "0"
        'coller les 5 champs
        theWorkSheet.Range(0, 241, theWorkSheet.UsedRange.RowCount - 1, 245).Copy(theWorkSheet.Range(0, 0, theWorkSheet.UsedRange.RowCount - 1, 4), SpreadsheetGear.PasteType.Values)

        ' Everything from column 30 to the right is removed, leaving the helper block 0 to 25 and
        ' columns 26 to 29.
        theWorkSheet.Range(0, 30, 0, theWorkSheet.UsedRange.ColumnCount - 1).EntireColumn.Delete()

        theWorkSheet.Range(0, 0, 0, 25).EntireColumn.Hidden = True

        ' Column 29 is duplicated into column 30. After the column insert at 26 further down, this
        ' copy sits at 31, the first free column, whose contents are then cleared and whose
        ' formats are replicated across the free area.
        theWorkSheet.Range(0, 29, theWorkSheet.UsedRange.RowCount - 1, 29).Copy(theWorkSheet.Range(0, 30, theWorkSheet.UsedRange.RowCount - 1, 30))

        'Clenup WBS in accordance with appropriate reorganized positions
        theWorkSheet.WindowInfo.FreezePanes = False
        ' A row is added at the top, rows 0 to 2 are unmerged across the used width, and then the
        ' old row 2 is deleted. This leaves two unmerged heading rows above the data.
        theWorkSheet.Range(0, 0, 0, 0).EntireRow.Insert()
        theWorkSheet.Range(0, 0, 2, theWorkSheet.UsedRange.ColumnCount - 1).UnMerge()
        theWorkSheet.Range(2, 0, 2, 0).EntireRow.Delete()
        ' A new column at 26 takes a copy of its right neighbour and becomes the fifth WBS slot.
        ' It is titled IsABranch here; WriteToHeading later rewrites its heading as ISCHAPTER.
        theWorkSheet.Range(0, 26, 0, 26).EntireColumn.Insert()
        theWorkSheet.Range(0, 27, 0, 27).EntireColumn.Copy(theWorkSheet.Range(0, 26, 0, 26).EntireColumn)
        theWorkSheet.Cells(1, 26).Value = My.Resources.Resources.IsABranch
        theWorkSheet.Range(0, 26, 0, 26).EntireColumn.ColumnWidth = 7
        theWorkSheet.Range(0, 26, 0, 26).EntireColumn.HorizontalAlignment = SpreadsheetGear.HAlign.Center

        'IsChapter
        'Design a "free done" zone
        theWorkSheet.Range(0, startingFreeColumn, 1, startingFreeColumn).Borders(SpreadsheetGear.BordersIndex.EdgeTop).LineStyle = SpreadsheetGear.LineStyle.None
        theWorkSheet.Range(0, startingFreeColumn, 1, startingFreeColumn).Borders(SpreadsheetGear.BordersIndex.EdgeLeft).LineStyle = SpreadsheetGear.LineStyle.None
        theWorkSheet.Range(0, startingFreeColumn, 1, startingFreeColumn).Borders(SpreadsheetGear.BordersIndex.EdgeRight).LineStyle = SpreadsheetGear.LineStyle.None
        ' The first free column gets a light green fill down all used rows, and its rows 0 and 1
        ' are painted yellow. This single column is the template copied to the 256 columns on its
        ' right.
        theWorkSheet.Range(0, startingFreeColumn, theWorkSheet.UsedRange.RowCount - 1, startingFreeColumn).Interior.Color = SpreadsheetGear.Color.FromArgb(210, 255, 210)
        'The four selectors
        theWorkSheet.Range(0, startingFreeColumn, 1, startingFreeColumn).Interior.Color = SpreadsheetGear.Colors.Yellow
        theWorkSheet.Range(0, startingFreeColumn, 1, startingFreeColumn).Font.Bold = False
        'clearing and copying
        theWorkSheet.Range(0, startingFreeColumn, theWorkSheet.UsedRange.RowCount - 1, startingFreeColumn).ClearContents()
        ' Replicates the cleared template column to columns startingFreeColumn + 1 through
        ' startingFreeColumn + 256, that is 32 to 287 by default, which matches endingFreeColumn.
        theWorkSheet.Range(0, startingFreeColumn, theWorkSheet.UsedRange.RowCount - 1, startingFreeColumn).Copy(theWorkSheet.Range(0, startingFreeColumn + 1, theWorkSheet.UsedRange.RowCount - 1, startingFreeColumn + 1 + 255))

        ' Every used cell is locked first and only the free block is unlocked afterwards. The
        ' hidden and WBS columns therefore stay read-only once the sheet is protected.
        theWorkSheet.UsedRange.Cells.Locked = True

        theWorkSheet.WindowInfo.SplitRows = 0

        theWorkSheet.Range(0, startingFreeColumn, theWorkSheet.UsedRange.RowCount - 1, startingFreeColumn + 1 + 255).Cells.Locked = False
        ' Dash-dot-dot light grey separators are drawn between data rows across the hidden, WBS
        ' and free columns.
        theWorkSheet.Range(2, 0, theWorkSheet.UsedRange.RowCount - 1, startingFreeColumn + 1 + 255).Borders(SpreadsheetGear.BordersIndex.InsideHorizontal).LineStyle = SpreadsheetGear.LineStyle.DashDotDot
        theWorkSheet.Range(2, 0, theWorkSheet.UsedRange.RowCount - 1, startingFreeColumn + 1 + 255).Borders(SpreadsheetGear.BordersIndex.InsideHorizontal).Color = SpreadsheetGear.Colors.LightGray

        ' Rows whose column 1 value is not 1 get a darker green in the free area, while rows with
        ' 1 keep the lighter template fill and the first of them is remembered. The r + 1
        ' anticipates the row inserted at index 2 just after this loop: a match at r = 5 is stored
        ' as 6, its index after the insert.
        For r = 2 To theWorkSheet.UsedRange.RowCount - 1
            If CDbl(theWorkSheet.Cells(r, 1).Value) <> 1 Then
                theWorkSheet.Range(r, startingFreeColumn, r, theWorkSheet.UsedRange.ColumnCount - 1).Interior.Color = SpreadsheetGear.Color.FromArgb(170, 255, 170)
            Else
                If Me.firstRowWhichIsAMinute = 0 Then
                    Me.firstRowWhichIsAMinute = r + 1
                End If
            End If
        Next

        'inserting a row - for the titles
        theWorkSheet.Range(2, 0, 2, 16383).Insert(SpreadsheetGear.InsertShiftDirection.Down)

        ''Adding the validation zone
        'Validation as a list of values
        theWorkSheet.Cells(0, startingFreeColumn).Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.None, My.Resources.Resources.Values & QDAPI.Common.ListSeparator & My.Resources.Resources.Formula & QDAPI.Common.ListSeparator & My.Resources.Resources.Anything, "")
        ' Every free column starts in Values mode, shown as the localized word. Modes are always
        ' compared as this localized text elsewhere, and SaveToEstimate translates them to
        ' FORMULA, ANYTHING or VALUES.
        theWorkSheet.Cells(0, startingFreeColumn).Value = My.Resources.Resources.Values
        theWorkSheet.Cells(0, startingFreeColumn).Font.Color = SpreadsheetGear.Colors.Gray
        theWorkSheet.Cells(0, startingFreeColumn).Font.Bold = False
        theWorkSheet.Cells(0, startingFreeColumn).Font.Size = 8
        theWorkSheet.Cells(0, startingFreeColumn).HorizontalAlignment = SpreadsheetGear.HAlign.Center
        'Copy and paste everywhere
        theWorkSheet.Cells(0, startingFreeColumn).Copy(theWorkSheet.Range(0, startingFreeColumn + 1, 0, endingFreeColumn))

        'add a forbidden column
        theWorkSheet.Cells(0, 26).Value = My.Resources.Resources.TheWBS
        ' Row 0 of each WBS column holds the localized TheWBS marker. MixBothWorkbooks,
        ' SaveToEstimate and the layout reset count WBS columns by finding this text in row 0 from
        ' column 26 on, so only WBS columns may carry it.
        theWorkSheet.Cells(0, 26).Font.Color = SpreadsheetGear.Colors.Gray
        theWorkSheet.Cells(0, 26).Font.Bold = False
        theWorkSheet.Cells(0, 26).Font.Size = 8
        theWorkSheet.Cells(0, 26).HorizontalAlignment = SpreadsheetGear.HAlign.Center
        theWorkSheet.Cells(0, 26).Locked = True
        theWorkSheet.Cells(0, 26).Copy(theWorkSheet.Range(0, 27, 0, startingFreeColumn - 1))
        theWorkSheet.Range(0, 26, 0, endingFreeColumn).Borders(SpreadsheetGear.BordersIndex.EdgeLeft).LineStyle = SpreadsheetGear.LineStyle.None
        theWorkSheet.Range(0, 26, 0, endingFreeColumn).Borders(SpreadsheetGear.BordersIndex.EdgeRight).LineStyle = SpreadsheetGear.LineStyle.None
        theWorkSheet.Range(0, 26, 0, endingFreeColumn).Borders(SpreadsheetGear.BordersIndex.InsideVertical).LineStyle = SpreadsheetGear.LineStyle.None
        ''
        Dim c As Integer

        ' Fills the five default WBS columns: 26 ISCHAPTER, 27 item, 28 description, 29 unit and
        ' 30 quantity. Only ISCHAPTER and the quantity are fed with values here; the other three
        ' keep the data the reshaping left in them.
        For c = 26 To startingFreeColumn - 1
            Select Case c
                Case 26
                    WriteToHeading("ISCHAPTER", c, True)
                Case 27
                    WriteToHeading("WBS_Item", c, False)
                Case 28
                    WriteToHeading("WBS_Description", c, False)
                Case 29
                    WriteToHeading("WBS_Unit", c, False)
                Case 30
                    WriteToHeading("WBS_Quantity", c, True)
            End Select
        Next

        theWorkSheet.Range(0, 26, 0, endingFreeColumn).Interior.Color = SpreadsheetGear.Colors.LightGoldenrodYellow


        'splitting - small fix for times when the panes were extended to more than one column
        theWorkSheet.WindowInfo.SplitRows = 3
        ' SplitColumns is kept equal to startingFreeColumn - 26 throughout this form, here 31 - 26
        ' = 5, the number of WBS columns. The panes are unfrozen before the split is changed and
        ' frozen again afterwards.
        theWorkSheet.WindowInfo.SplitColumns = 5
        theWorkSheet.WindowInfo.FreezePanes = True

        'Se calcular a altura da primeira linha
        theWorkSheet.Range(0, 0, 3, 0).EntireRow.AutoFit()

        'Let's now associate theWorkbook to the view
        WorkbookView1.ActiveWorkbook = theWorkbook

        'Let's split the windows
        WorkbookView1.DisplayReference = "AA1:KB" & (theWorkSheet.UsedRange.RowCount - 1).ToString
        ' AA3 is the first WBS column on row index 2.
        WorkbookView1.ActiveWorksheet.Range("AA3").Select()

        'Init outlines
        WorkbookView1.ActiveWorksheet.Outline.SummaryColumn = SpreadsheetGear.SummaryColumn.Left
        ' The row outline shows up to 8 levels and the column outline level 1. Summary columns sit
        ' left of their group, which matches CreateAllHeadingGroups grouping the columns after the
        ' first column of a merged heading.
        WorkbookView1.ActiveWorksheet.Outline.ShowLevels(8, 1)
        WorkbookView1.ActiveWorksheetWindowInfo.DisplayOutline = True

        'Creating the commandmanager
        Dim commandManagerForScenarios As New clScenariosCommandManager(WorkbookView1.ActiveWorkbookSet, TimerWarnOnAnything, WorkbookView1.ActiveWorksheet, WorkbookView1, rowForTitles, startingDataRow, quantitiesMustBeOneInBranches, firstRowWhichIsAMinute)
        WorkbookView1.ActiveWorkbookWindowInfo.DisplayWorkbookTabs = False
        ' Runs while the sheet is still unprotected, since protection is only applied further
        ' down. It may move startingFreeColumn and endingFreeColumn, so the lock and unlock ranges
        ' that follow use the updated values.
        MixBothWorkbooks()
        'locking the upper right area
        theWorkSheet.Range(0, 26, theWorkSheet.UsedRange.RowCount - 1, startingFreeColumn - 1).Locked = True

        'Set values to 1 in everything
        CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).SetValuesTo1InAllBranchesButOptions(startingFreeColumn, endingFreeColumn)

        'Adding code to unlock only in selected ranges
        theWorkSheet.Range(startingDataRow, startingFreeColumn, theWorkSheet.UsedRange.RowCount - 1, endingFreeColumn).Locked = False
        ' General replaces the number formats in the free data area, including any that came in
        ' with stored figures.
        theWorkSheet.Range(startingDataRow, startingFreeColumn, theWorkSheet.UsedRange.RowCount - 1, endingFreeColumn).NumberFormat = "General"
        ' Protection is only applied now. The structural menu actions below unprotect the sheet
        ' around their changes and protect it again afterwards.
        theWorkSheet.Protect("")

        AdaptContextMenu()
        WorkbookView1.ActiveWorksheet.Range("AA3").Select()

        ' Calculation returns to automatic, and one full recalculation runs once everything is in
        ' place. IsModified is then cleared, so building the view does not count as a change.
        theWorkbook.WorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
        theWorkbook.WorkbookSet.CalculateFull()
        formloaded = True
        Me.WorkbookView1.ActiveWorkbook.IsModified = False
        Me.Button3.Enabled = True
        ' With the Contexts option on, the view still opens, but the user is warned.
        If theEstimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.Contexts) Then
            Call MsgBox(String.Format(My.Resources.Resources.ScenariosWontWorkInThisContext, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.CannotUseScenariosInThisContext)
        End If
    End Sub

    ''' <summary>
    ''' Rewrites a format written with "," thousands and "." decimals into the estimate's
    ''' separators. Commas are replaced first. For example, with a space as thousands separator and
    ''' a comma as decimal separator, "#,##0.00" becomes "# ##0.00" and then "# ##0,00".
    ''' </summary>
    Private Function adaptToCulture(ByVal numberFormat As String) As String
        Return numberFormat.Replace(",", QDAPI.Common.ThousandSeparator).Replace(".", QDAPI.Common.DecimalSeparator)
    End Function


    ''' <summary>
    ''' Resets one WBS column's heading: it copies the formats of the WBS workbook's two heading
    ''' cells, clears rows 1 and 2 and the row-0 comment, then writes the texts for the mnemonic.
    ''' The row-0 comment "text {MNEMONIC}" is the column's only record of its field. SaveToEstimate
    ''' parses the mnemonic from it, and the scenario apply looks for "{WBS_Quantity}". An unknown
    ''' mnemonic gets the ColumnIsMissing comment.
    ''' </summary>
    Private Sub WriteToHeading(ByVal mnemonicInDictionary As String, ByVal positionOfColumn As Integer, ByVal fillColumn As Boolean)
        '
        'Getting the default WBS
        Me.initialWBSWorkbook.Worksheets(0).Range(0, 0, 1, 0).Copy(Me.theWorkbook.Worksheets(0).Range(1, positionOfColumn, 2, positionOfColumn), SpreadsheetGear.PasteType.Formats)
        'Deleting comments
        Me.theWorkbook.Worksheets(0).Range(1, positionOfColumn, 2, positionOfColumn).UnMerge()
        ' Both heading cells are emptied before writing, so a merged heading leaves no old bottom
        ' text behind.
        Me.theWorkbook.Worksheets(0).Cells(1, positionOfColumn).Value = ""
        Me.theWorkbook.Worksheets(0).Cells(2, positionOfColumn).Value = ""
        Me.theWorkbook.Worksheets(0).Cells(0, positionOfColumn).ClearComments()

        'write values
        If Me.listOfAvailableColumns.ContainsKey(mnemonicInDictionary) Then
            ' Merged headings span rows 1 and 2 and show the top text; otherwise the top and
            ' bottom texts go to rows 1 and 2 separately.
            If Me.listOfAvailableColumns.Item(mnemonicInDictionary).isMergedVertically Then
                Me.theWorkbook.Worksheets(0).Range(1, positionOfColumn, 2, positionOfColumn).Merge()
                Me.theWorkbook.Worksheets(0).Cells(1, positionOfColumn).Value = Me.listOfAvailableColumns.Item(mnemonicInDictionary).toptext
            Else
                Me.theWorkbook.Worksheets(0).Cells(1, positionOfColumn).Value = Me.listOfAvailableColumns.Item(mnemonicInDictionary).toptext
                Me.theWorkbook.Worksheets(0).Cells(2, positionOfColumn).Value = Me.listOfAvailableColumns.Item(mnemonicInDictionary).bottomtext
            End If
            'Adding a comment: It is the definition of the column
            Me.theWorkbook.Worksheets(0).Cells(0, positionOfColumn).AddComment(Me.listOfAvailableColumns.Item(mnemonicInDictionary).stringToDisplayInLists)
            ' The column width follows the definition, which is 10 when the field had no width.
            Me.theWorkbook.Worksheets(0).Cells(0, positionOfColumn).EntireColumn.ColumnWidth = Me.listOfAvailableColumns.Item(mnemonicInDictionary).colWidth
        Else
            Me.theWorkbook.Worksheets(0).Cells(0, positionOfColumn).AddComment(My.Resources.Resources.ColumnIsMissing)
        End If
        'Colors and others
        Me.theWorkbook.Worksheets(0).Cells(0, positionOfColumn).Interior.Color = SpreadsheetGear.Colors.LightGoldenrodYellow
        ' Stamping row 0 with the TheWBS marker is what makes this column count as a WBS column
        ' for the counting code.
        Me.theWorkbook.Worksheets(0).Cells(0, positionOfColumn).Value = My.Resources.Resources.TheWBS
        Me.theWorkbook.Worksheets(0).Cells(0, positionOfColumn).Font.Color = SpreadsheetGear.Colors.Gray
        Me.theWorkbook.Worksheets(0).Cells(0, positionOfColumn).Font.Bold = False
        Me.theWorkbook.Worksheets(0).Cells(0, positionOfColumn).Font.Size = 8
        Me.theWorkbook.Worksheets(0).Cells(0, positionOfColumn).HorizontalAlignment = SpreadsheetGear.HAlign.Center
        ' Only row 0 is locked here; callers relock the rest of the WBS block after their own
        ' changes.
        Me.theWorkbook.Worksheets(0).Cells(0, positionOfColumn).Locked = True
        If fillColumn Then
            Me.FeedColumn(mnemonicInDictionary, positionOfColumn)
        End If
    End Sub

    ''' <summary>
    ''' Copies one field's values from the initial WBS workbook into a WBS column. Source rows start
    ''' at index 2 and map to r - 2 + startingDataRow, so source row 2 lands on row 3. Only source
    ''' rows whose column 220 text is exactly 24 characters long are written; other target rows keep
    ''' their content. The field's number format, alignment and wrap are then applied to the whole
    ''' data range.
    ''' </summary>
    Private Sub FeedColumn(ByVal mnemonicInDictionary As String, ByVal positionOfColumn As Integer)
        If Me.listOfAvailableColumns.ContainsKey(mnemonicInDictionary) Then
            Dim theHeadingOfColumn As headingOfColumns = Me.listOfAvailableColumns.Item(mnemonicInDictionary)
            If theHeadingOfColumn.specialColumnID <> "" Then
                Select Case theHeadingOfColumn.specialColumnID
                    Case "ISCHAPTER?"
                        For r = 2 To Me.initialWBSWorkbook.Worksheets(0).UsedRange.RowCount - 1
                            If Me.initialWBSWorkbook.Worksheets(0).Cells(r, 220).Text.Length = 24 Then

                                ' A column 221 value of 1 is shown as N, and any other value as Y.
                                If Me.initialWBSWorkbook.Worksheets(0).Cells(r, 221).Value = 1 Then
                                    Me.theWorkbook.Worksheets(0).Cells(r - 2 + Me.startingDataRow, positionOfColumn).Value = "N"
                                Else
                                    Me.theWorkbook.Worksheets(0).Cells(r - 2 + Me.startingDataRow, positionOfColumn).Value = "Y"
                                End If
                            End If
                        Next
                    Case "ISOPTION?"
                        For r = 2 To Me.initialWBSWorkbook.Worksheets(0).UsedRange.RowCount - 1
                            If Me.initialWBSWorkbook.Worksheets(0).Cells(r, 220).Text.Length = 24 Then
                                ' For column 224, 1 gives Y, 2 gives Inherited and anything else
                                ' gives N.
                                If Me.initialWBSWorkbook.Worksheets(0).Cells(r, 224).Value = 1 Then
                                    Me.theWorkbook.Worksheets(0).Cells(r - 2 + Me.startingDataRow, positionOfColumn).Value = "Y"
                                ElseIf Me.initialWBSWorkbook.Worksheets(0).Cells(r, 224).Value = 2 Then
                                    Me.theWorkbook.Worksheets(0).Cells(r - 2 + Me.startingDataRow, positionOfColumn).Value = "Inherited"
                                Else
                                    Me.theWorkbook.Worksheets(0).Cells(r - 2 + Me.startingDataRow, positionOfColumn).Value = "N"
                                End If
                            End If
                        Next
                    Case "DEPTHLEVEL"
                        For r = 2 To Me.initialWBSWorkbook.Worksheets(0).UsedRange.RowCount - 1
                            If Me.initialWBSWorkbook.Worksheets(0).Cells(r, 220).Text.Length = 24 Then
                                ' The value in column 222 is copied unchanged.
                                Me.theWorkbook.Worksheets(0).Cells(r - 2 + Me.startingDataRow, positionOfColumn).Value = Me.initialWBSWorkbook.Worksheets(0).Cells(r, 222).Value
                            End If
                        Next
                    Case "ISTOTAL?"
                        For r = 2 To Me.initialWBSWorkbook.Worksheets(0).UsedRange.RowCount - 1
                            If Me.initialWBSWorkbook.Worksheets(0).Cells(r, 220).Text.Length = 24 Then
                                ' A column 223 value of 1 gives Y, otherwise N.
                                If Me.initialWBSWorkbook.Worksheets(0).Cells(r, 223).Value = 1 Then
                                    Me.theWorkbook.Worksheets(0).Cells(r - 2 + Me.startingDataRow, positionOfColumn).Value = "Y"
                                Else
                                    Me.theWorkbook.Worksheets(0).Cells(r - 2 + Me.startingDataRow, positionOfColumn).Value = "N"
                                End If

                            End If
                        Next
                End Select
            Else
                If theHeadingOfColumn.isFromCondensed Then
                    For r = 2 To Me.initialWBSWorkbook.Worksheets(0).UsedRange.RowCount - 1
                        If Me.initialWBSWorkbook.Worksheets(0).Cells(r, 220).Text.Length = 24 Then
                            ' Condensed fields come from the first sheet at the colInCondensed
                            ' chosen in TimerStart_Tick; for example, WBS_Unit reads column 2.
                            Me.theWorkbook.Worksheets(0).Cells(r - 2 + Me.startingDataRow, positionOfColumn).Value = Me.initialWBSWorkbook.Worksheets(0).Cells(r, theHeadingOfColumn.colInCondensed).Value
                        End If
                    Next
                Else
                    For r = 2 To Me.initialWBSWorkbook.Worksheets(0).UsedRange.RowCount - 1
                        If Me.initialWBSWorkbook.Worksheets(0).Cells(r, 220).Text.Length = 24 Then
                            ' Expanded fields come from the second sheet. Columns 226 and 228 hold
                            ' one-based row numbers, hence the -1: a value of 8 in column 226
                            ' reads row index 7.
                            Dim oldRowInBranch As Integer = Me.initialWBSWorkbook.Worksheets(0).Cells(r, 226).Value - 1
                            Dim newBranchPointerRow As Integer = Me.initialWBSWorkbook.Worksheets(0).Cells(r, 228).Value - 1
                            ' The row from column 226 is used when column 221 is 1 or when column
                            ' 228 yields no row (0 or less after the -1). Otherwise the row from
                            ' column 228 is preferred, falling back to the 226 row when that
                            ' cell's text is blank.
                            If CInt(Me.initialWBSWorkbook.Worksheets(0).Cells(r, 221).Value) = 1 OrElse newBranchPointerRow <= 0 Then
                                Me.theWorkbook.Worksheets(0).Cells(r - 2 + Me.startingDataRow, positionOfColumn).Value = Me.initialWBSWorkbook.Worksheets(1).Cells(oldRowInBranch, theHeadingOfColumn.colInExpanded).Value
                            Else
                                If Me.initialWBSWorkbook.Worksheets(1).Cells(newBranchPointerRow, theHeadingOfColumn.colInExpanded).Text.Trim <> "" Then
                                    Me.theWorkbook.Worksheets(0).Cells(r - 2 + Me.startingDataRow, positionOfColumn).Value = Me.initialWBSWorkbook.Worksheets(1).Cells(newBranchPointerRow, theHeadingOfColumn.colInExpanded).Value
                                Else
                                    Me.theWorkbook.Worksheets(0).Cells(r - 2 + Me.startingDataRow, positionOfColumn).Value = Me.initialWBSWorkbook.Worksheets(1).Cells(oldRowInBranch, theHeadingOfColumn.colInExpanded).Value
                                End If
                            End If
                        End If
                    Next
                End If
            End If
            'copy format of cells immediately
            Me.theWorkbook.Worksheets(0).Range(Me.startingDataRow, positionOfColumn, Me.theWorkbook.Worksheets(0).UsedRange.RowCount - 1, positionOfColumn).NumberFormat = theHeadingOfColumn.numberFormat
            Me.theWorkbook.Worksheets(0).Range(Me.startingDataRow, positionOfColumn, Me.theWorkbook.Worksheets(0).UsedRange.RowCount - 1, positionOfColumn).HorizontalAlignment = theHeadingOfColumn.alignment
            Me.theWorkbook.Worksheets(0).Range(Me.startingDataRow, positionOfColumn, Me.theWorkbook.Worksheets(0).UsedRange.RowCount - 1, positionOfColumn).WrapText = theHeadingOfColumn.wordWrap
        Else
            ' With no definition for the mnemonic, the column's data rows are emptied, so no stale
            ' values remain under a ColumnIsMissing heading.
            Me.theWorkbook.Worksheets(0).Cells(Me.startingDataRow, positionOfColumn, Me.theWorkbook.Worksheets(0).UsedRange.RowCount - 1, positionOfColumn).ClearContents()
        End If


    End Sub

    ''' <summary>
    ''' Restores a previously saved scenario workbook over the freshly built grid, and does nothing
    ''' when none was passed. It first sizes the WBS block to the stored number of WBS columns,
    ''' which moves startingFreeColumn and endingFreeColumn. It then rebuilds the WBS headings from
    ''' the stored WBS_SHEET list and restores each free column's mode, headings and figures.
    ''' Figures are copied row for row when the layout matches and otherwise matched by column 0
    ''' text; formulas are then propagated and comments refreshed.
    ''' </summary>
    Private Sub MixBothWorkbooks()
        'MerBoth Workbook Together

        If Not IsNothing(Me.theWorkbookStored) Then
            ' Copying the Zoom
            Dim worksheet As SpreadsheetGear.IWorksheet = Me.theWorkbook.Worksheets(0)
            Dim worksheetStored As SpreadsheetGear.IWorksheet = Me.theWorkbookStored.Worksheets(0)
            ' The stored zoom, clamped to 10 to 400 per cent, is mapped piecewise onto the 0 to
            ' 100 slider: 10–100 onto 0–50 and 100–400 onto 50–100. For example, 100 gives 50, and
            ' 250 gives (250 - 100) × 50 / 300 + 50 = 75. ZoomSlider_ValueChanged applies the
            ' inverse, while the sheet and label keep the unclamped stored value.
            Dim zoom As Double = worksheetStored.WindowInfo.Zoom
            Dim ZoomSave As Double = zoom
            worksheet.WindowInfo.Zoom = zoom
            If zoom < 10 Then zoom = 10
            If zoom > 400 Then zoom = 400
            If zoom <= 100 Then
                zoom = (zoom - 10) * (50 / 90)
            Else
                zoom = (zoom - 100) * (50 / 300) + 50
            End If
            If zoom < 0 Then zoom = 0
            If zoom > 100 Then zoom = 100
            Me.ZoomSliderScenarios.Value = zoom

            Me.Label1.Text = Format(ZoomSave, "0") + "%"

            'determining the positions of the pivot columns in both sheets
            Dim pivotColumnLast As Integer = 0
            ' WBS columns are counted by the TheWBS marker in row 0 from column 26 on: in the
            ' stored sheet here, and in the current sheet just below.
            For c = 26 To worksheetStored.UsedRange.ColumnCount - 1
                If worksheetStored.Cells(0, c).Text = My.Resources.Resources.TheWBS Then
                    pivotColumnLast = pivotColumnLast + 1
                End If
            Next

            Dim pivotColumnCurrent As Integer = 0
            Dim pivotColumnPositions As New List(Of Integer)
            For c = 26 To worksheet.UsedRange.ColumnCount - 1
                If worksheet.Cells(0, c).Text = My.Resources.Resources.TheWBS Then
                    pivotColumnCurrent = pivotColumnCurrent + 1
                End If
            Next

            ' Columns are inserted or deleted at 26 so both sheets have the same count. For
            ' example, 7 stored against 5 current inserts two columns at 26 and 27, after which
            ' startingFreeColumn becomes 26 + 7 = 33.
            If pivotColumnLast > pivotColumnCurrent Then
                worksheet.Range(0, 26, 0, 26 + (pivotColumnLast - pivotColumnCurrent) - 1).EntireColumn.Insert()
            ElseIf pivotColumnLast < pivotColumnCurrent Then
                worksheet.Range(0, 26, 0, 26 + (pivotColumnCurrent - pivotColumnLast) - 1).EntireColumn.Delete()
            Else
                'columns are equal
            End If

            Me.startingFreeColumn = 26 + pivotColumnLast 'It is the current count in the stores workbook
            ' The WBS block is locked with the new boundary.
            Me.theWorkbook.Worksheets(0).Range(0, 26, Me.theWorkbook.Worksheets(0).UsedRange.RowCount - 1, startingFreeColumn - 1).Locked = True

            'Pasting in the sure area - WBS
            worksheetStored.Range(1, 26, 2, startingFreeColumn - 1).Copy(worksheet.Range(1, 26, 2, startingFreeColumn - 1), SpreadsheetGear.PasteType.Formats)
            worksheetStored.Range(1, 26, 2, startingFreeColumn - 1).Copy(worksheet.Range(1, 26, 2, startingFreeColumn - 1), SpreadsheetGear.PasteType.Values)
            'Setting the VALUES/FORMULA signals
            Dim theStoredWorkbook As SpreadsheetGear.IWorkbook = Me.theWorkbookStored
            Dim theStoredSheet As SpreadsheetGear.IWorksheet = theStoredWorkbook.Worksheets(1)

            ' Restores the mode of each of the 257 free columns from column 3 of the stored second
            ' sheet. The row index is the column's offset from startingFreeColumn, as written by
            ' SaveToEstimate. FORMULA and ANYTHING map to the localized words; any other text,
            ' including an empty cell, maps to Values.
            For c = startingFreeColumn To startingFreeColumn + 256
                Select Case theStoredSheet.Cells(c - startingFreeColumn, 3).Text
                    Case "FORMULA"
                        worksheet.Cells(0, c).Value = My.Resources.Resources.Formula
                    Case "ANYTHING"
                        worksheet.Cells(0, c).Value = My.Resources.Resources.Anything
                    Case Else 'VALUES
                        worksheet.Cells(0, c).Value = My.Resources.Resources.Values
                End Select
            Next

            'Deleting all old data
            Me.initialWBSWorkbook.Worksheets(0).Range(2, 0, Me.initialWBSWorkbook.Worksheets(0).UsedRange.RowCount - 1, 0).Copy(worksheet.Range(Me.startingDataRow, 26, worksheet.UsedRange.RowCount - 1, Me.startingFreeColumn - 1), SpreadsheetGear.PasteType.Formats)
            ' The data rows of the WBS block are reformatted from column 0 of the WBS workbook and
            ' then emptied, so FeedColumn below refills them from scratch.
            worksheet.Range(Me.startingDataRow, 26, worksheet.UsedRange.RowCount - 1, Me.startingFreeColumn - 1).ClearContents()


            'THE FREE COLUMN LIMIT MUST ALREADY HAVE BEEN SET IN THE CONCERNED PROCEDURE
            Me.endingFreeColumn = Me.startingFreeColumn + 256
            worksheet.WindowInfo.FreezePanes = False
            worksheet.WindowInfo.SplitColumns = Me.startingFreeColumn - 26
            worksheet.WindowInfo.FreezePanes = True

            'adding the titles to the new columns
            'step 1: identify the free column by stepping through the head row
            Dim workBookFirstColumn As Integer = 26 'The first of the free columns in the workbook

            ' WBS_SHEET rows in the stored second sheet list the saved WBS columns in order, and
            ' are rebuilt left to right from column 26 with their values fed. For example, three
            ' such rows recreate columns 26, 27 and 28.
            For col = 0 To theStoredSheet.UsedRange.RowCount - 1
                If theStoredSheet.Cells(col, 0).Text = "WBS_SHEET" Then
                    WriteToHeading(theStoredSheet.Cells(col, 1).Text.Trim, workBookFirstColumn, True)
                    workBookFirstColumn = workBookFirstColumn + 1
                End If
            Next

            'fetching old quantities when possible
            Dim sameLayout As Boolean = False
            ' Each flag is set True when a difference is found: sameLayout when the row counts
            ' differ, sameWBSOrder at the first row whose column 0 text differs, and sameStructure
            ' at the first row whose column 26 text differs. Only when all three stay False are
            ' the figures copied as one block.
            Dim sameWBSOrder As Boolean = False
            Dim sameStructure As Boolean = False

            If worksheet.UsedRange.RowCount = theStoredSheet.UsedRange.RowCount Then

                For r_ = 2 To worksheet.UsedRange.RowCount - 1
                    Dim GuidInWBSWorksheet As String = worksheet.Cells(r_, 0).Text
                    If theStoredSheet.Cells(r_, 0).Text <> GuidInWBSWorksheet Then
                        sameWBSOrder = True
                        Exit For
                    Else
                        Dim structureInWBSWorksheet As String = worksheet.Cells(r_, 26).Text
                        If theStoredSheet.Cells(r_, 26).Text <> structureInWBSWorksheet Then
                            sameStructure = True
                            Exit For
                        End If
                    End If

                Next
            Else
                sameLayout = True
            End If

            ' Scenario names in row 2 are copied as formulas, and headings in row 1 as a full copy
            ' that includes their merges. Merged headings are then regrouped by
            ' CreateAllHeadingGroups.
            theStoredSheet.Range(2, startingFreeColumn, 2, Me.endingFreeColumn).Copy(worksheet.Range(2, startingFreeColumn, 2, Me.endingFreeColumn), SpreadsheetGear.PasteType.Formulas)
            theStoredSheet.Range(1, startingFreeColumn, 1, Me.endingFreeColumn).Copy(worksheet.Range(1, startingFreeColumn, 1, Me.endingFreeColumn))
            CreateAllHeadingGroups()

            ' When the layout matches, every free data cell is copied as a formula in one block.
            If Not sameLayout AndAlso Not sameWBSOrder AndAlso Not sameStructure Then
                theStoredSheet.Range(startingDataRow, startingFreeColumn, theStoredSheet.UsedRange.RowCount - 1, Me.endingFreeColumn).Copy(worksheet.Range(startingDataRow, startingFreeColumn, worksheet.UsedRange.RowCount - 1, Me.endingFreeColumn), SpreadsheetGear.PasteType.Formulas)
            Else
                ' Otherwise rows are matched by their column 0 text. Both dictionaries hold
                ' one-based row numbers (r + 1), the numbering that formula references use, so
                ' AdaptReferencesInFormulas can look up rows taken from references directly.
                Dim oldGuidvsOldRowInTheFirstWorkbook As New Dictionary(Of String, Integer)
                Dim theOldRowNewRowDictionary As New Dictionary(Of Integer, Integer)
                Dim targetHasDuplicates As Boolean = False
                'Find all DUPLICATES and SET targetHasDuplicates : Duplicates are rows having the same UID
                'Store the others in oldGuidvsOldRowInTheFirstWorkbook
                For r = 3 To theStoredSheet.UsedRange.RowCount - 1
                    ' The first stored row with a given key wins. A repeated key raises the
                    ' WrongGUIDs message once, and later rows with that key are ignored.
                    Dim UID As String = theStoredSheet.Cells(r, 0).Text
                    If UID <> "" Then
                        If Not oldGuidvsOldRowInTheFirstWorkbook.ContainsKey(UID) Then
                            oldGuidvsOldRowInTheFirstWorkbook.Add(UID, r + 1)
                        Else
                            If Not targetHasDuplicates Then
                                MsgBox(My.Resources.Resources.WrongGUIDs, MsgBoxStyle.Critical)
                            End If
                            targetHasDuplicates = True
                        End If
                    End If
                Next

                ' Stored cell (0,5) holds the FIRSTMINUTEROW written by SaveToEstimate. A 0 there,
                ' including an empty cell, falls back to the current firstRowWhichIsAMinute.
                Dim firstMinuteToBeInNewWorksheet As Integer = theStoredSheet.Cells(0, 5).Value
                If firstMinuteToBeInNewWorksheet = 0 Then
                    'AN OLD WBS
                    firstMinuteToBeInNewWorksheet = Me.firstRowWhichIsAMinute
                End If

                Dim RowsToDo As New List(Of Integer)
                For r = 3 To worksheet.UsedRange.RowCount - 1
                    Dim UID As String = worksheet.Cells(r, 0).Text
                    If UID <> "" Then
                        If oldGuidvsOldRowInTheFirstWorkbook.ContainsKey(UID) Then
                            ' Only the first new row found for an old row is recorded.
                            If Not theOldRowNewRowDictionary.ContainsKey(oldGuidvsOldRowInTheFirstWorkbook.Item(UID)) Then
                                theOldRowNewRowDictionary.Add(oldGuidvsOldRowInTheFirstWorkbook.Item(UID), r + 1)
                            End If
                            Dim oldRow As Integer = oldGuidvsOldRowInTheFirstWorkbook.Item(UID) - 1
                            ' The copy depends on the column mode. Formula columns take the stored
                            ' cell only on the model row, since propagateFormulasForAllColumns
                            ' later copies that row down the whole column. Values and Anything
                            ' columns take the stored formula text unchanged, which is why
                            ' Anything references are remapped afterwards when rows moved.
                            For c = Me.startingFreeColumn To Me.endingFreeColumn
                                Select Case Me.theWorkbook.Worksheets(0).Cells(0, c).Text
                                    Case My.Resources.Resources.Formula
                                        If r = firstMinuteToBeInNewWorksheet Then
                                            theStoredSheet.Cells(oldRow, c).Copy(worksheet.Cells(r, c), SpreadsheetGear.PasteType.Formulas)
                                        End If
                                    Case My.Resources.Resources.Values
                                        worksheet.Cells(r, c).Formula = theStoredSheet.Cells(oldRow, c).Formula
                                    Case My.Resources.Resources.Anything
                                        worksheet.Cells(r, c).Formula = theStoredSheet.Cells(oldRow, c).Formula
                                End Select
                            Next
                            'FLAG the row in another color in some cases
                            If theStoredSheet.Cells(oldRow, 1).Value <> worksheet.Cells(r, 1).Value OrElse theStoredSheet.Cells(oldRow, 2).Value <> worksheet.Cells(r, 2).Value Then
                                RowsToDo.Add(r)
                            End If
                            '
                        Else
                            RowsToDo.Add(r)
                        End If
                    End If
                Next
                'Traiter les lignes écartées
                If RowsToDo.Count > 0 Then
                    ' Marking is optional. Whenever rows were set aside, though, the workbook is
                    ' marked modified and _mustSaveAnyway is set, so closing without saving still
                    ' prompts.
                    Dim positiveAnswer As MsgBoxResult = MsgBox(String.Format(My.Resources.Resources.WBShas_BeenAdapted, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.PaintInPink)
                    If positiveAnswer = MsgBoxResult.Yes Then
                        For Each RowToPaint As Integer In RowsToDo
                            ' Rows whose column 1 value is not 1 get the stronger pink and the
                            ' others the lighter one, mirroring the two greens used for the free
                            ' area.
                            If CDbl(worksheet.Cells(RowToPaint, 1).Value) <> 1 Then
                                worksheet.Range(RowToPaint, startingFreeColumn, RowToPaint, Me.endingFreeColumn).Interior.Color = SpreadsheetGear.Color.FromArgb(255, 191, 223)
                            Else
                                worksheet.Range(RowToPaint, startingFreeColumn, RowToPaint, Me.endingFreeColumn).Interior.Color = SpreadsheetGear.Color.FromArgb(255, 215, 235)
                            End If
                        Next
                        MsgBox(My.Resources.Resources.PinkMarksWillBeRemoved, MsgBoxStyle.Information, My.Resources.Resources.Information)
                    End If
                    WorkbookView1.ActiveWorkbook.IsModified = True
                    Me._mustSaveAnyway = True
                    Button1.Enabled = True
                End If
                ' Any old row that now sits at a different number, for example old row 10 matched
                ' at row 12, triggers remapping of references in Anything columns.
                Dim toDetectTheCasesWhereFormulasHasBeenMieOneOldRowGoesIntoDiffrentNewRows As Boolean = False
                For Each rowDictionaryEntry As KeyValuePair(Of Integer, Integer) In theOldRowNewRowDictionary
                    If rowDictionaryEntry.Key <> rowDictionaryEntry.Value Then
                        toDetectTheCasesWhereFormulasHasBeenMieOneOldRowGoesIntoDiffrentNewRows = True
                        Exit For
                    End If
                Next
                If toDetectTheCasesWhereFormulasHasBeenMieOneOldRowGoesIntoDiffrentNewRows Then
                    'fix the columns having "anything"
                    AdaptColumnsHavingAnything(theOldRowNewRowDictionary)
                End If
            End If
            ' Formula columns are copied down from the model row, Values columns are turned into
            ' constants, and row-2 comments are refreshed. The stored workbook is then closed
            ' after its last use.
            propagateFormulasForAllColumns()
            SetAllComments()
            theStoredWorkbook.Close()
        End If
    End Sub

    ''' <summary>
    ''' For each Anything column, passes every data formula from row 3 that starts with "=" through
    ''' AdaptReferencesInFormulas. The result is written back only when it differs by more than case
    ''' or surrounding spaces, so unchanged cells are left untouched. Constants, and columns in
    ''' other modes, are skipped.
    ''' </summary>
    Private Sub AdaptColumnsHavingAnything(ByVal rowInSourceVsRowInTarget As Dictionary(Of Integer, Integer))
        For c = startingFreeColumn To Me.endingFreeColumn
            If Me.theWorkbook.Worksheets(0).Cells(0, c).Text = My.Resources.Resources.Anything Then
                For r = 3 To Me.theWorkbook.Worksheets(0).UsedRange.RowCount - 1
                    Dim formula As String = Me.theWorkbook.Worksheets(0).Cells(r, c).Formula
                    If formula.StartsWith("=") Then
                        Dim AdaptedFormula As String = AdaptReferencesInFormulas(formula, rowInSourceVsRowInTarget)
                        If AdaptedFormula.Trim.ToLower <> formula.Trim.ToLower Then
                            Me.theWorkbook.Worksheets(0).Cells(r, c).Formula = AdaptedFormula
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scans a formula character by character, collecting runs of letters, digits and "$" as
    ''' candidate references and closing each run at an operator, separator, space or ":". A
    ''' candidate the command manager accepts as a reference and maps to a row in the dictionary is
    ''' rewritten to the new row: with {5 → 7}, "=A5*2" becomes "=A7*2" and "$B$5" becomes "$B$7".
    ''' Quoted text is copied unchanged. A reference to a row missing from the dictionary returns
    ''' "[ERROR]" followed by the formula.
    ''' </summary>
    Private Function AdaptReferencesInFormulas(ByVal formula As String, ByVal theOldRowNewRowDictionary As Dictionary(Of Integer, Integer)) As String
        Dim InDoubleQuotes As Boolean = False
        Dim Reference As String = ""
        Dim ResultString As String = ""
        Dim startOfReference As Integer
        Dim c As String
        Dim c2 As String

        ' The trailing space acts as a final delimiter, so a reference at the very end is also
        ' processed; the result is trimmed on return.
        formula = formula.Trim & " " 'to get the last reference - ugly but quick

        For i = 0 To formula.Length - 1
            c = formula.Substring(i, 1)
            c2 = c.ToUpper
            Select Case c2
                Case """"
                    InDoubleQuotes = Not InDoubleQuotes
                    Reference = ""
                ' At a delimiter outside quotes, the collected reference, if any, is checked and
                ' possibly rewritten; the delimiter itself is appended afterwards.
                Case "+", "-", "*", "/", "(", ")", "^", "=", " ", ",", ";", "&", "|", "\", ":" 'last is the end, ":" is because we don't differentiate  table:attribute from table.attriibute
                    If (InDoubleQuotes = False) Then
                        If Reference.Trim <> "" Then
                            If CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).IsAValidReference(Reference.Trim) Then
                                Dim RowInTheOldWorkSheet As Integer = CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).GetRowFromReference(Reference.Trim)
                                ' A row of 0 or less from GetRowFromReference leaves the reference
                                ' unchanged.
                                If RowInTheOldWorkSheet > 0 Then
                                    If theOldRowNewRowDictionary.ContainsKey(RowInTheOldWorkSheet) Then

                                        Dim newRowInTargetSheet As Integer = theOldRowNewRowDictionary.Item(RowInTheOldWorkSheet)
                                        If newRowInTargetSheet <> RowInTheOldWorkSheet Then
                                            'Cleaning the destination string
                                            Dim NewReference As String = ""
                                            ' Scans the reference back from its end, past the row
                                            ' digits, to the last letter or "$", keeps everything
                                            ' up to it and appends the new row: "A5" keeps "A",
                                            ' and "$B$12" keeps "$B$". ResultString is cut back to
                                            ' startOfReference before the new reference is added.
                                            For i2 = Reference.Length - 1 To 0 Step -1
                                                Select Case Reference.Substring(i2, 1).ToUpper
                                                    Case "0" To "9"
                                                    Case "$", "A" To "Z"
                                                        NewReference = Reference.Substring(0, i2 + 1) + newRowInTargetSheet.ToString
                                                        Exit For
                                                    Case Else
                                                End Select
                                            Next
                                            ResultString = ResultString.Substring(0, startOfReference) + NewReference
                                        End If
                                    Else
                                        'the reference should not be here!
                                        Return "[ERROR]" + formula
                                    End If
                                End If
                            End If
                        End If
                    End If
                    Reference = ""
                Case "A" To "Z", "0" To "9", "$"
                    ' startOfReference records where the reference begins in ResultString, so it
                    ' can be replaced in place.
                    If Reference = "" Then startOfReference = ResultString.Length
                    Reference = Reference + c
                Case Else
            End Select
            ResultString = ResultString + c
        Next
        Return ResultString.Trim
    End Function

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The form's own context menu replaces the view's default one.
        WorkbookView1.ContextMenuStrip = ContextMenuStrip1
    End Sub

    Private Sub WorkbookView1_RangeSelectionChanged(sender As Object, e As RangeSelectionChangedEventArgs) Handles WorkbookView1.RangeSelectionChanged
        ' Menu states follow the selection, but only once the grid exists.
        If formloaded Then
            AdaptContextMenu()
        End If
    End Sub

    ''' <summary>
    ''' Groups the columns under each merged row-1 heading in the free area, leaving the first
    ''' column of the merge as the visible summary. For a merge over columns 40 to 43, columns 41 to
    ''' 43 are grouped and c jumps to 43, so the loop resumes at 44.
    ''' </summary>
    Private Sub CreateAllHeadingGroups()
        For c = Me.startingFreeColumn To Me.endingFreeColumn
            If Me.theWorkbook.Worksheets(0).Range(1, c).EntireMergeArea.ColumnCount > 1 Then
                Dim rangeGrouped As SpreadsheetGear.IRange = Me.theWorkbook.Worksheets(0).Range(1, c).EntireMergeArea
                Me.theWorkbook.Worksheets(0).Range(1, rangeGrouped.Column + 1, 1, rangeGrouped.Column + rangeGrouped.ColumnCount - 1).EntireColumn.Group()
                c = c + Me.theWorkbook.Worksheets(0).Range(1, c).EntireMergeArea.ColumnCount - 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each Formula column, stores the formula of the first data row as a comment on row 2, or
    ''' "ERROR!" when that formula starts with "[ERROR]". An empty formula leaves no comment, and
    ''' columns in other modes keep their existing comments.
    ''' </summary>
    Private Sub SetAllComments()
        For c = Me.startingFreeColumn To Me.endingFreeColumn
            If Me.theWorkbook.Worksheets(0).Cells(0, c).Text = My.Resources.Resources.Formula Then
                Dim theFormula As String = Me.theWorkbook.Worksheets(0).Cells(3, c).Formula
                Me.theWorkbook.Worksheets(0).Cells(2, c).ClearComments()
                If theFormula.StartsWith("[ERROR]") Then
                    Me.theWorkbook.Worksheets(0).Cells(2, c).AddComment("ERROR!")
                ElseIf theFormula.Trim <> "" Then
                    Me.theWorkbook.Worksheets(0).Cells(2, c).AddComment(theFormula)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' For Formula columns, copies the model row firstRowWhichIsAMinute over all data rows, letting
    ''' relative references shift per row. For Values columns, replaces every data cell with its
    ''' current value. Anything columns keep their per-cell content.
    ''' </summary>
    Private Sub propagateFormulasForAllColumns()
        For c = Me.startingFreeColumn To Me.endingFreeColumn
            If Me.theWorkbook.Worksheets(0).Cells(0, c).Text = My.Resources.Resources.Formula Then
                Dim formula As String = Me.theWorkbook.Worksheets(0).Cells(firstRowWhichIsAMinute, c).Formula
                Me.theWorkbook.Worksheets(0).Cells(firstRowWhichIsAMinute, c).Copy(Me.theWorkbook.Worksheets(0).Range(Me.startingDataRow, c, Me.theWorkbook.Worksheets(0).UsedRange.RowCount - 1, c), SpreadsheetGear.PasteType.Formulas)
            ElseIf Me.theWorkbook.Worksheets(0).Cells(0, c).Text = My.Resources.Resources.Values Then
                Me.theWorkbook.Worksheets(0).Range(Me.startingDataRow, c, Me.theWorkbook.Worksheets(0).UsedRange.RowCount - 1, c).Copy(Me.theWorkbook.Worksheets(0).Range(Me.startingDataRow, c, Me.theWorkbook.Worksheets(0).UsedRange.RowCount - 1, c), SpreadsheetGear.PasteType.Values)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recomputes the menu from the selection: every managed item is disabled first and then
    ''' enabled case by case. In the free area, row 1 single-row multi-column selections offer merge
    ''' or unmerge, rows 1 and 2 allow clear and paste, and data rows also allow clearing the whole
    ''' column. A single free column can be applied as a scenario. A single WBS column enables
    ''' inserting, deleting and resetting WBS columns. Undo, redo and save follow the command
    ''' manager and the modified state.
    ''' </summary>
    Private Sub AdaptContextMenu()

        If Me.formloaded Then
            MergeCellsToolStripMenuItem.Enabled = False
            UnmergeCellsToolStripMenuItem.Enabled = False
            ClearToolStripMenuItem.Enabled = False
            ClearWholeColumnToolStripMenuItem.Enabled = False
            PasteToolStripMenuItem.Enabled = False
            PasteValuesToolStripMenuItem.Enabled = False
            UndoToolStripMenuItem.Enabled = False
            RedoToolStripMenuItem.Enabled = False
            InsertWBSColumnToolStripMenuItem.Enabled = False
            InsertWBSColumnAfterToolStripMenuItem.Enabled = False
            DeleteWBSColumnToolStripMenuItem.Enabled = False
            ResetDefaultColumnsLayoutToolStripMenuItem.Enabled = False
            ApplyScenarioFromCurrentColumnToolStripMenuItem.Enabled = False

            'get the config of the slection
            Dim theRange As SpreadsheetGear.IRange
            theRange = WorkbookView1.RangeSelection
            If Not IsNothing(theRange) AndAlso theRange.Column >= Me.startingFreeColumn AndAlso theRange.Column <= Me.endingFreeColumn Then
                'free area
                If theRange.Row <> 0 Then
                    If theRange.Row = 1 And theRange.RowCount = 1 Then
                        If theRange.ColumnCount > 1 Then
                            ' The selection equals its own merge area, so exactly one whole merged
                            ' heading is selected.
                            If theRange.MergeCells AndAlso theRange.Address = theRange.EntireMergeArea.Address Then
                                UnmergeCellsToolStripMenuItem.Enabled = True
                            Else
                                MergeCellsToolStripMenuItem.Enabled = True
                            End If
                        End If
                        If theRange.Column >= Me.startingFreeColumn Then
                            ClearToolStripMenuItem.Enabled = True
                            PasteToolStripMenuItem.Enabled = True
                            PasteValuesToolStripMenuItem.Enabled = True
                        End If
                    ElseIf theRange.Row < Me.startingDataRow Then
                        ClearToolStripMenuItem.Enabled = True
                        PasteToolStripMenuItem.Enabled = True
                        PasteValuesToolStripMenuItem.Enabled = True
                    ElseIf theRange.Row >= Me.startingDataRow Then
                        ClearToolStripMenuItem.Enabled = True
                        ClearWholeColumnToolStripMenuItem.Enabled = True
                        PasteToolStripMenuItem.Enabled = True
                        PasteValuesToolStripMenuItem.Enabled = True
                    End If
                End If

                If theRange.ColumnCount = 1 Then
                    ApplyScenarioFromCurrentColumnToolStripMenuItem.Enabled = True
                End If
            ElseIf Not IsNothing(theRange) AndAlso theRange.Column >= 26 AndAlso theRange.Column < Me.startingFreeColumn AndAlso theRange.ColumnCount = 1 Then
                'WBS Area
                InsertWBSColumnToolStripMenuItem.Enabled = True
                DeleteWBSColumnToolStripMenuItem.Enabled = True
                InsertWBSColumnAfterToolStripMenuItem.Enabled = True
                ResetDefaultColumnsLayoutToolStripMenuItem.Enabled = True
            End If

            ' Undo and redo show the resource text followed by the command manager's name for the
            ' last step in quotes.
            Dim undoText As String = CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).getLastUndoText
            Dim redoText As String = CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).getLastRedoText
            If undoText <> "" Then
                UndoToolStripMenuItem.Text = My.Resources.Resources.Undo & " '" & undoText & "'"
                UndoToolStripMenuItem.Enabled = True
            End If
            If redoText <> "" Then
                RedoToolStripMenuItem.Text = My.Resources.Resources.Redo & " '" & redoText & "'"
                RedoToolStripMenuItem.Enabled = True
            End If

            ' The save button is enabled whenever something is unsaved, including the forced case
            ' set by MixBothWorkbooks.
            If WorkbookView1.ActiveWorkbook.IsModified Or Me._mustSaveAnyway Then
                Me.Button1.Enabled = True
            Else
                Me.Button1.Enabled = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' Merges a multi-column selection in row 1 of the free area into one heading, unless it
    ''' already is exactly one merged area. Undo is pushed before merging, and the sheet is
    ''' unprotected only for the change.
    ''' </summary>
    Private Sub MergeCellsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MergeCellsToolStripMenuItem.Click
        'get the config of the selection
        Dim theRange As SpreadsheetGear.IRange
        theRange = WorkbookView1.RangeSelection

        If Not IsNothing(theRange) Then
            'free area
            If theRange.Row = Me.rowForTitles And theRange.RowCount = 1 Then
                If theRange.Column >= Me.startingFreeColumn And theRange.Column <= Me.endingFreeColumn Then
                    If theRange.ColumnCount > 1 Then
                        If Not theRange.MergeCells OrElse theRange.Address <> theRange.EntireMergeArea.Address Then
                            WorkbookView1.ActiveWorksheet.Unprotect("")
                            CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).PushToUndoStack(theRange, "Merge Headings")
                            theRange.Merge()
                            theRange.Range(Me.rowForTitles, 1, Me.rowForTitles, theRange.ColumnCount - 1).EntireColumn.Group()

                            WorkbookView1.ActiveWorksheet.Protect("")
                            AdaptContextMenu()
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits one merged heading back into single columns. The selection is widened to the whole
    ''' merge area of its first cell before undo is pushed; then the columns are ungrouped and the
    ''' vertical borders removed.
    ''' </summary>
    Private Sub UnmergeCellsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UnmergeCellsToolStripMenuItem.Click
        'get the config of the slection
        Dim theRange As SpreadsheetGear.IRange
        theRange = WorkbookView1.RangeSelection
        If Not IsNothing(theRange) Then
            'free area
            If theRange.Row = Me.rowForTitles And theRange.RowCount = 1 Then
                If theRange.Column >= Me.startingFreeColumn And theRange.Column <= Me.endingFreeColumn Then
                    If theRange.ColumnCount > 1 Then
                        If theRange.MergeCells AndAlso theRange.Address = theRange.EntireMergeArea.Address Then
                            WorkbookView1.ActiveWorksheet.Unprotect("")
                            theRange = theRange.Cells(0, 0).EntireMergeArea
                            CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).PushToUndoStack(theRange, My.Resources.Resources.UnmergeHeadings)
                            theRange.UnMerge()
                            theRange.EntireColumn.Ungroup()
                            theRange.Borders(SpreadsheetGear.BordersIndex.EdgeLeft).LineStyle = SpreadsheetGear.LineStyle.None
                            theRange.Borders(SpreadsheetGear.BordersIndex.EdgeRight).LineStyle = SpreadsheetGear.LineStyle.None
                            theRange.Borders(SpreadsheetGear.BordersIndex.InsideVertical).LineStyle = SpreadsheetGear.LineStyle.None
                            WorkbookView1.ActiveWorksheet.Protect("")
                            AdaptContextMenu()
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each menu handler refreshes the context menu after acting, because the clipboard, undo stack
    ''' or modified state may have changed.
    ''' </summary>
    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem.Click
        Copy()
        AdaptContextMenu()
    End Sub

    Private Sub PasteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteToolStripMenuItem.Click
        Paste()
        AdaptContextMenu()
    End Sub

    Private Sub PasteValuesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteValuesToolStripMenuItem.Click
        Paste(True)
        AdaptContextMenu()
    End Sub

    Private Sub ClearToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearToolStripMenuItem.Click
        Clear()
        AdaptContextMenu()
    End Sub

    Private Sub CopyWholeColumnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyWholeColumnToolStripMenuItem.Click
        Copy(True)
        AdaptContextMenu()
    End Sub

    Private Sub ClearWholeColumnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearWholeColumnToolStripMenuItem.Click
        Clear(True)
        AdaptContextMenu()
    End Sub

    ''' <summary>
    ''' Empties the selection, or with wholeColumn the data rows of the selected columns from
    ''' startingDataRow to the second-to-last used row; undo is pushed first. Clearing any cell of a
    ''' Formula column empties that whole column's data and its row-2 formula comment, since such a
    ''' column holds one formula for all rows. Branch values are then reapplied to the selected
    ''' columns. Any exception ends in a message and is not rethrown.
    ''' </summary>
    Private Sub Clear(Optional ByVal wholeColumn As Boolean = False)
        Try
            Dim Range As SpreadsheetGear.IRange = Me.WorkbookView1.RangeSelection
            Dim Range_to_delete As SpreadsheetGear.IRange = Nothing
            If Not wholeColumn Then
                Range_to_delete = Range
            Else
                ' The whole-column range always starts at startingDataRow, whatever row is
                ' selected, and keeps the selection's column span.
                Range_to_delete = Me.WorkbookView1.ActiveWorksheet.Cells(startingDataRow, Range.Column, Me.WorkbookView1.ActiveWorksheet.UsedRange.RowCount - 2, Range.Column + Range.ColumnCount - 1)
            End If
            CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).PushToUndoStack(Range_to_delete, My.Resources.Resources.Clear)

            Range_to_delete.ClearContents()
            'Delete any previous formula definition (= or AnythingBut
            For c = 0 To Range_to_delete.ColumnCount - 1
                If Range_to_delete.Worksheet.Cells(0, Range_to_delete.Column + c).Text = My.Resources.Resources.Formula Then
                    'The concerned column is of the type "FORMULAS"
                    Me.WorkbookView1.ActiveWorksheet.Range(startingDataRow, Range_to_delete.Column + c, Me.WorkbookView1.ActiveWorksheet.UsedRange.RowCount - 1, Range_to_delete.Column + c).ClearContents()
                    Me.WorkbookView1.ActiveWorksheet.Cells(2, Range_to_delete.Column + c).ClearComments()
                End If
            Next
            CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).SetValuesTo1InAllBranchesButOptions(Range.Column, Range.Column + Range.ColumnCount - 1)
        Catch ex As Exception
            If wholeColumn Then
                Call MsgBox(My.Resources.Resources.CannotClearEntireColumn & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
            Else
                Call MsgBox(My.Resources.Resources.CannotClearCells & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selection or, with wholeColumn, the data rows of the selected columns by
    ''' selecting them briefly, letting the view copy, and restoring the user's selection.
    ''' wholeColumnInBuffer tells Paste which kind of copy is on the clipboard. It is reset before
    ''' copying, so a failed copy leaves it False.
    ''' </summary>
    Private Sub Copy(Optional ByVal wholeColumn As Boolean = False)

        Try

            Clipboard.Clear()
            wholeColumnInBuffer = False
            If Not wholeColumn Then
                WorkbookView1.Copy()
            Else
                Dim Range As SpreadsheetGear.IRange = Me.WorkbookView1.RangeSelection
                Dim theRangeWholeColumn As SpreadsheetGear.IRange = Me.WorkbookView1.ActiveWorksheet.Cells(startingDataRow, Range.Column, Me.WorkbookView1.ActiveWorksheet.UsedRange.RowCount - 2, Range.Column + Range.ColumnCount - 1)
                Me.WorkbookView1.RangeSelection = theRangeWholeColumn
                WorkbookView1.Copy()
                Me.WorkbookView1.RangeSelection = Range
                wholeColumnInBuffer = True
            End If
        Catch ex As Exception
            Call MsgBox(My.Resources.Resources.CannotCopyCells & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Clipboard data in the "XML Spreadsheet" format is pasted as values only, with the command
    ''' manager's forExcelPaste flag raised for the duration and always lowered in Finally; branch
    ''' values are then reapplied across the free area. Otherwise, after a whole-column copy, the
    ''' selection is widened to the data rows of the selected columns before formulas or values are
    ''' pasted.
    ''' </summary>
    Private Sub Paste(Optional ByVal pasteValues As Boolean = False)
        Try
            'Contenu du clipboard de Excel
            Dim dataObject As Object = Clipboard.GetDataObject()
            If Not IsNothing(dataObject) Then
                If dataObject.GetDataPresent("XML Spreadsheet") Then
                    Dim theDataRowLast As Integer = Me.theWorkbook.Worksheets(0).UsedRange.RowCount - 1

                    CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).forExcelPaste = True
                    Try
                        WorkbookView1.PasteSpecial(SpreadsheetGear.PasteType.Values)
                    Catch ex As Exception
                        Call MsgBox(My.Resources.Resources.CannotPaseDataFromExcel & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
                    Finally
                        CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).forExcelPaste = False
                    End Try
                    CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).SetValuesTo1InAllBranchesButOptions(startingFreeColumn, endingFreeColumn)
                    Exit Sub
                End If
            End If

            'Contenu du clipboard de Q-Devis Scenarios
            If wholeColumnInBuffer Then
                Dim theRangeWholeColumn As SpreadsheetGear.IRange
                Dim Range As SpreadsheetGear.IRange = Me.WorkbookView1.RangeSelection
                ' Like the copy, the widened target starts at startingDataRow and spans the
                ' selected columns. The flag stays set, so later pastes widen the same way.
                theRangeWholeColumn = Me.WorkbookView1.ActiveWorksheet.Cells(startingDataRow, Range.Column, Me.WorkbookView1.ActiveWorksheet.UsedRange.RowCount - 2, Range.Column + Range.ColumnCount - 1)
                Me.WorkbookView1.RangeSelection = theRangeWholeColumn
            End If
            If Not pasteValues Then
                WorkbookView1.PasteSpecial(SpreadsheetGear.PasteType.Formulas)
            Else
                WorkbookView1.PasteSpecial(SpreadsheetGear.PasteType.Values)
            End If
        Catch ex As Exception
            If Not wholeColumnInBuffer Then
                Call MsgBox(My.Resources.Resources.CannotPastToSelectedCells & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
            Else
                Call MsgBox(My.Resources.Resources.CannotPasteToSelectedColumns & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Undo runs only when the command manager reports a step to undo.
    ''' </summary>
    Private Sub UndoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UndoToolStripMenuItem.Click
        Dim undoText As String = CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).getLastUndoText

        If undoText <> "" Then
            WorkbookView1.ActiveCommandManager.Undo()
            AdaptContextMenu()
        End If
    End Sub

    Private Sub RedoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RedoToolStripMenuItem.Click
        Dim redoText As String = CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).getLastRedoText

        If redoText <> "" Then
            WorkbookView1.ActiveCommandManager.Redo()
            AdaptContextMenu()
        End If
    End Sub

    ''' <summary>
    ''' Handles each finished edit once the grid exists. An edit of a mode selector in row 0 of the
    ''' free area clears the command manager's buffers instead of pushing undo, and any other edit
    ''' pushes its first cell to undo. Edits in free data rows are then queued on a timer. Formula
    ''' columns, and formulas typed into Values columns, are propagated; other entries only reapply
    ''' branch values.
    ''' </summary>
    Private Sub WorkbookView1_CellEndEdit(sender As Object, e As CellEndEditEventArgs) Handles WorkbookView1.CellEndEdit
        If formloaded Then

            'Make the save button look blue!
            Me.Button1.Enabled = True

            'Getting the cell value - always the top left when acting on columns)
            Dim neverStartAnyFormula As Boolean = False
            If e.RangeSelection.Cells(0, 0).Row = 0 AndAlso e.RangeSelection.Cells(0, 0).Column >= Me.startingFreeColumn Then
                'Popping the last undo
                CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).clearBuffers()
                neverStartAnyFormula = True
            Else
                'push the change
                CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).PushToUndoStack(e.RangeSelection.Cells(0, 0), My.Resources.Resources.Edit)
            End If

            'Propagating the formula if are inside the right cells
            Dim theEditedRange As SpreadsheetGear.IRange = e.RangeSelection
            If theEditedRange.Column >= Me.startingFreeColumn AndAlso theEditedRange.Column <= Me.endingFreeColumn AndAlso theEditedRange.Row >= Me.startingDataRow Then
                If neverStartAnyFormula Then
                    Me.theFormulaToPropagate = theEditedRange
                    Me.TimerPropagateFormula.Enabled = True
                ElseIf Me.WorkbookView1.ActiveWorksheet.Cells(0, theEditedRange.Column).Text = My.Resources.Resources.Formula Then
                    Me.theFormulaToPropagate = theEditedRange
                    Me.TimerPropagateFormula.Enabled = True
                ElseIf Me.WorkbookView1.ActiveWorksheet.Cells(0, theEditedRange.Column).Text = My.Resources.Resources.Values Then
                    ' An entry beginning with "=" or "+" is treated as a formula even in a Values
                    ' column. PropagateFormulaFromRangeToColumn then replaces the edited cell with
                    ' its value.
                    If Trim(e.Entry.StartsWith("=")) OrElse Trim(e.Entry.StartsWith("+")) Then
                        Me.theFormulaToPropagate = theEditedRange
                        Me.TimerPropagateFormula.Enabled = True
                    Else
                        Me.rangeToSetValuesInBranches = theEditedRange
                        Me.TimerSetValuesInBranches.Enabled = True
                    End If
                Else
                    Me.rangeToSetValuesInBranches = theEditedRange
                    Me.TimerSetValuesInBranches.Enabled = True
                End If
            End If
        End If
    End Sub

    Private Sub WorkbookView1_CellCancelEdit(sender As Object, e As CellCancelEditEventArgs) Handles WorkbookView1.CellCancelEdit
        If formloaded Then
            ' Starting or cancelling an edit drops any queued propagation, so a pending tick finds
            ' no range to propagate.
            Me.theFormulaToPropagate = Nothing
        End If
    End Sub

    Private Sub WorkbookView1_CellBeginEdit(sender As Object, e As CellBeginEditEventArgs) Handles WorkbookView1.CellBeginEdit
        If formloaded Then
            Me.theFormulaToPropagate = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The timer defers the work until after the edit event has returned, and disables itself so it
    ''' fires once per request.
    ''' </summary>
    Private Sub TimerPropagateFormula_Tick(sender As Object, e As EventArgs) Handles TimerPropagateFormula.Tick
        TimerPropagateFormula.Enabled = False
        PropagateFormulaFromRangeToColumn()
    End Sub


    ''' <summary>
    ''' Acts on the queued range. A row-0 range means the column's mode changed: in Formula mode the
    ''' first data row's formula is checked and copied down the column, and in Values mode the
    ''' column's data becomes constants. A data-row range in a Formula column is copied down from
    ''' the edited cell, then checked in the first data row and copied again. In a Values column the
    ''' edited cell becomes its value. Branch values and comments are refreshed, and the queued
    ''' range is cleared.
    ''' </summary>
    Private Sub PropagateFormulaFromRangeToColumn()
        If Not IsNothing(theFormulaToPropagate) Then
            If theFormulaToPropagate.Row = 0 Then
                'It can only be a FORMULA
                If theFormulaToPropagate.Worksheet.Cells(0, theFormulaToPropagate.Column).Text = My.Resources.Resources.Formula Then
                    'The concerned column is of the type "FORMULAS"
                    Dim theFormula As String = theFormulaToPropagate.Worksheet.Cells(Me.startingDataRow, theFormulaToPropagate.Column).Formula
                    'Actually, do we want to change it?
                    If Not CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).FormulaRefersToTheRow(theFormula, Me.startingDataRow + 1) Then
                        ' FormulaRefersToTheRow is given startingDataRow + 1 = 4, the one-based
                        ' number of the first data row. A formula that does not refer to that row
                        ' is stored as text prefixed with [ERROR], and the copy that follows
                        ' spreads that text down the column.
                        theFormulaToPropagate.Worksheet.Cells(Me.startingDataRow, theFormulaToPropagate.Column).Value = "'[ERROR]" & theFormulaToPropagate.Worksheet.Cells(Me.startingDataRow, theFormulaToPropagate.Column).Formula
                    End If
                    theFormulaToPropagate.Worksheet.Cells(Me.startingDataRow, theFormulaToPropagate.Column).Copy(theFormulaToPropagate.Worksheet.Range(Me.startingDataRow, theFormulaToPropagate.Column, theFormulaToPropagate.Worksheet.UsedRange.RowCount - 1, theFormulaToPropagate.Column), SpreadsheetGear.PasteType.Formulas)
                ElseIf theFormulaToPropagate.Worksheet.Cells(0, theFormulaToPropagate.Column).Text = My.Resources.Resources.Values Then
                    theFormulaToPropagate.Worksheet.Range(Me.startingDataRow, theFormulaToPropagate.Column, theFormulaToPropagate.Worksheet.UsedRange.RowCount - 1, theFormulaToPropagate.Column).Copy(theFormulaToPropagate.Worksheet.Range(Me.startingDataRow, theFormulaToPropagate.Column, theFormulaToPropagate.Worksheet.UsedRange.RowCount - 1, theFormulaToPropagate.Column), SpreadsheetGear.PasteType.Values)
                Else
                    'do nothing
                End If
            Else
                If theFormulaToPropagate.Column >= Me.startingFreeColumn AndAlso theFormulaToPropagate.Column <= Me.endingFreeColumn AndAlso theFormulaToPropagate.Row >= Me.startingDataRow Then
                    If theFormulaToPropagate.Worksheet.Cells(0, theFormulaToPropagate.Column).Text = My.Resources.Resources.Formula Then
                        ' The edited cell is copied down first, so the first data row receives the
                        ' formula as seen from that row; only then are its references checked
                        ' against row 4. For example, "=B7" typed on displayed row 7 appears as
                        ' "=B4" in the first data row.
                        theFormulaToPropagate.Copy(theFormulaToPropagate.Worksheet.Range(Me.startingDataRow, theFormulaToPropagate.Column, theFormulaToPropagate.Worksheet.UsedRange.RowCount - 1, theFormulaToPropagate.Column), SpreadsheetGear.PasteType.Formulas)
                        Dim theFormula As String = theFormulaToPropagate.Worksheet.Cells(Me.startingDataRow, theFormulaToPropagate.Column).Formula
                        'Actually, do we want to change it?
                        If Not CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).FormulaRefersToTheRow(theFormula, Me.startingDataRow + 1) Then
                            Call MsgBox(String.Format(My.Resources.Resources.FormulaRefersToOtherRows, CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).GetSpreadsheetLetters(Me.theFormulaToPropagate.Column), theFormula, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.WrongFormulaForColumns)
                            theFormulaToPropagate.Worksheet.Cells(Me.startingDataRow, theFormulaToPropagate.Column).Value = "'[ERROR]" & theFormulaToPropagate.Worksheet.Cells(Me.startingDataRow, theFormulaToPropagate.Column).Formula
                        End If
                        theFormulaToPropagate.Worksheet.Cells(Me.startingDataRow, theFormulaToPropagate.Column).Copy(theFormulaToPropagate.Worksheet.Range(Me.startingDataRow, theFormulaToPropagate.Column, theFormulaToPropagate.Worksheet.UsedRange.RowCount - 1, theFormulaToPropagate.Column), SpreadsheetGear.PasteType.Formulas)
                    ElseIf theFormulaToPropagate.Worksheet.Cells(0, theFormulaToPropagate.Column).Text = My.Resources.Resources.Values Then
                        ' Copying the cell onto itself as values replaces a typed formula with its
                        ' result.
                        theFormulaToPropagate.Copy(theFormulaToPropagate, SpreadsheetGear.PasteType.Values)
                    Else
                        'do nothing
                    End If
                Else
                    'do nothing
                End If
            End If
            ' Branch values are reapplied over the columns of the propagated range.
            CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).SetValuesTo1InAllBranchesButOptions(theFormulaToPropagate.Column, theFormulaToPropagate.Column + theFormulaToPropagate.ColumnCount - 1)
        End If


        CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).SetCommentsToColumns(theFormulaToPropagate)
        Me.theFormulaToPropagate = Nothing
    End Sub


    ''' <summary>
    ''' This form never enables the timer itself; it is handed to the command manager at creation,
    ''' which reports the column whose row-0 list was used. Switching a free column to Anything
    ''' shows the warning once per form. The row-0 cell is then queued, so
    ''' PropagateFormulaFromRangeToColumn applies the new mode to the column.
    ''' </summary>
    Private Sub TimerWarnOnAnything_Tick(sender As Object, e As EventArgs) Handles TimerWarnOnAnything.Tick
        Me.TimerWarnOnAnything.Enabled = False
        Dim theColumn As Integer = CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).listSelectedIntheColumn
        If theColumn >= startingFreeColumn AndAlso theColumn <= endingFreeColumn Then
            If Me.WorkbookView1.ActiveWorksheet.Cells(0, theColumn).Text = My.Resources.Resources.Anything Then
                If Not Me.warningAnythingShown Then
                    Call MsgBox(String.Format(My.Resources.Resources.WarningColumnSetToAnything, vbCrLf), MsgBoxStyle.Information, My.Resources.Resources.WarningColumnHasAnything)
                End If
                Me.warningAnythingShown = True
            End If
        End If
        Me.theFormulaToPropagate = Me.WorkbookView1.ActiveWorksheet.Cells(0, theColumn)
        Me.TimerPropagateFormula.Enabled = True
    End Sub


    ''' <summary>
    ''' A failed save keeps the button enabled and the modified state, because SaveToEstimate sets
    ''' fileIsSaved only on success.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.fileIsSaved = False
        SaveToEstimate()
        'Saving to estimate
        If Me.fileIsSaved Then
            Me.WorkbookView1.ActiveWorkbook.IsModified = False
            Me.Button1.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Writes column metadata to the second worksheet, which is created if missing and cleared
    ''' first. The whole workbook is then serialized to xlsx bytes and stored in the estimate under
    ''' "#SCENARIOS#". MixBothWorkbooks reads back the layout written here. Errors are shown and
    ''' leave fileIsSaved False.
    ''' </summary>
    Private Sub SaveToEstimate()

        Try
            'saving old data
            Dim theDataSheet As SpreadsheetGear.IWorksheet = Nothing
            If Me.theWorkbook.Worksheets.Count < 2 Then
                theDataSheet = Me.theWorkbook.Worksheets.Add
            Else
                theDataSheet = Me.theWorkbook.Worksheets(1)
            End If
            theDataSheet.Range.ClearContents()
            Dim datastream() As Byte
            '
            For theColumn = 26 To Me.theWorkbook.Worksheets(0).UsedRange.ColumnCount - 1
                ' Row n, columns 0 and 1, receive "WBS_SHEET" and the mnemonic of WBS column 26 +
                ' n. The mnemonic is parsed from the row-0 comment written by WriteToHeading as
                ' the text after the last "{" without "}", so "Unit {WBS_Unit}" gives WBS_Unit. A
                ' column without such a comment, or with "{" at position 0, leaves its row empty.
                If Me.theWorkbook.Worksheets(0).Cells(0, theColumn).Text = My.Resources.Resources.TheWBS Then
                    If Not IsNothing(Me.theWorkbook.Worksheets(0).Cells(0, theColumn).Comment) Then
                        Dim CommentText As String = Me.theWorkbook.Worksheets(0).Cells(0, theColumn).Comment.ToString
                        Dim fieldInDBDeclaration As Integer = CommentText.LastIndexOf("{")
                        If fieldInDBDeclaration > 0 Then
                            Dim mnemonic As String = CommentText.Substring(fieldInDBDeclaration + 1)
                            mnemonic = mnemonic.Replace("}", "").Trim
                            theDataSheet.Cells(theColumn - 26, 0).Value = "WBS_SHEET"
                            theDataSheet.Cells(theColumn - 26, 1).Value = mnemonic
                        End If
                    End If
                End If
            Next

            ' Rows 0 to 256, columns 2 and 3, receive each free column's sheet index and its mode
            ' as FORMULA, ANYTHING or VALUES; with startingFreeColumn 31, row 0 describes column
            ' 31. These rows share indices with the WBS_SHEET rows but use other columns.
            Dim r As Integer = 0
            'Eingabe der Werte in Tabelle
            For theColumn = Me.startingFreeColumn To Me.endingFreeColumn
                theDataSheet.Cells(r, 2).Value = theColumn
                Select Case Me.theWorkbook.Worksheets(0).Cells(0, theColumn).Text
                    Case My.Resources.Resources.Formula
                        theDataSheet.Cells(r, 3).Value = "FORMULA"
                    Case My.Resources.Resources.Anything
                        theDataSheet.Cells(r, 3).Value = "ANYTHING"
                    Case Else
                        theDataSheet.Cells(r, 3).Value = "VALUES"
                End Select
                r = r + 1
            Next

            'Saving the first row which has been calculated in the worksheet
            theDataSheet.Cells(0, 4).Value = "FIRSTMINUTEROW"
            ' FIRSTMINUTEROW at (0,4) and (0,5) is read back as the model row for Formula columns
            ' when rows are remapped.
            theDataSheet.Cells(0, 5).Value = Me.firstRowWhichIsAMinute


            Dim theFormulasByColumn As New List(Of Integer)

            ' The saved bytes include both sheets. IsModified and _mustSaveAnyway are cleared only
            ' after the blob has been stored.
            datastream = Me.WorkbookView1.ActiveWorkbook.SaveToMemory(SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            theEstimate.SaveBlobToEnviron("#SCENARIOS#", datastream, 0, False)
            Me.fileIsSaved = True
            Me.WorkbookView1.ActiveWorkbook.IsModified = False
            Me._mustSaveAnyway = False
        Catch ex As Exception
            Call MsgBox(My.Resources.Resources.CannotSaveScenariosToEstimate & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If CheckNeedToSave() Then
            ' Cleared after the check so the Closing handler, which reads IsModified and
            ' _mustSaveAnyway, does not count these edits again.
            Me.WorkbookView1.ActiveWorkbook.IsModified = False
            Me._mustSaveAnyway = False
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns whether closing may proceed. Without unsaved changes it returns True at once.
    ''' Otherwise the user is asked: Yes saves and returns whether the save worked, and No discards
    ''' the changes and returns True.
    ''' </summary>
    Private Function CheckNeedToSave() As Boolean
        If Me.WorkbookView1.ActiveWorkbook.IsModified OrElse Me._mustSaveAnyway Then
            Dim Answer As MsgBoxResult = MsgBox(My.Resources.Resources.SceanriosHaveBeenModified, MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.SaveYourChanges)
            If Answer = MsgBoxResult.Yes Then
                Me.fileIsSaved = False
                Me.SaveToEstimate()
                Return Me.fileIsSaved
            ElseIf Answer = MsgBoxResult.No Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Inverse of the mapping in MixBothWorkbooks. Slider 0–50 gives 10–100 per cent (value × 1.8 +
    ''' 10), and 50–100 gives 100–400 (value × 6 - 200); for example, 25 gives 55 and 75 gives 250.
    ''' A zoom change marks the workbook modified, so the zoom is saved with the scenarios.
    ''' </summary>
    Private Sub ZoomSlider_ValueChanged(sender As Object, e As Elegant.Ui.SliderValueChangedEventArgs) Handles ZoomSliderScenarios.ValueChanged
        If Me.formloaded Then
            Dim zoom As Double = ZoomSliderScenarios.Value
            If zoom < 50 Then
                zoom = zoom * 1.8 + 10
            Else
                zoom = zoom * 6 - 200
            End If
            If zoom < 10 Then zoom = 10
            If zoom > 400 Then zoom = 400
            Me.Label1.Text = Format(zoom, "0") + "%"
            Me.theWorkbook.Worksheets(0).WindowInfo.Zoom = zoom
            Me.theWorkbook.IsModified = True
        End If
    End Sub

    Private Sub WorkbookView1_MouseDown(sender As Object, e As MouseEventArgs) Handles WorkbookView1.MouseDown
        Me.HandleMouseDownForOutlines(sender, e)
    End Sub

    ''' <summary>
    ''' A left click in the margin left of or above the cell grid, where the outline controls sit,
    ''' unprotects the sheet briefly, and TimerProtect protects it again on its next tick. When
    ''' workbook tabs are shown, clicks in the bottom 18 pixels are ignored.
    ''' </summary>
    Sub HandleMouseDownForOutlines(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Unprotect Worksheet
        If e.Button = System.Windows.Forms.MouseButtons.Left AndAlso Not IsNothing(WorkbookView1.ActiveWorksheet) AndAlso WorkbookView1.ActiveWorksheet.WindowInfo.DisplayOutline Then
            Dim baseActiveCellRightX As Double
            Dim baseActiveCellBottomY As Double
            If WorkbookView1.ActiveWorkbookWindowInfo.DisplayWorkbookTabs = False OrElse e.Y <= CInt(WorkbookView1.Size.Height - 18) Then

                Dim rangeLeftX As Double
                Dim rangeTopY As Double
                If WorkbookView1.ActiveWorksheetWindowInfo.DisplayHeadings Then
                    WorkbookView1.RangeToLocation(WorkbookView1.ActiveWorksheetWindowInfo.ScrollRow, WorkbookView1.ActiveWorksheetWindowInfo.ScrollColumn, rangeLeftX, rangeTopY, SpreadsheetGear.Controls.RangeLocationFlags.PointAsReturned Or SpreadsheetGear.Controls.RangeLocationFlags.GridRelative)
                    WorkbookView1.RangeToLocation(-1, -1, baseActiveCellRightX, baseActiveCellBottomY, SpreadsheetGear.Controls.RangeLocationFlags.PointAsReturned Or SpreadsheetGear.Controls.RangeLocationFlags.GridRelative)
                Else
                    WorkbookView1.RangeToLocation(WorkbookView1.ActiveWorksheetWindowInfo.ScrollRow, WorkbookView1.ActiveWorksheetWindowInfo.ScrollColumn, baseActiveCellRightX, baseActiveCellBottomY)
                End If
                ' A click left of or above the first visible cell counts as a margin click.
                If e.X < baseActiveCellRightX OrElse e.Y < baseActiveCellBottomY Then

                    WorkbookView1.ActiveWorksheet.Unprotect("")
                    Me.TimerProtect.Enabled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks two kinds of view error as handled so no error box appears: protected-sheet errors
    ''' while outlines are shown, and attempts to change locked cells. Every other error is left to
    ''' the view.
    ''' </summary>
    Private Sub WorkbookView1_ShowError(sender As Object, e As ShowErrorEventArgs) Handles WorkbookView1.ShowError
        Dim workbookView As WorkbookView = CType(sender, WorkbookView)
        If e.Handled Then
            Return
        End If

        If InStr(e.Message, "Operation cannot be performed on a protected worksheet") Then
            If Not IsNothing(workbookView.ActiveWorksheet) AndAlso workbookView.ActiveWorksheet.WindowInfo.DisplayOutline Then
                e.Handled = True
                Return
            End If
        ElseIf InStr(e.Message, "Locked cells cannot be modified") Then
            e.Handled = True
            Return
        End If
    End Sub

    ''' <summary>
    ''' Protects the sheet again after a margin click; the timer disables itself, so it fires once
    ''' per click.
    ''' </summary>
    Private Sub TimerProtect_Tick(sender As Object, e As EventArgs) Handles TimerProtect.Tick
        Me.TimerProtect.Enabled = False
        WorkbookView1.ActiveWorksheet.Protect("")
    End Sub

    ''' <summary>
    ''' Deletes the WBS column under the selection's first cell. It refuses when startingFreeColumn
    ''' is 27 or less, that is when only column 26 remains. Both free-area boundaries shift left by
    ''' one, and the frozen split follows, for example from 5 to 4 columns.
    ''' </summary>
    Private Sub DeleteWBSColumnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteWBSColumnToolStripMenuItem.Click
        'Refusing to delete a column if there is only one left!
        If Me.startingFreeColumn <= 27 Then
            Call MsgBox(My.Resources.Resources.MustKeepOneColumnForWBS, MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        WorkbookView1.ActiveWorksheet.Unprotect("")
        WorkbookView1.RangeSelection.Cells(0, 0).EntireColumn.Delete()
        Me.startingFreeColumn = Me.startingFreeColumn - 1
        Me.endingFreeColumn = Me.endingFreeColumn - 1
        WorkbookView1.ActiveWorksheet.WindowInfo.FreezePanes = False
        WorkbookView1.ActiveWorksheet.WindowInfo.SplitColumns = Me.startingFreeColumn - 26
        WorkbookView1.ActiveWorksheet.WindowInfo.FreezePanes = True
        ' The WBS block is relocked with the new boundary before protection is restored.
        Me.theWorkbook.Worksheets(0).Range(0, 26, Me.theWorkbook.Worksheets(0).UsedRange.RowCount - 1, Me.startingFreeColumn - 1).Locked = True
        WorkbookView1.ActiveWorksheet.Protect("")
        AdaptContextMenu()

    End Sub

    Private Sub InsertWBSColumnAfterToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertWBSColumnAfterToolStripMenuItem.Click
        InsertWBSColumn(False)
    End Sub

    Private Sub InsertWBSColumnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertWBSColumnToolStripMenuItem.Click
        InsertWBSColumn(True)
    End Sub

    ''' <summary>
    ''' Lets the user pick a field in frmListOfWBSColumns and inserts it as a new WBS column before
    ''' or after the selected one, filled through WriteToHeading. Each list item is the display
    ''' text, 1000 spaces, and the mnemonic without its final "}", as in "Unit " + spaces +
    ''' "WBS_Unit". Entries with an empty display part are left out. Afterwards the free block
    ''' shifts right by one.
    ''' </summary>
    Private Sub InsertWBSColumn(ByVal before As Boolean)
        Dim theFormListOfWBSColumns As New frmListOfWBSColumns
        theFormListOfWBSColumns.ListBox1.Items.Clear()
        For Each Column As headingOfColumns In Me.listOfAvailableColumns.Values
            Dim indexOfFieldInDBDeclaration As Integer = Column.stringToDisplayInLists.LastIndexOf("{")
            If indexOfFieldInDBDeclaration > 0 Then
                If Column.stringToDisplayInLists.Substring(0, indexOfFieldInDBDeclaration).Trim <> "" Then
                    Dim ItemToBeAdded As String = Column.stringToDisplayInLists.Substring(0, indexOfFieldInDBDeclaration) & Space(1000) & Column.stringToDisplayInLists.Substring(indexOfFieldInDBDeclaration + 1)
                    ItemToBeAdded = ItemToBeAdded.Substring(0, ItemToBeAdded.Length - 1)
                    theFormListOfWBSColumns.ListBox1.Items.Add(ItemToBeAdded)
                End If
            End If
        Next
        theFormListOfWBSColumns.ListBox1.SelectedIndex = 0
        theFormListOfWBSColumns.ShowDialog()
        If Not IsNothing(theFormListOfWBSColumns) Then
            Dim columnDeclaration As String = theFormListOfWBSColumns.SelectedColumn
            theFormListOfWBSColumns.Dispose()
            If columnDeclaration.Trim <> "" Then
                ' When the returned text is one of these items, the padding pushes the display
                ' text out of the last 200 characters, so trimming them leaves just the mnemonic.
                Dim mnemonic As String = columnDeclaration.Substring(columnDeclaration.Length - 200).Trim.Trim
                WorkbookView1.ActiveWorksheet.Unprotect("")
                Dim theColumn As Integer = WorkbookView1.RangeSelection.Cells(0, 0).Column

                If before Then
                    WorkbookView1.RangeSelection.Cells(0, 0).EntireColumn.Insert()
                    Me.WriteToHeading(mnemonic, theColumn, True)
                Else
                    Me.WorkbookView1.ActiveWorksheet.Range(0, WorkbookView1.RangeSelection.Cells(0, 0).Column + 1, 0, WorkbookView1.RangeSelection.Cells(0, 0).Column + 1).EntireColumn.Insert()
                    Me.WriteToHeading(mnemonic, theColumn + 1, True)
                End If
                Me.theWorkbook.Worksheets(0).Range(0, 26, Me.theWorkbook.Worksheets(0).UsedRange.RowCount - 1, Me.startingFreeColumn - 1).Locked = True
                WorkbookView1.ActiveWorksheet.Protect("")
                ' Both boundaries grow by one, for example 31/287 become 32/288, and the frozen
                ' split becomes 6 columns.
                Me.startingFreeColumn = Me.startingFreeColumn + 1
                Me.endingFreeColumn = Me.endingFreeColumn + 1
                WorkbookView1.ActiveWorksheet.WindowInfo.FreezePanes = False
                WorkbookView1.ActiveWorksheet.WindowInfo.SplitColumns = Me.startingFreeColumn - 26
                WorkbookView1.ActiveWorksheet.WindowInfo.FreezePanes = True
                AdaptContextMenu()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Closing is cancelled when CheckNeedToSave returns False, which happens when a requested save
    ''' fails.
    ''' </summary>
    Private Sub frmScenarios_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If Not CheckNeedToSave() Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Restores the five default WBS columns. It counts the marked WBS columns, inserts or deletes
    ''' at 26 to reach five, and fixes startingFreeColumn at 31 and endingFreeColumn at 287. The
    ''' block is then refilled with ISCHAPTER, item, description, unit and quantity, each fed with
    ''' values, before being relocked and protected.
    ''' </summary>
    Private Sub ResetDefaultColumnsLayoutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ResetDefaultColumnsLayoutToolStripMenuItem.Click
        Dim theWorksheet As SpreadsheetGear.IWorksheet = Me.theWorkbook.Worksheets(0)

        theWorksheet.Unprotect("")

        Dim pivotColumnCurrent As Integer = 0
        Dim pivotColumnPositions As New List(Of Integer)
        For c = 26 To theWorksheet.UsedRange.ColumnCount - 1
            If theWorksheet.Cells(0, c).Text = My.Resources.Resources.TheWBS Then
                pivotColumnCurrent = pivotColumnCurrent + 1
            End If
        Next

        '5 is the size of the default WBS
        If 5 > pivotColumnCurrent Then
            theWorksheet.Range(0, 26, 0, 26 + (5 - pivotColumnCurrent) - 1).EntireColumn.Insert()
        ElseIf 5 < pivotColumnCurrent Then
            theWorksheet.Range(0, 26, 0, 26 + (pivotColumnCurrent - 5) - 1).EntireColumn.Delete()
        Else
            'columns are equal
        End If

        'When going to the default WBS, the starting column is always 31
        Me.startingFreeColumn = 31

        'Deleting all old data
        Me.initialWBSWorkbook.Worksheets(0).Range(0, 0, Me.initialWBSWorkbook.Worksheets(0).UsedRange.RowCount - 1, 0).Copy(theWorksheet.Range(Me.startingDataRow - 2, 26, theWorksheet.UsedRange.RowCount - 1, Me.startingFreeColumn - 1))
        ' The copy above starts at startingDataRow - 2 = 1, so the heading rows get formats too.
        ' Data rows are cleared here and refilled by the WriteToHeading calls.
        theWorksheet.Range(Me.startingDataRow, 26, theWorksheet.UsedRange.RowCount - 1, Me.startingFreeColumn - 1).ClearContents()


        'THE FREE COLUMN LIMIT MUST ALREADY HAVE BEEN SET IN THE CONCERNED PROCEDURE
        Me.endingFreeColumn = Me.startingFreeColumn + 256
        theWorksheet.WindowInfo.FreezePanes = False
        theWorksheet.WindowInfo.SplitColumns = Me.startingFreeColumn - 26
        theWorksheet.WindowInfo.FreezePanes = True

        'adding the titles to the new columns
        'step 1: identify the free column by stepping through the head row
        Me.WriteToHeading("ISCHAPTER", 26, True)
        Me.WriteToHeading("WBS_Item", 27, True)
        Me.WriteToHeading("WBS_Description", 28, True)
        Me.WriteToHeading("WBS_Unit", 29, True)
        Me.WriteToHeading("WBS_Quantity", 30, True)

        theWorksheet.Range(0, 26, theWorksheet.UsedRange.RowCount - 1, Me.startingFreeColumn - 1).Locked = True
        theWorksheet.Protect("")
        AdaptContextMenu()

    End Sub

    ''' <summary>
    ''' Runs once per queued edit and reapplies branch values over the edited columns.
    ''' </summary>
    Private Sub TimerSetValuesInBranches_Tick(sender As Object, e As EventArgs) Handles TimerSetValuesInBranches.Tick
        TimerSetValuesInBranches.Enabled = False
        CType(WorkbookView1.ActiveCommandManager, clScenariosCommandManager).SetValuesTo1InAllBranchesButOptions(rangeToSetValuesInBranches.Column, rangeToSetValuesInBranches.Column + rangeToSetValuesInBranches.ColumnCount - 1)
        rangeToSetValuesInBranches = Nothing
    End Sub

    ''' <summary>
    ''' Saves the current workbook to a temporary path ending in .xlsx and opens it with the program
    ''' associated with that extension; errors are shown as a message. The path is the name returned
    ''' by GetTempFileName with ".xlsx" appended, so it differs from the empty file that call
    ''' creates.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim tempFileName As String = System.IO.Path.GetTempFileName & ".xlsx"
        Try
            Me.theWorkbook.SaveAs(tempFileName, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            System.Diagnostics.Process.Start(tempFileName)
        Catch ex As Exception
            Call MsgBox(My.Resources.Resources.CannotOpenExcel & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Set while the numeric-keypad decimal key is being translated, so the matching KeyUp and
    ''' KeyPress are translated too.
    ''' </summary>
    Private KeysDecimal As Boolean = False
    ''' <summary>
    ''' When the estimate's decimal separator is a comma, the keypad decimal key is passed on as the
    ''' comma key, in line with the separators that adaptToCulture puts into number formats.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(e As System.Windows.Forms.KeyEventArgs)
        If (e.KeyCode = Keys.Decimal) And (QDAPI.Common.DecimalSeparator = ",") Then
            Dim e2 As New System.Windows.Forms.KeyEventArgs(Keys.Oemcomma)
            KeysDecimal = True
            MyBase.OnKeyDown(e2)
        Else
            KeysDecimal = False
            MyBase.OnKeyDown(e)
        End If

    End Sub


    Protected Overrides Sub OnKeyUp(e As System.Windows.Forms.KeyEventArgs)
        ' KeyUp is translated only when the preceding KeyDown was.
        If (e.KeyCode = Keys.Decimal) And KeysDecimal Then
            Dim e2 As New System.Windows.Forms.KeyEventArgs(Keys.Oemcomma)
            MyBase.OnKeyUp(e2)
        Else
            MyBase.OnKeyUp(e)
        End If
    End Sub

    Protected Overrides Sub OnKeyPress(e As System.Windows.Forms.KeyPressEventArgs)
        ' The "." produced by the keypad key becomes ",".
        If (e.KeyChar = ".") And KeysDecimal Then
            e.KeyChar = ","
        End If
        MyBase.OnKeyPress(e)
    End Sub

    ''' <summary>
    ''' Applies the selected free column as the estimate's quantities. The scenario is identified in
    ''' upper case as "HEADING / NAME", built from the top-left cell of row 1's merge area and the
    ''' name in row 2; "Variant" and "low" give "VARIANT / LOW". An empty name, or the same
    ''' identifier in another free column, stops before anything is applied.
    ''' </summary>
    Private Sub ApplyScenarioFromCurrentColumnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ApplyScenarioFromCurrentColumnToolStripMenuItem.Click
        Dim theColumn As Integer = WorkbookView1.RangeSelection.Column
        Dim theScenarioName As String = Me.theWorkbook.Worksheets(0).Cells(2, theColumn).Text.Trim
        If theScenarioName = "" Then
            Call MsgBox(My.Resources.Resources.AscenarioMustHaveAName, MsgBoxStyle.Exclamation, My.Resources.Resources.MissingName)
            Exit Sub
        End If
        Dim theWBSColumnName As String = Me.theWorkbook.Worksheets(0).Cells(1, theColumn).EntireMergeArea.Cells(0, 0).Text.Trim
        Dim theWholeScenarioName As String = theWBSColumnName.ToUpper & " / " & theScenarioName.ToUpper
        'checking for duplicates
        For c = startingFreeColumn To endingFreeColumn
            If c <> theColumn Then
                Dim theScenarioNameOtherCol As String = Me.theWorkbook.Worksheets(0).Cells(2, c).Text.Trim
                If theScenarioNameOtherCol <> "" Then
                    Dim otherWholeScenarioName As String = Me.theWorkbook.Worksheets(0).Cells(1, c).EntireMergeArea.Cells(0, 0).Text.Trim.ToUpper & " / " & theScenarioNameOtherCol.ToUpper
                    If theWholeScenarioName = otherWholeScenarioName Then
                        Call MsgBox(My.Resources.Resources.ScenarioNameAlreadyExists, MsgBoxStyle.Exclamation, My.Resources.Resources.SameNames)
                        Exit Sub
                    End If
                End If
            End If
        Next
        Dim result As Ixdaza.CommonApi.ScenarioApplyToQuantityResult
        result = New QDAPI.clScenarios(theEstimate, theWorkbook).ApplyScenarioToQuantityColumn(theWholeScenarioName)

        Dim ApplySuccessful As Boolean = False
        ' Only the two "applied" results count as success; the other results are only reported.
        Select Case result
            Case Ixdaza.CommonApi.ScenarioApplyToQuantityResult.NoSScenarioFoundInEstimate
                Call MsgBox(My.Resources.Resources.NoScenarioFoundInEstimate, MsgBoxStyle.Exclamation)
            Case Ixdaza.CommonApi.ScenarioApplyToQuantityResult.TheScenarioWasNotFound
                Call MsgBox(String.Format(My.Resources.Resources.TheScenarioWasNotFound, theWBSColumnName, theScenarioName), MsgBoxStyle.Exclamation)
            Case Ixdaza.CommonApi.ScenarioApplyToQuantityResult.SomeFiguresReturnedErrors
                Call MsgBox(String.Format(My.Resources.Resources.SomeFiguresReturnedErrors, vbCrLf), MsgBoxStyle.Exclamation)
            Case Ixdaza.CommonApi.ScenarioApplyToQuantityResult.QuantitiesAppliedButNotAll
                ApplySuccessful = True
                Call MsgBox(String.Format(My.Resources.Resources.QuantitiesAppliedButNotAll, vbCrLf), MsgBoxStyle.Exclamation)
            Case Ixdaza.CommonApi.ScenarioApplyToQuantityResult.QuantitiesAppliedSuccessfully
                ApplySuccessful = True
                Call MsgBox(String.Format(My.Resources.Resources.ScenarioHasBeenApplied, theWBSColumnName, theScenarioName), MsgBoxStyle.Information, My.Resources.Resources.ScenarioApplied)
        End Select
        ' On success, the WBS column whose row-0 comment ends with "{WBS_Quantity}" has its
        ' heading rewritten without reloading values. The previous IsModified state is restored,
        ' so this refresh alone does not ask for a save.
        If ApplySuccessful Then
            Me.someApplied = True
            'Changing the comment in WBS_Quantity
            For c = 26 To startingFreeColumn - 1
                If Not IsNothing(Me.theWorkbook.Worksheets(0).Cells(0, c).Comment) Then
                    If Me.theWorkbook.Worksheets(0).Cells(0, c).Comment.ToString.Trim.EndsWith("{WBS_Quantity}") Then
                        Dim wasModifiedBefore As Boolean = WorkbookView1.ActiveWorkbook.IsModified
                        Me.theWorkbook.Worksheets(0).Unprotect("")
                        WriteToHeading("WBS_Quantity", c, False)
                        Me.theWorkbook.Worksheets(0).Protect("")
                        WorkbookView1.ActiveWorkbook.IsModified = wasModifiedBefore
                        Exit For
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Delegates the removal to the estimate and then confirms it with a message.
    ''' </summary>
    Private Sub ClearCommentInQuantiyColumnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearCommentInQuantiyColumnToolStripMenuItem.Click
        theEstimate.setScenarioCommentToQuantityColumn("")
        Call MsgBox("The comment was removed from your quantity column. Apply a new scenario to set a comment again!", MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Definition of one WBS column that can be shown. It holds the heading texts and layout, where
    ''' FeedColumn reads the values (specialColumnID, otherwise the condensed or expanded column)
    ''' and how the column is formatted. Being a structure, entries read from listOfAvailableColumns
    ''' are copies.
    ''' </summary>
    Private Structure headingOfColumns
        ''' <summary>
        ''' Text shown in the insert list and written as the column's row-0 comment. It ends with
        ''' "{MNEMONIC}", which SaveToEstimate and InsertWBSColumn parse.
        ''' </summary>
        Dim stringToDisplayInLists As String

        '2 possibilities comming from the wbs fields repository
        Dim isMergedVertically As Boolean
        Dim toptext As String
        Dim bottomtext As String

        'Pointer in the original expanded view
        Dim colInExpanded As Integer

        'possibility with one from the  condensed view
        Dim colInCondensed As Integer
        ''' <summary>
        ''' Non-empty only for the four computed columns; FeedColumn checks it before the condensed
        ''' and expanded cases.
        ''' </summary>
        Dim specialColumnID As String 'It is an ID or isTotal? or isOption? - thus a string is used
        '
        Dim colWidth As Double
        ''' <summary>
        ''' Chooses between colInCondensed on the first sheet and colInExpanded on the second sheet
        ''' of the WBS workbook.
        ''' </summary>
        Dim isFromCondensed As Boolean
        Dim uniqueID As String
        Dim numberFormat As String
        Dim alignment As SpreadsheetGear.HAlign
        Dim wordWrap As Boolean
    End Structure

End Class
End Namespace
