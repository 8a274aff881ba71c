' Lets the user pick a repartition curve for the selected cells, draws its preview, turns
' user-profile permissions into restriction keywords and decides whether rows may be inserted or
' deleted on slice-based sheets. It also exports the overhead workbook to Excel or opens it there
' for editing. Curve selection goes from FillComboBoxSelectCurve, which builds MyListCurve, to
' SelectCurveChanged, which reads it and calls WriteSelectCurve to store the mnemonic. Export and
' edit requests made while a cell is being edited are only recorded as pending flags, and the edit
' is cancelled before DelayTimer is enabled. Otherwise ExportToExcel1 or EditUnderExcel1 runs at
' once, writing a temp file and then restoring the display in Finally blocks.
Imports SpreadsheetGear
Imports LorsaTro.Data
Imports QDAPI
Imports LorsaTro.CommonApi
Imports Elegant.Ui
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraBars
Imports System.Xml
Imports System.IO
Imports LorsaTro.ManagementBridge
Imports System.Diagnostics.CodeAnalysis
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports LorsaTro.Common

Namespace Quick_Devis.NET
Partial Public Class clOverhead

    ''' <summary>
    ''' Maps each repartition curve's full name (the key) to its mnemonic; SortedList keeps the keys
    ''' ordered, and Add throws on a duplicate key, so full names must be unique and none may be
    ''' empty.
    ''' </summary>
    Function FillComboBoxSelectCurve() As SortedList(Of String, String)
        Dim TableOfCurves() As QDAPI.clReadCurves.CurveDefinition = Nothing
        Dim i As Integer

        ' The field is replaced rather than cleared, so SelectCurveChanged always looks names up
        ' in the list built by the latest call.
        MyListCurve = New SortedList(Of String, String)
        'Fill combobox with curve description

        TableOfCurves = estimate.EsClReadCurves.GetListOfRepartitionCurves(estimate)

        For i = 0 To TableOfCurves.Count - 1
            MyListCurve.Add(TableOfCurves(i).CurveFullName, TableOfCurves(i).CurveMnemonic)

        Next i

        ' The empty entry stands for "no curve"; SelectCurveChanged draws it as a flat baseline
        ' and WriteSelectCurve uses it to clear the stored mnemonic.
        MyListCurve.Add("", "")


        Return MyListCurve
    End Function

    ''' <summary>
    ''' Stores the selected curve and draws its preview
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SelectCurveChanged(ByVal selection As String)
        ' Macros suppress curve changes, and without a main form there is nowhere to draw the
        ' preview.
        If estimate._BlockAllEventsFromMacro Then Exit Sub
        If Mainform Is Nothing Then Exit Sub

        Dim myCurveToDrawInPB As New QDAPI.TinyCurve
        Dim MnemonicForDrawing As String
        Dim ValY As Integer

        ' The indexer throws if the selection is not a key built by FillComboBoxSelectCurve.
        MnemonicForDrawing = MyListCurve(selection)
        WriteSelectCurve(MnemonicForDrawing)

        ' DataCurve must be loaded before it is scanned for the mnemonic below.
        estimate.EsClReadCurves.EnsureRepartitionCurvesAreLoaded(estimate)

        Dim i_2, j As Integer
        j = 0
        If MnemonicForDrawing = "" Then
            ' Steps of 3 over 0 to 549 give 184 samples, so j fills points 0 to 183, here all on
            ' the baseline y = 47.
            For i_2 = 0 To 549 Step 3
                Mainform.pts(j) = New Point(j, 47)
                j += 1
            Next i_2
        Else
            For i_2 = 0 To estimate.EsClReadCurves.DataCurve.Length - 1
                If estimate.EsClReadCurves.DataCurve(i_2).CurveMnemonic = MnemonicForDrawing Then
                    Dim k As Integer
                    For k = 0 To 549 Step 3
                        ' The value is scaled by 1/3.25, rounded on assignment to Integer, raised
                        ' by 1, clamped to 0..47 and inverted because y grows downward. For
                        ' example, 100 gives 30.77, then 31, then 32, so y = 15; values of 148 and
                        ' above reach 47, so y = 0.
                        ValY = estimate.EsClReadCurves.DataCurve(i_2).CurveData(k) / 3.25
                        ValY += 1
                        If ValY < 0 Then ValY = 0
                        If ValY > 47 Then ValY = 47
                        Mainform.pts(j) = New Point(j, 47 - ValY)
                        j += 1
                    Next

                    ' CurveType 1 is drawn as a curve; any other type is drawn as straight lines.
                    If estimate.EsClReadCurves.DataCurve(i_2).CurveType = 1 Then
                        Mainform.typeofgraphic = "CURVE"
                    Else
                        Mainform.typeofgraphic = "LINE"
                    End If
                    Mainform.KindOfCurve = estimate.EsClReadCurves.DataCurve(i_2).CurveMode
                    ' Only mode 4 carries a peak label; other modes clear it so a previous curve's
                    ' text is not shown.
                    If estimate.EsClReadCurves.DataCurve(i_2).CurveMode = 4 Then
                        Mainform.textForTinyPeakCurve = estimate.EsClReadCurves.DataCurve(i_2).CurveAddedText
                    Else
                        Mainform.textForTinyPeakCurve = ""
                    End If
                    ' Only the first curve with a matching mnemonic is drawn.
                    Exit For
                End If
            Next i_2

        End If
        Mainform.PictureBoxCurve.Visible = True
        Mainform.PictureBoxCurve.Image = myCurveToDrawInPB.PictureBox1.Image

    End Sub
    ''' <summary>
    ''' Appends restriction keywords to the caller's list instead of returning them, combining the
    ''' column profile with the sheet's general and tree profiles.
    ''' </summary>
    Private Sub AdaptWithProfileInfo(ByVal ProfileInfo As List(Of String))
        Dim columnProfile As QDAPI.UserProfile.Profile
        columnProfile = GetColumnProfile()

        Dim GeneralProfile As QDAPI.UserProfile.Profile
        Dim TreeProfile As QDAPI.UserProfile.Profile

        GeneralProfile = frmEstimate.clUserProfile.GetSheetProfile(wbView.ActiveWorksheet, False)
        TreeProfile = frmEstimate.clUserProfile.GetSheetProfile(wbView.ActiveWorksheet, True)

        If Not columnProfile.Editable Then
            ProfileInfo.Add("Edit")
        End If

        If Not columnProfile.Formatting Then
            ProfileInfo.Add("Formatting")
        End If

        ' With both editing and formatting denied, the list gets "Edit", "Formatting" and
        ' "EditAndFormatting".
        If columnProfile.Editable = False OrElse columnProfile.Formatting = False Then
            ProfileInfo.Add("EditAndFormatting")
        End If

        Dim VariableName As String

        'Row handling
        VariableName = wbView.ActiveWorksheet.Cells("IV2").Text

        ' IV2 holds the sheet's type marker. On slice-based array sheets, row handling follows
        ' tree editability; on all others it follows RowsAllowed.
        Select Case VariableName
            Case "MATERIAL", "TIMEFRAMEM", "LIST BOX", "WORKFORCE", "TIMEFRAMEW", "CURRENCIES"
                'Array modifiable via Slices
                If TreeProfile.Editable = False Then
                    ProfileInfo.Add("RowHandling")
                End If
            Case Else
                If TreeProfile.RowsAllowed = False Then
                    ProfileInfo.Add("RowHandling")
                End If
        End Select

        If Not TreeProfile.Editable Then
            ProfileInfo.Add("EditGlobal")
        End If

        If Not GeneralProfile.Formatting Then
            ProfileInfo.Add("FormattingGlobal")
        End If

        ' "FormattingTree" is added when the tree profile denies either formatting or editing.
        If TreeProfile.Formatting = False OrElse TreeProfile.Editable = False Then
            ProfileInfo.Add("FormattingTree")
        End If
    End Sub

    ''' <summary>
    ''' Starts the export to Excel of an Overhead (Kasten ou Frenum) table
    ''' The real export will take place after the cell currently being edited has been stored
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ExportToExcel(ByVal Full As Boolean)
        ' ExportInEditingMode records whether a real cell edit was active; ExportToExcel1 later
        ' uses it to choose how values are hidden or shown. A non-edit editing state still defers
        ' the export but records False.
        If CurrentlyEditing Or CurrentlyEditingNonEdit Then
            ' Store that we are currently editing
            ExportInEditingMode = CurrentlyEditing
            ' Store request
            ExportToExcelPending = True

            ExportFull = Full
            ' Delay the export a bit if we are editing
            EnableDelayTimer()
        Else
            ' We are not editing, so we can do the work
            ExportInEditingMode = False
            ExportToExcel1(Full)
        End If
    End Sub
    ''' <summary>
    ''' AutoEnterEditMode is stored here for later use. Repeated requests while the timer is running
    ''' leave it running, and the pending flags record the work still to do.
    ''' </summary>
    Private Sub EnableDelayTimer(Optional ByVal EnterEditModeAfter As Boolean = False)
        ' This call will set the CurrentlyEditing to false thanks to the EventHandler attached
        wbView.CancelEdit()

        AutoEnterEditMode = EnterEditModeAfter

        ' Wait for the delay before starting the export against Excel
        If DelayTimer.Enabled = False Then DelayTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Warns for each sheet whose used area reaches past 65536 rows or 256 columns, the limits of
    ''' the .xls format written by the exports. It does not stop the caller. Row + RowCount is one
    ''' past the last zero-based row, so a used range starting at row 65000 with 600 rows gives
    ''' 65600 and warns.
    ''' </summary>
    Private Function CheckIfOutsideRange() As Boolean
        For Each Sheet As IWorksheet In wbView.ActiveWorkbook.Worksheets
            If Sheet.UsedRange.Row + Sheet.UsedRange.RowCount > 65536 Then
                MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.RowsOutsideBoundaries, Sheet.Name, ControlChars.NewLine), MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton1, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
            End If
            If Sheet.UsedRange.Column + Sheet.UsedRange.ColumnCount > 256 Then
                MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.ColumnsOutsideBoundaries, Sheet.Name, ControlChars.NewLine), MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton1, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
            End If
        Next
    End Function

    ''' <summary>
    ''' Stores the mnemonic in one of two ways: as a zero-size comment on each selected cell, or in
    ''' column 9 of each selected row on CASHDATA sheets.
    ''' </summary>
    Private Sub WriteSelectCurve(ByVal MnemonicOfSelectedCurve As String)
        If BlockWriteSelectedCurve Then Exit Sub
        Dim MyComment As String
        Dim sh As IWorksheet

        sh = wbView.ActiveWorksheet

        MyComment = ""

        Dim IsCashSheet As Boolean = False
        ' On cash sheets the current value is read from column 9 of the active row, upper-cased
        ' and trimmed; elsewhere it is the active cell's comment text.
        If sh.Cells("IV2").Text = "CASHDATA" Then
            MyComment = sh.Cells(wbView.ActiveCell.Row, 9).Text.ToUpper.Trim
            IsCashSheet = True
        Else
            MyComment = If(wbView.ActiveCell.Comment IsNot Nothing, wbView.ActiveCell.Comment.ToString(), "")
        End If



        ' A locked column-9 cell in any selected row stops the whole write. Exceptions during this
        ' check are swallowed, and the write then goes ahead.
        If IsCashSheet Then
            ' Exit if something is locked in the selection
            Try
                Dim f As Integer
                For f = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1

                    If wbView.ActiveWorksheet.Cells(f, 9).Locked Then Exit Sub
                Next f
            Catch ex As Exception

            End Try
        End If

        ' The check uses only the active cell, and a stored value equal to the new mnemonic
        ' without its leading backslash also counts as unchanged.
        If MnemonicOfSelectedCurve <> MyComment And MnemonicOfSelectedCurve <> "\" & MyComment Then

            If IsCashSheet = False Then
                ' Outside cash sheets, the cash-data sheets are flagged for refresh and existing
                ' comments are deleted, which alone clears the curve when the mnemonic is empty.
                estimate.MustReFreshCashDataSheets = True

                For Each c As IRange In wbView.RangeSelection
                    If c.Comment IsNot Nothing AndAlso c.Comment.Shape IsNot Nothing Then
                        c.Comment.Shape.Delete()
                    End If
                Next
            End If

            If MnemonicOfSelectedCurve <> "" Then
                If IsCashSheet = False Then
                    For Each c As IRange In wbView.RangeSelection
                        c.AddComment(MnemonicOfSelectedCurve)
                        ' The comment is shrunk to zero size so the mnemonic stays stored but
                        ' unseen.
                        c.Comment.Shape.Width = 0
                        c.Comment.Shape.Height = 0
                    Next
                Else

                    ' A leading char \ is added by the MS Project programming
                    Dim strCommentToInsert As String

                    strCommentToInsert = MnemonicOfSelectedCurve
                    ' Strips one leading backslash, for example "\ABC" becomes "ABC"; Mid is
                    ' 1-based.
                    If Left(strCommentToInsert & " ", 1) = "\" Then
                        strCommentToInsert = Mid(strCommentToInsert, 2).Trim
                    End If

                    Dim rng As IRange = Nothing
                    rng = wbView.RangeSelection
                    Dim RowStart As Integer = rng.Row
                    Dim RowEnd As Integer = rng.Row + rng.RowCount - 1

                    clUndo.InitUndoStack()

                    ' Protection is lifted with an empty password only for these writes, and
                    ' Finally puts it back even if a write fails.
                    wbView.ActiveWorksheet.Unprotect("")
                    Try
                        For RowI As Integer = RowStart To RowEnd
                            wbView.ActiveWorksheet.Cells(RowI, 9).Value = strCommentToInsert
                            ' Each row is auto-fitted so the new text sets its height.
                            wbView.ActiveWorksheet.Range(RowI, 0).EntireRow.AutoFit()
                        Next
                    Finally
                        wbView.ActiveWorksheet.Protect("")
                    End Try


                End If
            End If
            ' Reached only when the stored value actually changed.
            OverHeadChanged()
        End If
    End Sub

    ''' <summary>
    ''' Test if the Bottom Rows can be inserted
    ''' </summary>
    ''' <remarks></remarks>
    Private Function CanInsertRows(ByVal CurrentlyEditing As Boolean) As Boolean
        ' Rows can only be inserted on slice-based array sheets, and only while editing or when
        ' the sheet profile is editable. Column 255 is searched for the "TOTAL CORE ESTIMATE"
        ' marker, and StartAvail is the row above it. For example, with the marker on row 20,
        ' StartAvail is 19, so a selection starting on rows 12 to 20 is accepted. Without the
        ' marker, StartAvail stays at EndStandard, so only rows 12 and 13 are accepted (11 and 12
        ' for CURRENCIES).
        Dim Sh As IWorksheet
        Dim VariableName As String
        Dim Range As IRange
        Dim RowStart, RowEnd As Integer
        Dim EndStandard As Integer
        Dim Result As Boolean = False

        If CurrentlyEditing OrElse estimate.UserProfile.GetSheetProfile(wbView.ActiveWorksheet, False).Editable Then

            Sh = wbView.ActiveWorksheet

            VariableName = Sh.Range("IV2").MergeArea.Text

            Select Case VariableName
                Case "LIST BOX", "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "CURRENCIES"

                    ' Position of Row TOTAL CORE ESTIMATE 
                    EndStandard = 12
                    If wbView.ActiveWorksheet.Range("IV2").MergeArea.Text = "CURRENCIES" Then
                        EndStandard = 11
                    End If

                    Range = wbView.RangeSelection
                    If IsNothing(Range) Then
                        Return False
                    End If
                    RowStart = Range.Row
                    RowEnd = Range.Row + Range.RowCount - 1

                    Dim StartAvail As Integer = EndStandard
                    For i As Integer = EndStandard + 1 To wbView.ActiveWorksheet.UsedRange.RowCount - 1
                        If wbView.ActiveWorksheet.Cells(i, 255).Text = "TOTAL CORE ESTIMATE" Then
                            StartAvail = i - 1
                            Exit For
                        End If
                    Next

                    If RowStart >= EndStandard And RowStart <= StartAvail + 1 Then
                        Result = True

                    End If
            End Select
        End If

        Return Result
    End Function


    ''' <summary>
    ''' Uses the same layout search as CanInsertRows, but the whole selection must lie between
    ''' EndStandard and StartAvail and must leave at least two rows. For example, with EndStandard
    ''' 12 and the marker on row 20, StartAvail is 19; rows 13 to 18 (6 rows, limit 19 - 13 = 6) are
    ''' accepted, and rows 12 to 18 (7 rows) are rejected.
    ''' </summary>
    Private Function CanDeleteRows(ByVal CurrentlyEditing As Boolean) As Boolean
        Dim Sh As IWorksheet
        Dim VariableName As String
        Dim Range As IRange
        Dim RowStart, RowEnd As Integer
        Dim EndStandard As Integer
        Dim Result As Boolean = False

        If CurrentlyEditing OrElse estimate.UserProfile.GetSheetProfile(wbView.ActiveWorksheet, False).Editable Then

            Sh = wbView.ActiveWorksheet

            VariableName = Sh.Range("IV2").MergeArea.Text

            Select Case VariableName
                Case "LIST BOX", "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "CURRENCIES"

                    ' Position of Row TOTAL CORE ESTIMATE 
                    EndStandard = 12
                    If wbView.ActiveWorksheet.Range("IV2").MergeArea.Text = "CURRENCIES" Then
                        EndStandard = 11
                    End If

                    Range = wbView.RangeSelection
                    If IsNothing(Range) Then
                        Return False
                    End If
                    RowStart = Range.Row
                    RowEnd = Range.Row + Range.RowCount - 1

                    Dim StartAvail As Integer = EndStandard
                    For i As Integer = EndStandard + 1 To wbView.ActiveWorksheet.UsedRange.RowCount - 1
                        If wbView.ActiveWorksheet.Cells(i, 255).Text = "TOTAL CORE ESTIMATE" Then
                            StartAvail = i - 1
                            Exit For
                        End If
                    Next

                    If StartAvail > EndStandard Then
                        If (RowStart >= EndStandard And RowEnd <= StartAvail) Then
                            If (RowEnd - RowStart) + 1 <= StartAvail - (EndStandard + 1) Then
                                Result = True
                            End If
                        End If
                    End If
            End Select
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Performs the export to Excel, either of the whole workbook or of its visible sheets as values
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ExportToExcel1(Optional ByVal Full As Boolean = False)
        Dim FileName As String

        ' Prices, cash data and visibility are brought up to date before anything is written, so
        ' the file holds current values.
        If estimate.GetMightNeedRecalcSellingPrices() Then
            frmEstimate.ComputeAll(False, False, True, Nothing)
        End If
        frmEstimate.RefreshCash()
        frmEstimate.EstimateCalc.EnsureColumnsAndRowsAreVisible()
        CheckIfOutsideRange()
        ' The middle argument is True only for a full export requested during a real cell edit;
        ' both branches later restore the display with False.
        HideShowDependingOnValues(Nothing, Full And ExportInEditingMode, True)

        FileName = estimate.MyAPI.GetQdvTempFileName("xls", "XLHead_", True)

        ' A full export writes the live workbook, locked while it is stored, and renames it back
        ' to "Overhead". Finally always unlocks it and restores the display.
        If Full Then
            Try
                WorkbookLocked = True
                LockOnExport(True, False)
                MelneRia.Utility.StoreWorkbookWithoutLocalFormulas(FileName, wbView.ActiveWorkbook, True)
                wbView.ActiveWorkbook.FullName = "Overhead"
            Finally
                LockOnExport(False, False)
                WorkbookLocked = False
                HideShowDependingOnValues(Nothing, False, True)
                AdaptDisplayReference()
            End Try
        Else
            ' A partial export works on a copy loaded through memory in a separate workbook set,
            ' so the live workbook is not changed. The estimate-bound objects are added to that
            ' set before the copy is opened in it.
            Dim WorkbookData As Byte() = wbView.ActiveWorkbook.SaveToMemory(FileFormat.Excel8)
            Dim ExportSet As IWorkbookSet = Factory.GetWorkbookSet()
            ExportSet.Add(New QDAPI.MultiLang(estimate.MyAPI))
            ExportSet.Add(New QDAPI.Num2Words(estimate.MyAPI))
            ExportSet.Add(New QDAPI.SpreadCashOnRow(estimate))
            ExportSet.Add(QDAPI.ConsolidateCashFlow.ConsolidateCashFlowSingleton)
            ExportSet.Add(New QDAPI.GetDataFromMinute(estimate, True))
            ExportSet.Add(New QDAPI.GetVariableFromProgress(estimate))
            ExportSet.Add(New QDAPI.GetVariableFromVersion(estimate))

            Dim ExportBook As IWorkbook = ExportSet.Workbooks.OpenFromMemory(WorkbookData)

            ' Replace the formulas by their values
            For Each Sheet As IWorksheet In ExportBook.Worksheets
                If Sheet.Visible = SheetVisibility.Visible Then
                    Sheet.Unprotect("")
                    Sheet.UsedRange.Copy(Sheet.UsedRange, PasteType.Values, PasteOperation.None, False, False)
                    Sheet.WindowInfo.DisplayHeadings = True
                End If
            Next

            ExportSet.CalculateFull()

            ' Goes backwards because sheets are deleted inside the loop; going forwards would skip
            ' the sheet after each deletion.
            For SheetI As Integer = ExportBook.Worksheets.Count - 1 To 0 Step -1
                Dim Sheet As IWorksheet = ExportBook.Worksheets(SheetI)
                If Sheet.Visible = SheetVisibility.Visible Then
                    Dim LastCol, LastRow As Integer

                    ' Sheets that are not user sheets are trimmed by the type marker in IV2.
                    ' SUMMARY loses every column from index 12 onward. Other types lose the
                    ' columns and rows past the last ones reported as used.
                    If Not IsUserSheet(Sheet) Then
                        Select Case Sheet.Cells("IV2").Text
                            Case "SUMMARY"
                                Sheet.Cells(0, 12, 0, Sheet.UsedRange.Column + Sheet.UsedRange.ColumnCount - 1).EntireColumn.Delete()
                            Case "CASHDATA"
                                Dim ColI As Integer
                                For ColI = 8 To 255
                                    If Sheet.Cells(2, ColI).Text = "" Then Exit For
                                Next
                                If ColI > Sheet.UsedRange.Column + Sheet.UsedRange.ColumnCount - 1 Then
                                End If
                            Case Else
                                Dim LastUsedColumn As Integer = QDAPI.Estimate.GetLastColumn(Sheet)
                                Dim LastUsedRow As Integer = QDAPI.Estimate.GetLastRow(Sheet)
                                If LastUsedColumn < Sheet.UsedRange.Column + Sheet.UsedRange.ColumnCount - 1 Then
                                    Sheet.Cells(0, LastUsedColumn + 1, 0, Sheet.UsedRange.Column + Sheet.UsedRange.ColumnCount - 1).EntireColumn.Delete()
                                End If
                                If LastUsedRow < Sheet.UsedRange.Row + Sheet.UsedRange.RowCount - 1 Then
                                    Sheet.Cells(LastUsedRow + 1, 0, Sheet.UsedRange.Row + Sheet.UsedRange.RowCount - 1, 0).EntireRow.Delete()
                                End If
                        End Select
                    End If

                    ' Hidden rows and columns are removed so they do not appear in the exported
                    ' values.
                    MelneRia.Utility.RemoveHiddenRows(Sheet)
                    MelneRia.Utility.RemoveHiddenColumns(Sheet)

                    LastCol = Sheet.UsedRange.Column + Sheet.UsedRange.ColumnCount - 1
                    LastRow = Sheet.UsedRange.Row + Sheet.UsedRange.RowCount - 1

                    ' Keep the shapes visible
                    For Each Shp As SpreadsheetGear.Shapes.IShape In Sheet.Shapes
                        If Shp.BottomRightCell IsNot Nothing Then
                            If Shp.BottomRightCell.Column > LastCol Then
                                LastCol = Shp.BottomRightCell.Column
                            End If
                            If Shp.BottomRightCell.Row > LastRow Then
                                LastRow = Shp.BottomRightCell.Row
                            End If
                        End If
                    Next

                    ' Everything past the bounds is hidden; for example, LastCol 10 hides columns
                    ' 11 to MaxColumns - 1.
                    Sheet.Cells(0, LastCol + 1, 0, Sheet.WorkbookSet.MaxColumns - 1).EntireColumn.Hidden = True
                    Sheet.Cells(LastRow + 1, 0, Sheet.WorkbookSet.MaxRows - 1, 0).EntireRow.Hidden = True
                Else
                    ' Hidden sheets are removed from the copy only.
                    Sheet.Delete()
                End If
            Next SheetI

            MelneRia.Utility.StoreWorkbookWithoutLocalFormulas(FileName, ExportBook, True)
            ExportBook.Close()
        End If

        ' The pending flag is cleared only after the file has been handed to the shell to open.
        Overheadfile = New FileInfo(FileName)
        Process.Start(FileName)
        ExportToExcelPending = False
    End Sub

    ''' <summary>
    ''' Starts the edition under Excel
    ''' The real edition will take place after the cell currently being edited has been stored
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub EditUnderExcel()
        ' Deferred in the same way as ExportToExcel, but only the pending flag is recorded.
        If CurrentlyEditing Or CurrentlyEditingNonEdit Then
            EditInExcelPending = True
            EnableDelayTimer()
        Else
            EditUnderExcel1()
        End If
    End Sub

    ''' <summary>
    ''' The old temp file is deleted first. If the delete fails, the file is taken to be in use, a
    ''' message is shown and the edit is abandoned. Unlike a partial export, the whole workbook is
    ''' saved with its formulas.
    ''' </summary>
    Private Sub EditUnderExcel1()
        CheckIfOutsideRange()
        frmEstimate.EstimateCalc.EnsureColumnsAndRowsAreVisible()

        Dim FileName As String = estimate.MyAPI.GetQdvTempFileName("xls", "XLHead_", True)

        Try
            File.Delete(FileName)
        Catch ex As Exception
            MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.General_Msg_FileInUse, FileName), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
            Exit Sub
        End Try

        Try
            ' ExportInEditingMode is set here and is not reset afterwards.
            ExportInEditingMode = True
            HideShowDependingOnValues(Nothing, True, True)
            ShowHideInUserColumns(True, False)
            WorkbookLocked = True
            LockOnExport(True, False)
            wbView.ActiveWorkbook.SaveAs(FileName, FileFormat.Excel8)
            wbView.ActiveWorkbook.FullName = "Overhead"
        Finally
            LockOnExport(False, False)
            WorkbookLocked = False
            HideShowDependingOnValues(Nothing, False, True)
            ShowHideInUserColumns(False, False)
            AdaptDisplayReference()
        End Try

        ' Only when ExcelVersion reports 11 or more is the file handed to the main form for
        ' editing; otherwise a message shows the file path.
        If Elegant.Ui.MainForm.ExcelVersion >= 11 Then
            If Mainform IsNot Nothing Then
                Mainform.EditFileInExcel(FileName, Nothing, True)
            End If
        Else
            MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.ExcelIsNotInstalledOrOld, ControlChars.NewLine, FileName), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Error, CType(0, MsgBoxResult))
        End If

        EditInExcelPending = False
    End Sub

End Class
End Namespace
