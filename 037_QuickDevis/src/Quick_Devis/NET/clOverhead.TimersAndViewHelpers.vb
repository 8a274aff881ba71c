' Runs the overhead workbook view's deferred, timer-driven work and the helpers its editing
' commands call. DelayTimer ends an edit on the current sheet, then runs whichever export,
' edit-in-Excel, insert-sheet or auto-edit action was left pending and starts editing again.
' HideTimer debounces showing and hiding of user columns, with its Tag carrying the options, and
' HoverTimer pops up a small curve image beside a planner cell. The busy flag, the
' CurrentlyEditing flags and the pending flags are shared state that these handlers read and
' reset. The other helpers list global variables for formulas, store header and formula-bar
' choices as sheet names, update saved user columns when a sheet is renamed, and block changes on
' shared lists.
Imports LorsaTro.Common
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Drawing
Imports MelneRia.ApiExtensions
Imports MelneRia.CommonConstants.Sheets
Imports MelneRia.CommonConstants.Rows
Imports MelneRia.CommonConstants.Columns
Imports MelneRia.ReservedRowsHelper
Imports MelneRia.OverheadUtilities
Imports MelneRia.Utility
Imports SyveVik
Imports MelneRia

Namespace Quick_Devis.NET
    Partial Public Class clOverhead

        ''' <summary>
        ''' The busy flag stops a tick from re-entering while a long edit transition runs. The timer
        ''' is disabled at once, so each arming gives a single run.
        ''' </summary>
        Private Sub DelayTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DelayTimer.Tick
            If Not busy Then
                Try
                    busy = True
                    Me.DelayTimer.Enabled = False
                    ' Exit Sub inside the Try still passes through Finally, so busy is reset on
                    ' every early exit.
                    If wbView Is Nothing OrElse wbView.IsDisposed = True OrElse wbView.ActiveWorksheet Is Nothing Then Exit Sub

                    Me.AdaptRibbon()
                    If (Me.CurrentlyEditing Or Me.CurrentlyEditingNonEdit) Then
                        ' When the current sheet has no cells, both flags are cleared directly and
                        ' HideShowDependingOnValues runs in place of StartEditEndEdit.
                        If Me.CurrentSheet.Cells Is Nothing Then
                            Me.CurrentlyEditing = False
                            Me.CurrentlyEditingNonEdit = False
                            Me.HideShowDependingOnValues(Me.CurrentSheet, False, True)
                            Exit Sub
                        End If
                        Me.StartEditEndEdit(Me.CurrentSheet, False, True, True)
                        ' The pending actions run only if the end-edit call cleared both editing
                        ' flags. Otherwise the Else branch discards them all.
                        If (Not Me.CurrentlyEditing And Not Me.CurrentlyEditingNonEdit) Then
                            ' Export takes precedence over edit-in-Excel, so only one of the two
                            ' runs per tick.
                            If Me.ExportToExcelPending Then
                                Me.ExportToExcel1(Me.ExportFull)
                            ElseIf Me.EditInExcelPending Then
                                Me.EditUnderExcel1()
                            End If
                            ' Only the flag that is consumed gets reset. If AutoEnterEditMode and
                            ' InsertSheetPending are both set, InsertSheetPending survives to a
                            ' later tick. Both lead to the same call, and only the plain restart
                            ' passes False as the third argument.
                            If Me.AutoEnterEditMode Then
                                Me.AutoEnterEditMode = False
                                Me.StartEditEndEdit(wbView.ActiveWorksheet, True, True, True)
                            ElseIf Me.InsertSheetPending Then
                                Me.InsertSheetPending = False
                                Me.StartEditEndEdit(wbView.ActiveWorksheet, True, True, True)
                            Else
                                Me.StartEditEndEdit(wbView.ActiveWorksheet, True, False, True)
                            End If
                        Else
                            Me.ExportToExcelPending = False
                            Me.EditInExcelPending = False
                            Me.InsertSheetPending = False
                            Me.AutoEnterEditMode = False
                        End If
                    End If
                    Exit Sub
                Catch ex As Exception
                    MyError(ex, True)
                    Exit Sub

                Finally
                    ' Also runs after MyError has reported an exception, so the timer can fire
                    ' again later.
                    busy = False
                End Try
            End If
        End Sub

        Friend Function OnDragableObject(ByVal SelectedRange As IRange, ByVal MouseDown As Boolean) As Boolean
            ' True only for a single-cell selection, while frmEstimate's WhereAmI2 reports "C1O"
            ' and its clWBS exists with editing enabled.
            Return Not SelectedRange Is Nothing AndAlso frmEstimate.WhereAmI2() = "C1O" AndAlso frmEstimate.clWBS IsNot Nothing AndAlso frmEstimate.clWBS.IsEditEnabled AndAlso SelectedRange.CellCount = 1
        End Function


        Friend Function GetDragObject() As DataObject
            Dim DataObjectToDrag As New DataObject

            ' GetFormat registers the DragOverheadCell format name if it is new. A drop target
            ' must ask for the same name to get wbView back.
            Dim HideInUserColumns = DataFormats.GetFormat(DragDrop.DragOverheadCell)
            DataObjectToDrag.SetData(HideInUserColumns.Name, Me.wbView)

            Return DataObjectToDrag
        End Function


        Private Sub HideTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles HideTimer.Tick
            ' This exit happens before Stop, so while macros block events the timer keeps ticking
            ' and retries each interval.
            If Me.estimate._BlockAllEventsFromMacro Then Exit Sub
            Me.HideTimer.Stop()
            If Me.WorkbookLocked Then Exit Sub
            ' With the view unfocused, nothing is recomputed. MustCheckHidingShowing records that
            ' the check is still owed.
            If Me.wbView.Focused Then
                ' Tag is a bitmask: 1 means force unhide and 2 means currently editing. For
                ' example, Tag 3 passes True for both, and Tag 2 passes only CurrentEdit.
                Dim ForceUnhide As Boolean = ((Me.HideTimer.Tag And 1) = 1)
                Dim CurrentEdit As Boolean = ((Me.HideTimer.Tag And 2) = 2)
                Me.ShowHideInUserColumns1(ForceUnhide, CurrentEdit)
                Me.MustCheckHidingShowing = False
            Else
                Me.MustCheckHidingShowing = True
            End If

        End Sub
        Friend Sub ShowHideInUserColumns(Optional ForceUnhide As Boolean = False, Optional ForSpinnerControls As Boolean = False)
            ' Nothing is shown, hidden or queued while another action holds ActionBusy.
            If ActionBusy Then Exit Sub
            If ForceUnhide Then
                ' A forced unhide runs at once and bypasses the timer.
                Me.ShowHideInUserColumns1(ForceUnhide, Me.CurrentlyEditing)
            Else
                ' In this branch ForceUnhide is False, so the Tag ends up as 0, or 2 when editing.
                Dim ForceVar = 0
                If ForceUnhide Then ForceVar = 1
                If Me.CurrentlyEditing Then ForceVar = ForceVar Or 2
                ' Stopping and restarting resets the countdown. A burst of calls within the
                ' interval therefore runs the update only once, after the last call.
                If Me.HideTimer.Enabled Then Me.HideTimer.Stop()
                Me.HideTimer.Tag = ForceVar
                If ForSpinnerControls Then
                    ' Spinner controls get 600 ms, against 100 ms otherwise, so that repeated
                    ' spins settle first.
                    Me.HideTimer.Interval = 600
                Else
                    Me.HideTimer.Interval = 100
                End If
                Me.HideTimer.Start()
            End If
        End Sub

        Private Sub ShowHideInUserColumns1(
            ForceUnhide As Boolean,
            CurrentlyEditing As Boolean
        )
            ' clShowHide is created once, on first use, and then reused. The delegate it receives
            ' routes back into the debounced ShowHideInUserColumns with both options False.
            If clShowHide Is Nothing Then clShowHide = New clShowHide(
                clShowHide.EWhichSheet.ActiveSheet,
                wbView,
                estimate,
                AddressOf SetActionBusy,
                AddressOf IsActionBusy,
                New clShowHide.ShowHideInUserColumnsDelegate(Sub() ShowHideInUserColumns(False, False)),
                Nothing
            )
            clShowHide.ShowHideInUserColumns1(ForceUnhide, CurrentlyEditing, Me.CurrentSheet)
        End Sub

        Public Function IsCurrentlyEditing() As Boolean
            Return Me.CurrentlyEditing
        End Function

        Public Sub OverheadIsPartiallyLoaded()
            Me.Initialize(False)
            For Each Wks As IWorksheet In wbView.ActiveWorkbook.Worksheets
                ' Only MATERIAL or WORKFORCE sheets (IV2) that are not marked TEMPLATE in IV3 get
                ' factors. Each sheet is unprotected just around AssignFactors and protected again
                ' afterwards.
                If Wks.Cells("IV3").Text <> "TEMPLATE" And (Wks.Cells("IV2").Text = "MATERIAL" Or Wks.Cells("IV2").Text = "WORKFORCE") Then
                    Wks.Unprotect("")
                    AssignFactors(Wks, True, 0, 0)
                    Wks.Protect("")
                End If
            Next

            ' Column visibility and cross-sheet formulas are rebuilt once, after every sheet's
            ' factors are set, so formulas see the final values.
            SetColumnsVisibility(estimate)
            Me.estimate.BuildFormulasAcrossSheets()
        End Sub

        Public Sub ConformToRange(range As IRange)
            wbView.ActiveSheet = range.Worksheet
            range.Select()
        End Sub

        Friend Function GetNames() As Generic.Dictionary(Of String, Object)
            Dim ReturnValue As New Generic.Dictionary(Of String, Object)
            Dim GLVars = estimate.GetGlobalVariables(-1)
            For Each Key In GLVars.Keys
                ' The three report keys are compared in upper case, but the PMP_ and MGT_ prefix
                ' tests below are case-sensitive.
                If Key.ToUpper <> "SYS_LANG_REPORT" AndAlso Key.ToUpper <> "SYS_REPORT_PATH" AndAlso Key.ToUpper <> "SYS_REPORT_NAME" Then
                    ' PMP_ and MGT_ variables with GLVWrite access are left out of the readable
                    ' names. Every other key is returned with its current value.
                    If (Key.StartsWith("PMP_") OrElse Key.StartsWith("MGT_")) And GLVars(Key).Access = QDAPI.Estimate.EGlobalVarAccess.GLVWrite Then Continue For
                    ReturnValue.Add(Key, GLVars(Key).Value)
                End If
            Next
            Return ReturnValue
        End Function

        Friend Sub PasteName()
            Dim PasteNameForm = New frmPasteName(wbView.ActiveCell, GetNames, Me.clGuiConnector.commandLauncher, True)
            Dim Result = PasteNameForm.ShowDialog
            ' The overhead is marked changed only when the dialog returns OK. The form is disposed
            ' whatever the result.
            If Result = System.Windows.Forms.DialogResult.OK Then
                Me.OverHeadChanged()
            End If
            PasteNameForm.Dispose()
        End Sub

        Public Sub WriteVariable()
            Dim FormulaNames As New Generic.List(Of String)
            Dim GLVars = estimate.GetGlobalVariables(-1)
            For Each Key In GLVars.Keys
                ' Output names swap the prefix, so GLV_RATE becomes GLVOUT_RATE. GLV_ keys are
                ' always offered, while PMP_, MGT_ and SYS_ keys are offered only when their
                ' access is not GLVRead.
                If Key.StartsWith("GLV_") Then
                    Key = Key.Replace("GLV_", "GLVOUT_")
                    FormulaNames.Add(Key)
                ElseIf Key.StartsWith("PMP_") And GLVars(Key).Access <> QDAPI.Estimate.EGlobalVarAccess.GLVRead Then
                    Key = Key.Replace("PMP_", "PMPOUT_")
                    FormulaNames.Add(Key)
                ElseIf Key.StartsWith("MGT_") And GLVars(Key).Access <> QDAPI.Estimate.EGlobalVarAccess.GLVRead Then
                    Key = Key.Replace("MGT_", "MGTOUT_")
                    FormulaNames.Add(Key)
                ElseIf Key.StartsWith("SYS_") And GLVars(Key).Access <> QDAPI.Estimate.EGlobalVarAccess.GLVRead Then
                    Key = Key.Replace("SYS_", "SYSOUT_")
                    FormulaNames.Add(Key)
                End If
            Next
            ' With no writable variables, a warning is shown instead of an empty dialog.
            If FormulaNames.Count > 0 Then
                Dim PasteNameForm = New frmWriteVariable(wbView.ActiveCell, FormulaNames, True)
                Dim Result = PasteNameForm.ShowDialog
                If Result = System.Windows.Forms.DialogResult.OK Then
                    Me.OverHeadChanged()
                End If
                PasteNameForm.Dispose()
            Else
                MsgBox(My.Resources.Resources.NoGlobalVariablesAvailable, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
            End If
        End Sub

        Friend Sub InsertControl(ByVal ControlType As FormControlType)
            ' Controls go only onto an unprotected user sheet. InsertChart has no such check.
            If IsNotProtectedUserSheet() Then
                Utility.InsertControl(wbView.ActiveCell, ControlType)
                SetCurrentlyEditingIfUserSheet(Nothing)
            End If
        End Sub

        Friend Sub InsertChart()
            Utility.InsertChart(wbView.RangeSelection, wbView.ActiveCell)
            SetCurrentlyEditingIfUserSheet(Nothing)
        End Sub

        Private Sub HoverTimer_Tick(sender As Object, e As EventArgs) Handles HoverTimer.Tick
            Me.HoverTimer.Enabled = False
            ' The popup appears only for PLANNER sheets (IV2) whose hovered cell has a comment.
            ' The comment text is what identifies the curve to draw.
            If RepartitionCell.Worksheet.Cells("IV2").Text = "PLANNER" Then
                If Not RepartitionCell.Comment Is Nothing Then
                    ' Any earlier popup is closed first, so at most one tinyCurve is open from
                    ' here.
                    If Not Me.tinyCurve Is Nothing Then Me.tinyCurve.Close()
                    Me.tinyCurve = estimate.EsClReadCurves.GetTinyImageForm(Me.estimate, RepartitionCell.Comment.ToString)
                    If Not IsNothing(tinyCurve) Then
                        Dim row As Double
                        Dim col As Double
                        ' The position of the cell one column to the right is offset by 13 and -7,
                        ' then converted to screen coordinates for the popup's location.
                        wbView.RangeToLocation(RepartitionCell.Row, RepartitionCell.Column + 1, row, col)
                        Dim point As Point = New Point(row + 13, col - 7)
                        Dim PointToScreen = wbView.PointToScreen(point)
                        If Not IsNothing(PointToScreen) Then
                            Me.tinyCurve.Location = PointToScreen
                            Me.tinyCurve.Show(wbView)
                        End If
                    End If
                End If
            End If
        End Sub

        Public Sub ShowHeader(Show As Boolean)
            ' The choice is kept as a sheet-level name holding =1 or =0, so it stays with the
            ' sheet. It is applied to the view only outside edit mode.
            wbView.ActiveWorksheet.Names.Add("System_ShowHeader", If(Show, "=1", "=0"))
            If Not Me.CurrentlyEditing Then
                wbView.ActiveWorksheet.WindowInfo.DisplayHeadings = Show
                wbView.AdaptThumbNails()
            End If
        End Sub

        Public Sub ShowFormulaBar(Show As Boolean)
            wbView.ActiveWorksheet.Names.Add("System_ShowFormulaBar", If(Show, "=1", "=0"))
            If Not Me.CurrentlyEditing Then
                frmEstimate.ShowFormulaBar1(Show)
            End If
        End Sub

        Friend Sub SheetNameChanged(OldName As String, NewName As String)
            ' Parameterized update of saved user columns on overhead ('O') USER sheets from the
            ' old name to the new one. When no row matches, nothing changes.
            Dim MySQLCommand As New SQLite.SQLiteCommand("Update UserProfileCols set SheetID1 = @NewName Where TabID = 'O' AND SheetID3 = 'USER' AND SheetID1 = @OldName", estimate.EstimateConnection)
            MySQLCommand.Parameters.AddWithValue("@NewName", NewName)
            MySQLCommand.Parameters.AddWithValue("@OldName", OldName)
            MySQLCommand.ExecuteNonQuery()
        End Sub

        Private Function GetCommentInActiveCell(ByVal MyCell As SpreadsheetGear.IRange) As String
            ' Returns the comment text only when the cell, its comment and the comment's shape all
            ' exist. Otherwise it returns an empty string.
            If Not MyCell Is Nothing AndAlso Not MyCell.Comment Is Nothing AndAlso Not MyCell.Comment.Shape Is Nothing Then
                Return MyCell.Comment.ToString
            Else
                Return ""
            End If
        End Function

        Public Function CheckIfSharedList() As Boolean
            'ShareData
            Dim ColCode = wbView.ActiveWorksheet.Range("IV4").Text
            ' IV4 holds the sheet's column code. The change is refused with a warning when a user
            ' path is set, Transparency is off, the code starts with "_" and VarCols marks it as a
            ' SharedField.
            If estimate.UserPath <> "" AndAlso Not estimate.Transparency AndAlso ColCode.StartsWith("_") AndAlso Me.VarCols.ContainsKey(ColCode) AndAlso Me.VarCols(ColCode).SharedField = QDAPI.ColumnDefiner.eSharedField.SharedField Then
                MsgBox(My.Resources.Resources.NotAllowedInSharedLists, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                Return True
            Else
                Return False
            End If
        End Function


    End Class
End Namespace
