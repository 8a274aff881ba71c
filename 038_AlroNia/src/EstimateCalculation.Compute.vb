' Runs the full recalculation of an estimate, a lighter cost-only recalculation, and the set-up of
' the project-management connection. ComputeAll prepares quantities, sets and WBS variables. It
' then reads project data and computes the BoQ inside one estimate transaction. After that it
' refreshes the derived sheet values, optionally runs itself a second time, and writes the project
' data back. It returns 0 on success or the codes 1, 2 or 3. ComputeCosts follows the same order
' but skips the project-data read/write and the error code. InitializeMgmtBridge creates the
' shared Mgmt object once and uses Common.ProjectManagementDisabled to decide whether connection
' failures still prompt the user.
Imports System.Data.SQLite
Imports System.IO
Imports SpreadsheetGear
Imports QDAPI
Imports System.Data.OleDb
Imports System.ComponentModel
Imports MelneRia
Imports LorsaTro.ManagementBridge
Imports CommonLibResources = AlroNia.My.Resources.Resources

Partial Public Class EstimateCalculation

#Region "Declarations"

#End Region

#Region "Declarations for StopWatches"
#End Region


    ''' <summary>
    ''' Returns 0 when everything succeeded. It returns 1 when reading or writing project data
    ''' failed, and 3 when writing failed and ErrorGlobalVars was filled. It returns 2 for invalid
    ''' settings, the selling-price field check, unsupported set depth, circular references or a
    ''' failed mismatch check. The counter is 0 on the outer call and 1 on the single recursive
    ''' call, which limits recursion to one level.
    ''' </summary>
    Function ComputeAll(ByVal Forced As Boolean, ByVal ForcedSynchroToPM As Boolean, ByVal WhereAmI As String, Optional ByVal counter As Integer = 0, Optional ByRef ErrorGlobalVars As List(Of String) = Nothing) As Integer

        Dim LoadOverheadError As Integer

        ' Fresh stopwatches on each call, so the read and write timings cover only this run.
        ReadStopwatch = New Stopwatch
        Stopwatch2 = New Stopwatch
        CalculationStopwatch = New Stopwatch

        ' A forced call starts with counter 1. This blocks the recursive second pass further down,
        ' because that pass only runs when counter is 0.
        If counter = 0 And Forced Then

            counter = 1

        End If

        ' The module settings must be of type QDVSettingsMain. Otherwise the method returns 2
        ' before touching the estimate or opening a transaction.
        If TypeOf estimate.MyAPI.QDVModuleSettings Is QDVSettingsMain Then
            Settings = estimate.MyAPI.QDVModuleSettings
        Else
            ComputeAll = 2
            Exit Function
        End If

        ' Clears per-run state so that global-variable warnings can be reported again and WBS
        ' variable buffers are rebuilt from scratch.
        estimate.Initialize(False)

        estimate.GlobalVarsAlreadyReported.Clear()

        estimate.resetBufferForWBSVariables()

        ' Error code built up through the method. Later steps can raise it to 1, 3 or 2, with 2
        ' from the mismatch check overriding the others.
        LoadOverheadError = 0

        'Bugid=252
        ComputeAllQantitiesForSetsOfEntireEstimate()

        'If CalculateCosting is called at a codepoint and a calculation has multple set-rows containing copy across info, the qdv undo-structures must be reinitialized. The undo contains complete tables. Also rows maybe deleted just after the current undo, and when undoing, the undo of the next one will fail

        If counter = 0 AndAlso estimate.CalculationFlags.GetFlag(clCalculationFlags.FL.LoadNOCCost) OrElse estimate.CalculationFlags.GetFlag(clCalculationFlags.FL.LoadTotCost) Then
            If estimate.HandleCopyAcrossGroup Then
                If Not clUndo Is Nothing Then clUndo.InitUndoStack()
            End If
        End If

        'QDV8-1197 Gantt chart NVI
        If Not (estimate.Gantt1 Is Nothing) Then
            ' Publishes the Gantt range as read-only DateTime global variables so that formulas
            ' evaluated later in this run can use it.
            estimate.WriteGlobalVariable("SYS_Gantt_StartDate", Estimate.EGlobalVarType.Type_DateTime, estimate.Gantt1.MinDate, Estimate.EGlobalVarAccess.[ReadOnly], False, True, False, False)
            estimate.WriteGlobalVariable("SYS_Gantt_EndDate", Estimate.EGlobalVarType.Type_DateTime, estimate.Gantt1.MaxDate, Estimate.EGlobalVarAccess.[ReadOnly], False, True, False, False)
        End If
        'End QDV8-1197

        estimate.MakeGroupFormulasConsistent()

        ' Group formulas, internal quantities, WBS variable workbooks and sums of references are
        ' all brought up to date before any BoQ computation reads them.
        estimate.RecalcInternalQuantities(False, "", True)

        AdaptInternalQuantityFields()

        estimate.ComputeAllWBSVarsWorkbooksFromTopToBottom()

        estimate.CalculateSumOfReferences(False)

        Dim EquipmentCostPerUnitInWBS As Boolean = False
        ' Looks for either real selling price per unit column flagged with
        ' IsPartOfSellingPricePerUnit = 0. The first match is enough to set the flag.
        For Each vCol As ColumnDefiner In varcols.Values
            If (vCol.HardColumnName = "RealSellingPricePerUnitMT" Or vCol.HardColumnName = "RealSellingPricePerUnitWF") AndAlso vCol.IsPartOfSellingPricePerUnit = 0 Then
                EquipmentCostPerUnitInWBS = True
                Exit For
            End If
        Next

        ' In calculation modes below 3 that configuration is refused with a warning. The method
        ' returns 2 before the transaction is opened, so nothing is committed.
        If estimate.CalculationMode < 3 And EquipmentCostPerUnitInWBS Then

            Common.MyMsgBoxForAPI(CommonLibResources.SetOfFieldsNotFunding, MsgBoxStyle.Exclamation, CommonLibResources.General_Warning, 0)
            ComputeAll = 2
            Exit Function

        Else

            Dim OverheadErrorData As New Estimate.OverheadErrorData

            Dim ResultList As Dictionary(Of String, List(Of String)) = Nothing

            Dim MissingPricesForeignCurrencyProTransaction As New DataTable

            ' Every path out of the following Try, including the early Return 2 and a rethrown
            ' exception, passes through the Finally that commits this transaction.
            estimate.BeginTransaction("EstimateCalculation1", False)

            Try

                ' A failed or throwing project-data read only sets the code to 1; the BoQ is still
                ' computed. The code of 1 later makes the method fill the workbooks with global
                ' variables instead of writing project data.
                Try

                    ReadStopwatch.Start()

                    If ReadProjectData(CodePoint.Calculation, ForcedSynchroToPM) = False Then

                        LoadOverheadError = 1

                    End If

                    ReadStopwatch.Stop()

                Catch ex As Exception

                    LoadOverheadError = 1

                End Try

                estimate.WriteGlobalVars(False)

                ' With the WBS in the overhead, the BoQ is computed twice. The first pass has its
                ' result discarded. The WBS sheet is then reloaded so that the second pass sees
                ' values produced by the first. Both passes share OverheadErrorData.
                If estimate.WBSInOverhead Then

                    If estimate.HasCostFactors OrElse estimate.CalculationFlags.GetFlag(clCalculationFlags.FL.Load_NOC_ALL_BUDGET_AND_SELLING_AMOUNTS) Then
                        estimate.LoadWBSSheet()
                    End If

                    estimate.ComputeBoQ(False, Forced, True, True, OverheadErrorData, Nothing)

                    estimate.LoadWBSSheet()

                    estimate.CheckBaseAndFormulas()

                    ResultList = estimate.ComputeBoQ(True, Forced, True, True, OverheadErrorData, MissingPricesForeignCurrencyProTransaction)

                Else

                    estimate.CheckBaseAndFormulas()

                    ResultList = estimate.ComputeBoQ(True, Forced, True, True, OverheadErrorData, MissingPricesForeignCurrencyProTransaction)

                End If

            Catch ex As QDAPI.QDAPIException
                ' Unsupported set depth raises CalculationException and returns 2. A circular
                ' reference shows the offending task index and also returns 2, without the event.
                ' Any other API error is rethrown after the commit.
                If ex.ContainsErrorNumber(QDAPI.QDAPIErrors.QDV_UnsupportedSetDepthReached) Then
                    Common.MyMsgBoxForAPI(CommonLibResources.EstimateContainsSetsWithNotAllowedDepth, MsgBoxStyle.Exclamation, CommonLibResources.General_Warning, 0)
                    RaiseEvent CalculationException(ex)
                    Return 2
                ElseIf ex.ContainsErrorNumber(QDAPI.QDAPIErrors.QDV_CircularReference) Then
                    Common.MyMsgBoxForAPI(CommonLibResources.CyclicReferencesDetectedInSets & ControlChars.NewLine & ex.TaskIndex, MsgBoxStyle.Critical, CommonLibResources.General_Error, 0)
                    Return 2
                Else
                    Throw
                End If
            Finally

                'QDV8-2218 Coherent copypaste to database
                'QDV8-2699 Block update function
                estimate.CommitTransaction(False, True)
            End Try

            ' Reports prices found missing by the final BoQ pass, including those in foreign
            ' currencies.
            ShowMissingList(ResultList, estimate, MissingPricesForeignCurrencyProTransaction)

            ' The resource key is "Overhead_Msg_" plus the enum member name. For example,
            ' WBSIsEmpty reads the string Overhead_Msg_WBSIsEmpty. An error number not listed
            ' below leaves the message empty, and the box is still shown.
            If OverheadErrorData.ErrNumber <> Estimate.OverheadErrorNumber.NoError Then

                Dim OverheadErrorMessage As String

                OverheadErrorMessage = ""

                Select Case OverheadErrorData.ErrNumber

                    Case Estimate.OverheadErrorNumber.Error_Loading_Calculated_Quantity, Estimate.OverheadErrorNumber.Error_Loading_Calculated_CumulatedQuantity
                        ' The quantity that failed to load is inserted into the message.
                        OverheadErrorMessage = String.Format(CommonLibResources.ResourceManager.GetString("Overhead_Msg_" & OverheadErrorData.ErrNumber.ToString, CommonLibResources.Culture), OverheadErrorData.Quantity)
                    Case Estimate.OverheadErrorNumber.Error_Loading_Fixed_Price_ProTransaction
                        OverheadErrorMessage = CommonLibResources.ResourceManager.GetString("Overhead_Msg_" & OverheadErrorData.ErrNumber.ToString, CommonLibResources.Culture)
                    Case Estimate.OverheadErrorNumber.Price_Per_Unit_Differs_From_Calculated_Price_Per_Unit
                        ' Fills the message with a line break, the calculated selling price and
                        ' the compensation amount.
                        OverheadErrorMessage = String.Format(CommonLibResources.ResourceManager.GetString("Overhead_Msg_" & OverheadErrorData.ErrNumber.ToString, CommonLibResources.Culture), vbNewLine, OverheadErrorData.CalculatedSellingPrice, OverheadErrorData.Compensation)
                    Case Estimate.OverheadErrorNumber.ErrorNonNumeric
                        OverheadErrorMessage = CommonLibResources.ResourceManager.GetString("Overhead_Msg_" & OverheadErrorData.ErrNumber.ToString)
                    Case Estimate.OverheadErrorNumber.WBSIsEmpty
                        OverheadErrorMessage = CommonLibResources.ResourceManager.GetString("Overhead_Msg_" & OverheadErrorData.ErrNumber.ToString)
                    Case Estimate.OverheadErrorNumber.SpecificationFieldContainsInvalidCharacters
                        OverheadErrorMessage = CommonLibResources.ResourceManager.GetString("Overhead_Msg_" & OverheadErrorData.ErrNumber.ToString)
                    Case Estimate.OverheadErrorNumber.InvalidNumberFormat
                        OverheadErrorMessage = CommonLibResources.ResourceManager.GetString("Overhead_Msg_" & OverheadErrorData.ErrNumber.ToString)
                End Select

                Common.MyMsgBoxForAPI(OverheadErrorMessage, MsgBoxStyle.Exclamation, CommonLibResources.General_Warning, 0)

            End If

            ' This check is separate from OverheadErrorData, so both messages can appear after one
            ' run.
            If estimate.OverheadHasErrors Then

                Common.MyMsgBoxForAPI(CommonLibResources.OverheadHasErrors, MsgBoxStyle.Critical, CommonLibResources.General_Error, 0)

            End If

            'QDV8-1838 Messages related to unlocked rows in WBS
            ' Loop in wbs to find all user columns

            Dim wbsUserCols As New List(Of String)

            ' Scans the first WBS sheet from column index 26 to the right. A column is kept when
            ' row 0 reads "User", row 8 has no "C", and its row 7 name does not start with
            ' "DESCRIPTION_" or "UNIT_". Names are stored once each.
            If Not estimate Is Nothing Then


                Dim wb_WBS As SpreadsheetGear.IWorksheet = estimate.GetWBSWorkbook.Worksheets(1)
                Dim Col As Integer = 26

                ' The scan stops at the first empty header cell.
                Do While wb_WBS.Cells(0, Col).Text <> ""

                    If wb_WBS.Cells(0, Col).Text = "User" AndAlso Not wb_WBS.Cells(8, Col).Text.Contains("C") AndAlso Not wb_WBS.Cells(7, Col).Text.StartsWith("Description".ToUpper & "_") AndAlso Not wb_WBS.Cells(7, Col).Text.StartsWith("Unit".ToUpper & "_") Then

                        If Not wbsUserCols.Contains(wb_WBS.Cells(7, Col).Text) Then wbsUserCols.Add(wb_WBS.Cells(7, Col).Text)

                    End If

                    Col += 1

                    ' The scan also stops after column index 255, so it covers at most 230
                    ' columns.
                    If Col > 255 Then

                        Exit Do

                    End If


                Loop

            End If
            ' A name that is both a WBS user column and a user column in varcols is reported as an
            ' error, one message per name. The calculation still continues.
            For Each mycol As String In wbsUserCols
                If varcols.ContainsKey(mycol) Then
                    If varcols(mycol).FromWhichTableWBS = FromWhichTableEnum.UserColumn Then
                        Common.MyMsgBoxForAPI(String.Format(CommonLibResources.FieldInWBSAndFieldManager, mycol), MsgBoxStyle.Critical, CommonLibResources.General_Error, 0)
                    End If
                End If
            Next
            ' Post-calculation refresh of Gantt task checks, values, BoQ user columns, Gantt info,
            ' text sums and group selling prices. It runs after the commit, so it works on
            ' committed data.
            CheckTaskInGanttErrors()

            'QDV8-2025 refresh values
            AdaptValues("")

            LoadUserColsInBoQ(True)

            If estimate.GanttInWBS = True Then AdaptAllGanttInfoInWBS()

            AdaptAllSumOfTextFields()

            AdaptGroupSellingPriceFields()

            ' QDV8-2464
            estimate.LoadWBSSheet()

            'QDV8-2570 QDV result not calculated anymore
            estimate.OverheadLoad(False, False, Nothing)
            estimate.OverheadLoad(True, False, Nothing)

            ' For "C1" and "C2", cash is always refreshed. For any other value, the refresh
            ' happens only when synchronisation is forced or a cash flag is set.
            Select Case WhereAmI

                Case "C1", "C2"

                    RefreshCash()

                    If estimate.CalculateBoQ Then


                        ' When the BoQ still needs calculating, the whole computation runs once
                        ' more with counter 1. For example, an unforced "C1" call with counter 0
                        ' recurses once, and the inner call cannot recurse again. The inner call's
                        ' return code and global-variable errors are not used here.
                        If counter = 0 Then ComputeAll(Forced, ForcedSynchroToPM, WhereAmI, counter + 1)

                    End If


                Case Else

                    If ForcedSynchroToPM OrElse estimate.CalculationFlags.GetFlag(clCalculationFlags.FL.PM_AddCash) OrElse estimate.CalculationFlags.GetFlag(clCalculationFlags.FL.QDV_AddCash) Then

                        RefreshCash()

                        If estimate.WBSFeature Then

                            If estimate.CalculateBoQ Then


                                ' Same single re-run as above, but it also requires the WBS
                                ' feature.
                                If counter = 0 Then ComputeAll(Forced, ForcedSynchroToPM, WhereAmI, counter + 1)

                            End If
                        End If
                    End If
            End Select


            ' Totals and system globals are stored before WriteProjectData so that the written
            ' data includes them.
            StoreTotalsInGlobals()

            WriteSYSGlobalVariables()

            If LoadOverheadError = 0 Then

                Try

                    Stopwatch2.Start()

                    ' A failed write gives code 3 when ErrorGlobalVars holds names and code 1
                    ' otherwise. If the caller omitted ErrorGlobalVars, the result is always 1.
                    If WriteProjectData(CodePoint.Calculation, ForcedSynchroToPM, ErrorGlobalVars) = False Then

                        If Not ErrorGlobalVars Is Nothing AndAlso ErrorGlobalVars.Count > 0 Then

                            LoadOverheadError = 3

                        Else

                            LoadOverheadError = 1

                        End If

                    End If

                    Stopwatch2.Stop()

                Catch ex As Exception

                    LoadOverheadError = 1

                End Try


            Else

                ' When the read failed, nothing is written back. Global variables are only copied
                ' into the overhead and WBS workbooks.
                estimate.FillWorkBookWithGlobalVariables(estimate.GetOverheadWorkbook)
                estimate.FillWorkBookWithGlobalVariables(estimate.GetWBSWorkbook)


            End If


            'Add current scenario to comment in the quantity field on the BoQ Data Entry sheet
            Dim ScenarioName = estimate.GetCurrentScenarioName()
            ' The current scenario name is written into the comment of the quantity column on the
            ' BoQ data entry sheet.
            estimate.setScenarioCommentToQuantityColumn(ScenarioName)

            ' The mismatch check receives the same arguments and counter. If it fails, the result
            ' is 2 whatever code was set before.
            If CheckForMisMatch(True, Forced, ForcedSynchroToPM, WhereAmI, counter) = False Then

                LoadOverheadError = 2

            End If

            ' Task computation for reports runs only on a fully successful, synchronised run.
            If LoadOverheadError = 0 Then

                If ForcedSynchroToPM Then

                    estimate.ComputeTasksForReports(Forced)

                End If

            End If

            estimate.ShowHideInUserColumns(estimate.GetOverheadWorkbook, "", False)

            ComputeAll = LoadOverheadError

        End If

    End Function

    ''' <summary>
    ''' Runs AdaptQuantitiesInSets2 only when at least one of the five set-related handling flags is
    ''' on. The check covers the estimate-level row, the hat row and every index returned by
    ''' GetAllMinuteIndexes. Each row for which that call returns True has BOQDataIsWrong and
    ''' BOQSellingDataIsWrong set to 1 in the BoQ table.
    ''' </summary>
    Public Sub ComputeAllQantitiesForSetsOfEntireEstimate()

        If estimate.mustHandleThroughPut OrElse estimate.mustHandleQuantityFactor OrElse estimate.mustHandleFormulaOnQuantity OrElse estimate.mustHandleIsHeaderOfSet OrElse estimate.mustHandleLocalThroughput Then

            ' Maps each index string to its RowID, which is used to update the matching BoQ row.
            Dim allindexes As Dictionary(Of String, Long) = estimate.GetAllMinuteIndexes()
            Dim allindexesTODO As New List(Of Long)
            ' One command on the estimate connection is reused for every update and disposed at
            ' the end.
            Dim command As New SQLiteCommand("", estimate.EstimateConnection)
            If estimate.DatabaseOfEstimate Then
                ' The estimate-level row is addressed by its fixed index together with the current
                ' progress statement, not by RowID.
                If estimate.AdaptQuantitiesInSets2("YYYYYYYYYYYYYYYYYYYYYYYY", 1, 9999) Then
                    command.CommandText = "Update BoQ SET BOQDataIsWrong = 1, BOQSellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BOQHexIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY'"
                    command.ExecuteNonQuery()
                End If
            End If

            If estimate.Hat Then
                ' The hat row uses the same pattern with its own fixed index.
                If estimate.AdaptQuantitiesInSets2("ZZZZZZZZZZZZZZZZZZZZZZZZ", 1, 9999) Then
                    command.CommandText = "Update BoQ SET BOQDataIsWrong = 1, BOQSellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BOQHexIndex = 'ZZZZZZZZZZZZZZZZZZZZZZZZ'"
                    command.ExecuteNonQuery()
                End If
            End If
            For Each index As KeyValuePair(Of String, Long) In allindexes
                If estimate.AdaptQuantitiesInSets2(index.Key, 1, 9999) Then
                    command.CommandText = "Update BoQ SET BOQDataIsWrong = 1, BOQSellingDataIsWrong = 1 WHERE RowID = " & index.Value.ToString
                    command.ExecuteNonQuery()
                End If
            Next
            command.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' A cost-only variant of ComputeAll. There is no settings check, project-data read/write,
    ''' second BoQ pass, cash refresh or return code. Any exception not handled inside ends up in
    ''' the outer Catch and is shown as a message box.
    ''' </summary>
    Sub ComputeCosts()

        Try


            estimate.Initialize(False)

            estimate.GlobalVarsAlreadyReported.Clear()

            'If CalculateCosting is called at a codepoint and a calculation has multple set-rows containing copy across info, the qdv undo-structures must be reinitialized. The undo contains complete tables. Also rows maybe deleted just after the current undo, and when undoing, the undo of the next one will fail

            If estimate.CalculationFlags.GetFlag(clCalculationFlags.FL.LoadNOCCost) Then
                If estimate.HandleCopyAcrossGroup Then
                    If Not clUndo Is Nothing Then clUndo.InitUndoStack()
                End If
            End If

            estimate.RecalcInternalQuantities(False, "", True)

            AdaptInternalQuantityFields()

            estimate.ComputeAllWBSVarsWorkbooksFromTopToBottom()

            Dim ResultList As Dictionary(Of String, List(Of String)) = Nothing
            Dim MissingPricesForeignCurrencyProTransaction As New DataTable

            ' The Finally commits this transaction even when Exit Sub is taken in the Catch.
            estimate.BeginTransaction("EstimateCalculation2", False)

            Try

                ' Global variables are pushed into the overhead workbook and written before the
                ' BoQ is computed.
                estimate.FillWorkBookWithGlobalVariables(estimate.GetOverheadWorkbook())
                WriteGlobalVars(True, True, Nothing)

                If estimate.WBSInOverhead Then

                    If estimate.HasCostFactors OrElse estimate.CalculationFlags.GetFlag(clCalculationFlags.FL.Load_NOC_ALL_BUDGET_AND_SELLING_AMOUNTS) Then
                        estimate.LoadWBSSheet()
                    End If
                End If

                ' A single BoQ pass with no OverheadErrorData, so no overhead error messages are
                ' produced here.
                ResultList = estimate.ComputeBoQ(False, False, True, False, Nothing, MissingPricesForeignCurrencyProTransaction)

            Catch ex As QDAPI.QDAPIException

                ' Same handling as in ComputeAll, but the sub simply exits. Rethrown errors reach
                ' the outer Catch after the commit.
                If ex.ContainsErrorNumber(QDAPI.QDAPIErrors.QDV_UnsupportedSetDepthReached) Then
                    Common.MyMsgBoxForAPI(CommonLibResources.EstimateContainsSetsWithNotAllowedDepth, MsgBoxStyle.Exclamation, CommonLibResources.General_Warning, 0)
                    RaiseEvent CalculationException(ex)
                    Exit Sub
                ElseIf ex.ContainsErrorNumber(QDAPI.QDAPIErrors.QDV_CircularReference) Then
                    Common.MyMsgBoxForAPI(CommonLibResources.CyclicReferencesDetectedInSets & ControlChars.NewLine & ex.TaskIndex, MsgBoxStyle.Critical, CommonLibResources.General_Error, 0)
                    Exit Sub
                Else
                    Throw
                End If
            Finally

                'QDV8-2218 Coherent copypaste to database
                'QDV8-2699 Block update function
                estimate.CommitTransaction(False, True)
            End Try

            ShowMissingList(ResultList, estimate, MissingPricesForeignCurrencyProTransaction)

            If estimate.OverheadHasErrors Then

                Common.MyMsgBoxForAPI(CommonLibResources.OverheadHasErrors, MsgBoxStyle.Critical, CommonLibResources.General_Error, 0)

            End If

            CheckTaskInGanttErrors()

            'QDV8-2025 refresh values
            AdaptValues("")

            ' False here, whereas ComputeAll passes True to this call.
            LoadUserColsInBoQ(False)

            If estimate.GanttInWBS = True Then AdaptAllGanttInfoInWBS()

            AdaptAllSumOfTextFields()

            estimate.ShowHideInUserColumns(estimate.GetOverheadWorkbook, "", False)

        Catch ex As Exception

            Common.MyMsgBoxForAPI(ex.Message, MsgBoxStyle.Critical, CommonLibResources.General_Error, 0)

        End Try

    End Sub

    ''' <summary>
    ''' Open, Initial, Unassign and InitialSaveAs always need the management database, without
    ''' reading the settings. Other code points need it only if project handling is enabled and the
    ''' switch for that code point is on. For example, Saving with handling enabled but the saving
    ''' switch off returns False.
    ''' </summary>
    Private Function ProjectHandlingRequired(ByVal currentCodePoint As CodePoint) As Boolean

        Dim ProjectHandlingEnabled, ProjectHandlingWhenCalculating As Boolean
        Dim ProjectHandlingWhenMenuButtonClicked, ProjectHandlingWhenSaving As Boolean

        If currentCodePoint = CodePoint.Open Or currentCodePoint = CodePoint.Initial Or currentCodePoint = CodePoint.Unassign Or currentCodePoint = CodePoint.InitialSaveAs Then
            Return True 'Always load the management database
        End If

        estimate.GetProjectSettings(ProjectHandlingEnabled, ProjectHandlingWhenMenuButtonClicked, ProjectHandlingWhenCalculating, ProjectHandlingWhenSaving)

        If Not ProjectHandlingEnabled Then Return False

        Select Case currentCodePoint
            Case CodePoint.Calculation
                Return ProjectHandlingWhenCalculating
            Case CodePoint.MenuButton
                Return ProjectHandlingWhenMenuButtonClicked
            Case CodePoint.Saving
                Return ProjectHandlingWhenSaving
            ' Any other code point never requires project handling.
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Project source, database and ID are refreshed on every call, even when a manager already
    ''' exists. The manager itself is created only once. No manager is created when the estimate is
    ''' disconnected (unless that flag is ignored) or when the API reports NotInDomain.
    ''' </summary>
    Public Sub InitializeMgmtBridge(Optional ByVal IgnoreDisconnectedFlag As Boolean = False)
        estimate.GetProjectInfo(ProjectSource, MgmtDatabase, ProjectID)

        If Not (Mgmt Is Nothing) Then Exit Sub

        If Not IgnoreDisconnectedFlag AndAlso estimate.DisconnectedFromPM Then Exit Sub

        If estimate.MyAPI.NotInDomain Then
            Exit Sub
        End If

        Select Case ProjectSource

            Case ProjectSources.SQLite_Database
                ' Only ApplicationException is caught for the SQLite manager; other exceptions
                ' propagate. A successful Initialize re-enables project management.
                Mgmt = New DatabaseManagement(estimate.MyAPI)
                Try
                    Mgmt.Initialize(MgmtDatabase, True, "", "")
                    Common.ProjectManagementDisabled = False
                Catch e As System.ApplicationException
                    'Manager not succesfully loaded for a manager directory
                    'Probably user clicks continue in a previous dialog
                    Mgmt = Nothing
                    ' On failure, Mgmt is reset to Nothing so that a later call retries. The error
                    ' and the prompt appear only while management is not yet disabled. Answering
                    ' Yes disables it, which suppresses further prompts until a connection
                    ' succeeds.
                    If Not Common.ProjectManagementDisabled Then
                        Utility.MyError(e, False)
                        ' QDV8-1117 Option to prevent loading management dbase
                        If Common.MyMsgBoxForAPI(CommonLibResources.CannotConnectQDVManagementDbase & vbNewLine + vbNewLine + CommonLibResources.YouCanPreventConnection & vbNewLine & vbNewLine & CommonLibResources.DoYouWantToPrevent, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, CommonLibResources.CannotConnect, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                            Common.ProjectManagementDisabled = True
                        End If
                    End If
                End Try
            Case ProjectSources.ProMo
                ' The ProMo manager catches every exception. Under workflow control, a failed
                ' connection also marks the estimate as disconnected from project management.
                Mgmt = New ProMoManagement(estimate.MyAPI)
                Try
                    Mgmt.Initialize(MgmtDatabase, True, "", "")
                    Common.ProjectManagementDisabled = False
                Catch e As System.Exception
                    If estimate.WorkFlowControlled Then
                        estimate.DisconnectedFromPM = True
                    End If
                    'Manager not succesfully loaded for a manager directory
                    'Probably user clicks continue in a previous dialog
                    Mgmt = Nothing
                    If Not Common.ProjectManagementDisabled Then
                        Utility.MyError(e, False)
                        If Common.MyMsgBoxForAPI(CommonLibResources.CannotConnectProMoDbase & vbNewLine + e.Message + vbNewLine & CommonLibResources.YouCanPreventConnection & vbNewLine & vbNewLine & CommonLibResources.DoYouWantToPreventProMo, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, CommonLibResources.CannotConnect, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                            Common.ProjectManagementDisabled = True
                        End If
                    End If
                End Try
            ' Other sources leave Mgmt as Nothing.
            Case Else
        End Select
    End Sub

End Class
