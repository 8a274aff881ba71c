' Handles editing actions on the nomenclature grid: a column properties dialog, edit-mode
' switching, building an export copy of the sheet, colour marking, collapsing columns, and filling
' selected rows from article databases. VarInfoOnPosition maps sheet column positions to column
' IDs, and VarColsNomen maps those IDs to column definitions; almost every method reads both.
' Article replacement runs through ReplaceArticles, whether it comes from CopyArticles or from
' DragDrop. NoUndoAlreadyAsked and cb carry the user's answers from the first row that shows
' messages to the rows that follow, so the first row must be processed first.
Imports BridgeVecteurPlus
Imports MelneRia
Imports LorsaTro.Common

Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Windows.Forms

Namespace Quick_Devis.NET
Partial Public Class clNomen
    Implements IEditColumns

    ''' <summary>
    ''' Set in ReplaceArticles when messages are shown. It is True to keep fields whose replace mode
    ''' is 0, and False after the user picks ReplaceAll. Because it is a field, rows processed
    ''' without messages reuse the answer given for the first row.
    ''' </summary>
    Private cb As Boolean

    '--- IEditColumns implementation

    Public Sub PropertiesColumn()
        ' Reads the view's definition and the frozen view's definition for the same column ID, and
        ' passes both to the dialog.
        Dim selection = wbView.RangeSelection
        ' Only a selection of one column in one area opens the dialog.
        If selection.AreaCount > 1 Then Exit Sub
        ' The position map is indexed by the selected column, so it must exist before any lookup.
        If selection.ColumnCount <> 1 OrElse VarInfoOnPosition Is Nothing Then Exit Sub
        Dim SinglePos = selection.Column
        Dim colDefView = VarColsNomen(VarInfoOnPosition(SinglePos).ColumnID)
        Dim colDefFixed = Estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.Freeze, False, "").Item(VarInfoOnPosition(SinglePos).ColumnID)
        Dim frmprops = New frmProperties(colDefFixed, colDefView)
        frmprops.ShowDialog()
        ' Dispose is called explicitly because a form shown with ShowDialog is not disposed when
        ' it closes.
        frmprops.Dispose()
    End Sub

#Region "drag and drop"

    ''' <summary>
    ''' Does nothing when the mode is already the requested one, which avoids a needless repaint.
    ''' </summary>
    Public Sub StartEditEndEdit(EditMode As Boolean)
        If Me.frmEstimate.EditEnabled <> EditMode Then
            Me.frmEstimate.EditEnabled = EditMode
            Me.frmEstimate.BottomViewSplitter.IsSplitterFixed = False
            RepaintView(True, True, False)
        End If

    End Sub

    ''' <summary>
    ''' Round-trips the active workbook through Excel8 bytes into a new workbook set, so the
    ''' deletions and formatting below never touch the workbook on screen. It returns that detached
    ''' copy.
    ''' </summary>
    Friend Function GetExportWorkbook() As IWorkbook
        Dim clonedWorkbook As IWorkbook
        Dim wbSet As IWorkbookSet

        ' Clone the active workbook.
        Dim clonedWorkbookBytes() As Byte = wbView.ActiveWorkbook.SaveToMemory(SpreadsheetGear.FileFormat.Excel8)
        wbSet = SpreadsheetGear.Factory.GetWorkbookSet()
        clonedWorkbook = wbSet.Workbooks.OpenFromMemory(clonedWorkbookBytes)

        ' Get the first worksheet.
        Dim ws As IWorksheet = clonedWorkbook.Worksheets(0)
        ' Protection is removed so that rows and columns can be deleted and inserted below.
        ws.Unprotect("")

        Dim isSelection As Boolean = False
        Dim selRow As Integer = 0
        Dim selEndRow As Integer = 0
        Dim selColumn As Integer = 0
        Dim selEndColumn As Integer = 0
        ' A single selected cell exports the whole sheet. Larger selections store inclusive
        ' bounds: a selection starting at row 5 with 3 rows gives selRow 5 and selEndRow 7.
        If wbView.RangeSelection.CellCount > 1 Then
            isSelection = True
            selRow = wbView.RangeSelection.Row
            selEndRow = wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
            selColumn = wbView.RangeSelection.Column
            selEndColumn = wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1
        End If

        ws.UsedRange.Copy(ws.UsedRange, PasteType.FormulasAndNumberFormats, PasteOperation.None, False, False)

        If isSelection Then
            ' Rows below the selection are deleted before the rows above it, so selRow keeps its
            ' index. With rows 5–7 selected on a 20-row used range, rows 8–19 go first, then rows
            ' 2–4, leaving header rows 0–1 and the selection.
            If selEndRow + 1 <= ws.UsedRange.RowCount - 1 Then
                ws.Cells(selEndRow + 1, 0, ws.UsedRange.RowCount - 1, 0).EntireRow.Delete()
            End If
            If 2 <= (selRow - 1) Then
                ws.Cells(2, 0, selRow - 1, 0).EntireRow.Delete()
            End If
        End If

        ' Header merges are removed before a row is inserted above them and names are written into
        ' each column. MergeHeaderFields rebuilds them afterwards.
        CommonUtility.SafeUnMergeRange(ws.Cells(0, 0, 0, 1000))

        ' Insert a new row
        ws.Cells(0, 0).EntireRow.Insert()

        ' Set formats for the inserted row
        ws.Cells(0, 0).EntireRow.NumberFormat = "@"
        ' The inserted row receives column IDs as text. The former first row is now row 1 and
        ' receives the parent names.
        ws.Cells(0, 0).EntireRow.Hidden = True 'Hide field name locator
        ' and then alignment etc.
        ws.Cells(0, 0).EntireRow.WrapText = False
        ws.Cells(0, 0).EntireRow.HorizontalAlignment = HAlign.Left
        ws.Cells(0, 0).EntireRow.VerticalAlignment = VAlign.Bottom

        ' Set field names
        Dim MaxCol = 0
        ' Only positions whose column ID has a definition get names. Both headers are written,
        ' while MaxCol tracks the widest position below 1000, so positions of 1000 and above never
        ' widen the export.
        Dim varKey As Integer
        For Each varKey In VarInfoOnPosition.Keys

            If VarColsNomen.ContainsKey(VarInfoOnPosition(varKey).ColumnID) Then
                Dim coldef = VarColsNomen.Item(VarInfoOnPosition(varKey).ColumnID)
                ws.Cells(0, varKey).Value = coldef.ColumnId
                ws.Cells(1, coldef.PositionOfField).Value = coldef.ParentNameL("")
            End If

            If varKey < 1000 AndAlso varKey > MaxCol Then MaxCol = varKey
        Next

        ' Removes every column to the right of the last mapped position.
        ws.Cells(0, MaxCol + 1, 0, 1100).EntireColumn.Delete()
        ' Hidden columns are deleted right to left so earlier deletions do not shift columns not
        ' yet visited. Selection bounds follow the deletions: with columns 4–6 selected, deleting
        ' hidden column 2 gives 3–5, while deleting hidden column 5 gives 4–5.
        For i As Integer = MaxCol To 0 Step -1
            If ws.Cells(0, i).EntireColumn.Hidden Then
                ws.Cells(0, i).EntireColumn.Delete()
                If isSelection Then
                    If selColumn > i Then selColumn -= 1
                    If selEndColumn >= i Then selEndColumn -= 1
                End If
            End If
        Next
        ' Column 0 is always removed. In a selection starting at column 0, selColumn is raised to
        ' 1 so only that column goes. A selection starting at column 3 deletes columns 0–2,
        ' leaving the selection at the left edge.
        If isSelection Then
            ws.Cells(0, selEndColumn + 1, 0, 1000).EntireColumn.Delete()
            If selColumn = 0 Then selColumn = 1
            ws.Cells(0, 0, 0, selColumn - 1).EntireColumn.Delete()
        Else
            ws.Cells(0, 0).EntireColumn.Delete()
        End If

        ' Merge the header cells in each column.
        WbkViewUtility.MergeHeaderFields(Nothing, ws, 1, 0, MaxCol, Nothing, Nothing, True)

        ' Repair frozen rows
        ws.WindowInfo.FreezePanes = False
        ' Freezing with A4 selected locks the three top rows: the hidden ID row and the two header
        ' rows.
        ws.Cells("A4").Select()
        ws.WindowInfo.FreezePanes = True

        ' Columns after MaxCol and rows after the used range are hidden up to the workbook set's
        ' limits, so only the exported block is visible.
        ws.Cells(0, MaxCol + 1, 0, wbSet.MaxColumns - 1).EntireColumn.Hidden = True
        ws.Cells(ws.UsedRange.RowCount, 0, wbSet.MaxRows - 1, 0).EntireRow.Hidden = True

        Return clonedWorkbook
    End Function

    ''' <summary>
    ''' When LineColor is computed by a formula, the value is written to its replacement column.
    ''' With no replacement column, the user is warned and nothing changes.
    ''' </summary>
    Friend Sub ColorMarkChanged(ByVal tag As String)
        Dim LineColorReplacementCol = "LineColor"
        If VarColsNomen.Item("LineColor").Formula <> "" Then
            If VarColsNomen.Item("LineColor").ReplacementColumnId = "" Then
                MdlCommonQDV.MsgBox(My.Resources.Resources.TheLineColorIsCalculatedByFormula, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                Exit Sub
            Else
                LineColorReplacementCol = VarColsNomen.Item("LineColor").ReplacementColumnId
            End If
        End If

        ' A tag outside the listed colours leaves colorNum at 0, which is still pasted.
        Dim colorNum As QDAPI.Estimate.ColorMarking = 0

        Select Case tag
            Case "White" : colorNum = QDAPI.Estimate.ColorMarking.White
            Case "Yellow" : colorNum = QDAPI.Estimate.ColorMarking.Yellow
            Case "Green" : colorNum = QDAPI.Estimate.ColorMarking.Green
            Case "Blue" : colorNum = QDAPI.Estimate.ColorMarking.Blue
            Case "Pink" : colorNum = QDAPI.Estimate.ColorMarking.Pink
            Case "Orange" : colorNum = QDAPI.Estimate.ColorMarking.Orange
            Case "Purple" : colorNum = QDAPI.Estimate.ColorMarking.Purple
            Case "Red" : colorNum = QDAPI.Estimate.ColorMarking.Red
            Case Else
        End Select

        ' PasteCell2 takes a map from column ID to value. Here it holds a single entry, and the
        ' undo label embeds the translated tag.
        Dim PastedCols As New Dictionary(Of String, Object)
        PastedCols.Add(LineColorReplacementCol, colorNum)
        PasteCell2(PastedCols, String.Format(My.Resources.Resources.Undo_Font, MdlCommonQDV.TranslateTags(tag)), LineColorReplacementCol, False, False)

    End Sub

    ''' <summary>
    ''' A click on any column inside a collapsed group is redirected to that group's first column,
    ''' which holds the definition that is toggled.
    ''' </summary>
    Friend Sub ShapeAction(cell As IRange)
        'Transmits click through nomenclature horizontal scroll bars to the relevant column, 
        'using the cell concerned by the click
        Dim sinCol = cell.Column
        For Each c In CollapsedCols
            If c.VisibleCols.Contains(cell.Column) Then
                sinCol = c.FirstCol
                Exit For
            End If
        Next

        Dim Id = VarInfoOnPosition.Item(sinCol).ColumnID

        If VarColsNomen.ContainsKey(Id) = False Then Exit Sub
        Dim coldef = VarColsNomen.Item(Id)
        ' Bit 1 of Collapsed is toggled and bit 2 is kept: 0 becomes 1, 2 becomes 3, 3 becomes 2
        ' and 1 becomes 0.
        If (coldef.Collapsed And 1) = 0 Then
            coldef.Collapsed = coldef.Collapsed Or 1
        Else
            coldef.Collapsed = coldef.Collapsed And 2
        End If

        ' The definition is saved for the current user profile, and the cached entry is replaced
        ' so the map and the saved definition agree before the repaint.
        Estimate.SetColumnDefinition(ViewForColumnDefs, coldef, False, True, frmEstimate.clUserProfile.ProfileID, False)
        VarColsNomen.Item(Id) = coldef

        RepaintView(True, False, False)
    End Sub

    ''' <summary>
    ''' Upper-cases and trims its input, so database paths compare without regard to case or
    ''' surrounding spaces.
    ''' </summary>
    Private Function CaseTrim(ByVal StringGiven As String) As String
        Dim StringReceived As String
        StringReceived = Trim(UCase(StringGiven))

        CaseTrim = StringReceived
    End Function

    ''' <summary>
    ''' Only the row at the top of the selection shows messages. If NoUndoAlreadyAsked is still
    ''' False after a row, meaning the user declined or the first row returned early, the loop
    ''' stops. The function returns True in every case.
    ''' </summary>
    Friend Function CopyArticles(ArticlesImage As QDAPI.ArticleDatabase.ArticlesImage) As Boolean
        ' Process results coming from the Article Finder
        ' and replace the current article in each row.
        For Each row As IRange In wbView.RangeSelection.Rows
            ReplaceArticles(ArticlesImage, row, row.Row = wbView.RangeSelection.Row)
            If NoUndoAlreadyAsked = False Then Exit For
        Next
        Return True
    End Function

    Private Sub ReplaceArticles(ArticlesImage As QDAPI.ArticleDatabase.ArticlesImage, Range As IRange, WithMessages As Boolean)
        Dim Article As QDAPI.ArticleDatabase.ArticlesImage.ArticlesImg
        ' Only a result holding exactly one article is applied. Any other count leaves the row
        ' untouched.
        If ArticlesImage.Articles.Count <> 1 Then Exit Sub
        Article = ArticlesImage.Articles(0)

        ' The confirmation is asked at most once. After a Yes, later calls skip it because the
        ' flag stays True.
        If NoUndoAlreadyAsked = False Then
            If WithMessages Then
                If MdlCommonQDV.MsgBox(My.Resources.Resources.NoUndoPossibleContinue,
                                         MsgBoxStyle.Question + MsgBoxStyle.YesNo,
                                         My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then Exit Sub
                NoUndoAlreadyAsked = True
            End If
        End If

        clUndo.InitUndoStack()

        With Article
            ' Only .qdb databases with a positive path index are handled. GetDatabasePath turns
            ' that index into the folder that is prefixed to the file name.
            If .DatabaseName.ToLower().EndsWith(".qdb") AndAlso .Path > 0 Then
                'Searching if database is open
                Dim NameOK As Boolean = False
                Dim FullPathName As String = Estimate.MyAPI.GetDatabasePath(.Path, False, False) & .DatabaseName
                Dim db As QDAPI.ArticleDatabase = Nothing
                Dim blnCloseDbAfter As Boolean = False

                ' An already open database is reused. Otherwise it is opened here and marked for
                ' closing, and an open failure ends the replacement silently.
                For Each db In Estimate.MyAPI.ArticleDatabases
                    If CaseTrim(db.FullPathToDb) = CaseTrim(FullPathName) Then
                        NameOK = True
                        Exit For
                    End If
                Next
                If Not NameOK Then
                    Try
                        db = Estimate.MyAPI.OpenArticleDatabase(FullPathName, False, False)
                        blnCloseDbAfter = True
                    Catch ex As Exception
                        Exit Sub
                    End Try
                End If


                Dim allArtDict As Dictionary(Of String, Object)
                allArtDict = Estimate.GetAllArticleFields()
                ' Fills the dictionary of all article fields with the values of the chosen
                ' article's RowID.
                db.GetArticleInfo(.RowID, allArtDict, True, "", False, Estimate.GetGLVContext(), CType(0, QDAPI.ArticleDatabase.ArticleInfoStatus))
                ' ArticleDate takes the article's AlterDate value.
                allArtDict.Item("ArticleDate") = allArtDict.Item("AlterDate")

                Estimate.ReplaceFields(allArtDict, False)

                Dim coldef As QDAPI.ColumnDefiner

                'Database Default Values are prioritary 
                'over the fields whose replace mode is "Keep by default"
                If Cells.Item(Range.Row, 1005).Number = 2 Then
                    ' Eliminating database default values if it comes from hostings
                    For Each coldef In VarColsNomen.Values
                        If coldef.IsHostingOriented = True Then
                            If allArtDict.ContainsKey(coldef.ColumnId) Then allArtDict.Remove(coldef.ColumnId)
                        End If
                    Next
                End If

                ' Lists fields in "keep by default" mode (0) that apply to articles and are
                ' present in the result, excluding quantity, dates and RowID. Each entry starts a
                ' new line with a dash, ready for the dialog text.
                Dim sListOfKeptFields As String = ""
                For Each coldef In VarColsNomen.Values
                    Select Case coldef.ColumnId
                        Case "Quantity", "AlterDate", "ArticleDate", "RowID"
                            'We keep current values for datetimes
                        Case Else
                            If coldef.ReplaceWhenUpdating = 0 AndAlso coldef.ForArticles = 1 AndAlso allArtDict.ContainsKey(coldef.ColumnId) Then
                                sListOfKeptFields = sListOfKeptFields & vbCrLf & "-" & coldef.ShownNameNoSlash("", False, False)
                            End If
                    End Select
                Next

                ' cb defaults to True when messages are shown, so an empty list keeps those fields
                ' without asking. RedCross cancels the whole replacement and closes a database
                ' opened here.
                If WithMessages Then
                    cb = True
                    If sListOfKeptFields <> "" Then

                        Dim frmKF As New frmKeepFields(String.Format(My.Resources.Resources.DoYouWishToKeepDataArticles, sListOfKeptFields), True)

                        frmKF.ShowDialog()
                        Select Case frmKF.Answer
                            Case frmKeepFields.result.RedCross
                                frmKF.Dispose()
                                If blnCloseDbAfter And db IsNot Nothing Then db.Close()
                                Exit Sub
                            Case frmKeepFields.result.KeepAll
                                cb = True
                            Case frmKeepFields.result.ReplaceAll
                                cb = False
                        End Select
                        frmKF.Dispose()
                    End If
                End If


                ' Removing a key keeps the row's current value, since only the remaining keys are
                ' written. Mode 2 is always kept, and mode 0 is kept while cb is True; after
                ' ReplaceAll, mode 0 fields stay in the dictionary and are overwritten.
                For Each coldef In VarColsNomen.Values
                    Select Case coldef.ColumnId
                        Case "ArticleDate"
                            'We keep the current value for datetime

                        Case Else
                            If coldef.ReplaceWhenUpdating = 2 OrElse
                                (coldef.ReplaceWhenUpdating = 0 AndAlso cb) Then
                                If allArtDict.ContainsKey(coldef.ColumnId) Then allArtDict.Remove(coldef.ColumnId)
                            End If
                    End Select
                Next

                'Must be done after articles have been opened
                'Articles in nomenclatures as if hosted in estimate path, since any
                'subsequent version will have this effect
                If Not allArtDict.ContainsKey("DatabasePath") Then
                    allArtDict.Add("DatabasePath", .Path)
                Else
                    allArtDict.Item("DatabasePath") = .Path
                End If
                If Not allArtDict.ContainsKey("DatabaseSource") Then
                    allArtDict.Add("DatabaseSource", .DatabaseName)
                Else
                    allArtDict.Item("DatabaseSource") = .DatabaseName
                End If

                ' The database is closed before the rows are written, because only allArtDict is
                ' needed from here on.
                If blnCloseDbAfter And db IsNot Nothing Then db.Close()
                Dim irow As Integer = Range.Row
                Dim TaskFullNo As String = ""
                Dim TaskLine As Integer = 0
                ' The value passed is the negation of the HandleConfidentialData flag.
                Dim ConfidentialFlag = Not Estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.HandleConfidentialData)
                Try
                    ' The cells in columns 1005 and 1000 of the row pick one of four write paths.
                    ' In each path, formulas on every written field are removed.
                    If Cells.Item(irow, 1005).Number = 2 Then
                        ' A fixed task number string is used with the line taken from column 1006.
                        TaskFullNo = "YYYYYYYYYYYYYYYYYYYYYYYY"
                        If Cells.Item(irow, 1000).Number = 1 Then
                            TaskLine = CInt(Cells.Item(irow, 1006).Number)
                            clUndo.WriteRowInfo(allArtDict, TaskFullNo, TaskLine,
                                ConfidentialFlag, False, NeedsRefresh, False)
                            For Each art In allArtDict.Keys
                                QDAPI.Comments.RemoveFormula(TaskFullNo, TaskLine, Estimate, art)
                            Next
                            Estimate.SynchronizeUniqueFields(TaskFullNo, TaskLine, TaskLine, CType(1, QDAPI.Estimate.ESynchroMode))
                            'TaskReferences has not been calculated if IsOpenChapterOrGrandTotal is true
                        Else
                            Dim stkTRefs = taskreferences.Item(irow).Values.ToArray
                            Dim processedRows As New Generic.List(Of Integer)
                            For Each Tref In stkTRefs
                                If Not processedRows.Contains(Tref.BaseLineNumber) Then
                                    clUndo.WriteRowInfo(allArtDict, TaskFullNo, Tref.BaseLineNumber,
                                            ConfidentialFlag, False, NeedsRefresh, False)
                                    processedRows.Add(Tref.BaseLineNumber)
                                End If
                            Next
                            For Each art In allArtDict.Keys
                                QDAPI.Comments.RemoveFormula(stkTRefs, Estimate, art)
                            Next
                            ' The temporary table must be filled before synchronising, because the
                            ' filter expression selects rows from NomenclaturesTemp.
                            CreateNomenclaturesTemp(irow)
                            Estimate.SynchronizeUniqueFields("RowID In (Select RowIdInBase From NomenclaturesTemp)", "", CType(1, QDAPI.Estimate.ESynchroMode), Nothing)
                        End If
                    Else
                        If Cells.Item(irow, 1000).Number = 1 Then
                            TaskFullNo = Cells.Item(irow, 1001).Text
                            TaskLine = CInt(Cells.Item(irow, 1002).Number)
                            clUndo.WriteRowInfo(allArtDict, TaskFullNo, TaskLine,
                                ConfidentialFlag, False, NeedsRefresh, False)
                            For Each art In allArtDict.Keys
                                QDAPI.Comments.RemoveFormula(TaskFullNo, TaskLine, Estimate, art)
                            Next
                            Estimate.SynchronizeUniqueFields(TaskFullNo, TaskLine, TaskLine, CType(1, QDAPI.Estimate.ESynchroMode))
                        Else
                            ' Here every task reference of the row is written in one call.
                            Dim stkTRefs = taskreferences.Item(irow).Values.ToArray
                            clUndo.WriteRowInfoMultiple(allArtDict, stkTRefs, ConfidentialFlag, NeedsRefresh, False)
                            For Each art In allArtDict.Keys
                                QDAPI.Comments.RemoveFormula(stkTRefs, Estimate, art)
                            Next
                        End If
                    End If
                    ' Refreshes the row after the writes. Any failure along this path is reported
                    ' through MyError instead of being thrown.
                    UpdateSheet(irow)
                Catch ex As Exception
                    MdlCommonQDV.MyError(ex, True)
                End Try
            End If
        End With
    End Sub

    ''' <summary>
    ''' A given range becomes the selection, and a missing range falls back to the current
    ''' selection. Only article references are handled, always with messages, and the result is
    ''' always True.
    ''' </summary>
    Friend Function DragDrop(sender As MyWorkbookView, data As IDataObject, range As IRange) As Boolean
        Dim createRowNext = True

        If range Is Nothing Then
            range = wbView.RangeSelection
        Else
            wbView.RangeSelection = range
        End If

        If data.GetDataPresent(MelneRia.DragDrop.DragArticleRefs) Then
            Dim ArticlesImage = CType(data.GetData(MelneRia.DragDrop.DragArticleRefs), QDAPI.ArticleDatabase.ArticlesImage)
            ReplaceArticles(ArticlesImage, range, True)
        End If

        Return createRowNext

    End Function


    ''' <summary>
    ''' GetAllTaskRefs fills RowsToBeFilled as well as returning the references. The estimate itself
    ''' is searched first when the option is set, and the databases are searched only while some
    ''' references remain unresolved.
    ''' </summary>
    Friend Sub InsertReference()
        wbView.SelectAndBringToFront()
        Dim RowsToBeFilled As New List(Of Integer)
        Dim TaskReferences = GetAllTaskRefs(True, Nothing, RowsToBeFilled)
        If TaskReferences.Count = 0 Then Exit Sub

        'Solutions inside the estimate first
        Dim LocallyPossibleTRefs As New List(Of QDAPI.Estimate.TaskReference)

        If Estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.LookForLocalArticlesInEstimate) Then
            'NB: we choose to look for article locally only if they haven't yet been found in the database, 
            'even if the database is not the preferred database
            InsertReferenceFromEstimate(False, LocallyPossibleTRefs)
        End If
        Try
            If LocallyPossibleTRefs.Count < TaskReferences.Count Then
                Dim QDVSettingsCommon = Estimate.MyAPI.CommonSettings
                ' Fast-open databases are mixed with the user's favourites. An empty result stops
                ' with a warning.
                Dim PreferredPath = frmEstimate.FastOpenDbases
                If QDVSettingsCommon.UserFavoriteDatabases.Count > 0 Then
                    PreferredPath = FavoritesUtility.GetMixedPreferentialList(PreferredPath, QDVSettingsCommon.UserFavoriteDatabases)
                End If
                If PreferredPath.Count = 0 Then
                    MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.InOptionsFlagForPrefDbasesMustBeSet, vbCrLf), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    Exit Sub
                End If
                Dim QuickFind As frmFastAccess = Nothing
                Try
                    QuickFind = New frmFastAccess(Estimate.MyAPI, PreferredPath, 0)
                    ' The chooser appears only when there is more than one database. With a single
                    ' one, its SelectedDatabaseInfo is used directly, and the Finally block
                    ' disposes the form even on Exit Sub.
                    If PreferredPath.Count > 1 Then
                        If QuickFind.ShowDialog() <> DialogResult.OK Then Exit Sub
                    End If
                    'Unselected rows never used calculations, therefore searching can start again
                    DbaseInsertReference(Estimate.GetAllArticleFields(), QuickFind.SelectedDatabaseInfo, TaskReferences, LocallyPossibleTRefs, RowsToBeFilled)
                Catch ex As Exception
                    MdlCommonQDV.MyError(ex, True)
                Finally
                    If QuickFind IsNot Nothing Then QuickFind.Dispose()
                End Try
            End If
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow as InsertReference but requires a non-empty prefix list. It passes
    ''' Nothing instead of a chosen database.
    ''' </summary>
    Friend Sub InsertReferenceUsingPrefix()
        wbView.SelectAndBringToFront()
        Dim RowsToBeFilled As New List(Of Integer)
        Dim TaskReferences = GetAllTaskRefs(True, Nothing, RowsToBeFilled)
        If TaskReferences.Count = 0 Then Exit Sub

        'Solutions inside the estimate first
        Dim LocallyPossibleTRefs As New List(Of QDAPI.Estimate.TaskReference)

        If Estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.LookForLocalArticlesInEstimate) Then
            'NB: we choose to look for article locally only if they haven't yet been found in the database, 
            'even if the database is not the preferred database
            InsertReferenceFromEstimate(False, LocallyPossibleTRefs)
        End If
        Try
            If LocallyPossibleTRefs.Count < TaskReferences.Count Then
                If Estimate.GetPrefixList().Count = 0 Then
                    MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.CtrlWIsNotActived, vbCrLf), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    Exit Sub
                End If
                'Unselected rows never used calculations, therefore searching can start again
                DbaseInsertReference(Estimate.GetAllArticleFields(), Nothing, TaskReferences, LocallyPossibleTRefs, RowsToBeFilled)
            End If
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        End Try
    End Sub


#End Region

End Class

End Namespace
