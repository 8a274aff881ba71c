' Links the nomenclature sheet to the estimate's article databases, its printing and its undo
' positions. DbaseFindCurrentRow reads columns 1000 to 1004 of the active row to find the minute
' line behind it. It looks that line up in the Minutes table over SQLite, resolves the database
' file through GetDatabase and shows the matching article in a group or article manager window.
' Printing works on a copy of the workbook built by SetPageSetup, using page settings that
' GetPageSettings loads from the estimate information, or creates and saves there, under a key
' chosen by ViewType. GetPositionInfo and SetPosition capture and restore tab, selection and
' scroll for undo and redo, and the ribbon handlers store a choice before repainting.
Imports LorsaTro.Common
Imports QDV_GUI
Imports System.Windows.Forms
Imports LorsaTroGroupManager
Imports SyveVik
Imports MelneRia
Imports Utility = MelneRia.Utility

Namespace Quick_Devis.NET
    Partial Public Class clNomen
        Implements MelneRia.IEditColumns

        ''' <summary>
        ''' Finds the article behind the active row. When column 1000 is 1, the minute RowID comes
        ''' from column 1004; otherwise it comes from the first entry of taskreferences for that
        ''' row. A supplied DbaseInfo overrides the path number, name and full path stored with the
        ''' minute. With CanUseDescriptionField, an empty reference falls back to the description,
        ''' and a non-empty Reference argument wins over both.
        ''' </summary>
        Friend Sub DbaseFindCurrentRow(Optional DbaseInfo As QDAPI.QDVDatabaseInfo = Nothing, Optional CanUseDescriptionField As Boolean = False, Optional Reference As String = "", Optional ExactMatch As Boolean = True)
            Try
                Dim IdrowInBase As Int64

                Dim actrow As Integer = wbView.RangeSelection.Row

                ' Only rows whose column 1003 holds 1 or 2 carry a minute; any other row gets a
                ' warning and no window is opened.
                If Cells(actrow, 1003).Number = 2 Or Cells(actrow, 1003).Number = 1 Then
                    If Cells(actrow, 1000).Number = 1 Then
                        Dim taskId As String = Cells(actrow, 1001).Text
                        Dim lineNumber As Integer = Cells(actrow, 1002).Number
                        IdrowInBase = Cells(actrow, 1004).Number
                    Else
                        IdrowInBase = taskreferences(actrow).Values.ToArray()(0).RowIDInBase
                    End If

                    ' The RowID is bound as a parameter; the query returns the text fields used to
                    ' build the search article plus the stored database path number and file name.
                    Dim MinutesCmd As SQLite.SQLiteCommand = New SQLite.SQLiteCommand("Select Description, Reference, Manufacturer, Family, UserDefinedField, DatabasePath, DatabaseSource From Minutes Where RowID = @RowID", estimate.EstimateConnection)
                    MinutesCmd.Parameters.AddWithValue("@RowID", IdrowInBase)
                    Dim minutesAdapter As New SQLite.SQLiteDataAdapter(MinutesCmd)
                    Dim rowsInfo As New DataTable
                    minutesAdapter.Fill(rowsInfo)


                    ' Zero or several matching minutes end the search silently, without a message.
                    If rowsInfo.Rows.Count <> 1 Then Exit Sub

                    Dim row = rowsInfo.Rows.Item(0)

                    Dim pathNumber As Integer = row.Item("DatabasePath")
                    Dim DatabaseName As String = row.Item("DatabaseSource")
                    Dim FullPath As String

                    If DbaseInfo Is Nothing Then
                        FullPath = GetDatabase(pathNumber, DatabaseName)
                    Else
                        pathNumber = DbaseInfo.PathNo
                        DatabaseName = DbaseInfo.Name
                        FullPath = DbaseInfo.FullName
                    End If

                    ' When the path came from GetDatabase, the user has already been warned in
                    ' every branch that returns an empty string.
                    If FullPath = "" Then Exit Sub

                    Dim article As New QDAPI.ArticleDatabase.ArticlesImage.ArticlesImg

                    With article

                        .Description = row.Item("Description")
                        .Reference = row.Item("Reference")
                        .Family = row.Item("Family")
                        .Manufacturer = row.Item("Manufacturer")
                        .UserDefinedField = row.Item("UserDefinedField")

                        If CanUseDescriptionField Then

                            If .Reference = "" And .Description <> "" Then
                                .Reference = .Description
                            End If

                        End If

                        If Reference <> "" Then
                            .Reference = Reference
                        End If

                    End With


                    ' The extension test is case-insensitive, so .GRP and .grp both open through
                    ' the group manager; every other path opens through the article manager.
                    If FullPath.ToLower.EndsWith(".grp") Then


                        Dim g = clSetManagement.OpenGroupManager(pathNumber, DatabaseName, FullPath, estimate.MyAPI)

                        ' A fixed view is switched back to the standard view before ShowRow is
                        ' called.
                        If g.CurrentViewMode = ViewMode.Fixed_Certain_View Then

                            g.StandardView()

                        End If

                        g.ShowRow(article, Nothing, QDAPI.Common.RowType.MinutesOrFamilyOrManufacturerRow, ExactMatch)

                        g.BringToFront()

                    Else

                        Dim d = clArticleManagement.OpenArticleManager(pathNumber, DatabaseName, FullPath, estimate.MyAPI, False)


                        ' A Fixed3D border is taken as the sign of a non-standard articles view,
                        ' which is reset to the standard view before searching.
                        If d.FormBorderStyle = FormBorderStyle.Fixed3D Then
                            d.SetArticlesView(ViewMode.Standard_View)
                        End If

                        d.ShowRow(article)

                        d.BringToFront()

                    End If

                Else

                    MsgBox(My.Resources.Resources.Minutes_Msg_FindCurrentRow, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)

                End If

            Catch ex As Exception

                MyError(ex, True)

            End Try

        End Sub


        Friend Sub DbaseReplaceByArticle()

        End Sub

        ''' <summary>
        ''' Resolves a stored path number and file name to a full database path, or returns an empty
        ''' string after warning the user. Path numbers outside 1 to 100 are rejected at once. If
        ''' the exact file is missing on a local path, the newest matching database in that folder
        ''' is used, and filename is updated through ByRef so the caller sees the substituted name.
        ''' Remote paths get no such fallback.
        ''' </summary>
        Friend Function GetDatabase(ByRef path As Integer, ByRef filename As String) As String

            If path < 1 Or path > 100 Then

                MsgBox(My.Resources.Resources.Minutes_Msg_SelectedRowHasNoDbase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)

                Return ""

            Else

                Dim dbasepath As String = estimate.MyAPI.GetDatabasePath(path, False, False)

                Dim fullPath As String = dbasepath & filename

                If QDAPI.QDVDatabaseInfo.Exists(dbasepath, filename) Then

                    Return fullPath

                ElseIf QDAPI.QdvDatabasePath.IsRemotePath(dbasepath) Then

                    MsgBox(My.Resources.Resources.Minutes_Msg_DatabaseDoesNotExist, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)

                    Return ""

                Else

                    ' The separator is added before the fallback lookup so that folder and file
                    ' name form one path.
                    If Not (dbasepath.EndsWith("\")) Then dbasepath += "\"

                    ' Only the file name part of the latest match is kept, and it is checked again
                    ' with Exists before being returned.
                    Dim latest As String = QDAPI.Common.GetLatestDatabaseInDirectory(dbasepath & filename)
                    filename = System.IO.Path.GetFileName(latest)

                    If QDAPI.QDVDatabaseInfo.Exists(dbasepath, filename) Then

                        Return dbasepath & filename

                    Else

                        MsgBox(My.Resources.Resources.Minutes_Msg_DatabaseDoesNotExist, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)

                        Return ""

                    End If

                End If

            End If

        End Function


        ''' <summary>
        ''' Accepts only a single cell in a single area whose row (or the row below, through
        ''' GetTaskId) carries a 24-character task id. It also needs a positive line number from
        ''' GetLineNr, either at this row or starting one row above. The -5 that GetLineNr returns
        ''' for empty or non-numeric cells fails this test.
        ''' </summary>
        Private Function CheckSelectionIsOK(range As SpreadsheetGear.IRange) As Boolean

            If range.AreaCount <> 1 Then Return False

            If range.CellCount <> 1 Then Return False

            Dim row As Integer = range.Row

            Dim id As String = GetTaskId(row)
            If id.Length <> 24 Then Return False

            If GetLineNr(row) > 0 Then

                Return True

            ElseIf GetLineNr(row - 1) > 0 Then

                Return True

            Else

                Return False

            End If

        End Function


        ''' <summary>
        ''' indexref, linenumber and rowid are passed to the selection check and then on to
        ''' CopyToBufferFromDetail; nothing is copied when the check returns False.
        ''' </summary>
        Friend Sub CopyToBuffer(BufferId As Integer)

            Try

                Dim indexref As String = ""

                Dim linenumber, rowid As Integer

                If Not CheckSelectionIsOK(indexref, linenumber, rowid, False) Then Exit Sub

                estimate.CopyToBufferFromDetail(indexref, linenumber, rowid, BufferId, False, True)

            Catch ex As Exception
                MyError(ex, True)
            End Try

        End Sub

        ''' <summary>
        ''' Reports through ByRef flags whether the selection can be used and whether it is one
        ''' cell. SingleCell is left unchanged when the selection is invalid or an exception is
        ''' caught.
        ''' </summary>
        Friend Sub CheckSelection(ByRef Valid As Boolean, ByRef SingleCell As Boolean)

            Dim indexref As String = ""
            Dim linenumber, rowid As Integer
            Try

                If Not CheckSelectionIsOK(indexref, linenumber, rowid, False) Then

                    Valid = False

                Else

                    Valid = True

                    If wsheet.WindowInfo.RangeSelection.CellCount = 1 Then

                        SingleCell = True

                    Else

                        SingleCell = False

                    End If

                End If


            Catch ex As Exception
                MyError(ex, True)
            End Try

        End Sub

        ''' <summary>
        ''' Takes a snapshot of the view for undo and redo. Both delegates point to SetPosition, and
        ''' the scroll is read from pane 3, the same pane SetPosition writes back.
        ''' </summary>
        Private Function GetPositionInfo() As PositionInfoNomen

            Return New PositionInfoNomen With {.UndoFunction = New clUndoBase2.UndoRedoFunction(AddressOf SetPosition), _
                                               .RedoFunction = New clUndoBase2.UndoRedoFunction(AddressOf SetPosition), _
                                               .SelectedTab = frmEstimate.TabControl1.SelectedIndex, _
                                               .SelectedRange = wsheet.WindowInfo.RangeSelection, _
                                               .SelectedCell = wsheet.WindowInfo.ActiveCell, _
                                               .ScrollRow = wsheet.WindowInfo.Panes.Item(3).ScrollRow, _
                                               .ScrollCol = wsheet.WindowInfo.Panes.Item(3).ScrollColumn, _
                                               .ChangeDate = Date.Now}

        End Function

        ''' <summary>
        ''' Restores a snapshot from GetPositionInfo: tab, selection and active cell first, then a
        ''' refresh of the selected rows through UpdateSheet, then the scroll of pane 3. The CType
        ''' cast sits outside the Try, so an argument that is not a PositionInfoNomen throws from
        ''' here.
        ''' </summary>
        Friend Sub SetPosition(Pos_Info As clUndoBase2.PositionInfo)

            With CType(Pos_Info, PositionInfoNomen)

                Try
                    frmEstimate.TabControl1.SelectedIndex = .SelectedTab
                    wbView.SelectAndBringToFront()
                    wbView.RangeSelection = .SelectedRange
                    .SelectedCell.Activate()


                    ' tooleft carries state down the selection. A row with column 1003 equal to 1
                    ' sets it to False when column 1000 is above 1, and to True otherwise. Later
                    ' rows whose column 1000 is 1 are skipped while it stays False. Example: row 5
                    ' has 1003=1 and 1000=3, and rows 6 and 7 have 1000=1 and 1003 not 1; only row
                    ' 5 is updated.
                    Dim tooleft As Boolean = True

                    Dim ori As Integer = wbView.RangeSelection.Row
                    Dim max As Integer = wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1

                    Dim x As Integer

                    For x = ori To max

                        If Cells(x, 1003).Number = 1 Then

                            If Cells(x, 1000).Number > 1 Then

                                tooleft = False

                            Else
                                tooleft = True

                            End If
                        End If


                        If Cells(x, 1000).Number = 1 And tooleft = False Then

                        Else

                            UpdateSheet(x)


                        End If
                    Next
                    wsheet.WindowInfo.Panes.Item(3).ScrollRow = .ScrollRow
                    wsheet.WindowInfo.Panes.Item(3).ScrollColumn = .ScrollCol

                Catch ex As Exception


                Finally
                    ' NeedsRefresh is set even when restoring the position fails part way.
                    NeedsRefresh = True

                End Try

            End With


            ' The overview and ribbon are refreshed after the Try so they follow the restored
            ' selection. A pending repaint is announced, its flag cleared, and then run.
            FillOverview()
            AdaptRibbon()
            If RePaintNeeded Then
                MsgBox(My.Resources.Resources.Nomen_Msg_NomenclaturesWillBeRepainted, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                RePaintNeeded = False
                RepaintView(False, True, False)
            End If
        End Sub


        ''' <summary>
        ''' Reads the task id text from column 1001, falling back to the row below when the cell is
        ''' Nothing; returns an empty string when both are Nothing.
        ''' </summary>
        Private Function GetTaskId(row As Integer) As String
            If Cells.Item(row, 1001) Is Nothing Then
                If Cells.Item(row + 1, 1001) Is Nothing Then
                    Return ""
                Else
                    Return Cells.Item(row + 1, 1001).Text
                End If
            Else
                Return Cells.Item(row, 1001).Text
            End If
        End Function
        ''' <summary>
        ''' Uses the same row-then-next-row fallback for column 1002. Missing or non-numeric cells
        ''' give -5, so callers treat any negative result as no line. Zero is a real value, the one
        ''' GetRowWithHeader searches for.
        ''' </summary>
        Private Function GetLineNr(row As Integer) As Integer
            If Cells.Item(row, 1002) Is Nothing Then
                If Cells.Item(row + 1, 1002) Is Nothing Then
                    Return -5
                Else
                    Dim t = Cells.Item(row + 1, 1002).Type
                    If t = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                        Return Cells(row + 1, 1002).Number
                    Else
                        Return -5
                    End If

                End If
            Else
                Dim t = Cells.Item(row, 1002).Type
                If t = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                    Return Cells(row, 1002).Number
                Else
                    Return -5
                End If
            End If
        End Function

        ''' <summary>
        ''' Walks upward from row to row 1 and returns the first row whose line number is 0, or -1
        ''' if none; row 0 is never examined.
        ''' </summary>
        Private Function GetRowWithHeader(row As Integer) As Integer
            For x = row To 1 Step -1
                If GetLineNr(x) = 0 Then Return x
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Walks downward to LastRow and returns the first row with a negative line number, which
        ''' includes the -5 for empty or non-numeric cells; it returns -1 if none is found.
        ''' </summary>
        Private Function GetRowWithTotals(row As Integer) As Integer
            For x = row To LastRow
                If GetLineNr(x) < 0 Then Return x
            Next
            Return -1
        End Function

        Friend Sub Filter1Changed(ByVal selection As String)

            ' The displayed text is mapped to an id through the estimate's sorted list, kept on
            ' the form and stored in the estimate information before the repaint.
            frmEstimate.NomenclaturesFilter1 = frmEstimate.MatchingEstimate.Filter1SortedList.Item(selection)
            estimate.SetInformation("NomenclaturesFilter1", frmEstimate.MatchingEstimate.Filter1SortedList.Item(selection), "", True, True)

            RepaintView(False, False, True)

        End Sub

        Friend Sub ModeChanged(selection As String)

            frmEstimate.NomenclaturesMode = frmEstimate.MatchingEstimate.ModeList.Item(selection)
            estimate.SetInformation("NomenclaturesMode", frmEstimate.MatchingEstimate.ModeList.Item(selection), "", True, True)
            RepaintView(True, False, True)

        End Sub

        Friend Sub GroupByChanged(selection As String)

            frmEstimate.NomenclaturesGroupBy = frmEstimate.MatchingEstimate.GroupbySortedList.Item(selection)
            ' GroupBy and SortBy store their value in the text argument with 0 as the number,
            ' while Filter1 and Mode pass theirs as the number.
            estimate.SetInformation("NomenclaturesGroupBy", 0, frmEstimate.MatchingEstimate.GroupbySortedList.Item(selection), True, True)
            RepaintView(True, False, True)

        End Sub

        Friend Sub SortByChanged(selection As String)

            frmEstimate.NomenclaturesSortBy = frmEstimate.MatchingEstimate.SortBySortedList.Item(selection)
            estimate.SetInformation("NomenclaturesSortBy", 0, frmEstimate.MatchingEstimate.SortBySortedList.Item(selection), True, True)
            RepaintView(True, False, True)

        End Sub

        Friend Sub ColorChanged(selection As String)

            ' The color choice is only kept on the form and is not written to the estimate
            ' information.
            frmEstimate.NomenclaturesColor = frmEstimate.MatchingEstimate.ColorSortedList.Item(selection)
            RepaintView(True, False, True)

        End Sub

        Friend Sub TaskChanged(SelectedTask As String, SelectedText As String)

            frmEstimate.NomenclaturesTask = SelectedTask
            frmEstimate.NomenclaturesText = SelectedText
            ' ActualTaskIndex is updated before the repaint so the repaint uses the newly chosen
            ' task.
            ActualTaskIndex = frmEstimate.NomenclaturesTask
            RepaintView(False, True, True)

        End Sub

        ''' <summary>
        ''' Prints the copy built by SetPageSetup, so its border and page changes apply to the copy
        ''' only. The Finally closes the copy's workbooks and disposes its view even when printing
        ''' throws.
        ''' </summary>
        Friend Sub Print(landscape As Boolean)

            Dim wb = SetPageSetup(landscape, Nothing)
            If wb Is Nothing Then Exit Sub
            Try
                wb.Print(SpreadsheetGear.Printing.PrintWhat.ActiveSheet, True)
            Finally
                wb.ActiveWorkbookSet.Workbooks.Close()
                wb.Dispose()
            End Try

        End Sub

        ''' <summary>
        ''' Same copy-then-discard pattern as Print, but shows the preview instead.
        ''' </summary>
        Friend Sub PrintPreview(landscape As Boolean)

            Dim wb = SetPageSetup(landscape, Nothing)
            If wb Is Nothing Then Exit Sub
            Try
                wb.PrintPreview(SpreadsheetGear.Printing.PrintWhat.ActiveSheet)
            Finally
                wb.ActiveWorkbookSet.Workbooks.Close()
                wb.Dispose()
            End Try

        End Sub

        ''' <summary>
        ''' Builds a print copy with the given settings and returns its active worksheet. Unlike
        ''' Print, the copy is not closed here, so its lifetime rests with the caller.
        ''' </summary>
        Friend Function GetWorkSheetCallBack(Name As String, PageSettings As Elegant.Ui.QDV.OurPageSettings) As SpreadsheetGear.IWorksheet

            Dim wb = SetPageSetup(True, PageSettings)
            Return wb.ActiveWorksheet

        End Function

        ''' <summary>
        ''' Maps the view type to the estimate information key that holds its page settings; any
        ''' other view type gets an empty key.
        ''' </summary>
        Private Function GetSettingsName() As String

            Select Case ViewType

                Case QDAPI.Estimate.ViewType.Nomenclatures
                    Return "Nomenclatures_PageSettings"

                Case QDAPI.Estimate.ViewType.Gantt
                    Return "Gantt_PageSettings"

                Case QDAPI.Estimate.ViewType.BoQ
                    Return "WBS_PageSettings"

                Case Else

                    Return ""

            End Select

        End Function

        ''' <summary>
        ''' Stores the settings as XML only when the user profile enables it, but applies them to
        ''' the worksheet in every case.
        ''' </summary>
        Friend Sub StorePageSettings(worksheet As SpreadsheetGear.IWorksheet, PageSettings As Elegant.Ui.QDV.OurPageSettings)

            If estimate.UserProfile.PageSettings Then
                Dim xml As String = PageSettings.Serialize()
                estimate.SetInformation(GetSettingsName(), 0, xml, True, True)
            End If

            PageSettings.SetPageSettings(worksheet, estimate.FullPathOnDisk)

        End Sub

        ''' <summary>
        ''' Loads the saved settings XML for the current view. A failed or empty read produces
        ''' defaults: landscape, one page wide with no height limit, a view-specific header and the
        ''' class footers. Those defaults are saved at once, so later calls deserialize them.
        ''' </summary>
        Friend Function GetPageSettings() As Elegant.Ui.QDV.OurPageSettings

            Dim xml As String = ""

            Try
                xml = estimate.GetInformationText(GetSettingsName(), True)
            Catch ex As Exception

            End Try

            If xml <> "" Then

                Return Elegant.Ui.QDV.OurPageSettings.Deserialize(xml)

            Else

                Dim newSettings As New Elegant.Ui.QDV.OurPageSettings

                With newSettings

                    .Landscape = True

                    .FitToPages = True
                    .FitToPagesWide = 1
                    .FitToPagesTall = 0
                    Select Case ViewType
                        Case QDAPI.Estimate.ViewType.Nomenclatures
                            .CenterHeader = My.Resources.Resources.Print_Nomenclatures
                        Case QDAPI.Estimate.ViewType.Gantt
                            ' &F is the header code that prints the workbook file name.
                            .CenterHeader = My.Resources.Resources.GanttMinutes & "&F"
                        Case QDAPI.Estimate.ViewType.BoQ
                            .CenterHeader = My.Resources.Resources.BoQMinutes & "&F"
                    End Select
                    .LeftFooter = LeftFooter
                    .CenterFooter = CenterFooter
                    .RightFooter = Rightfooter

                End With

                xml = newSettings.Serialize

                estimate.SetInformation(GetSettingsName(), 0, xml, True, True)

                Return newSettings

            End If

        End Function

        ''' <summary>
        ''' Saves the live workbook to memory in Excel 97-2003 format and reopens it in a new view
        ''' with background calculation off. This way print-only changes never reach the displayed
        ''' sheet.
        ''' </summary>
        Friend Function SetPageSetup(landscape As Boolean, Optional PageSettings As Elegant.Ui.QDV.OurPageSettings = Nothing) As SpreadsheetGear.Windows.Forms.WorkbookView

            Dim buffer = wbView.ActiveWorkbook.SaveToMemory(SpreadsheetGear.FileFormat.Excel8)

            Dim newwb As SpreadsheetGear.Windows.Forms.WorkbookView = New SpreadsheetGear.Windows.Forms.WorkbookView With {.BackgroundCalculation = False}

            ' The new view's own starting workbook is closed, so the copy is the only workbook in
            ' its set.
            newwb.ActiveWorkbookSet.Workbooks.Close()
            Dim wb As SpreadsheetGear.IWorkbook = newwb.ActiveWorkbookSet.Workbooks.OpenFromMemory(buffer)

            newwb.ActiveWorkbook = wb
            Dim ws As SpreadsheetGear.IWorksheet = wb.Worksheets(0)

            ' The copy is unprotected so that its borders and page setup can be changed.
            ws.Unprotect("")
            Dim psetup As SpreadsheetGear.IPageSetup = ws.PageSetup

            ' When MaxCol is 0 no print area is set. Otherwise the area runs from row 0, column 1
            ' to LastRow, MaxCol, leaving column 0 out, and its inner and bottom borders are
            ' removed.
            If MaxCol > 0 Then

                Dim area As SpreadsheetGear.IRange = ws.Cells(0, 1, LastRow, MaxCol)

                With area.Borders(SpreadsheetGear.BordersIndex.InsideVertical)
                    .LineStyle = SpreadsheetGear.LineStyle.None
                    .Color = SpreadsheetGear.Colors.Black
                End With

                With area.Borders(SpreadsheetGear.BordersIndex.InsideHorizontal)
                    .LineStyle = SpreadsheetGear.LineStyle.None
                    .Color = SpreadsheetGear.Colors.Black
                End With

                With area.Borders(SpreadsheetGear.BordersIndex.EdgeBottom)
                    .LineStyle = SpreadsheetGear.LineStyle.None
                    .Color = SpreadsheetGear.Colors.Black
                End With


                psetup.PrintArea = area.Address

            End If

            ' The first two sheet rows repeat at the top of each printed page.
            psetup.PrintTitleRows = "$1:$2"

            ' Without explicit settings the stored ones are used, which may create and save the
            ' defaults.
            If PageSettings Is Nothing Then
                PageSettings = GetPageSettings()
            End If

            PageSettings.SetPageSettings(ws, estimate.FullPathOnDisk)


            Return newwb

        End Function

        ''' <summary>
        ''' Runs only for modes other than the two filtered minutes-only modes. It resets the
        ''' environment stack to one fresh environment and fills that from the active cell: the
        ''' column maps to HardColumn through VarInfoOnPosition, and the row gives the task, line
        ''' and RowID.
        ''' </summary>
        Friend Sub SetCurrentEnvironment(AllowFirstMatching As Boolean)

            If Not (NomenclaturesMode = QDAPI.Estimate.NomenModeIds.Filtered_Minutes_Only Or NomenclaturesMode = QDAPI.Estimate.NomenModeIds.Filtered_Minutes_Dates_Only) Then

                'With the other modes there are always more than 1 minute in a groupstructure with their own dataentrystructure with a different environment behind it, we first take the first one.


                frmEstimate.CurrentEnvironment = New frmEstimate.MyEnvironment
                frmEstimate.EnvironmentStack.Clear()
                frmEstimate.EnvironmentStack.Push(frmEstimate.CurrentEnvironment)

                Dim strtaskindex As String = ""

                ' Column 0 is never looked up in VarInfoOnPosition.
                If wbView.ActiveCell.Column > 0 Then

                    If VarInfoOnPosition.ContainsKey(wbView.ActiveCell.Column) Then

                        frmEstimate.CurrentEnvironment.HardColumn = VarInfoOnPosition(wbView.ActiveCell.Column).ColumnID

                    End If

                End If

                ' Rows 0 and 1 are the title rows; the method leaves with no task, and the tree
                ' view is not adapted.
                If wbView.ActiveCell.Row < 2 Then

                    frmEstimate.CurrentEnvironment.taskindex = ""
                    frmEstimate.CurrentEnvironment.linenumber = -1
                    Exit Sub

                Else

                    If Cells(wbView.ActiveCell.Row, 1000).Number = 1 Then

                        frmEstimate.CurrentEnvironment.taskindex = Cells(wbView.ActiveCell.Row, 1008).Text
                        frmEstimate.CurrentEnvironment.linenumber = Cells(wbView.ActiveCell.Row, 1002).Number
                        frmEstimate.CurrentEnvironment.RowID = Cells(wbView.ActiveCell.Row, 1004).Number
                        strtaskindex = Cells(wbView.ActiveCell.Row, 1008).Text

                    ElseIf Cells(wbView.ActiveCell.Row, 1000).Number > 1 Then
                        If Cells(wbView.ActiveCell.Row, 1003).Number = 1 Then

                            If AllowFirstMatching Then

                                Dim s = taskreferences(wbView.ActiveCell.Row)
                                frmEstimate.CurrentEnvironment.taskindex = s.Values(0).BoQHexIndex
                                frmEstimate.CurrentEnvironment.linenumber = s.Values(0).Linenumber
                                frmEstimate.CurrentEnvironment.RowID = s.Values(0).RowIDInBase
                                frmEstimate.CurrentEnvironment.HeaderSelected = True
                                strtaskindex = s.Values(0).BoQHexIndex

                            End If

                        End If

                    End If

                End If
                ' A task index that is not 24 characters long, or a negative line number, is reset
                ' to an empty index and -1 before the tree view is adapted.
                If frmEstimate.CurrentEnvironment.taskindex.Length <> 24 Or frmEstimate.CurrentEnvironment.linenumber < 0 Then
                    frmEstimate.CurrentEnvironment.taskindex = ""
                    frmEstimate.CurrentEnvironment.linenumber = -1
                    strtaskindex = ""
                End If

                frmEstimate.TreeViewAdapt(strtaskindex, "", 0, True, False)

            End If

        End Sub

        ''' <summary>
        ''' Only marks the view as out of date. The listed change kinds set Invalidated, Restart
        ''' also sets ReinitFlag, and other kinds are ignored; no repaint is done here.
        ''' </summary>
        Public Sub EstimateChanged(sender As Object, e As QDAPI.Estimate.EstimateChangedEventArgs)

            Select Case e.ChangedPart

                Case QDAPI.Estimate.WhatIsChanged.Lines
                    Invalidated = True

                Case QDAPI.Estimate.WhatIsChanged.ExchangeRate
                    Invalidated = True

                Case QDAPI.Estimate.WhatIsChanged.GroupNumbers
                    Invalidated = True

                Case QDAPI.Estimate.WhatIsChanged.Materials
                    Invalidated = True

                Case QDAPI.Estimate.WhatIsChanged.Subcontracts
                    Invalidated = True

                Case QDAPI.Estimate.WhatIsChanged.NomenModes
                    Invalidated = True

                Case QDAPI.Estimate.WhatIsChanged.Restart
                    Invalidated = True
                    ReinitFlag = True

            End Select

        End Sub

        ''' <summary>
        ''' Writing c back keeps the change if ColumnDefiner is a structure, because changing a
        ''' structure read from the list alters only that copy.
        ''' </summary>
        Private Sub SetSystemPositionOfField(varcols As SortedList(Of String, QDAPI.ColumnDefiner), ColumnID As String, position As Integer)

            Dim c = varcols(ColumnID)

            c.SystemPositionOfField = position

            varcols(ColumnID) = c

        End Sub


        ''' <summary>
        ''' Returns the estimate's column definitions for the view behind the current view type; any
        ''' other view type returns Nothing.
        ''' </summary>
        Public Function GetColumnDefinitionMap() As Dictionary(Of String, QDAPI.ColumnDefiner) Implements IEditColumns.GetColumnDefinitionMap

            Dim varcols As Dictionary(Of String, QDAPI.ColumnDefiner) = Nothing

            Select Case ViewType

                Case QDAPI.Estimate.ViewType.Nomenclatures

                    Dim viewtoreturn As QDAPI.Estimate.View = QDAPI.Estimate.View.TaskDetail
                    varcols = frmEstimate.MatchingEstimate.GetColumnDefinitionMap(viewtoreturn, True, "")

                Case QDAPI.Estimate.ViewType.BoQ

                    Dim viewtoreturn As QDAPI.Estimate.View = QDAPI.Estimate.View.BoQ
                    varcols = frmEstimate.MatchingEstimate.GetColumnDefinitionMap(viewtoreturn, True, "")

                Case QDAPI.Estimate.ViewType.Gantt

                    Dim viewtoreturn As QDAPI.Estimate.View = QDAPI.Estimate.View.Gantt_Planning
                    varcols = frmEstimate.MatchingEstimate.GetColumnDefinitionMap(viewtoreturn, True, "")

            End Select

            Return varcols

        End Function

        ''' <summary>
        ''' Opens the Gantt assignment dialog on the active row's task and line. It returns the
        ''' edited image on OK and Nothing otherwise, disposing the dialog in both cases.
        ''' </summary>
        Private Function HandleGanttCell() As QDAPI.GanttImage

            Dim f As New frmGanttAssign(frmEstimate)
            Dim result As QDAPI.GanttImage = Nothing

            f.GanttImage = estimate.GetRowInfoGantt(GetTaskId(wbView.ActiveCell.Row), GetLineNr(wbView.ActiveCell.Row))

            If f.ShowDialog = DialogResult.OK Then

                result = f.GanttImage

            End If

            f.Dispose()
            Return result

        End Function


        ''' <summary>
        ''' Uses the same row-then-next-row lookup as GetLineNr, for column 1004. -1 means missing,
        ''' non-numeric, or an exception.
        ''' </summary>
        Private Function GetRowID(row As Integer) As Long

            Try
                If Cells.Item(row, 1004) Is Nothing Then
                    If Cells.Item(row + 1, 1004) Is Nothing Then
                        Return -1
                    Else
                        Dim t = Cells.Item(row + 1, 1004).Type
                        If t = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                            Return Cells(row + 1, 1004).Number
                        Else
                            Return -1
                        End If

                    End If
                Else
                    Dim t = Cells.Item(row, 1004).Type
                    If t = SpreadsheetGear.Advanced.Cells.ValueType.Number Then

                        Return Cells(row, 1004).Number

                    Else

                        Return -1
                    End If
                End If

            Catch ex As Exception

                Return -1

            End Try

        End Function


        ''' <summary>
        ''' Runs only when the column profile allows formatting. The Static catflags keeps the last
        ''' dialog category across calls, starting at Edit; None keeps the one already stored.
        ''' </summary>
        Public Sub FormatCells(category As MelneRia.FormatCells.CategoryFlags)

            If GetColumnProfile.Formatting Then


                Static catflags As MelneRia.FormatCells.CategoryFlags = MelneRia.FormatCells.CategoryFlags.Edit

                If category <> MelneRia.FormatCells.CategoryFlags.None Then catflags = category


                Try
                    ' A sheet with fewer than four used rows is left unformatted.
                    If wbView.ActiveWorksheet.UsedRange.RowCount < 4 Then Exit Sub

                    ' The selection is intersected with row index 3, so only its cells on that row
                    ' set which columns are formatted; a selection that misses that row stops
                    ' here.
                    Dim insert As SpreadsheetGear.IRange = wbView.RangeSelection.Intersect( _
                        wbView.ActiveWorksheet.Cells.Item(3, 0).EntireRow)

                    If insert Is Nothing Then Exit Sub

                    Dim myDialog = WbkViewUtility.GetFormatCellsDialog(insert, VarColsNomen, catflags, frmEstimate.clUserProfile.Admin)
                    myDialog.DisabledAlignmentCategory = ucFormatCellsAlignment.FormatDefinedFlags.Alignment

                    If myDialog.ShowDialog = Windows.Forms.DialogResult.OK Then

                        catflags = myDialog.SelectedCategory

                        ' The output fields are read before Dispose, then stored as column
                        ' definitions, and the view is repainted.
                        Dim data = myDialog.OutputFields
                        myDialog.Dispose()

                        WbkViewColumns.FormatCellsStore(wbView, VarColsNomen, AddressOf estimate.SetColumnDefinition, ViewForColumnDefs, data, VarInfoOnPosition)

                        RepaintView(True, False, True)

                    Else

                        myDialog.Dispose()

                    End If


                    myDialog = Nothing

                Catch ex As System.Exception

                    Utility.MyError(ex, True)

                End Try
            End If

        End Sub

    End Class

End Namespace
