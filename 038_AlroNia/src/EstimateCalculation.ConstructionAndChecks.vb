' Sets up the calculation object for an estimate and runs several checks and workbook adjustments
' around it. The constructor stores the estimate, the delegates and the undo stack, then runs
' InitWBS and InitOverhead. Cell Q3 of the summary sheet holds the target-value mode: 2 means
' handled and 1 means not. SetMustHandleTargetValue writes that cell and
' GetMustHandleTargetValueFromOverhead reads it. ShowMissingList reports missing or invalid values
' and can reset the offending rows in the SQLite estimate database once the user confirms.
' WriteSYSGlobalVariables refreshes the SYS_ global variables and then raises GlobalVarsChanged
' once.
Imports System.Runtime.InteropServices
Imports SpreadsheetGear


Imports System.IO
Imports System.Data.SQLite
Imports QDAPI
Imports LorsaTro.ManagementBridge
Imports MelneRia

Partial Public Class EstimateCalculation

    Private MarketWithCoefficients As Boolean = False

    ''' <summary>
    ''' We save the listseparator of the default culture to avoid problems of different listseparators between windows regional settings and code execution
    ''' </summary>
    Private ListSeparator As String = Common.ListSeparator
    ''' <summary>
    ''' Captured the same way as ListSeparator. It is placed inside the large number literal used by
    ''' the MATCH calls, so the literal matches the separator the formulas are written with.
    ''' </summary>
    Private DecimalSeparator As String = Common.DecimalSeparator

    ''' <summary>
    ''' Writes formulas into zero-based columns 2, 3 and 4 of the given zero-based row. Those are
    ''' sheet columns C, D and E. The references use TheRowID + 1, so TheRowID 9 writes formulas
    ''' that point at row 10.
    ''' </summary>
    Private Sub PushFormulasForDatesIn234(ByRef TheSheet As IWorksheet, ByVal TheRowID As Integer, ByVal LastColumnString As String)
        ' Column C takes the value in row 7 at the position given by the integer part of G, plus
        ' the fractional part of G times 30. For example, G = 2.5 gives the second cell of S7:..7
        ' plus 15.
        TheSheet.Cells(TheRowID, 2).Formula = String.Format("=IFERROR(INDEX($S$7:${1}$7{2}{2}FLOOR($G{0}{2}1))+($G{0}-INT($G{0}))*30{2}"""")", TheRowID + 1.ToString(), LastColumnString, ListSeparator)
        ' Column D is E minus C, clamped at 0 when negative. It is empty when either side errors.
        TheSheet.Cells(TheRowID, 3).Formula = String.Format("=IFERROR(IF($E{0}-$C{0}<0{1}0{1}$E{0}-$C{0}){1}"""")", TheRowID + 1.ToString(), ListSeparator)
        ' Column E applies only when G >= 1. It looks at position G+H-1, and if that lies past the
        ' last numeric cell in row 3 (the MATCH with a huge number finds that cell), it uses row 8
        ' at that last position. Otherwise it uses row 8 at FLOOR(G+H-1) plus the fractional part
        ' of G+H times 30. When G < 1 the cell is empty.
        TheSheet.Cells(TheRowID, 4).Formula = String.Format("=IFERROR(IF($G{0}>=1{2}IF($G{0}+$H{0}-1>MATCH(9{3}9999999999999E+307{2}$S$3:${1}$3){2}INDEX($S$8:${1}$8{2}{2}MATCH(9{3}9999999999999E+307{2}$S$3:${1}$3)){2}INDEX($S$8:${1}$8{2}{2}FLOOR($G{0}+$H{0}-1{2}1))+(($G{0}+$H{0})-INT($G{0}+$H{0}))*30){2}""""){2}"""")", TheRowID + 1.ToString(), LastColumnString, ListSeparator, DecimalSeparator)
    End Sub

    ''' <summary>
    ''' Resets the scroll position of every worksheet that is scrolled to the last column index
    ''' (16383) or the last row index (1048575) back to the origin. Any exception is swallowed, so a
    ''' failure on one sheet also stops the sheets after it.
    ''' </summary>
    Public Sub EnsureColumnsAndRowsAreVisible()
        Try
            For Each ws As IWorksheet In Workbook.Worksheets
                If ws.WindowInfo.ScrollColumn >= 16383 Then ws.WindowInfo.ScrollColumn = 0
                If ws.WindowInfo.ScrollRow >= 1048575 Then ws.WindowInfo.ScrollRow = 0
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Switches the summary sheet between target-handled (Q3 = 2) and not handled (Q3 = 1). It also
    ''' shows or hides the target rows, then verifies and saves the overhead workbook.
    ''' </summary>
    Public Sub SetMustHandleTargetValue(ByVal MustHandle As Boolean)
        ' The undo stack is cleared before the sheet changes, so these edits cannot be undone step
        ' by step.
        If clUndo IsNot Nothing Then clUndo.InitUndoStack()
        Dim removedprotection As Boolean
        ' Protection state is read before unprotecting so that the sheet is re-protected only if
        ' it was protected on entry.
        removedprotection = Workbook.Worksheets(TabNameSummary).ProtectContents
        Workbook.Worksheets(TabNameSummary).Unprotect("")

        If MustHandle = True Then
            Workbook.Worksheets(TabNameSummary).Range("Q3").Value = 2
        Else
            Workbook.Worksheets(TabNameSummary).Range("Q3").Value = 1
        End If

        ' The value is read back from Q3 rather than from MustHandle, so the row visibility always
        ' follows what the cell holds.
        If Workbook.Worksheets(TabNameSummary).Range("Q3").Value = 2 Then
            ' Zero-based rows 19 to 21 (sheet rows 20 to 22) are the target rows. They are
            ' unhidden and auto-fitted when the target is handled.
            Workbook.Worksheets(TabNameSummary).Range(19, 1, 21, 1).Rows.EntireRow.Hidden = False
            Workbook.Worksheets(TabNameSummary).Range(19, 1, 21, 1).Rows.AutoFit()
        Else
            Workbook.Worksheets(TabNameSummary).Range(19, 1, 21, 1).Rows.EntireRow.Hidden = True
            ' When the rows are hidden, the target row is also reset in the estimate.
            estimate.ResetTargetRow(False)
        End If
        ' Moves the selection onto a visible cell, since it may have been left in rows that were
        ' just hidden.
        MelneRia.OverheadUtilities.PositionSelectionOnVisibleCell(Workbook.Worksheets(TabNameSummary), False)
        If removedprotection = True Then
            Workbook.Worksheets(TabNameSummary).Protect("")
        End If
        ' Verification and save run after protection is restored, so the saved workbook keeps its
        ' original protection state.
        estimate.OverheadVerifySummary(Workbook.Worksheets(TabNameSummary))
        estimate.SaveOverheadWorkbook()
    End Sub

    ''' <summary>
    ''' This method doesn't correspond to the way things are calculated when opening a file. 
    ''' It uses the overhead table
    ''' So DO NOT CALL it when the initcalculation is processed
    ''' </summary>
    Public Function GetMustHandleTargetValueFromOverhead() As Boolean
        ' Only the value 2 counts as handled. An empty Q3 or any other value returns False.
        If Workbook.Worksheets(TabNameSummary).Range("Q3").Value = 2 Then
            Return True
        Else
            Return False
        End If
    End Function


    Public MgmtDatabase As String = ""
    Public ProjectID As String = ""

    Private ReadStopwatch As New Stopwatch
    Private Stopwatch2 As New Stopwatch
    Private CalculationStopwatch As New Stopwatch

    ''' <summary>
    ''' The estimate, delegates and undo stack are stored before InitWBS and InitOverhead run, so
    ''' those calls see them already set.
    ''' </summary>
    Public Sub New(ByVal estimate As Estimate, Optional ByVal ReIndex As ReIndexDelegate = Nothing, Optional ByVal clUndo As clUndoBase2 = Nothing, Optional ByVal Refresh As RefreshDelegate = Nothing, Optional ByVal ShowMissingList As MissingListDelegate = Nothing)
        Me.estimate = estimate
        Me.ReIndex = ReIndex
        Me.clUndo = clUndo
        Me.Refresh = Refresh
        ShowMissingListSub = ShowMissingList
        InitWBS()
        InitOverhead()
    End Sub

    ''' <summary>
    ''' Detaches the EstimateChanged handler so the estimate no longer calls into this object.
    ''' Nothing happens when no estimate was given.
    ''' </summary>
    Public Overloads Sub Dispose()
        If estimate IsNot Nothing Then
            RemoveHandler estimate.EstimateChanged, AddressOf EstimateChanged
        End If
    End Sub

    ''' <summary>
    ''' Built on first read from the Minutes view and cached. Later changes to the column
    ''' definitions are not picked up.
    ''' </summary>
    Private ReadOnly Property varcols() As Dictionary(Of String, ColumnDefiner)
        Get
            If _varcols Is Nothing Then
                _varcols = estimate.GetColumnDefinitionMap(Estimate.View.Minutes, False, "")
            End If
            Return _varcols
        End Get
    End Property


    ''' <summary>
    ''' MissingList keys are "#References#", "#ArticleNames#", a pair of column keys joined by a
    ''' comma for slave-list errors, or a single column key. Each value list holds the offending
    ''' entries. A non-empty MissingData table with a delegate present takes over entirely.
    ''' </summary>
    Public Sub ShowMissingList(ByVal MissingList As Dictionary(Of String, List(Of String)), ByVal estimate As Estimate, Optional ByVal MissingData As DataTable = Nothing)
        ' In the delegate path, MissingList is not read at all and no database change is offered.
        If MissingData IsNot Nothing AndAlso MissingData.Rows.Count > 0 AndAlso ShowMissingListSub IsNot Nothing Then
            ShowMissingListSub(MissingData)
            Exit Sub
        End If
        ' An empty MissingList shows nothing.
        If MissingList.Count > 0 Then 'Data are missing, we should report it to users 
            Dim dicCols As Dictionary(Of String, ColumnDefiner) = estimate.GetColumnDefinitionMap(Estimate.View.Minutes, True, "")
            Dim msg As String = ""
            Dim _sqltext As String = ""
            Dim _sqlupd As New SQLiteCommand("", estimate.EstimateConnection)
            Dim IN_IDStatement As String = ""
            For Each key As String In MissingList.Keys
                Dim KeyMsg As String = ""
                Dim lst As List(Of String) = MissingList(key)
                If key = "#References#" Then
                    If estimate.DatabaseOfEstimate = True Then
                        KeyMsg &= String.Format(My.Resources.Resources.Estimate_Msg_ReferencesMissing, My.Resources.Resources.Field_InternalArticleName) & ControlChars.CrLf & "   "
                    Else
                        KeyMsg &= String.Format(My.Resources.Resources.Estimate_Msg_ReferencesMissing2, My.Resources.Resources.Field_InternalArticleName) & ControlChars.CrLf & "   "
                    End If
                ElseIf key = "#ArticleNames#" Then
                    KeyMsg &= String.Format(My.Resources.Resources.Estimate_Msg_ReferencesDouble, My.Resources.Resources.Field_InternalArticleName) & ControlChars.CrLf & "   "
                ElseIf key.Contains(",") Then '#Slave list#
                    Dim kinds() As String = key.Split(",")
                    ' Both halves of a slave-list key must be known columns for a heading to be
                    ' added. Otherwise only the value list is reported.
                    If dicCols.ContainsKey(kinds(0)) AndAlso dicCols.ContainsKey(kinds(1)) Then
                        Dim k As String = dicCols(kinds(0)).ShownName("") & " - " & dicCols(kinds(1)).ShownName("")
                        KeyMsg &= String.Format(My.Resources.Resources.InvalidSlaveListValues, k) & ControlChars.CrLf & "   "
                    End If
                Else
                    If dicCols.ContainsKey(key) = True Then
                        KeyMsg &= String.Format(My.Resources.Resources.Overhead_Msg_MissingKinds, dicCols(key).ShownName("")) & ControlChars.CrLf & "   "
                    End If
                End If

                For Each kd As String In lst
                    KeyMsg &= kd & ", "
                Next

                ' The first TrimEnd drops the trailing space and the second drops the comma. For
                ' example, "A, B, " becomes "A, B".
                KeyMsg = KeyMsg.TrimEnd().TrimEnd(",")
                msg &= KeyMsg & ControlChars.CrLf & ControlChars.CrLf
                ' Row resets are offered only when the estimate has its own database. Otherwise
                ' only the combined message at the end is shown.
                If estimate.DatabaseOfEstimate = True Then
                    _sqlupd.CommandText = ""
                    If key = "#References#" Then
                        MyMsgBoxForAPI(KeyMsg, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                    ElseIf key = "#ArticleNames#" Then
                        MyMsgBoxForAPI(KeyMsg, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                    ElseIf key.Contains(" - ") Then
                        MyMsgBoxForAPI(KeyMsg, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                    Else
                        _sqlupd.CommandText = ""
                        If dicCols.ContainsKey(key) = True Then
                            ' Only columns with AllowEntry = 1 get an automatic reset.
                            If dicCols(key).AllowEntry = 1 Then
                                Dim strLst As String = ""
                                For Each k As String In lst
                                    ' Single quotes are doubled for the SQL literal. For example,
                                    ' O'Brien becomes 'O''Brien'.
                                    strLst &= "'" & k.Replace("'", "''") & "',"
                                Next
                                strLst = strLst.TrimEnd(",")
                                Dim defaultValue As String = dicCols(key).DefaultValueTextField
                                ' A Nothing default concatenates as an empty string, so the column
                                ' is set to ''.
                                If defaultValue IsNot Nothing Then defaultValue = defaultValue.Replace("'", "''")
                                Select Case dicCols(key).FromWhichTable
                                    Case QDAPI.FromWhichTableEnum.ProgressStatementTable
                                        ' IN_IDStatement selects the rows of the current progress
                                        ' statement that hold one of the listed values. It is
                                        ' reused below to flag those same rows.
                                        IN_IDStatement = " (Select RowID From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND " & dicCols(key).HardColumnName & " IN (" & strLst & ")) "
                                        _sqlupd.CommandText = "Update Minutes Set " & dicCols(key).HardColumnName & " = '" & defaultValue & "' Where RowID IN " & IN_IDStatement
                                    Case QDAPI.FromWhichTableEnum.MEMT
                                        ' Multi-entry tables are filtered by SetOfFields both in
                                        ' the subquery and in the update, so only rows from that
                                        ' set are touched.
                                        IN_IDStatement = " (Select m.RowID From Minutes m Inner Join DataMinutesMT d On m.RowID = d.IdInMinutes Where m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND SetOfFields = '" & dicCols(key).SetOfFields & "' AND " & dicCols(key).HardColumnName & " IN (" & strLst & ")) "
                                        _sqlupd.CommandText = "Update DataMinutesMT Set " & dicCols(key).HardColumnName & " = '" & defaultValue & "' Where IDInMinutes IN " & IN_IDStatement & " AND SetOfFields = '" & dicCols(key).SetOfFields & "'"
                                    Case QDAPI.FromWhichTableEnum.MEWF
                                        IN_IDStatement = " (Select m.RowID From Minutes m Inner Join DataMinutesWF d On m.RowID = d.IdInMinutes Where m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND SetOfFields = '" & dicCols(key).SetOfFields & "' AND " & dicCols(key).HardColumnName & " IN (" & strLst & ")) "
                                        _sqlupd.CommandText = "Update DataMinutesWF Set " & dicCols(key).HardColumnName & " = '" & defaultValue & "' Where IDInMinutes IN " & IN_IDStatement & " AND SetOfFields = '" & dicCols(key).SetOfFields & "'"
                                    Case QDAPI.FromWhichTableEnum.MEPL
                                        IN_IDStatement = " (Select m.RowID From Minutes m Inner Join DataMinutesPL d On m.RowID = d.IdInMinutes Where m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND SetOfFields = '" & dicCols(key).SetOfFields & "' AND " & dicCols(key).HardColumnName & " IN (" & strLst & ")) "
                                        _sqlupd.CommandText = "Update DataMinutesPL Set " & dicCols(key).HardColumnName & " = '" & defaultValue & "' Where IDInMinutes IN " & IN_IDStatement & " AND SetOfFields = '" & dicCols(key).SetOfFields & "'"
                                    Case QDAPI.FromWhichTableEnum.MEEX
                                        ' Extended columns keep their value in TextValue keyed by
                                        ' ColumnID. Matching rows are deleted instead of being set
                                        ' to a default.
                                        IN_IDStatement = " (Select m.RowID From Minutes m Inner Join DataMinutesExtended d On m.RowID = d.IdInMinutes Where m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND ColumnID = '" & dicCols(key).ColumnId & "' AND TextValue IN (" & strLst & ")) "
                                        _sqlupd.CommandText = "Delete From DataMinutesExtended Where IDInMinutes IN " & IN_IDStatement & " AND ColumnID = '" & dicCols(key).ColumnId & "'"
                                    Case Else
                                        ' Unknown table kinds skip the per-key prompt and warning.
                                        ' The key still appears in the combined message.
                                        Continue For
                                End Select
                            End If
                        End If
                    End If
                    ' No statement was built, for example for an unknown column or one that does
                    ' not allow entry, so only a warning is shown.
                    If _sqlupd.CommandText = "" Then
                        MyMsgBoxForAPI(KeyMsg, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                        Continue For
                    End If
                    KeyMsg &= ControlChars.CrLf & ControlChars.CrLf & My.Resources.Resources.DeleteFieldsInMinutes
                    ' No is the default answer.
                    If MyMsgBoxForAPI(KeyMsg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, My.Resources.Resources.General_Question, MsgBoxResult.No) = MsgBoxResult.Yes Then
                        ' Rows are flagged before the update runs because the IN subquery matches
                        ' on the old values. After the update they would no longer be found.
                        estimate.SetDataIsWrongFlags("RowID IN " & IN_IDStatement, True, 1, True, False, Nothing)
                        _sqlupd.ExecuteNonQuery()
                        ' The database was changed directly, so the undo stack is cleared.
                        If clUndo IsNot Nothing Then clUndo.InitUndoStack()
                    End If
                End If
            Next

            ' The combined message is suppressed during the initial calculation for management.
            If estimate.CalculationFlags.GetFlag(clCalculationFlags.FL.INITCALCULATIONFORMANAGEMENT) = False Then
                MyMsgBoxForAPI(msg, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
            End If
            _sqlupd.Dispose()
        End If
    End Sub



    ''' <summary>
    ''' Runs only for estimates with the WithGanttKSGroup Gantt feature whose TaskInGantt column has
    ''' a formula. It shows one critical message if any row of the current progress statement has a
    ''' TaskInGantt value starting with "#Error".
    ''' </summary>
    Private Sub CheckTaskInGanttErrors()
        If estimate.GanttFeature = Estimate.EGantt.WithGanttKSGroup Then
            Dim cd As ColumnDefiner = estimate.GetColumnDefinition("TaskInGantt", Estimate.View.None, False)
            If cd.Formula <> "" Then
                Dim obj As Object
                Using _sqlGanttError As New SQLiteCommand("Select count(*) from Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND TaskInGantt Like '#Error%'", estimate.EstimateConnection)
                    obj = _sqlGanttError.ExecuteScalar
                End Using
                ' The scalar is checked for Nothing and DBNull before CInt, so a missing count
                ' shows nothing.
                If obj IsNot Nothing AndAlso IsDBNull(obj) = False AndAlso CInt(obj) > 0 Then
                    Dim shownName As String = cd.ShownFieldNameL("")
                    MyMsgBoxForAPI(String.Format(My.Resources.Resources.TaskInGanttCalculationErrored, shownName, "#Error"), MsgBoxStyle.Critical, My.Resources.Resources.General_Error, Nothing)
                End If
            End If
        End If
    End Sub

    Friend Sub WriteSYSGlobalVariables()
        ' 21 is used when the VATRATE lookup throws.
        Dim vatrate As Double = 21.0#
        Try
            vatrate = estimate.GetInformationValue("VATRATE", False)
        Catch ex As Exception
        End Try

        estimate.WriteGlobalVariable("SYS_FilePath", Estimate.EGlobalVarType.VarText, IO.Path.GetDirectoryName(estimate.FullPathOnDisk), Estimate.EGlobalVarAccess.AddComputableReadable, False, True, False, False)
        estimate.WriteGlobalVariable("SYS_FileName", Estimate.EGlobalVarType.VarText, IO.Path.GetFileName(estimate.FullPathOnDisk), Estimate.EGlobalVarAccess.AddComputableReadable, False, True, False, False)
        ' The file counts as temporary when its path contains the temp folder path, compared
        ' case-insensitively.
        estimate.WriteGlobalVariable("SYS_Is_Temp_File", Estimate.EGlobalVarType.VarNumber, If(estimate.FullPathOnDisk.ToLower.Contains(IO.Path.GetTempPath.ToLower), 1, 0), Estimate.EGlobalVarAccess.AddComputableReadable, False, True, False, False)
        estimate.WriteGlobalVariable("SYS_UserName", Estimate.EGlobalVarType.VarText, Environment.UserName, Estimate.EGlobalVarAccess.AddComputableReadable, False, True, False, False)
        estimate.WriteGlobalVariable("SYS_Diff_Target_Value", Estimate.EGlobalVarType.VarNumber, estimate.CompensationValue, Estimate.EGlobalVarAccess.AddComputableReadable, False, True, False, False)
        estimate.WriteGlobalVariable("SYS_VAT_Rate", Estimate.EGlobalVarType.VarNumber, vatrate, Estimate.EGlobalVarAccess.AddComputableReadable, False, True, False, False)

        estimate.WriteGlobalVariable("SYS_Version_Num", Estimate.EGlobalVarType.VarNumber, estimate.GetVersionNr(), Estimate.EGlobalVarAccess.AddComputableReadable, False, True, False, False)
        estimate.WriteGlobalVariable("SYS_Version_Letter", Estimate.EGlobalVarType.VarText, estimate.GetVersionID(), Estimate.EGlobalVarAccess.AddComputableReadable, False, True, False, False)
        ' The old SYS_Progress_Statement variable is removed. The progress number is then written
        ' both as text and as a number.
        estimate.DeleteGlobalVariable("SYS_Progress_Statement")
        estimate.WriteGlobalVariable("SYS_CurrentProgressNumber", Estimate.EGlobalVarType.VarText, estimate.GetProgressNumber.ToString(), Estimate.EGlobalVarAccess.AddComputableReadable, False, True, False, False)
        estimate.WriteGlobalVariable("SYS_CurrentProgressIndex", Estimate.EGlobalVarType.VarNumber, estimate.GetProgressNumber, Estimate.EGlobalVarAccess.AddComputableReadable, False, True, False, False)
        estimate.WriteGlobalVariable("SYS_Currency_Of_Estimate", Estimate.EGlobalVarType.VarText, estimate.GetMasterCurrency, Estimate.EGlobalVarAccess.AddComputableReadable, False, True, False, False)

        Dim txtCurr As String = ""
        ' The parent currency stays empty if the lookup throws.
        Try
            txtCurr = estimate.GetInformationText("MasterCurrencyOfTheParentEstimate", False)
        Catch
        End Try
        estimate.WriteGlobalVariable("SYS_Currency_Of_Parent_Estimate", Estimate.EGlobalVarType.VarText, txtCurr, Estimate.EGlobalVarAccess.AddComputableReadable, False, True, False, False)

        Dim varDico As Dictionary(Of String, Estimate.GlobalVarInfo) = estimate.GetGlobalVariables(-1)
        ' Version 0 gets SYS_Date_Of_Current_Version from SYS_File_Creation_Date unless it already
        ' holds a date after the year 1900.
        If estimate.GetVersionNr() = 0 Then
            Dim AlreadyDated As Boolean = False
            If varDico.ContainsKey("SYS_Date_Of_Current_Version") Then
                Dim dt As Date = CDate(varDico("SYS_Date_Of_Current_Version").Value)
                If dt.Year > 1900 Then AlreadyDated = True
            End If
            If Not AlreadyDated Then
                ' Without a creation date, OA date 1 is used. Its year is not after 1900, so a
                ' later call still treats the version as undated and writes it again.
                Dim dtFileCreation As Date = Date.FromOADate(1)
                If varDico.ContainsKey("SYS_File_Creation_Date") Then
                    dtFileCreation = CDate(varDico("SYS_File_Creation_Date").Value)
                End If
                estimate.WriteGlobalVariable("SYS_Date_Of_Current_Version", Estimate.EGlobalVarType.VarDate, dtFileCreation, Estimate.EGlobalVarAccess.AddComputableReadable, False, True, False, False)
            End If
        End If
        ' Raised once after all writes rather than after each variable.
        estimate.GlobalVarsChanged()
    End Sub


End Class
