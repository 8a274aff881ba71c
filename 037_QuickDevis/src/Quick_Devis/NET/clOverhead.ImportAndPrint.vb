' Imports an overhead workbook from an Excel file into the estimate and sets up printing of the
' active overhead sheet. The import runs inside an estimate transaction. It is committed only when
' the new workbook opens, locks, passes the import check and verifies with code 0 or 1; on any
' failure the previous workbook is rebuilt from an in-memory snapshot. Printing first applies a
' page setup whose print area comes from the display reference. Estimate change events mark the
' view for reinitialization or reload, and the busy flag, cleared in Finally, blocks a second
' import while one runs.
Imports QDAPI.Estimate
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports MelneRia

Namespace Quick_Devis.NET
Partial Public Class clOverhead


    ''' <summary>
    ''' With no filename the user picks a file; with a filename the user confirms instead.
    ''' FileNameParam keeps the passed path so that failures reopen that file in Excel only when the
    ''' caller supplied it.
    ''' </summary>
    Friend Sub ImportFromExcel(Optional ByVal filename As String = "")
        Dim FileNameParam As String = filename
        If filename = "" Then
            Try
                Dim dlg As New OpenFileDialog
                dlg.Title = My.Resources.Resources.OpenOverheadWorkbook
                dlg.Filter = My.Resources.Resources.XLS_XLSX_Filter
                dlg.CheckFileExists = True
                dlg.ShowDialog()
                ' Cancelling the dialog leaves FileName empty, so nothing changes.
                If dlg.FileName = "" Then Exit Sub
                filename = dlg.FileName
            Catch ex As Exception
                MyError(ex)
                Exit Sub
            End Try
        Else
            If MsgBox(String.Format(My.Resources.Resources.DoYouWantToImportExcelFile, vbNewLine, filename), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.Resources.General_Warning, MsgBoxResult.Yes) = MsgBoxResult.No Then Exit Sub
        End If
        ' The busy guard is tested after the prompt, so a re-entrant call still asks the user but
        ' then does nothing.
        If busy Then Exit Sub

        Try
            SkipConsistencyCheck = False
            ' The transaction is opened before the file check, so every exit path must roll it
            ' back or commit it.
            estimate.BeginTransaction("clOverhead2", False)
            busy = True
            If File.Exists(filename) Then
                clUndo.InitUndoStack()
                ' This snapshot is the only way back to the current workbook once it is closed on
                ' the next line.
                Dim Currentworkbookcontents As Byte() = wbView.ActiveWorkbook.SaveToMemory()
                wbView.ActiveWorkbookSet.Workbooks.Close()
                ' errcode 2 means failure and triggers the restore below; verification may also
                ' return 1, which is handled like 0.
                Dim errcode As Integer = 0
                Dim newWorkbook As IWorkbook = Utility.OpenWbookFromFile(wbView, filename)
                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
                If newWorkbook Is Nothing Then
                    errcode = 2
                    estimate.RollbackTransaction()
                Else
                    newWorkbook.FullName = "Overhead"
                    estimate.SetOverheadWorkbook(newWorkbook)
                    wbView.ActiveWorkbook = newWorkbook
                    estimate.MustReloadOverheadCosts = True
                    estimate.ensureNotZeroValuesDisplayedInNative(wbView.ActiveWorkbook)
                End If
                Try
                    If errcode = 0 Then
                        frmEstimate.AdaptPrintables()
                        StoreTabIndices()
                        ' A failed lock counts as a failed import and leads to the restore.
                        If Not LockOnExport(False, True) Then
                            errcode = 2
                            estimate.RollbackTransaction()
                        Else
                            ' Clearing the editing flags and Initialized makes Initialize(False)
                            ' rebuild the view against the new workbook.
                            CurrentlyEditing = False
                            CurrentlyEditingNonEdit = False
                            Initialized = False
                            Initialize(False)
                            estimate.CheckAndCreateSharingList()
                            If Not CheckImportedOverhead(newWorkbook, filename) Then
                                errcode = 2
                                estimate.RollbackTransaction()
                                If FileNameParam <> "" Then
                                    If Mainform IsNot Nothing Then Mainform.EditFileInExcel(FileNameParam, Nothing)
                                End If
                            Else
                                Dim ErrorData As New OverheadErrorData
                                ' When verification returns 2, ErrorData holds the sheet, row,
                                ' column and error number used below.
                                errcode = estimate.OverheadVerifyAndStore(newWorkbook, ErrorData, SkipConsistencyCheck)
                                frmEstimate.WriteGlobalVars()
                                estimate.ShowHideOverheadTaskRows()
                                Select Case errcode
                                    Case 2
                                        estimate.RollbackTransaction()
                                        Dim celladdress = "?"
                                        ' A very hidden sheet cannot be shown to the user, so only
                                        ' its name is reported.
                                        If wbView.ActiveWorkbook.Sheets(ErrorData.sheet).Visible = SheetVisibility.VeryHidden Then
                                            MsgBox(String.Format(My.Resources.Resources.ErrorInVeryHiddenSheet, ErrorData.sheet), MsgBoxStyle.Critical)
                                        Else
                                            ' Tab indices count only visible sheets. For sheets A
                                            ' (visible), B (hidden) and C (visible) with the error
                                            ' in C, the loop stops at C with DialogIndex 1.
                                            Dim DialogIndex As Integer = 0
                                            For loopvar = 0 To wbView.ActiveWorkbook.Sheets(ErrorData.sheet).Index
                                                If wbView.ActiveWorkbook.Sheets.Item(loopvar).Name = ErrorData.sheet Then Exit For
                                                If wbView.ActiveWorkbook.Sheets.Item(loopvar).Visible = SheetVisibility.Visible Then DialogIndex += 1
                                            Next
                                            wbView.ActiveTabIndex = DialogIndex
                                            wbView.RangeSelection = wbView.ActiveWorksheet.Cells(ErrorData.row, ErrorData.col)
                                            celladdress = wbView.RangeSelection.Worksheet.Name & "!" & wbView.RangeSelection.GetAddress(False, False)
                                        End If
                                        ' The message key is built from the error number; number 5
                                        ' gives "Overhead_Msg_5Import", filled with an address
                                        ' such as "Sheet1!B4" or "?" for a very hidden sheet.
                                        MsgBox(String.Format(My.Resources.Resources.ResourceManager.GetString("Overhead_Msg_" & ErrorData.ErrNumber.ToString & "Import", My.Resources.Resources.Culture), celladdress), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Error)
                                        If FileNameParam <> "" Then
                                            If Mainform IsNot Nothing Then Mainform.EditFileInExcel(FileNameParam, Nothing)
                                        End If
                                    Case 0, 1
                                        ' The commit comes before the follow-up checks, so missing
                                        ' kind IDs or currencies are only listed and do not undo
                                        ' the import.
                                        estimate.CommitTransaction()
                                        estimate.OverheadVerifyReferencedAreas()
                                        estimate.SaveOverheadWorkbook()
                                        Dim NotFoundKindIDList = estimate.CheckKindIDsAndCurrencies()
                                        frmEstimate.EstimateCalc.ShowMissingList(NotFoundKindIDList, estimate)
                                End Select
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Any exception after the new workbook opened is treated as errcode 2, so the
                    ' old workbook is restored.
                    estimate.RollbackTransaction()
                    errcode = 2
                    MsgBox(String.Format(My.Resources.Resources.InvalidOverheadWorkbook, filename), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                End Try
                ' Restore: the snapshot is reopened, named "Overhead" again, handed back to the
                ' estimate and the view is reinitialized.
                If errcode = 2 Then
                    wbView.ActiveWorkbookSet.Workbooks.Close()
                    newWorkbook = wbView.ActiveWorkbookSet.Workbooks.OpenFromMemory(Currentworkbookcontents)
                    newWorkbook.FullName = "Overhead"
                    estimate.SetOverheadWorkbook(newWorkbook)
                    wbView.ActiveWorkbook = newWorkbook
                    frmEstimate.AdaptPrintables()
                    StoreTabIndices()
                    Initialized = False
                    Initialize(False)
                End If
            Else
                estimate.RollbackTransaction()
                MsgBox(My.Resources.Resources.Overhead_Msg_NoExportedFileAvailable, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            End If
        Catch ex As Exception
            estimate.RollbackTransaction()
            MyError(ex)
        Finally
            ' Runs on every path so the display reference matches whichever workbook is now
            ' active.
            AdaptDisplayReference()
            busy = False
        End Try
    End Sub

    ''' <summary>
    ''' The page setup is applied first, so orientation, fit and print area are current when
    ''' printing.
    ''' </summary>
    Friend Sub Print(ByVal landscape As Boolean)
        SetPageSetup(landscape)
        wbView.Print(SpreadsheetGear.Printing.PrintWhat.ActiveSheets, True)
    End Sub
    Friend Sub PrintPreview(ByVal landscape As Boolean)
        SetPageSetup(landscape)
        wbView.PrintPreview(SpreadsheetGear.Printing.PrintWhat.ActiveSheets)
    End Sub
    Friend Sub SetPageSetup(ByVal landscape As Boolean)
        Dim filename As String = estimate.FullPathOnDisk
        ' Keeps only the part after the last backslash; with no backslash LastIndexOf gives -1 and
        ' the whole path stays.
        filename = filename.Substring(filename.LastIndexOf("\") + 1)
        Dim printarea As String = ""
        ' Each entry has the form "Sheet!Range" or "[Book]Sheet!Range"; the first entry whose sheet
        ' part equals the active sheet's name supplies the range after the last "!". If none
        ' matches, printarea stays empty.
        Dim Worksheets() As String = displayreference.Split(QDAPI.Common.ListSeparator)
        For i As Integer = 0 To UBound(Worksheets)
            ' Math.Max avoids a negative length when an entry has no "!", giving an empty sheet
            ' part that cannot match. For "[Book]'Sheet 1'!A1:D20" this yields "[Book]'Sheet 1",
            ' then "Sheet 1" after the bracket, and the print area "A1:D20".
            Dim SheetPart As String = Worksheets(i).Substring(0, Math.Max(Worksheets(i).LastIndexOf("!"), 0)).Trim().Trim("'"c)
            If SheetPart.Substring(SheetPart.IndexOf("]") + 1).Trim("'"c) = wbView.ActiveWorksheet.Name Then
                printarea = Worksheets(i).Substring(Worksheets(i).LastIndexOf("!") + 1)
                Exit For
            End If
        Next
        With wbView.ActiveWorksheet.PageSetup
            .Orientation = IIf(landscape, SpreadsheetGear.PageOrientation.Landscape, SpreadsheetGear.PageOrientation.Portrait)
            ' Forces the selected area onto a single page, one wide and one tall.
            .FitToPages = True
            .FitToPagesWide = 1
            .FitToPagesTall = 1
            .CenterHeader = filename
            .LeftFooter = MdlCommonQDV.LeftFooter
            .CenterFooter = MdlCommonQDV.CenterFooter
            .RightFooter = MdlCommonQDV.Rightfooter
            ' An empty printarea comes from no matching reference entry.
            .PrintArea = printarea
        End With
    End Sub

    Public Sub EstimateChanged(ByVal sender As Object, ByVal e As QDAPI.Estimate.EstimateChangedEventArgs)
        ' Events are ignored when this instance is not the form's active overhead or while an
        ' action is running.
        If frmEstimate.clOverhead IsNot Me OrElse ActionBusy Then Exit Sub
        Select Case e.ChangedPart
            ' Added or deleted tasks and a change in editing state need a full reinitialization;
            ' the other listed changes only require a reload.
            Case QDAPI.Estimate.WhatIsChanged.TaskAdded, QDAPI.Estimate.WhatIsChanged.TaskDeleted
                Initialized = False
            Case QDAPI.Estimate.WhatIsChanged.QuantityChanged, QDAPI.Estimate.WhatIsChanged.KindIDChanged, QDAPI.Estimate.WhatIsChanged.SpecialRowChanged
                ReloadRequired = True
            Case QDAPI.Estimate.WhatIsChanged.TabChanged, QDAPI.Estimate.WhatIsChanged.ObjectArticleRM3RateChanged
                ReloadRequired = True
            Case QDAPI.Estimate.WhatIsChanged.NameChanged, QDAPI.Estimate.WhatIsChanged.TechHoursChanged
                ReloadRequired = True

            Case QDAPI.Estimate.WhatIsChanged.SelectionChanged
                ReloadRequired = True
            Case QDAPI.Estimate.WhatIsChanged.CurrentlyEditingChanged
                Initialized = False
        End Select
    End Sub

    Friend Property CurrentlyEditing() As Boolean
        Get
            Return _CurrentlyEditing
        End Get
        Set(ByVal value As Boolean)
            ' AdaptDisplayReference runs only on an actual change, but MustCheckOutlineAndFormulas
            ' is cleared on every assignment.
            If _CurrentlyEditing = value Then
            Else
                _CurrentlyEditing = value
                AdaptDisplayReference()
            End If
            MustCheckOutlineAndFormulas = False
        End Set
    End Property

    ''' <summary>
    ''' Inserting rows StartRow..EndRow pushes the former StartRow down to EndRow+1. That row is
    ''' hidden and used as the formula source for the new rows. Columns 238 to 254 are copied
    ''' separately because the last used column may lie before them. Row heights of the inserted
    ''' rows are then refit.
    ''' </summary>
    Private Sub InsertRowsAndAdaptFormulas(ByVal Sheet As IWorksheet, ByVal StartRow As Integer, ByVal EndRow As Integer)
        Sheet.Range(StartRow, 1, EndRow, 1).EntireRow.Insert()
        Sheet.Range(EndRow + 1, 1).EntireRow.Hidden = True
        Dim Lastcol As Integer = QDAPI.Estimate.GetLastColumn(Sheet)
        Sheet.Range(EndRow + 1, 0, EndRow + 1, Lastcol).Copy(Sheet.Range(StartRow, 0, EndRow, Lastcol), PasteType.Formulas, PasteOperation.None, False, False)
        Sheet.Range(EndRow + 1, 238, EndRow + 1, 254).Copy(Sheet.Range(StartRow, 238, EndRow, 254), PasteType.Formulas, PasteOperation.None, False, False)
        Sheet.Range(StartRow, 1, EndRow, 1).Rows.AutoFit()
    End Sub


End Class
End Namespace
