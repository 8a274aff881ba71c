' Handles sheet-level work on the overhead workbook: deleting columns from the active sheet and
' from matching mirrored sheets, closing the view, verifying and storing the workbook, reacting to
' tab changes, adding combo-box form controls to certain sheet kinds, toggling edit mode and
' switching calculation mode. A sheet's kind is read throughout from the text in cell IV2.
' Structural changes unprotect a sheet with an empty password and protect it again afterwards.
' Shared flags (CurrentlyEditing, CurrentlyEditingNonEdit, MustStoreOverheadSheet,
' SkipConsistencyCheck, ActionBusy, CalledFromAdditionalShape) tie these paths together. Editing
' is ended through StartEditEndEdit before the workbook is checked or stored, and while editing is
' active some work is deferred to EnableDelayTimer.
Imports System.Threading
Imports howto_net_draw_curve
Imports QDC = MelneRia
Imports MelneRia

Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Windows.Forms
Imports System.Drawing
Imports Dispatcher
Imports System.Runtime
Imports System.Security.Cryptography
Imports System.Security.Permissions

Namespace Quick_Devis.NET
Partial Public Class clOverhead





    'Necesari pentru calculul selectiv

    ' Called from macro in ShapeEdit to properly change calc mode if it has been told to do it in the macro




    ' Variable aparuta pentru ca SheetChanged apare de mai multe ori pentru aceeasi schimbare




    Public Sub DeleteSelectedFields(Optional ByVal column As Integer = -1)


        ' Verfifica daca foaia este montant
        If IsUserSheet(wbView.ActiveWorksheet) Then
            ' User sheets hand column deletion entirely to the GUI connector, so none of the
            ' checks below apply to them.
            clGuiConnector.DeleteColumns()
            Exit Sub
        End If

        ' On a sheet whose IV2 reads "WBS", a selection-based delete (no explicit column) is
        ' refused when the selection starts in column 0.
        If wbView.ActiveWorksheet.Cells("IV2").Text = "WBS" AndAlso column = -1 AndAlso wbView.RangeSelection.Column = 0 Then
            MdlCommonQDV.MsgBox(QDC.My.Resources.CannotDeleteFirstColumn, MsgBoxStyle.Exclamation, QDC.My.Resources.General_Warning, 0)
            Exit Sub
        End If
        ' real range to delete will be selection range for sure, but will only be used
        ' to make sure the entire columns are selected
        ' then number of columns is what matters
        Dim sel As IRange = wbView.RangeSelection
        ' An explicit column index replaces the selection with that whole column, so the
        ' IsEntireColumns check below passes for it.
        If column >= 0 Then
            sel = wbView.ActiveWorksheet.Cells(0, column).EntireColumn
        End If

        ' Checks run in this order: the sheet allows column changes, edit mode is active, and
        ' whole columns are selected. Any failure shows a warning and leaves the sheet untouched.
        If Not QDAPI.Estimate.CanAddColumns(wbView.ActiveWorksheet) Then
            MdlCommonQDV.MsgBox(QDC.My.Resources.Overhead_Msg_CannotAddRemoveColumns, MsgBoxStyle.Exclamation,
                             QDC.My.Resources.General_Warning, 0)
            Exit Sub
        End If
        If Not CurrentlyEditing Then
            MdlCommonQDV.MsgBox(QDC.My.Resources.Overhead_Msg_CannotAddRemoveOutsideEditingMode, MsgBoxStyle.Exclamation,
                             QDC.My.Resources.General_Warning, 0)
            Exit Sub
        End If

        Dim MyActiveSheet = wbView.ActiveWorksheet

        Dim numCols As Object = 1
        Dim firstColToRemove = 0

        ' Columns up to lastNonRemovableCol are fixed, so only columns after it and up to
        ' lastExistingCol can be removed. When there are none, the method does nothing. Example:
        ' fixed up to 5 and last column 9 leaves columns 6 to 9 removable.
        Dim lastNonRemovableCol = QDAPI.Estimate.GetLastNonRemovableColumn(MyActiveSheet)
        Dim lastExistingCol As Integer = QDAPI.Estimate.GetLastColumn(MyActiveSheet)

        If Not sel.IsEntireColumns Then
            MdlCommonQDV.MsgBox(QDC.My.Resources.EntireColumnsMustBeSelected, MsgBoxStyle.Exclamation, QDC.My.Resources.General_Warning, 0)
            Exit Sub
        End If

        If lastExistingCol > lastNonRemovableCol Then
            ' there are removable columns

            If column = -1 OrElse column <= lastExistingCol Then

                ' keep only selection of deletable columns
                sel =
                    sel.Intersect(MyActiveSheet.Cells(0, lastNonRemovableCol + 1, 0, lastExistingCol).EntireColumn)
                ' The selection is narrowed to the removable band. If the intersection is Nothing,
                ' the method exits without a message. Example: selecting columns 4 to 7 with
                ' columns fixed up to 5 gives firstColToRemove = 6 and numCols = 2.
                If sel IsNot Nothing Then
                    ' When the narrowed start column falls outside the removable band, the user is
                    ' told to place the cursor on a deletable column, the sheet is protected and
                    ' nothing is deleted.
                    If sel.Column > lastNonRemovableCol And sel.Column <= lastExistingCol Then
                        firstColToRemove = sel.Column
                        numCols = sel.ColumnCount
                    Else
                        MdlCommonQDV.MsgBox(
                            String.Format(QDC.My.Resources.Overhead_Msg_MustLocateCursorOnColumndToDelete, vbCrLf & vbCrLf),
                            MsgBoxStyle.Exclamation, QDC.My.Resources.Overhead_Msg_CannotRemove, 0)
                        MyActiveSheet.Protect("")
                        Exit Sub
                    End If

                    ' The sheet stays unprotected through the delete, the mirroring and the
                    ' return-column check, and is protected again only at the end.
                    MyActiveSheet.Unprotect("")

                    ' Every column about to be removed is inspected. Removing any Unit or
                    ' NumberUnit column triggers the return-column check further down.
                    Dim isUnitColumn As Boolean = False
                    Dim itemToCheck As QDAPI.Estimate.SortOfColumn
                    For colIndex As Integer = firstColToRemove To firstColToRemove + numCols - 1
                        itemToCheck = estimate.GetColumnKind(MyActiveSheet, colIndex)
                        If itemToCheck = QDAPI.Estimate.SortOfColumn.Unit OrElse _
                            itemToCheck = QDAPI.Estimate.SortOfColumn.NumberUnit Then
                            isUnitColumn = True
                        End If
                    Next

                    ' The undo stack is reset before the structural change. Titles are unmerged
                    ' around the delete and insert and then merged again over the new layout.
                    clUndo.InitUndoStack()
                    QDAPI.Estimate.UnmergeTitles(MyActiveSheet)

                    ' The whole columns are deleted with a left shift, and the same number of
                    ' columns is then inserted near the old end of the sheet. Example:
                    ' lastExistingCol = 9 and numCols = 2 give an insertion over columns 9 to 10.
                    MyActiveSheet.Range(1, firstColToRemove, 1, firstColToRemove + numCols - 1).EntireColumn.Delete(DeleteShiftDirection.Left)
                    MyActiveSheet.Range(1, lastExistingCol - numCols + 2, 1, lastExistingCol + 1).EntireColumn.Insert(InsertShiftDirection.Down)

                    QDAPI.Estimate.MergeTitles(MyActiveSheet)
                    SheetEdited = True

                    ' If sheet is not a userdefined sheet we need to sync also all other instances
                    ' of the same kind of sheet that are not userdefined, because they should be identical
                    'Check if is a list
                    If MyActiveSheet.Cells("IV2").Text = "LIST BOX" AndAlso MyActiveSheet.Cells("A10").Value = True Then
                        ' Mirroring applies only to "LIST BOX" sheets whose A10 is True. Every
                        ' other sheet with the same IV4 text and a non-empty IV5 receives the same
                        ' delete and insert at this sheet's column indices, so those sheets must
                        ' share its column layout.
                        For Each sheet As IWorksheet In wbView.ActiveWorkbook.Worksheets
                            If sheet IsNot MyActiveSheet AndAlso sheet.Cells("IV4").Text = MyActiveSheet.Cells("IV4").Text _
                                    AndAlso sheet.Cells("IV5").Text <> "" Then
                                sheet.Unprotect("")

                                QDAPI.Estimate.UnmergeTitles(sheet)
                                sheet.Range(1, firstColToRemove, 1, firstColToRemove + numCols - 1).EntireColumn.Delete(DeleteShiftDirection.Left)
                                sheet.Range(1, lastExistingCol - numCols + 2, 1, lastExistingCol + 1).EntireColumn.Insert(InsertShiftDirection.Down)

                                QDAPI.Estimate.MergeTitles(sheet)
                                sheet.Protect("")
                            End If
                        Next

                    End If

                    ' Initialized is saved before CheckReturnColumns and restored afterwards, so
                    ' any change that call makes to it does not persist.
                    If isUnitColumn Then
                        ' need to check "return" columns to see if they are out of range
                        Dim OldInitializedVal As Object = Initialized
                        estimate.CheckReturnColumns(MyActiveSheet)
                        Initialized = OldInitializedVal
                    End If

                    ' After protecting the sheet, display references are adapted and the
                    ' overhead-changed processing runs.
                    MyActiveSheet.Protect("")

                    AdaptDisplayReference()

                    OverHeadChanged()
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Returns False if editing could not be ended or the workbook check failed. With FinalClosing,
    ''' the GUI connector is disconnected. Otherwise, after a successful close, StartEditEndEdit is
    ''' run again on the active sheet.
    ''' </summary>
    Public Function CloseView(Optional ByVal FinalClosing As Boolean = True) As Boolean


        ' SkipConsistencyCheck is cleared so that closing always checks, even if an earlier failed
        ' check set the flag.
        SkipConsistencyCheck = False

        ' Any open curve window is closed and released before the view shuts down.
        If Not (tinyCurve Is Nothing) Then
            tinyCurve.Close()
            tinyCurve = Nothing
        End If

        ' The hover timer is stopped so that it cannot tick during closing.
        HoverTimer.Enabled = False
        Dim Success As Boolean = True
        ' If we must keep state when closed we have to end EditMode first and restart when opened again
        If CurrentlyEditing Or CurrentlyEditingNonEdit Then
            ' If ending the edit fails, StartEditEndEdit is called again on the active sheet with
            ' other flags to cancel editing, and Success stays False so nothing is stored.
            Success = StartEditEndEdit(CurrentSheet, False, True, False) ' forcing reset of CurrentSheet
            If Not Success Then
                ' if we cannot stop editing  , cancel everything
                StartEditEndEdit(wbView.ActiveWorksheet, True, False, True)
            End If
        End If

        ' A store happens only when one is pending and editing ended cleanly. The workbook is
        ' saved, and MustStoreOverheadSheet cleared, only when CheckOverheadWorkbook passes.
        If MustStoreOverheadSheet And Success Then
            ' Je ne prends pas le risque que personne ne sauve , donc I store no matter what:
            Success = CheckOverheadWorkbook()
            If Success Then
                estimate.SaveOverheadWorkbook()
                MustStoreOverheadSheet = False

            End If
        End If

        If FinalClosing Then
            ' The connector is disconnected only when it exists and reports Connected.
            If Not (clGuiConnector Is Nothing) AndAlso clGuiConnector.Connected Then
                clGuiConnector.DisConnectAll()
            End If
        Else
            ' On reinitialise ActiveSheet:
            If Success Then
                ' Errors while restarting on the active sheet are swallowed, so the close still
                ' returns the earlier Success.
                Try
                    StartEditEndEdit(wbView.ActiveWorksheet, True, False, True)
                Catch
                End Try

            End If

        End If
        ' One message covers both a failed end of edit and a failed check.
        If Not Success Then
            MdlCommonQDV.MsgBox(QDC.My.Resources.OverheadHasErrors, MsgBoxStyle.Critical, QDC.My.Resources.General_Error, 0)
        End If

        Return Success
    End Function

    ''' <summary>
    ''' Returns True when not yet initialized. Otherwise it ends editing, then, if a store is
    ''' pending, verifies and stores the workbook. On a hard error it selects the offending cell and
    ''' shows a message chosen by error number.
    ''' </summary>
    Public Function CheckOverheadWorkbook() As Boolean
        ' Returns false if there are errors in overhead
        If Not Initialized Then
            Return (True)
        End If

        ' Clearing SkipConsistencyCheck makes sure this check runs again.
        SkipConsistencyCheck = False

        Dim noerror As Boolean = True
        ' We can check consistency only if all is properly unmerged
        If CurrentlyEditing Or CurrentlyEditingNonEdit Then
            ' noerror comes only from ending the edit on CurrentSheet. The follow-up call on the
            ' active sheet runs whatever the result.
            noerror = StartEditEndEdit(CurrentSheet, False, True, False)

            ' If EndEdit generated a Cancel because of errors I cancel  all editing opertions
            StartEditEndEdit(wbView.ActiveWorksheet, True, False, False)
        End If

        ' When no store is pending or ending the edit failed, the result is simply noerror.
        If MustStoreOverheadSheet And noerror Then
            Dim ErrorData As New QDAPI.Estimate.OverheadErrorData
            Dim OK As Integer = 0

            ' ErrorData's sheet, row, col and ErrNumber are read below when OK equals
            ' OVH_ERR_Error.
            OK = estimate.OverheadVerifyAndStore(wbView.ActiveWorkbook, ErrorData, False, False)

            ' We need GlobalVar.PrecallDib to be up to date right after user calls SaveOverhed
            frmEstimate.WriteGlobalVars(True, True)

            ' Both success codes count as a valid workbook: referenced areas are verified and
            ' kinds and currencies are flagged for a later check.
            If OK = QDAPI.Estimate.OverheadErrorCode.OVH_ERR_OKDoNotWriteSheetAsItIsAlreadyStored OrElse
                OK = QDAPI.Estimate.OverheadErrorCode.OVH_ERR_OK Then
                estimate.OverheadVerifyReferencedAreas(True)
                estimate.MustCheckKindsAndCurrencies = True
                Return (True)
            End If
            ' Any other code that is not OVH_ERR_Error returns noerror without locating a cell.
            If OK <> QDAPI.Estimate.OverheadErrorCode.OVH_ERR_Error Then
                Return (noerror)

            End If
            Dim gotoLocation As Boolean = True

            ' We repair possible moving of sheet
            Dim Errsheet As String = "?"
            ' A hidden error sheet is made visible so it can be selected. A very hidden one is
            ' only reported, selection is skipped and Errsheet stays "?".
            If wbView.ActiveWorkbook.Sheets(ErrorData.sheet).Visible = SheetVisibility.Hidden Then
                wbView.ActiveWorkbook.Sheets(ErrorData.sheet).Visible = SheetVisibility.Visible
            ElseIf wbView.ActiveWorkbook.Sheets(ErrorData.sheet).Visible = SheetVisibility.VeryHidden Then
                MdlCommonQDV.MsgBox(String.Format(QDC.My.Resources.ErrorInVeryHiddenSheet, ErrorData.sheet), MsgBoxStyle.Critical, "", 0)
                gotoLocation = False
            End If
            If gotoLocation Then
                Dim ActiveTab As Integer = 0
                ' The tab index counts only visible sheets before the error sheet, because hidden
                ' sheets have no tab. Example: A visible, B hidden, C visible holding the error
                ' gives ActiveTab = 1.
                Dim DestinationSheetIndex As Integer = wbView.ActiveWorkbook.Sheets(ErrorData.sheet).Index
                For i As Integer = 0 To DestinationSheetIndex
                    If wbView.ActiveWorkbook.Sheets(i).Name = ErrorData.sheet Then Exit For
                    If wbView.ActiveWorkbook.Sheets(i).Visible = SheetVisibility.Visible Then
                        ActiveTab += 1
                    End If
                Next
                wbView.ActiveTabIndex = ActiveTab
                wbView.RangeSelection = wbView.ActiveWorksheet.Cells(ErrorData.row, ErrorData.col)
                ' Errsheet becomes the sheet name, "!" and the relative A1 address of the selected
                ' error cell, for use in the message.
                Errsheet = wbView.RangeSelection.Worksheet.Name & "!" & wbView.RangeSelection.GetAddress(False, False, ReferenceStyle.A1, False, Nothing)

            End If

            Dim errorstr As String = ""
            ' The message resource is looked up as "Overhead_Msg_" followed by the error number,
            ' and its {0} placeholder receives Errsheet.
            errorstr = String.Format(
                QDC.My.Resources.ResourceManager.GetString("Overhead_Msg_" & ErrorData.ErrNumber.ToString,
                                                        QDC.My.Resources.Culture), Errsheet)
            MdlCommonQDV.MsgBox(errorstr, MsgBoxStyle.Critical, QDC.My.Resources.General_Error, 0)

            ' SkipConsistencyCheck stays set after an error is reported, until CloseView or this
            ' function clears it again.
            SkipConsistencyCheck = True

            Return (False)
        End If
        Return (noerror)
    End Function

    ''' <summary>
    ''' Caps the workbook at 200 sheets and warns when the count is already 200 or more. It returns
    ''' False in that case.
    ''' </summary>
    Public Function CanPutMoreSheets() As Boolean

        Dim RetValue As Boolean = True

        ' qd add sheets
        If wbView.ActiveWorkbook.Sheets.Count >= 200 Then
            ' no more sheets can be added
            MdlCommonQDV.MsgBox(QDC.My.Resources.Overhead_Msg_CannotInsertMoreThan200Sheets, MsgBoxStyle.Exclamation,
                             QDC.My.Resources.General_Warning, 0)

            RetValue = False
        End If

        Return (RetValue)
    End Function

    ''' <summary>
    ''' Returns True only when the merge area containing IV3 reads exactly "NATIVE". Every other
    ''' sheet is treated as not native.
    ''' </summary>
    Friend Function IsNativeSheet(ByVal Sheet As IWorksheet) As Boolean
        ' JE veux checker si c'est une field sheet ou une user defined sheet?
        Dim RetValue As Boolean = False

        If Not RetValue AndAlso Sheet.Range("IV3").MergeArea.Text = "NATIVE" Then
            RetValue = True
        End If
        Return (RetValue)
    End Function

    Public Sub ActiveTabChanged()

        ' The method exits while the estimate is missing, macro events are blocked, a sheet is
        ' being inserted or a busy flag is set, so it cannot re-enter itself.
        If estimate Is Nothing Then Exit Sub
        If estimate._BlockAllEventsFromMacro Then Exit Sub
        If estimate.BusyInsertingSheetInOverhead Then Exit Sub

        If busy Or AdaptDispRefBusy Then Exit Sub
        If Not wbView Is Nothing Then

            ' On "WBS" sheets the used range is unmerged each time the tab is activated.
            ' Protection is restored only if it was on before.
            If wbView.ActiveWorksheet.Cells("IV2").Text = "WBS" Then
                Dim WasProtected As Boolean = wbView.ActiveWorksheet.ProtectContents
                wbView.ActiveWorksheet.Unprotect("")
                wbView.ActiveWorksheet.UsedRange.UnMerge()
                If WasProtected Then wbView.ActiveWorksheet.Protect("")
            End If

            ' the view was already wrong when we got here
            ' possible error Source
            ' first time the ActiveCell is "Busy" because we are holding a cell and the click in another sheet performs a Click in the original sheet 
            ' UnHiding a sheet and clocking it again moves the Active Cell  to the first selected cell, which in this case is the IV3 cell because _BlockAllEventsFromMacro is true at that moment
            If CurrentlyEditing Or CurrentlyEditingNonEdit Then
                ' While editing, the switch is handed to the delay timer. Otherwise
                ' StartEditEndEdit runs directly on the newly active sheet.
                EnableDelayTimer(CurrentlyEditing)
            Else

                StartEditEndEdit(wbView.ActiveWorksheet, True, False, True)

            End If
            ' Controls are checked only for the new active sheet. Hide and show rules then run
            ' with ActionBusy set, and the Finally block clears it even if they throw.
            CheckAndCreateControls(wbView.ActiveWorksheet)
            Try
                ActionBusy = True
                HideShowDependingOnValues(wbView.ActiveWorksheet, False, False)
            Finally
                ActionBusy = False
            End Try
            HandleThumbNails()

        End If
    End Sub

    ''' <summary>
    ''' Outline thumbnails follow the active sheet's DisplayOutline setting: they are adapted when
    ''' the outline is shown and removed otherwise.
    ''' </summary>
    Private Sub HandleThumbNails()


        If wbView.ActiveWorksheet.WindowInfo.DisplayOutline Then
            wbView.AdaptThumbNailLevel(wbView.ActiveWorksheet)
        Else
            wbView.RemoveThumbNails()
        End If

    End Sub

    ''' <summary>
    ''' Adds missing combo-box form controls to MATERIAL, WORKFORCE and TIMEFRAME sheets and to
    ''' SUMMARY sheets. A worksheet argument limits the work to that sheet, while Nothing processes
    ''' every sheet whose Visible is not Hidden. Controls already present under their names are left
    ''' alone.
    ''' </summary>
    Private Sub CheckAndCreateControls(Optional ByVal worksheet As IWorksheet = Nothing)
        Dim minLinHeight As Double

        Try
            ' BeginUpdate is always paired with EndUpdate in the Finally block, so the view's
            ' update lock is released even if shape creation throws.
            wbView.BeginUpdate()

            For Each Sheet As IWorksheet In wbView.ActiveWorkbook.Worksheets
                If Sheet.Visible = SheetVisibility.Hidden Then Continue For
                If Not (worksheet Is Nothing) AndAlso Not (worksheet Is Sheet) Then Continue For

                Select Case Sheet.Cells("IV2").Text

                    Case "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW"
                        Dim Initial As Double
                        Dim FinonInit As Double
                        Dim Final As Double

                        Dim script As IShape
                        ' MATERIAL and TIMEFRAMEM share the name "Material_Fundings", and
                        ' WORKFORCE and TIMEFRAMEW share "Worforce_Fundings". Lookups use the
                        ' names exactly as spelled.
                        If Sheet.Cells("IV2").Text = "MATERIAL" OrElse Sheet.Cells("IV2").Text = "TIMEFRAMEM" Then
                            ' Pour ne pas perdre le scripts deja existants dans MATERIAL et WORKFORCE , on ne touche pas au nom
                            script = Sheet.Shapes("Material_Fundings")
                        Else
                            script = Sheet.Shapes("Worforce_Fundings")
                        End If


                        If script Is Nothing Then
                            Dim IProtectContents As Boolean


                            ' Protection state is captured first, so the sheet is protected again
                            ' only if it was protected before.
                            IProtectContents = Sheet.ProtectContents

                            ' sheet gets unprotected, and reprotected later because currently busy getting IShape object would probably not be coherent
                            Sheet.Unprotect("")


                            ' The combo sits at the top of row 2, 10 points inside columns 1 to 2.
                            ' Example: column 1 at 100 pt and column 2 at 250 pt give left 110 and
                            ' width 130. Its height is 20 points scaled by zoom, for example 15 at
                            ' 75%.
                            Initial = Sheet.WindowInfo.RowToPoints(2)
                            FinonInit = Sheet.WindowInfo.ColumnToPoints(1) + 10
                            Final = Sheet.WindowInfo.ColumnToPoints(2) - 10 - FinonInit

                            minLinHeight = (20 * Sheet.WindowInfo.Zoom) / 100
                            ' When the computed width is 50 points or less, no control is created.
                            If (Final > 50) Then


                                ' IK1 is read before the control is linked to it. MATERIAL and
                                ' WORKFORCE sheets get that value written back, while TIMEFRAME
                                ' sheets reset IK1 to 1.
                                Dim OldScriptValue As Object = Sheet.Cells("IK1").Value
                                ' The control does not exist
                                script = Sheet.Shapes.AddFormControl(FormControlType.ComboBox, FinonInit,
                                                                     Initial, Final,
                                                                     minLinHeight)
                                script.ControlFormat.LinkedCell = "IK1"
                                Select Case Sheet.Cells("IV2").Text
                                    Case "MATERIAL", "TIMEFRAMEM"
                                        script.Name = "Material_Fundings"
                                    Case "WORKFORCE", "TIMEFRAMEW"
                                        script.Name = "Worforce_Fundings"
                                End Select

                                If Sheet.Cells("IV2").Text = "TIMEFRAMEM" OrElse Sheet.Cells("IV2").Text = "TIMEFRAMEW" Then
                                    ' Both branches use the same list range, IK3:IK4.
                                    script.ControlFormat.ListFillRange = "IK3:IK4"
                                    Sheet.Cells("IK1").Value = 1
                                Else
                                    script.ControlFormat.ListFillRange = "IK3:IK4"
                                    Sheet.Cells("IK1").Value = OldScriptValue
                                End If

                            End If

                            If IProtectContents Then
                                Sheet.Protect("")
                            End If
                        End If

                        ' The row-filter combo is added only when a fundings control exists and no
                        ' shape named "QDV_ShowRows" is present.
                        If script IsNot Nothing AndAlso Sheet.Shapes("QDV_ShowRows") Is Nothing Then
                            Dim IProtectContents As Boolean

                            IProtectContents = Sheet.ProtectContents

                            ' sheet gets unprotected, and reprotected later because currently busy getting IShape object would probably not be coherent
                            Sheet.Unprotect("")

                            ' It sits 5 points below the top of row 0, right-aligned with the
                            ' fundings control and capped at 120 points wide. Example: fundings
                            ' left 110 and width 200 give left 190 and width 120.
                            Initial = Sheet.WindowInfo.RowToPoints(0) + 5
                            FinonInit = script.Left
                            Final = script.Width
                            If Final > 120 Then
                                FinonInit += Final - 120
                                Final = 120
                            End If
                            minLinHeight = script.Height

                            Dim WR_Shape As IShape = Sheet.Shapes.AddFormControl(FormControlType.ComboBox, FinonInit,
                                                                    Initial, Final, minLinHeight)
                            WR_Shape.Name = "QDV_ShowRows"
                            WR_Shape.ControlFormat.LinkedCell = "IJ1"
                            WR_Shape.ControlFormat.ListFillRange = "IJ3:IJ4"
                            ' Its two choices are written from resources into IJ3:IJ4. IJ1 starts
                            ' at 1 and is unlocked so it stays editable when the sheet is
                            ' protected.
                            Sheet.Cells("IJ3").Value = QDC.My.Resources.OVHXLS_AllRows
                            Sheet.Cells("IJ4").Value = QDC.My.Resources.OVHXLS_RowsWithValues
                            Sheet.Cells("IJ1").Value = 1

                            Sheet.Cells("IJ1").Locked = False

                            If IProtectContents Then

                                Sheet.Protect("")

                            End If


                        End If


                    ' A SUMMARY sheet gets two combos, and each one keeps its linked cell's
                    ' previous value across creation.
                    Case "SUMMARY"
                        If Sheet.Shapes("Select_Calculation_Mode") Is Nothing Then
                            Dim IProtectContents As Boolean

                            IProtectContents = Sheet.ProtectContents

                            ' sheet gets unprotected, and reprotected later because currently busy getting IShape object would probably not be coherent
                            Sheet.Unprotect("")

                            ' The calculation-mode combo spans columns 2 to 6 at row 3. Example:
                            ' column 2 at 150 and column 6 at 450 give left 160 and width 280.
                            ' Narrow layouts of 20 points or less are skipped.
                            Dim Initial As Double = Sheet.WindowInfo.RowToPoints(3)
                            Dim FinonInit As Double = Sheet.WindowInfo.ColumnToPoints(2) + 10
                            Dim Final As Double = Sheet.WindowInfo.ColumnToPoints(6) - 10 - FinonInit

                            minLinHeight = (20 * Sheet.WindowInfo.Zoom) / 100
                            If Final > 20 Then
                                Dim CalcMode As Object = Sheet.Cells("O3").Value
                                Dim script As IShape = Sheet.Shapes.AddFormControl(FormControlType.ComboBox, FinonInit,
                                                                                    Initial, Final,
                                                                                    minLinHeight)
                                script.ControlFormat.LinkedCell = "O3"
                                script.ControlFormat.ListFillRange = "O4:O7"
                                script.Name = "Select_Calculation_Mode"
                                Sheet.Cells("O3").Value = CalcMode
                            End If


                            If IProtectContents Then
                                Sheet.Protect("")
                            End If
                        End If

                        If Sheet.Shapes("Handle_Target_Value") Is Nothing Then
                            Dim IProtectContents As Boolean

                            IProtectContents = Sheet.ProtectContents

                            ' sheet gets unprotected, and reprotected later because currently busy getting IShape object would probably not be coherent
                            Sheet.Unprotect("")

                            ' The target-value combo sits at row 5 and ends 10 points past column
                            ' 3. Example: column 2 at 150 and column 3 at 220 give left 160 and
                            ' width 70.
                            Dim Initial As Double = Sheet.WindowInfo.RowToPoints(5)
                            Dim FinonInit As Double = Sheet.WindowInfo.ColumnToPoints(2) + 10
                            Dim Final As Double = Sheet.WindowInfo.ColumnToPoints(3) + 10 - FinonInit

                            minLinHeight = (20 * Sheet.WindowInfo.Zoom) / 100
                            If Final > 20 Then
                                Dim CalcMode As Object = Sheet.Cells("Q3").Value
                                Dim script As IShape = Sheet.Shapes.AddFormControl(FormControlType.ComboBox, FinonInit,
                                                                                    Initial, Final,
                                                                                    minLinHeight)

                                script.ControlFormat.LinkedCell = "Q3"
                                script.ControlFormat.ListFillRange = "Q4:Q5"
                                script.Name = "Handle_Target_Value"

                                Sheet.Cells("Q3").Value = CalcMode

                            End If

                            If IProtectContents Then
                                Sheet.Protect("")
                            End If
                        End If

                End Select


            Next

        Finally
            wbView.EndUpdate()
        End Try


    End Sub


    Friend Sub HideShowDependingOnValues(Optional ByVal worksheet As IWorksheet = Nothing,
                                         Optional ByVal ForcedShow As Boolean = False,
                                         Optional ByVal AllowUnhide As Boolean = True)

        ' Initialize(True) runs on every call. The show/hide helper is created once and reused,
        ' with delegates that let it read and set ActionBusy and re-run ShowHideInUserColumns.
        Initialize(True)

        If clShowHide Is Nothing Then
            clShowHide = New MelneRia.clShowHide(MelneRia.clShowHide.EWhichSheet.AllSheets, wbView, estimate,
                                       New MelneRia.clShowHide.SetActionBusyDelegate(AddressOf SetActionBusy),
                                       New MelneRia.clShowHide.IsActionBusyDelegate(AddressOf IsActionBusy),
                                       Sub() ShowHideInUserColumns(False, False), Nothing)
        End If

        clShowHide.HideShowDependingOnValues(CurrentlyEditing, CurrentSheet, worksheet, ForcedShow, AllowUnhide)
    End Sub


    ''' <summary>
    ''' The Xor is True only when the requested mode differs from CurrentlyEditing, so the toggle
    ''' runs only then. Example: EditMode True while not editing turns editing on.
    ''' </summary>
    Public Sub StartEditEndEdit(ByVal EditMode As Boolean)

        If EditMode Xor CurrentlyEditing Then
            StartEditEndEdit()
        End If
    End Sub

    Public Sub StartEditEndEdit()

        ' On entering edit mode, if editing really started and rows can be set, a locked active
        ' cell moves the selection to Cells(10, 0), which is A11.
        If Not CurrentlyEditing Then
            Initialize(False)
            StartEditEndEdit(wbView.ActiveWorksheet, True, True, True)

            If CurrentlyEditing Then
                ' put caret automatically in right cell- if we can alter values at all
                If QDC.OverheadUtilities.CanSetRowsInSheet(wbView.ActiveWorksheet) Then
                    If wbView.ActiveCell.Locked Then
                        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(10, 0)
                    End If
                End If
            End If
        Else

            ' Leaving edit mode is not immediate: consistency checking is re-enabled and the delay
            ' timer decides whether the mode can be exited.
            SkipConsistencyCheck = False

            EnableDelayTimer(False) ' To see if we can exit this modes

        End If
    End Sub

    Public Sub AfterInsertSheet()

        ' Normalement on ne peut jamais insérer de feuille , et atteindre ce code, quand QDV est en mode edition, donc inutile de faire
        ' De toute façon , cet appel ne viens jamais d'un endService
        ' Une fois implementé les summary, si l'insert sheet s'applique au summary , on fera que la si on est en editMode et
        ' Assez seul le Enddit sans toucher aux controls
        If CurrentlyEditing Or CurrentlyEditingNonEdit Then
            ' While editing, handling of the insertion is deferred through InsertSheetPending and
            ' the delay timer. Otherwise StartEditEndEdit runs straight away.
            InsertSheetPending = True
            EnableDelayTimer(False)
        Else
            StartEditEndEdit(wbView.ActiveWorksheet, True, True, True)
        End If

    End Sub

#Region "timer   calc"

#Region "change calc mode"

    Private Sub ChangeCalcModeTimer_Tick(sender As Object, e As EventArgs) Handles ChangeCalcModeTimer.Tick
        ' The timer is disabled before ChangeCalcMode runs, so each enable produces a single run.
        ChangeCalcModeTimer.Enabled = False
        ChangeCalcMode()
    End Sub

    Friend Sub ChangeCalcMode()


        ' The normal path changes the mode on the active sheet. The additional-shape path forces
        ' automatic calculation, uses the last SUMMARY sheet found and applies FactorPropagation
        ' to it.
        If Not CalledFromAdditionalShape Then
            ChangeCalculationMode(wbView.ActiveWorksheet, 0, False)
        Else

            ' Setting SharedOldCalculationFlag to Manual here means the restore at the end leaves
            ' the workbook set in manual mode.
            SharedOldCalculationFlag = Calculation.Manual
            wbView.ActiveWorkbookSet.Calculation = Calculation.Automatic
            Dim SummarySheet As IWorksheet = Nothing

            For Each Sheet As IWorksheet In wbView.ActiveWorkbook.Worksheets
                Dim SheetKind As String = Sheet.Cells("IV2").Text

                If SheetKind = "SUMMARY" Then
                    SummarySheet = Sheet
                End If

            Next

            If Not IsNothing(SummarySheet) Then
                Dim calculationChanged As Boolean = False
                ChangeCalculationMode(SummarySheet, FactorPropagation, calculationChanged)
                ' The success message appears only when acknowledgement is requested and
                ' calculationChanged comes back False.
                If MustPostAcknoledgeMessageOnFactorChange AndAlso Not calculationChanged Then
                    MdlCommonQDV.MsgBox(QDC.My.Resources.OperationSucess, MsgBoxStyle.Information, "", 0)
                End If
            Else
                MdlCommonQDV.MsgBox("DEVELOPMENT: Cannot get a reference to Summary!", MsgBoxStyle.Exclamation, "", 0)
            End If
        End If

        ' Both paths then clear the flag, recalculate the whole workbook set, restore the saved
        ' calculation mode, release ActionBusy and refresh the user columns.
        CalledFromAdditionalShape = False
        wbView.ActiveWorkbookSet.Calculate()

        wbView.ActiveWorkbookSet.Calculation = SharedOldCalculationFlag
        ActionBusy = False
        ShowHideInUserColumns(False, False)

    End Sub

#End Region

#End Region
End Class
End Namespace
