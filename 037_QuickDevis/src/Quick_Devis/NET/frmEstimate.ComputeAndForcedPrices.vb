' Handles the estimate form's compute and forced-price commands: ribbon handlers delegate to
' public methods, and these call MatchingEstimate, EstimateCalc, clBoq, clOverhead and clMinutes.
' ComputeCosts and ComputeAll share one pattern: check the overhead for errors, fire a cancellable
' user macro event, run the calculation with the waiting bar shown, repaint with DoNotShowExpanded
' set, then copy a status-bar label from the global variables. The forced-price commands go
' through ForceAllSellingPrices, which may run a silent ComputeAll first and asks the user to
' confirm before forcing. After changing data, most commands end with ComputeAllIfNeeded, which
' recomputes only when the calculation flags ask for it.
Imports AlroNia
Imports MelneRia
Imports QDVCalculation
Imports Microsoft.VisualBasic.Devices
Imports SpreadsheetGear
Imports System.Security.Cryptography
Imports QDAPI
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear.Data
Imports System.Runtime.InteropServices
Imports System.Data.SQLite
Imports LorsaTro.ManagementBridge
Imports Elegant.Ui
Imports QDVUserAPI
Imports Ixdaza.UserApi
Imports Ixdaza.Macro
Imports System.Runtime.CompilerServices
Imports QDVCalculationLib
Imports System.Data.SqlClient
Imports QDAPI_NET
Imports QDAPI_NET.DocElements

Namespace Quick_Devis.NET
''' <summary>
'''  Formulaire représentatif d'un métré
''' </summary>
''' <remarks></remarks>
Partial Public Class frmEstimate
    Implements MelneRia.IEstimateOptions, IMacrosFrmEstimate, IExecutionContextProvider

#Region "UI Commands (menus and toolbars)"
    Private Sub Glossary_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ' The glossary window is created only when none is held; while one is held, the command
        ' does nothing.
        If Glossary Is Nothing Then
            Glossary = New frmGlossary(MyAPI, Me)
            If Not Glossary.IsDisposed Then
                Glossary.Show(Me)
            Else
                ' A form disposed during its own construction is not shown, and the field is
                ' cleared so the next command tries again.
                Glossary = Nothing
            End If
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Replaces the whole environment stack with one fresh environment that carries the error's
    ''' row, task index and line number.
    ''' </summary>
    Private Sub SetCursorOnErrorPositionInMinutes(ex As QDAPIException)
        CurrentEnvironment = New MyEnvironment
        EnvironmentStack.Clear()
        EnvironmentStack.Push(CurrentEnvironment)
        CurrentEnvironment.HardColumn = "SetDepth"
        CurrentEnvironment.RowID = ex.RowID
        CurrentEnvironment.taskindex = ex.TaskIndex
        CurrentEnvironment.linenumber = ex.LineNumber
        ' The minutes view is opened only for a task index of exactly 24 characters and only when
        ' an "M" tab is registered in Tabs.
        If ex.TaskIndex.Length = 24 AndAlso Tabs.ContainsKey("M") Then
            TabControl1.SelectedIndex = Tabs("M")
            clMinutes.OpenView(ex.TaskIndex, True)
        End If
    End Sub

    Friend Sub ComputeCosts_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ComputeCostsFromWEB()
    End Sub
    ''' <summary>
    ''' Recomputes costs, then refills the multi-reports view if the user is currently on the "R"
    ''' view.
    ''' </summary>
    Public Sub ComputeCostsFromWEB()
        ComputeCosts()
        Dim WhatAmI = WhereAmI(False, False)
        If WhatAmI = "R" Then
            clMultiReports.RefillAll()
        End If
    End Sub


    Public Sub ComputeCosts() Implements IMacrosFrmEstimate.ComputeCosts
        ' Two separate overhead checks run before anything else: the workbook check (only when
        ' clOverhead exists) and the estimate's own error flag. Either failure shows the same
        ' message and exits before the Try, so no user events fire.
        If clOverhead IsNot Nothing Then
            If clOverhead.CheckOverheadWorkbook() = False Then
                MsgBox(My.Resources.Resources.OverheadHasErrors, MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
                Exit Sub
            End If
        End If
        If MatchingEstimate.OverheadHasErrors Then
            MsgBox(My.Resources.Resources.OverheadHasErrors, MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
            Exit Sub
        End If
        Try
            clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.Resources.ComputeCosts, 100, True, False)
            ' Returning inside the Try still runs the Finally block, so a macro that cancels the
            ' start event still gets On_End_Compute_Costs.
            If FireUserEvent("On_Start_Compute_Costs") Then Exit Sub
            ' Quantities forced to 1 in the estimate are mirrored into the BoQ sheet before the
            ' calculation, so it works on the adapted quantities.
            If MatchingEstimate.ForceQuantitiesTo1IfNeeded() Then
                clBoq.AdaptQuantitiesTo1WhereNeeded()
            End If
            EstimateCalc.ComputeCosts()
            ' Set only for the repaint; the Finally block resets it even when the calculation
            ' throws.
            DoNotShowExpanded = True
            RepaintCurrentView(False, True, False)
            ' A global variable named SYS_Status_Bar_Custom_Label, when present, overwrites the
            ' main form's free-text status label after each computation.
            Dim dc = MatchingEstimate.GetGlobalVariables(-1)
            If dc.ContainsKey("SYS_Status_Bar_Custom_Label") AndAlso MainForm IsNot Nothing Then
                MainForm.lblFreeText.Text = CType(dc("SYS_Status_Bar_Custom_Label").Value, String)
            End If
        Catch ex As Exception
            ' The waiting bar is stopped before the error dialog so it does not stay on screen
            ' behind it; Finally stops it again, which covers the success path.
            clGuiWrapper.MainWaitingBar.StopAllProcesses()
            MyError(ex, True)
        Finally
            DoNotShowExpanded = False
            clGuiWrapper.MainWaitingBar.StopAllProcesses()
            FireUserEvent("On_End_Compute_Costs")
        End Try
    End Sub

    Private Sub Refresh_executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        RefreshCurrentView()
    End Sub
    ''' <summary>
    ''' Chooses the refresh action from the code returned by WhereAmI(True, False); a code not
    ''' listed here does nothing.
    ''' </summary>
    Public Sub RefreshCurrentView()
        Dim WhatAmI = WhereAmI(True, False)
        Select Case WhatAmI
            Case "C1"
                'Compute All and Repaint BoQ
                ComputeAll(False, False, True)
            Case "P1", "PRC", "PR", "PSK"
                'Refresh Ganth from Minutes
                MatchingEstimate.SetGanttFromMinutes(False)
            Case "N", "P2", "C2"
                ComputeCosts_Executed(Nothing, Nothing)
            Case "M"
                'Repaint minutes
                If Not clMinutes.IsEmbeddedWorkbook Then
                    wbViewMinutes.SelectAndBringToFront()
                    clMinutes.RepaintView(False)
                    If clMinutes.ActualViewType = clMinutes.ViewType.Hat Then
                        RepaintTreeView4()
                    End If
                End If
            Case "O"
                ' reload overhead
                clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.Resources.RefreshBusy, 100, True, False)
                wbViewOverhead.SelectAndBringToFront()
                clOverhead.LoadData(False)
                clGuiWrapper.MainWaitingBar.StopAllProcesses()
        End Select
    End Sub

    Public Sub AdaptMacroButton(ByVal MacroButtonNumber As Integer, ByRef MacroButtonNewData As Estimate.ButtonMacros) Implements IMacrosFrmEstimate.AdaptMacroButton
        If MainForm IsNot Nothing Then
            MainForm.adaptButtonMacro(MacroButtonNumber, MacroButtonNewData)
        End If
    End Sub

    Friend Function FireUserEvent(EventName As String) As Boolean Implements IMacrosFrmEstimate.FireUserEvent
        ' With events suppressed the method reports "not cancelled", so callers carry on as if no
        ' macro were attached.
        If PreventUserEventsFromBeingFired Then Return False
        With MacroOwner
            Dim mc = .GetContextForUserMacros(EventName, True, False)
            With mc
                ' The context is reset before each run so that a MustCancel or user object left by
                ' an earlier event cannot affect this one.
                .MustCancel = False
                .UserDefinedObject = Nothing
            End With
            Dim CancelRequested = .RunEventsMacro(EventName, mc)
            ' Cancellation is requested if either RunEventsMacro returns True or the macro set
            ' MustCancel on the context.
            If mc.MustCancel Then
                CancelRequested = True
            End If
            Return CancelRequested
        End With

    End Function

    ''' <summary>
    ''' Recomputes only when the LastComputeAllForced flag is set, no undo transaction is in
    ''' progress and the BoQ workbook set holds no lock. Otherwise the call does nothing, so it is
    ''' safe to call after every edit.
    ''' </summary>
    Friend Sub ComputeAllIfNeeded()
        If (MatchingEstimate.CalculationFlags.GetFlag(clCalculationFlags.FL.LastComputeAllForced) = True AndAlso
                clUndo.TransactionBusy = False AndAlso
                Not wbViewBoQ.ActiveWorkbookSet.HasLock) Then
            ComputeAll(False, False, True)
        End If
    End Sub

    ''' <summary>
    '''  Lance les calculs de prix. Si c'est un sous-détail et qu'aucun paramètre n'est passé alors le focus bascule sur le métré principal MATCHING GET COSTS SELLING PRICE AND BASE FOR CALCULATION ONLY FOR MATCHING AND MINUTES
    ''' </summary>
    ''' <param name="Forced">Si vrai alors tous les calculs sont lancés; si faux alors seuls les calculs obligatoires sont déclenchés - utilise CalculationNeedsToBeRedone dans Calculation.  Le bureau virtuel du métré sera rempli.
    ''' </param>
    ''' <param name="ForcedSynchroToPM">Si vrai et métré de chantier, et changement sur dates TP ou dates TR alors le chantier ne peut plus être synchronisé sur le PM.</param>
    ''' <remarks></remarks>
    Friend Function ComputeAll(Forced As Boolean, ForcedSynchroToPM As Boolean, Optional DoNoFireUserEvents As Boolean = False, Optional ByRef ErrorGlobalVars As List(Of String) = Nothing) As Integer Implements QDAPI.IMacrosFrmEstimate.ComputeAll

        ' Returns 2 when a user macro cancels, when the overhead has errors or when an exception
        ' is caught. Otherwise it returns what EstimateCalc.ComputeAll returns, which
        ' ForceAllSellingPrices treats as an error when it is non-zero.
        Try
            clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.Resources.ComputeAll, 100, True, False)

            ' Unlike ComputeCosts, the start event here fires before the overhead checks, so a
            ' macro runs even when the overhead later blocks the computation.
            If DoNoFireUserEvents = False Then
                If FireUserEvent("On_Start_Compute_SP") Then
                    clGuiWrapper.MainWaitingBar.StopProcess()
                    Return 2
                End If
            End If
            If clOverhead IsNot Nothing Then
                If clOverhead.CheckOverheadWorkbook() = False Then
                    clGuiWrapper.MainWaitingBar.StopProcess()
                    MsgBox(My.Resources.Resources.OverheadHasErrors, MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
                    Return 2
                End If
            End If

            ' This early return and the one above skip On_End_Compute_SP. The waiting bar is still
            ' stopped by Finally.
            If MatchingEstimate.OverheadHasErrors Then
                MsgBox(My.Resources.Resources.OverheadHasErrors, MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
                Return 2
            End If

            If MatchingEstimate.ForceQuantitiesTo1IfNeeded() Then
                clBoq.AdaptQuantitiesTo1WhereNeeded()
            End If

            Dim errormessages As New List(Of String)
            ' The view code is read with WhereAmI(True, False) for the calculation, and with
            ' WhereAmI(False, False) below for the ribbon update.
            Dim ReturnValue As Integer = EstimateCalc.ComputeAll(Forced, ForcedSynchroToPM, WhereAmI(True, False), 0, errormessages)

            ' When the caller supplies a list, the errors are handed back through the ByRef
            ' parameter and no dialog is shown. Otherwise they are joined, for example ["A","B"]
            ' becomes CrLf & "-A" & CrLf & "-B", and appended to the ErroredGlobalVars message.
            If ErrorGlobalVars IsNot Nothing Then
                ErrorGlobalVars = errormessages
            Else
                If errormessages.Count > 0 Then
                    Dim tempmsg = ""
                    For Each s In errormessages
                        tempmsg &= vbCrLf & "-" & s
                    Next
                    MsgBox(String.Concat(My.Resources.Resources.ErroredGlobalVars, tempmsg), MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
                End If
            End If
            ' Runs on every completed computation, before the repaint, so the repaint shows the
            ' updated BoQ formatting.
            clBoq.FormatAsAMinuteUpdateColor()
            DoNotShowExpanded = True
            RepaintCurrentView(False, True, False)

            ' The ribbon is updated for whichever view is active now: the WBS ribbon for
            ' "C1"/"C2", the overhead ribbon for "O".
            Select Case WhereAmI(False, False)
                Case "C1", "C2"
                    clWBS.AdaptRibbon()
                Case "O"
                    ' The overhead tab-change handler is also run when the WBS is shown inside the
                    ' overhead.
                    If MatchingEstimate.WBSInOverhead Then clOverhead.ActiveTabChanged()
                    clOverhead.AdaptRibbon()
            End Select
            clGuiWrapper.MainWaitingBar.StopProcess()
            ' The end event fires only after a successful computation and only when user events
            ' were not suppressed by the caller.
            If DoNoFireUserEvents = False Then
                FireUserEvent("On_End_Compute_SP")
            End If
            Dim dc = MatchingEstimate.GetGlobalVariables(-1)
            If dc.ContainsKey("SYS_Status_Bar_Custom_Label") AndAlso MainForm IsNot Nothing Then
                MainForm.lblFreeText.Text = CType(dc("SYS_Status_Bar_Custom_Label").Value, String)
            End If
            Return ReturnValue
        Catch ex As Exception
            clGuiWrapper.MainWaitingBar.StopProcess()
            ' A caught exception is reported to the user and turned into the same return code as a
            ' cancel.
            Dim ReturnValue As Integer = 2
            MyError(ex, True)
            Return ReturnValue
        Finally
            DoNotShowExpanded = False
            clGuiWrapper.MainWaitingBar.StopProcess()
        End Try


    End Function

    ''' <summary>
    ''' Goal seek is available only from the overhead view; the command does nothing elsewhere.
    ''' </summary>
    Friend Sub GetVAlue_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim WhatAmI = WhereAmI(False, False)
        If WhatAmI = "O" Then
            clOverhead.GoalSeek()
        End If
    End Sub

    Friend Sub ComputeAll_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ComputeAll()
    End Sub
    ''' <summary>
    ''' Runs a non-forced computation with user events fired, then refills reports when on the "R"
    ''' view, as ComputeCostsFromWEB does.
    ''' </summary>
    Sub ComputeAll()
        ComputeAll(Forced:=False, ForcedSynchroToPM:=False)
        Dim WhatAmI = WhereAmI(False, False)
        If WhatAmI = "R" Then
            clMultiReports.RefillAll()
        End If

    End Sub

    ''' <summary>
    ''' Evènement relatif a l'options de forçage des prix entre Valeur vente et Prix par unité.
    ''' </summary>
    Private Sub SetResetOption_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
        ' Changes raised while AdaptRibbonBusy is True are ignored, so updating the ribbon state
        ' from code does not re-apply the option to the BoQ.
        If MDIChildHandler.AdaptRibbonBusy = False Then
            SetResetOption(e.Command.Data)
        End If
    End Sub

    Public Sub SetResetOption(ByVal SetAsOption As Boolean)
        clBoq.SetResetOption(SetAsOption)
    End Sub

    ''' <summary>
    ''' Evènement relatif a l'options de forçage des prix entre Valeur vente et Prix par unité.
    ''' </summary>
    Private Sub SetUnitTotal_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy = False Then
            SetUnitTotal(e.Command.Data)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the two other option setters, this one repaints the current view right away.
    ''' </summary>
    Public Sub SetUnitTotal(ByVal ByTotal As Boolean)
        clBoq.SetUnitTotal(ByTotal)
        RepaintCurrentView(False, True, True)
    End Sub

    ''' <summary>
    ''' Evènement relatif a l'options de forçage des prix entre Valeur vente et Prix par unité.
    ''' </summary>
    Private Sub SetResetForced_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy = False Then
            SetResetForced(e.Command.Data)
        End If
    End Sub

    Public Sub SetResetForced(ByVal Forced As Boolean)
        clBoq.SetResetForced(Forced)
    End Sub

    Private Sub RemoveForcedInBoq_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        RemoveForcedPricesInWBS()
    End Sub

    ''' <summary>
    ''' The forced rows are read before removal, because after RemoveForcedInBoq the same query
    ''' would return none and the rows to rewrite would be unknown. With no forced rows in the
    ''' current progress statement, nothing happens and no message is shown.
    ''' </summary>
    Public Sub RemoveForcedPricesInWBS()
        Try
            Dim TempBoQCommand As New SQLiteCommand("Select BoQHexindex from BoQ Where BoQForcedMode <> 0 AND ProgressStatementItBelongs = @ProgressStatement", MatchingEstimate.EstimateConnection)
            TempBoQCommand.Parameters.AddWithValue("@ProgressStatement", MatchingEstimate.ProgressStatement)
            Dim TempBoQDA As SQLiteDataAdapter = New SQLiteDataAdapter(TempBoQCommand)
            Dim TempBoQDT As New DataTable
            TempBoQDA.Fill(TempBoQDT)
            If TempBoQDT.Rows.Count > 0 Then
                ' The confirmation shows how many rows will be affected; answering No leaves all
                ' data unchanged.
                If MsgBox(String.Format(My.Resources.Resources.ThisWillRemoveForcedPrices, TempBoQDT.Rows.Count, vbCrLf & vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.General_Confirmation, MsgBoxResult.Yes) = MsgBoxResult.No Then
                    Exit Sub
                End If
                MatchingEstimate.RemoveForcedInBoq()
                clBoq.Recalc(Nothing, True)
                'We rewrite everything
                Try
                    ' Workbook calculation is switched to manual while each row is rewritten, and
                    ' Finally restores automatic even if a write throws.
                    wbViewBoQ.ActiveWorkbookSet.Calculation = Calculation.Manual
                    For Each rw As DataRow In TempBoQDT.Rows
                        clBoq.WriteRowToWorkbook(rw(0), False, False, False)
                    Next
                Finally
                    wbViewBoQ.ActiveWorkbookSet.Calculation = Calculation.Automatic
                End Try

                'recalculates WBS or Overhead
                MatchingEstimate.CompensateTargetValueInWBS()

                ' The undo stack is reset after this change.
                clUndo.InitUndoStack()
                ComputeAllIfNeeded()
            End If
        Catch ex As Exception
            MyError(ex, True)

        End Try

    End Sub

    Private Sub RemoveForcedInDetails_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        RemoveForcedPricesInMinutes()
    End Sub

    Public Sub RemoveForcedPricesInMinutes()
        Try
            ' A False result only shows a warning; the view is still repainted and the recompute
            ' check still runs.
            If MatchingEstimate.RemoveForcedInDetails() = False Then
                MsgBox(My.Resources.Resources.ForcedSellingPricesInUse, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            End If
            RepaintCurrentView(False, True, True)
            ComputeAllIfNeeded()
        Catch ex As Exception
            MyError(ex, True)
        End Try

    End Sub

    Private Sub RemoveAllOptions_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        RemoveAllOptions()
    End Sub
    Public Sub RemoveAllOptions()
        Try
            If MsgBox(String.Format(My.Resources.Resources.AllOptionalTasksWillBecomeNotOptional, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.General_Confirmation, MsgBoxResult.Yes) = MsgBoxResult.No Then
                Exit Sub
            End If
            ' A second confirmation is asked only for progress statements; it passes
            ' DefaultButton2.
            If MatchingEstimate.IsProgressStatement AndAlso MsgBox(My.Resources.Resources.ProgressAndOptions, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                Exit Sub
            End If
            ' Reindex and the recompute check run only when the estimate reports that options were
            ' removed.
            If MatchingEstimate.RemoveAllOptions() Then
                Reindex(True)
                ComputeAllIfNeeded()
            End If
        Catch ex As Exception
            MyError(ex, True)

        End Try
    End Sub

    ''' <summary>
    ''' Forces selling prrices based upon minutes.
    ''' </summary>
    ''' <param name="NoMessageAndNoSave">If On no message is asked to user and no undo are recorded.</param>
    ''' <returns>False for cancel</returns>
    Private Function ForceAllSellingPrices(ForceWhat As Estimate.ForceWhat, Optional NoMessageAndNoSave As Boolean = False) As Boolean
        ' When prices may be stale, a silent ComputeAll runs first with user events suppressed and
        ' errors collected. A non-zero code or any global-variable error stops a silent call. An
        ' interactive call asks the user instead: a plain deviation question when there are no
        ' errors, otherwise the error list in the message.
        If MatchingEstimate.GetMightNeedRecalcSellingPrices Then
            Dim ErrorList As New List(Of String)
            Dim FillCacheError = ComputeAll(False, False, True, ErrorList)
            If FillCacheError <> 0 OrElse ErrorList.Count > 0 Then
                If Not NoMessageAndNoSave Then
                    If ErrorList.Count = 0 Then
                        If MsgBox(My.Resources.Resources.DeviationForced, MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.No) = MsgBoxResult.No Then Return False
                    Else
                        Dim tempmsg = ""
                        For Each s In ErrorList
                            tempmsg &= vbCrLf & "-" & s
                        Next
                        tempmsg &= vbCrLf
                        If MsgBox(String.Format(My.Resources.Resources.NoForcingWhenGlobalVarsInError, tempmsg), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.No) = MsgBoxResult.No Then Return False
                    End If
                Else
                    Return False
                End If
            End If
        End If

        ' Silent mode skips the dialog, the save prompt and the undo prompt, so a tominutes value
        ' reaches MatchingEstimate unchanged.
        If Not NoMessageAndNoSave Then
            If ForceWhat = Estimate.ForceWhat.tominutes Then
                Dim fs As New frmForceSellingPrices(MatchingEstimate)
                fs.ShowDialog(Me)
                ' The dialog turns tominutes into toallrows or GroupFashion; any other Action
                ' cancels the whole operation.
                If fs.Action = "FORCEALLROWS" Then
                    ForceWhat = Estimate.ForceWhat.toallrows
                ElseIf fs.Action = "FORCEGROUPFASHION" Then
                    ForceWhat = Estimate.ForceWhat.GroupFashion
                Else
                    fs.Dispose()
                    Return False
                End If
                fs.Dispose()
            End If


            ' When mustrecord is set the user can save first (Yes), go on without saving (No) or
            ' cancel; a failed save also cancels.
            If MatchingEstimate.mustrecord Then
                Select Case MsgBox(String.Format(My.Resources.Resources.NoUndoPossibleForUpdate, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, My.Resources.Resources.General_Question, MsgBoxResult.Yes)
                    Case MsgBoxResult.Yes
                        If Save_Executed(Nothing, Nothing) = False Then Return False
                    Case MsgBoxResult.No
                        'Continue 
                    Case MsgBoxResult.Cancel
                        Return False
                End Select
            End If
        End If

        MatchingEstimate.ForceAllSellingPrices(ForceWhat)
        ' Minute rows whose Freefield has 'X' as character 12 are grouped by minute RowID for the
        ' current progress statement. The query is used only to test whether any such group
        ' exists.
        Dim GroupsWithforcedminutes As New SQLiteCommand("Select TaskIndex, LineNumber, CalculatedSellingPricePerUnit, Quantity, BOQInternalQuantity, m.RowID, Count(*) as Cnt from Boq b Inner Join Minutes m ON m.TaskIndex = b.BoQLinkedToParent WHERE b.ProgressStatementItBelongs = @ProgressStatement AND m.ProgressStatementItBelongs = @ProgressStatement AND substr(Freefield,12,1) = 'X' GROUP BY m.RowID", MatchingEstimate.EstimateConnection)
        GroupsWithforcedminutes.Parameters.AddWithValue("@ProgressStatement", MatchingEstimate.ProgressStatement)
        Dim TempBoQDA As SQLiteDataAdapter = New SQLiteDataAdapter(GroupsWithforcedminutes)
        Dim TempBoQDT As New DataTable
        TempBoQDA.Fill(TempBoQDT)
        If TempBoQDT.Rows.Count > 0 Then
            clOverhead.RemoveTargetRow()
        End If
        'Removes target settings in overhead
        Dim MySUmmaryWb As IWorksheet = Nothing
        ' Only the first overhead worksheet whose IV2 cell reads "SUMMARY" has its target settings
        ' removed.
        For Each w As IWorksheet In MatchingEstimate.GetOverheadWorkbook().Worksheets
            If w.Cells("IV2").Text = "SUMMARY" Then
                MySUmmaryWb = w
                clOverhead.RemoveTargetSettings(MySUmmaryWb)
                Exit For
            End If
        Next
        ' Returning True tells the callers that forcing ran, so they can clear their calculation
        ' flag and reindex or repaint.
        ComputeAllIfNeeded()
        Return True
    End Function

    Private Sub ForceAllSellingPricesWBS_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ForceAllSellingPricesWBS()
    End Sub

    Public Sub ForceAllSellingPricesWBS()
        Try
            If ForceAllSellingPrices(Estimate.ForceWhat.toparentlevel) Then
                ' After a successful force the ExtractMinutesIfNotComputedRequired flag is cleared
                ' before reindexing; a cancel leaves flags and indexes untouched.
                MatchingEstimate.CalculationFlags.SetFlag(clCalculationFlags.FL.ExtractMinutesIfNotComputedRequired, False, False)
                Reindex(True)
            End If
        Catch ex As Exception
            MyError(ex, True)

        End Try
    End Sub

    Private Sub ForceAllSellingPricesIncidence_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ForceAllSellingPricesIncidence()
    End Sub

    Public Sub ForceAllSellingPricesIncidence()
        Try
            If ForceAllSellingPrices(Estimate.ForceWhat.toincidence) Then
                MatchingEstimate.CalculationFlags.SetFlag(clCalculationFlags.FL.ExtractMinutesIfNotComputedRequired, False, False)
                Reindex(True)
            End If
        Catch ex As Exception
            MyError(ex, True)

        End Try
    End Sub
    Private Sub ForceAllSellingPricesMinutes_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Try
            If ForceAllSellingPrices(Estimate.ForceWhat.tominutes) Then
                ' The minutes variants clear ExtractBoQCreatedOrUpdated instead and repaint only
                ' when the minutes view is active.
                MatchingEstimate.CalculationFlags.SetFlag(clCalculationFlags.FL.ExtractBoQCreatedOrUpdated, False, False)
                Dim WhatAmI = WhereAmI(False, False)
                If WhatAmI = "M" Then
                    clMinutes.RepaintView(False)
                End If

            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub


    ''' <summary>
    ''' Passing toallrows or GroupFashion directly means the force-selling-prices dialog is never
    ''' shown, but the stale-price and save prompts still are.
    ''' </summary>
    Public Sub ForceAllSellingPricesMinutes(ForceAtGroups As Boolean)
        Dim ForceWhat As Estimate.ForceWhat
        If ForceAtGroups = True Then
            ForceWhat = Estimate.ForceWhat.GroupFashion
        Else
            ForceWhat = Estimate.ForceWhat.toallrows
        End If

        Try
            If ForceAllSellingPrices(ForceWhat) Then
                MatchingEstimate.CalculationFlags.SetFlag(clCalculationFlags.FL.ExtractBoQCreatedOrUpdated, False, False)
                Dim WhatAmI = WhereAmI(False, False)
                If WhatAmI = "M" Then
                    clMinutes.RepaintView(False)
                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub
#End Region

End Class
End Namespace
