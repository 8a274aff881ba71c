' Shows an estimate's version history in a spreadsheet grid and creates, freezes, restores,
' removes or opens versions. LoadGrid fills one row per Versions record from the estimate's SQLite
' connection, adds a row for the current working version when the estimate is not frozen, and
' hides every row after it. The button handlers read the selected row (label in column 0, progress
' statement number in hidden column 7) and call CreateNewVersion or FreezeVersion, then call
' LoadGrid again so LatestVersion and LatestProgress match the database before they label the next
' version. RangeSelectionChanged recomputes which buttons apply to the selected row, and
' ResizeColumn spreads the view width over the seven visible columns.
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports System.Data.SQLite
Imports MelneRia
Imports LorsaTro.Common
Imports QDAPI

Namespace Quick_Devis.NET
Public Class frmVersions
    Inherits System.Windows.Forms.Form

#Region "Module variables"
    ''' <summary>
    ''' Estimate of the owning frmestimate window; every database call and version operation goes
    ''' through it.
    ''' </summary>
    Private estimate As QDAPI.Estimate
    ''' <summary>
    ''' Stored by the constructor; no shown member reads it.
    ''' </summary>
    Private ViewOnly As Boolean
    Private wsheet As IWorksheet
    ''' <summary>
    ''' The same worksheet as wsheet, reached through the low-level values interface so LoadGrid can
    ''' write text and numbers directly.
    ''' </summary>
    Private Values As SpreadsheetGear.Advanced.Cells.IValues
    ''' <summary>
    ''' Numeric form of the highest VersionID read by LoadGrid, or -1 when the Versions table has no
    ''' rows; GetColumnAsLetters(LatestVersion + 1) labels the next version.
    ''' </summary>
    Private LatestVersion As Integer = -1
    ''' <summary>
    ''' Count of progress rows after the first estimate row, replaced by SYS_CurrentProgressNumber
    ''' when that global variable exists and the estimate is not frozen.
    ''' </summary>
    Private LatestProgress As Integer
    Private Settings As QDVSettingsMain
#End Region

#Region "Form constructor and load events"
    ''' <summary>
    ''' Takes its estimate and settings from the calling estimate window; the grid is built later,
    ''' when the form loads.
    ''' </summary>
    Public Sub New(frmEstimate As frmEstimate, ViewOnly As Boolean)

        Me.frmestimate = frmEstimate
        Me.estimate = frmEstimate.MatchingEstimate
        Settings = frmEstimate.MyAPI.MainSettings
        Me.ViewOnly = ViewOnly

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyWorkbookView1.BackgroundCalculation = False
        ' Closes whatever the view holds so the template opens as the active workbook that wsheet
        ' and Values are taken from.
        MyWorkbookView1.ActiveWorkbookSet.Workbooks.Close()
        MyWorkbookView1.ActiveWorkbookSet.Workbooks.Open(CommonUtility.ApplicationStartupPath() & "\frmVersions.xlsx")
        MyWorkbookView1.ContextMenuStrip = Nothing
        wsheet = MyWorkbookView1.ActiveWorksheet
        Values = wsheet
        ' A stored size of -1 means none was saved, so the designer size is kept;
        ' ConstrainToScreen then pulls the bounds back onto a visible screen.
        Me.Width = If(Settings.VersionWidth <> -1, Settings.VersionWidth, Me.Width)
        Me.Height = If(Settings.VersionHeight <> -1, Settings.VersionHeight, Me.Height)
        Me.Bounds = CommonUtility.ConstrainToScreen(Me.Bounds)
        Me.Localize()
    End Sub

    ''' <summary>
    ''' Stores the final size so the next instance reopens at it.
    ''' </summary>
    Private Sub frmVersions_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

        Settings.VersionWidth = Me.Width
        Settings.VersionHeight = Me.Height
    End Sub


    Private Sub frmVersions_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.LoadGrid()
        Me.ResizeColumn()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the database; each create, freeze and remove path calls it again, so
    ''' it must reset all state it derives. Row 0 is the header, rows 1..y are versions, and rows
    ''' after y are hidden, which lets other handlers find the last row by testing whether the next
    ''' row is hidden.
    ''' </summary>
    Friend Sub LoadGrid()

        Dim SQLiteCommand As SQLiteCommand
        Dim SQLiteDataAdapter As SQLiteDataAdapter
        Dim Data As DataTable
        Dim objBehavior As MyWorkbookView.ViewBehavior
        Dim y As Integer
        Dim dateversioncreation As Date
        Dim dateversionvalidation As Date
        Dim ProgressWithFrozenVersions As New Dictionary(Of Integer, Integer)
        Dim FrozenVersions As DataTable

        ' Unprotects the sheet before any cell is written or formatted.
        wsheet.Unprotect("")
        ' Unhides the rows hidden by the previous call so a longer history can be displayed.
        wsheet.Cells(1, 0, wsheet.UsedRange.RowCount - 1, 0).EntireRow.Hidden = False
        SQLiteCommand = New SQLiteCommand("Select * from Versions ORDER BY ProgressStatement", estimate.EstimateConnection)
        SQLiteDataAdapter = New SQLiteDataAdapter(SQLiteCommand)
        Data = New DataTable
        SQLiteDataAdapter.Fill(Data)
        ' Reuses the same adapter with a new query to find the progress statements marked frozen.
        SQLiteCommand.CommandText = "Select DoubleValue, ProgressStatementItBelongs from GlobalVars Where VarName = 'SYS_Version_Frozen'"
        FrozenVersions = New DataTable
        SQLiteDataAdapter.Fill(FrozenVersions)
        For Each row As DataRow In FrozenVersions.Rows
            ' Only records flagged 1 are kept, keyed by progress statement; Add throws if two
            ' flagged records share a progress statement.
            If row("Doublevalue") = 1 Then ProgressWithFrozenVersions.Add(CInt(row("ProgressStatementItBelongs")), 0)
        Next row
        objBehavior = New MyWorkbookView.ViewBehavior
        objBehavior.OwnEdit = True
        MyWorkbookView1.SetBehavior(objBehavior)
        ' Resets the counters so repeated calls do not add on to earlier totals.
        y = 0
        LatestVersion = -1
        LatestProgress = 0
        Dim t As Boolean = True
        For Each row As DataRow In Data.Rows
            y += 1
            ' Type 1 records are numbered in order: the first is labelled (Est) with progress 0,
            ' each later one (Prog) with 1, 2, 3, and so on. Other types get no progress number.
            If row("Type") = 1 Then
                If t Then
                    Values.SetText(y, 0, row("VersionID").ToString & " (Est)")
                    Values.SetNumber(y, 1, LatestProgress)
                    t = False
                Else
                    Values.SetText(y, 0, row("VersionID").ToString & " (Prog)")
                    LatestProgress += 1
                    Values.SetNumber(y, 1, LatestProgress)
                End If
            Else
                Values.SetText(y, 0, row("VersionID").ToString)
                Values.SetText(y, 1, "")
            End If

            ' Dates are stored as Julian days; a converted year at or before 1900 is treated as
            ' unset and the cell left empty.
            dateversioncreation = Common.DateTimeFromJulianDay(CDbl(row("CreationDate")))
            If dateversioncreation.Year > 1900 Then Values.SetNumber(y, 2, dateversioncreation.ToOADate)
            dateversionvalidation = Common.DateTimeFromJulianDay(CDbl(row("ValidationDate")))
            If dateversionvalidation.Year > 1900 Then Values.SetNumber(y, 3, dateversionvalidation.ToOADate)
            Values.SetText(y, 4, row("Comment2").ToString)
            Values.SetText(y, 5, row("Comment").ToString)
            Values.SetText(y, 6, row("ValidationName").ToString)
            ' The progress statement number goes into hidden column 7, where btnMakeCurrent,
            ' btnShow and the selection handler read it back.
            Values.SetNumber(y, 7, CDbl(row("ProgressStatement")))
            wsheet.Cells(y, 0, y, 6).Locked = True
            ' Rows arrive ordered by ProgressStatement, so after the loop LatestVersion holds the
            ' last row's value.
            LatestVersion = Common.GetColumnAsNumber(row("VersionID").ToString)
            If ProgressWithFrozenVersions.ContainsKey(CInt(row("ProgressStatement"))) Then ProgressWithFrozenVersions(CInt(row("ProgressStatement"))) = LatestVersion
            ' Versions in a frozen progress statement and Type 2 records (the kind FreezeVersion
            ' creates) are shown in bold.
            If ProgressWithFrozenVersions.ContainsKey(CInt(row("ProgressStatement"))) Or row("Type") = 2 Then
                wsheet.Cells(y, 0, y, 6).Font.Bold = True
            Else
                wsheet.Cells(y, 0, y, 6).Font.Bold = False
            End If

        Next
        ' A frozen estimate gets no extra row, because its last record is the frozen version
        ' itself.
        If Not estimate.VersionFrozen Then
            y += 1
            Values.SetText(y, 0, Common.GetColumnAsLetters(LatestVersion + 1))
            Dim v As Dictionary(Of String, Estimate.GlobalVarInfo) = estimate.GetGlobalVariables
            ' With no history yet, the current row's creation data comes from the stored file
            ' creation date, or the file system creation time if that variable is missing, plus a
            ' default comment and the Windows user name.
            If LatestVersion = -1 Then
                If v.ContainsKey("SYS_File_Creation_Date") Then
                    frmestimate.CreationDate = CDate(v("SYS_File_Creation_Date").Value)
                Else
                    Dim FileInfo As New IO.FileInfo(estimate.FullPathOnDisk)
                    frmestimate.CreationDate = FileInfo.CreationTime
                End If
                frmestimate.CreationComment = My.Resources.Resources.OpenVersionA
                frmestimate.ValidUser = Environment.UserName
            End If
            ' The progress number of the current row comes from the global variable, shown between
            ' angle brackets, and falls back to 0.
            If v.ContainsKey("SYS_CurrentProgressNumber") Then
                LatestProgress = CInt(v("SYS_CurrentProgressNumber").Value)
                Values.SetText(y, 1, "< " & LatestProgress.ToString & " >")
            Else
                Values.SetText(y, 1, "< 0 >")
            End If
            If frmestimate.CreationDate.Year > 1900 Then Values.SetNumber(y, 2, frmestimate.CreationDate.ToOADate)
            Values.SetText(y, 3, "")
            Values.SetText(y, 4, frmestimate.CreationComment)
            Values.SetText(y, 5, My.Resources.Resources.CurrentVersion)
            Values.SetText(y, 6, frmestimate.ValidUser)
            ' A 0 in column 7 means no stored progress statement, so btnShow ignores this row.
            Values.SetNumber(y, 7, 0)
            wsheet.Cells(y, 0, y, 6).Font.Bold = False
            wsheet.Cells(y, 0, y, 6).Locked = True
            ' Persists the current row's creation data so it is available next time.
            estimate.SetInformation("CreationDate", frmestimate.CreationDate.ToOADate, "", , True)
            estimate.SetInformation("CreationComment", isValue:=frmestimate.CreationComment, TransactionHasBegun:=True)
            estimate.SetInformation("ValidUser", isValue:=frmestimate.ValidUser, TransactionHasBegun:=True)
        End If
        ' Hides every row below the last one written, including the template's unused rows.
        wsheet.Cells(y + 1, 0, wsheet.UsedRange.RowCount - 1, 0).EntireRow.Hidden = True
        ' Selects the last row with the active cell in the open comment column.
        wsheet.WindowInfo.SetSelection(wsheet.Cells(y, 0).EntireRow, wsheet.Cells(y, 4), 0)
        MyWorkbookView1.DisplayReference = wsheet.UsedRange.Address
        ' Removal needs at least one stored version, the user profile's Versions right, an
        ' unfrozen estimate, and a latest version that does not close a frozen progress statement.
        btnRemove.Enabled = (LatestVersion >= 0) And frmestimate.clUserProfile.Versions And Not estimate.VersionFrozen And Not ProgressWithFrozenVersions.ContainsValue(LatestVersion)
        btnNew.Enabled = frmestimate.clUserProfile.Versions
        btnNewProgress.Enabled = frmestimate.clUserProfile.Versions
        btnFreeze.Enabled = frmestimate.clUserProfile.Versions And Not frmestimate.MatchingEstimate.VersionFrozen
        ' Recomputes the button states for the preselected last row; the null arguments are not
        ' used by the handler.
        MyWorkbookView1_RangeSelectionChanged(Nothing, Nothing)
    End Sub

#End Region

#Region "Form localization"
    ''' <summary>
    ''' Writes the header row and formats columns: the date columns receive OADate numbers from
    ''' LoadGrid and need a date format, and column 7 is hidden because it only stores progress
    ''' statement numbers.
    ''' </summary>
    Private Sub Localize()
        wsheet.Cells(0, 0).Value = My.Resources.Resources.Version
        wsheet.Cells(0, 1).Value = My.Resources.Resources.Progress
        wsheet.Cells(0, 2).Value = My.Resources.Resources.CreationDate
        wsheet.Cells(0, 3).Value = My.Resources.Resources.ValidationDate
        wsheet.Cells(0, 4).Value = My.Resources.Resources.OpenComment
        wsheet.Cells(0, 5).Value = My.Resources.Resources.CloseComment
        wsheet.Cells(0, 6).Value = My.Resources.Resources.Validator
        wsheet.Cells(0, 2).EntireColumn.NumberFormat = CommonFunctions.GetDefaultDateTimeFormat()
        wsheet.Cells(0, 3).EntireColumn.NumberFormat = CommonFunctions.GetDefaultDateTimeFormat()
        wsheet.Cells(0, 4).EntireColumn.WrapText = True
        wsheet.Cells(0, 5).EntireColumn.WrapText = True
        wsheet.Cells(0, 6).EntireColumn.WrapText = True
        wsheet.Cells(0, 7).EntireColumn.Hidden = True
    End Sub
#End Region

#Region "Module private functions"
    ''' <summary>
    ''' Writes the edited entry back into the active cell, since OwnEdit leaves committing the edit
    ''' to this form.
    ''' </summary>
    Private Sub MyWorkbookView1_MyEndEdit(sender As MyWorkbookView, e As MyWorkbookView.myEventParams) Handles MyWorkbookView1.MyEndEdit
        MyWorkbookView1.ActiveCell.Value = e.entry
    End Sub

    ''' <summary>
    ''' Closes the current version into the history and opens a new one; Type 0 adds a version, Type
    ''' 1 a progress statement. FreezeDate is set to the time of the push and passed back to the
    ''' caller. The dialog and confirmation are skipped when FromUserAPI is True, and user events
    ''' fire only when FireEvents is True. Returns False on any refusal, cancel, failed check or
    ''' exception.
    ''' </summary>
    Friend Function CreateNewVersion(ByRef FreezeDate As Date, Type As Integer, Optional FromUserAPI As Boolean = False, Optional CloseComment As String = "", Optional OpenComment As String = "", Optional CopyBoQ As Boolean = False, Optional CopyTechDoc As Boolean = False, Optional FireEvents As Boolean = False) As Boolean
        ' Type = 0, add version, type = 1, add progress statement
        Dim Result As DialogResult
        Dim SQLiteCommand As SQLiteCommand
        Dim SQLiteDataAdapter As SQLiteDataAdapter
        Dim Data As DataTable
        ' Captured before anything changes, so the before and after events name the same kind of
        ' push.
        Dim e As Boolean = estimate.IsProgressStatement

        ' Refuses once LatestVersion reaches 250.
        If LatestVersion >= 250 Then
            MsgBox(My.Resources.Resources.Only250VersionsCanBeCreated, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Return False
        End If
        If estimate.OverheadHasErrors() Then
            MsgBox(My.Resources.Resources.OverheadHasErrors, MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
            Return False
        End If
        FreezeDate = Now
        If Not estimate.VersionFrozen Then
            ' A frozen estimate was already checked when it was frozen, so the check is repeated
            ' only for unfrozen ones.
            If Not IsConnectiontoPMPossible() Then Return False
        End If
        If Type = 1 Then
            ' A progress statement cannot be pushed while Minutes rows of the current progress
            ' statement still point to internal articles (apart from the TaskIndex excluded in the
            ' query); otherwise the estimate's database is removed first.
            If estimate.DatabaseOfEstimate Then
                SQLiteCommand = New SQLiteCommand("Select TaskIndex, LineNumber, ReferenceToInternalArticle From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND ReferenceToInternalArticle <> '' AND TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' ORDER BY TaskIndex, LineNumber Desc", estimate.EstimateConnection)
                SQLiteDataAdapter = New SQLiteDataAdapter(SQLiteCommand)
                Data = New DataTable
                SQLiteDataAdapter.Fill(Data)
                If Data.Rows.Count > 0 Then
                    MsgBox(String.Format(My.Resources.Resources.InOrderToCreateProgress, vbCrLf), MsgBoxStyle.Information, My.Resources.Resources.General_Information)
                    Return False
                End If
                estimate.RemoveDataBaseOfEstimate()
            End If
        End If
        If Not estimate.VersionFrozen Then
            If Not FromUserAPI Then
                If MsgBox(String.Format(My.Resources.Resources.ThisWillDoAFullCalculation, vbCrLf), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                    Return False
                End If

                ' Dialog mode 0 asks for both the closing comment of the version being closed and
                ' the opening comment of the next one, labelled with the next two version letters.
                Dim EnterTextVersion As frmEnterTextVersion = New frmEnterTextVersion(My.Resources.Resources.Version & " " & Common.GetColumnAsLetters(LatestVersion + 1), My.Resources.Resources.Version & " " & Common.GetColumnAsLetters(LatestVersion + 2), 0, estimate)
                Result = EnterTextVersion.ShowDialog()
                CloseComment = EnterTextVersion.CloseComment
                OpenComment = EnterTextVersion.OpenComment
                CopyBoQ = EnterTextVersion.CopyBoQ
                CopyTechDoc = EnterTextVersion.CopyTechDoc
                EnterTextVersion.Dispose()
                If Result = System.Windows.Forms.DialogResult.Cancel Then Return False
            End If
            If FireEvents Then
                If Type = 0 Then
                    ' FireUserEvent returning True cancels the push before anything is stored.
                    If frmestimate.FireUserEvent("On_Before_Push_Version") Then Return False
                ElseIf Type = 1 Then
                    If e Then
                        If frmestimate.FireUserEvent("On_Before_Push_Progress") Then Return False
                    Else
                        If frmestimate.FireUserEvent("On_Before_Push_Estimate") Then Return False
                    End If
                End If
            End If
            Dim GlobalVariablesInError As New List(Of String)
            ' Full reindex before the snapshot: 0 continues, 1 to 3 each show their own warning
            ' and abort, and any other value falls through and continues.
            Dim Problems As Integer = frmestimate.ReIndexAll(True, GlobalVariablesInError)
            Select Case Problems
                Case 0
                Case 1
                    MsgBox(My.Resources.Resources.SynchroWithPMNotPossbile, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Return False
                Case 2
                    MsgBox(My.Resources.Resources.CalculationProblemsOnFreeze, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Return False
                Case 3
                    Dim str As String = My.Resources.Resources.GlobalVariablesInError
                    For Each item As String In GlobalVariablesInError
                        str = str & vbCrLf & "-" & item
                    Next
                    MsgBox(str, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Return False
            End Select
        Else
            If Not FromUserAPI Then
                Dim EnterTextVersion As frmEnterTextVersion = New frmEnterTextVersion("", My.Resources.Resources.Version & " " & Common.GetColumnAsLetters(LatestVersion + 1), 1, estimate)
                Result = EnterTextVersion.ShowDialog()
                OpenComment = EnterTextVersion.OpenComment
                CopyBoQ = EnterTextVersion.CopyBoQ
                CopyTechDoc = EnterTextVersion.CopyTechDoc
                EnterTextVersion.Dispose()
                If Result = System.Windows.Forms.DialogResult.Cancel Then Return False
                If FireEvents Then
                    If Type = 0 Then
                        If frmestimate.FireUserEvent("On_Before_Push_Version") Then Return False
                    ElseIf Type = 1 Then
                        If e Then
                            If frmestimate.FireUserEvent("On_Before_Push_Progress") Then Return False
                        Else
                            If frmestimate.FireUserEvent("On_Before_Push_Estimate") Then Return False
                        End If
                    End If
                End If
            End If
            ' Replaces the creation comment handed to CreateNewProgressStatement with the new
            ' opening comment; in the unfrozen path the comment of the version being closed is
            ' passed instead.
            frmestimate.CreationComment = OpenComment
        End If
        ' Blobs must be stored before the snapshot is copied; a failure aborts without touching
        ' the Versions table.
        If Not frmestimate.StoreBlobs() Then Return False
        estimate.StoreBlobs(True, True, True)
        Try
            ' Only CreateNewProgressStatement runs inside the transaction; the later information
            ' writes pass TransactionHasBegun and run after the commit.
            estimate.BeginTransaction("frmVersions1")
            estimate.CreateNewProgressStatement(Type, CloseComment, frmestimate.CreationDate, frmestimate.CreationComment, Environment.UserName, FreezeDate, CopyBoQ, CopyTechDoc)
            estimate.CommitTransaction()
            frmestimate.SaveEstimate()
            ' The new current version starts at FreezeDate, carries the opening comment and
            ' belongs to the current Windows user, both in the file and in frmestimate's fields.
            estimate.SetInformation("CreationDate", FreezeDate.ToOADate, "", , True)
            estimate.SetInformation("CreationComment", isValue:=OpenComment, TransactionHasBegun:=True)
            estimate.SetInformation("ValidUser", isValue:=Environment.UserName, TransactionHasBegun:=True)
            frmestimate.CreationDate = FreezeDate
            frmestimate.CreationComment = OpenComment
            frmestimate.ValidUser = Environment.UserName
            estimate.WriteGlobalVariable("SYS_Date_Of_Current_Version", Estimate.EGlobalVarType.type_date, FreezeDate, Estimate.EGlobalVarAccess.Writing, False)
            frmestimate.ComputeAll()
            frmestimate.EstimateCalc.WriteProjectData(AlroNia.EstimateCalculation.CodePoint.FillEstDataFromPM, False)
            ' Reloads the grid so LatestVersion includes the version just closed before the main
            ' window's version button is labelled with LatestVersion + 1.
            LoadGrid()
            If Mainform IsNot Nothing Then Mainform.UpdateBtnVersion(Common.GetColumnAsLetters(LatestVersion + 1), LatestProgress, False)
            If FireEvents Then
                If Type = 0 Then
                    frmestimate.FireUserEvent("On_After_Push_Version")
                ElseIf Type = 1 Then
                    If e Then
                        frmestimate.FireUserEvent("On_After_Push_Progress")
                    Else
                        frmestimate.FireUserEvent("On_After_Push_Estimate")
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            estimate.RollbackTransaction()
            MyError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Pushes a new version with events enabled, then reindexes and reports the result.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click

        ' Read before the push so the message matches the state the user started from.
        Dim Frozen As Boolean = estimate.VersionFrozen
        Dim FreezeDate As Date = Nothing

        If CreateNewVersion(FreezeDate, 0,,,,,, True) Then
            frmestimate.Reindex()
            If Frozen Then
                ' LoadGrid has already run, so LatestVersion + 1 is the new current version; when
                ' not frozen, LatestVersion is also shown as the version just closed.
                MsgBox(String.Format(My.Resources.Resources.ANewVersionWasCreated1, Common.GetColumnAsLetters(LatestVersion + 1)), MsgBoxStyle.Information, My.Resources.Resources.General_Information)
            Else
                MsgBox(String.Format(My.Resources.Resources.ANewVersionWasCreated, Common.GetColumnAsLetters(LatestVersion), vbCrLf, Common.GetColumnAsLetters(LatestVersion + 1)), MsgBoxStyle.Information, My.Resources.Resources.General_Information)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as btnNew_Click but pushes a progress statement (Type 1).
    ''' </summary>
    Private Sub btnNewProgress_Click(sender As Object, e As EventArgs) Handles btnNewProgress.Click

        Dim Frozen As Boolean = estimate.VersionFrozen
        Dim FreezeDate As Date = Nothing

        If CreateNewVersion(FreezeDate, 1,,,,,, True) Then
            frmestimate.Reindex()
            If Frozen Then
                MsgBox(String.Format(My.Resources.Resources.ANewVersionWasCreated1, Common.GetColumnAsLetters(LatestVersion + 1)), MsgBoxStyle.Information, My.Resources.Resources.General_Information)
            Else
                MsgBox(String.Format(My.Resources.Resources.ANewVersionWasCreated, Common.GetColumnAsLetters(LatestVersion), vbCrLf, Common.GetColumnAsLetters(LatestVersion + 1)), MsgBoxStyle.Information, My.Resources.Resources.General_Information)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Makes the selected historical row the new current version: it pushes a plain version, copies
    ''' the selected progress statement over the current one, and then requires the estimate window
    ''' to close.
    ''' </summary>
    Private Sub btnMakeCurrent_Click(sender As Object, e As EventArgs) Handles btnMakeCurrent.Click
        Dim ProgressStatementNumber As Integer
        Dim ProgressName As String
        Dim FreezeDate As Date

        If LatestVersion >= 250 Then
            MsgBox(My.Resources.Resources.Only250VersionsCanBeCreated, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Return
        End If
        ' Reads the hidden progress statement number and the label of the selected row; the
        ' selection handler enables this button only on rows that have a visible row below them.
        ProgressStatementNumber = CInt(Values.Item(MyWorkbookView1.ActiveCell.Row, 7).Number)
        ProgressName = Values.Item(MyWorkbookView1.ActiveCell.Row, 0).Text
        If Not estimate.VersionFrozen Then
            If MsgBox(String.Format(My.Resources.Resources.ThisWillMakeNewCurrentVersion1, ProgressName), MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, My.Resources.Resources.General_Confirmation, MsgBoxResult.Ok) = MsgBoxResult.Cancel Then
                Return
            End If
        ElseIf MsgBox(String.Format(My.Resources.Resources.ThisWillMakeNewCurrentVersion2, ProgressName), MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, My.Resources.Resources.General_Confirmation, MsgBoxResult.Ok) = MsgBoxResult.Cancel Then
            Return
        End If
        ' Called without FromUserAPI, so the usual confirmation and comment dialog appear;
        ' FreezeDate comes back from the push and is reused below.
        If CreateNewVersion(FreezeDate, 0) Then
            estimate.CopyProgressStatement(ProgressStatementNumber)
            ' The copied data replaces the current version's content, so cached global variables
            ' are dropped and the estimate is marked unfrozen and flagged for reindexing and
            ' recording.
            estimate.InvalidateGlobalVariables()
            estimate.GlobalVarsChanged()
            estimate.WriteGlobalVariable("SYS_Date_Of_Current_Version", Estimate.EGlobalVarType.type_date, FreezeDate, Estimate.EGlobalVarAccess.Writing, False)
            estimate.WriteGlobalVariable("SYS_Version_Frozen", Estimate.EGlobalVarType.type_integer, 0, Estimate.EGlobalVarAccess.Writing, False)
            estimate.VersionFrozen = False
            estimate.MustReindex = True
            estimate.mustrecord = True
            ' The estimate is closed so it reloads from the copied data.
            MsgBox(My.Resources.Resources.EstimateNeedsToBeClosed, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            frmestimate.Close()
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Removes the latest stored version, either plainly (DELETE) or after copying it back as the
    ''' current version (DELETEANDRESTORE). The kind of row removed (1 estimate, 2 progress, 3 plain
    ''' version) chooses which before and after events fire.
    ''' </summary>
    Private Sub btnRemove_Click(sender As System.Object, e As System.EventArgs) Handles btnRemove.Click
        Dim version As String
        Dim CellText As String
        Dim SQLiteCommand As SQLiteCommand
        Dim action As String
        Dim y As Integer
        Dim Data As DataTable
        Dim SQLiteDataAdapter As SQLiteDataAdapter
        Dim RestoredVersionCreationDate As DateTime
        Dim RemovedObject As Integer

        Try
            version = Common.GetColumnAsLetters(LatestVersion)


            action = ""
            ' ophalen van de revision die verwijderd moet worden
            Dim frm As frmDeleteVersionProgress = New frmDeleteVersionProgress(LatestVersion)
            frm.ShowDialog(Me)
            ' Any action other than the two known strings leaves without changes.
            If frm.Action = "DELETE" Then
                action = "DELETE"
            ElseIf frm.Action = "DELETEANDRESTORE" Then
                action = "DELETEANDRESTORE"
            Else
                frm.Dispose()
                Exit Sub
            End If
            frm.Dispose()

            ' Finds the latest version's row by comparing the start of the label with the version
            ' letters; the five padding spaces keep Left from returning a shorter string than the
            ' letters.
            For y = 1 To MyWorkbookView1.ActiveWorksheet.UsedRange.RowCount - 1
                CellText = MyWorkbookView1.ActiveWorksheet.Cells(y, 0).Text.Trim
                If Strings.Left(CellText & Space(5), Len(version.Trim)) = version.Trim Then
                    If CellText.Contains("(Est)") Then
                        RemovedObject = 1
                        If action = "DELETEANDRESTORE" Then
                            ' For (Est) and (Prog) rows, a True result from FireUserEvent reaches
                            ' Exit Sub and cancels; False leaves the loop and goes on to removal.
                            If Not frmestimate.FireUserEvent("On_Before_DeleteRestore_Estimate") Then Exit For
                        Else
                            If Not frmestimate.FireUserEvent("On_Before_Delete_Estimate") Then Exit For
                        End If
                        Exit Sub
                    ElseIf CellText.Contains("(Prog)") Then
                        RemovedObject = 2
                        If action = "DELETEANDRESTORE" Then
                            If Not frmestimate.FireUserEvent("On_Before_DeleteRestore_Progress") Then Exit For
                        Else
                            If Not frmestimate.FireUserEvent("On_Before_Delete_Progress") Then Exit For
                        End If
                        Exit Sub
                    Else
                        ' A matching row without a suffix is a plain version; leaving the loop
                        ' keeps RemovedObject at 0.
                        Exit For
                    End If
                End If
            Next y
            ' A plain version, or no matching row at all, is treated as object 3, and here a True
            ' result cancels.
            If RemovedObject = 0 Then
                RemovedObject = 3
                If action = "DELETEANDRESTORE" Then
                    If frmestimate.FireUserEvent("On_Before_DeleteRestore_Version") Then Exit Sub
                Else
                    If frmestimate.FireUserEvent("On_Before_Delete_Version") Then Exit Sub
                End If
            End If
            frmestimate.LeaveTab()
            estimate.BeginTransaction("frmVersions2")
            If action = "DELETE" Then
                estimate.RemoveLatestVersion()
            Else
                ' The restore reads the Versions record whose ProgressStatement equals
                ' LatestVersion + 1 and copies its creation date, comment and validator into the
                ' current version, but only if exactly one record matches.
                SQLiteCommand = New SQLiteCommand("Select CreationDate,Comment2,ValidationName From Versions Where ProgressStatement = " & LatestVersion + 1, estimate.EstimateConnection)
                SQLiteDataAdapter = New SQLiteDataAdapter(SQLiteCommand)
                Data = New DataTable
                SQLiteDataAdapter.Fill(Data)
                If Data.Rows.Count = 1 Then
                    RestoredVersionCreationDate = Common.DateTimeFromJulianDay(CDbl(Data.Rows(0)("CreationDate")))
                    frmestimate.CreationDate = RestoredVersionCreationDate
                    frmestimate.CreationComment = CStr(Data.Rows(0)("Comment2"))
                    frmestimate.ValidUser = CStr(Data.Rows(0)("ValidationName"))
                    estimate.SetInformation("CreationDate", RestoredVersionCreationDate.ToOADate, "",, True)
                    estimate.SetInformation("CreationComment", isValue:=CStr(Data.Rows(0)("Comment2")), TransactionHasBegun:=True)
                    estimate.SetInformation("ValidUser", isValue:=CStr(Data.Rows(0)("ValidationName")), TransactionHasBegun:=True)
                End If
                ' Copies that stored progress statement back, unfreezes the estimate and then
                ' deletes the stored record, all inside the transaction opened above.
                estimate.CopyProgressStatement(LatestVersion + 1, 0, False, False)
                estimate.InvalidateGlobalVariables()
                estimate.GlobalVarsChanged()
                estimate.WriteGlobalVariable("SYS_Version_Frozen", Estimate.EGlobalVarType.type_integer, 0, Estimate.EGlobalVarAccess.Writing, False)
                estimate.VersionFrozen = False
                estimate.RemoveLatestVersion()
                estimate.mustrecord = True
            End If
            estimate.CommitTransaction()
            ' Reloads the grid so LatestVersion and LatestProgress drop the removed record before
            ' the main window's button is updated.
            LoadGrid()
            If Mainform IsNot Nothing Then Mainform.UpdateBtnVersion(Common.GetColumnAsLetters(LatestVersion + 1), LatestProgress, False)
            Call frmestimate.ReIndexAll()
            ' VACUUM runs after the commit, since SQLite does not allow it inside a transaction;
            ' it reclaims the space freed by the removal.
            SQLiteCommand = New SQLiteCommand("VACUUM", estimate.EstimateConnection)
            SQLiteCommand.ExecuteNonQuery()
            SQLiteCommand.Dispose()
            If action = "DELETEANDRESTORE" Then
                If RemovedObject = 1 Then
                    frmestimate.FireUserEvent("On_After_DeleteRestore_Estimate")
                ElseIf RemovedObject = 2 Then
                    frmestimate.FireUserEvent("On_After_DeleteRestore_Progress")
                Else
                    frmestimate.FireUserEvent("On_After_DeleteRestore_Version")
                End If
            Else
                If RemovedObject = 1 Then
                    frmestimate.FireUserEvent("On_After_Delete_Estimate")
                ElseIf RemovedObject = 2 Then
                    frmestimate.FireUserEvent("On_After_Delete_Progress")
                Else
                    frmestimate.FireUserEvent("On_After_Delete_Version")
                End If
            End If
            If action = "DELETE" Then
                MsgBox(My.Resources.Resources.LatestVersionRemoved, MsgBoxStyle.Information, My.Resources.Resources.General_Information)
            Else
                ' A restore replaced the current data, so the estimate window must close; a plain
                ' delete only reports success.
                MsgBox(My.Resources.Resources.EstimateNeedsToBeClosed, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                frmestimate.Close()
                Me.Close()
            End If
        Catch ex As Exception
            estimate.RollbackTransaction()
            MyError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the selected historical version by loading the estimate at that row's progress
    ''' statement number; the last row and rows with number 0 are ignored.
    ''' </summary>
    Private Sub btnShow_Click(sender As Object, e As EventArgs) Handles btnShow.Click
        Dim ProgressStatementNumber As Integer

        If Not wsheet.Cells(MyWorkbookView1.ActiveCell.Row + 1, 0).EntireRow.Hidden Then
            ProgressStatementNumber = CInt(Values.Item(MyWorkbookView1.ActiveCell.Row, 7).Number)
            If ProgressStatementNumber > 0 Then
                ' Unsaved changes are stored first, because the estimate is reopened from the file
                ' on disk; declining or a failed save cancels.
                If estimate.MustBeSaved Then
                    If MsgBox(My.Resources.Resources.EstimateMustBeSavedForDisplay, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                        Exit Sub
                    Else
                        frmestimate.StoreBlobs()
                        If Not frmestimate.SaveEstimate Then
                            Exit Sub
                        End If
                    End If
                End If
                frmestimate.EstimateHandler.OpenEstimate(estimate.FullPathOnDisk, estimate, ProgressStatementNumber)
                Me.Close()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Keeps whole rows selected and sets the buttons for the selected row. The static flag blocks
    ''' re-entry, because SetSelection raises this event again.
    ''' </summary>
    Private Sub MyWorkbookView1_RangeSelectionChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles MyWorkbookView1.RangeSelectionChanged
        Static bInSub As Boolean

        If bInSub Then Return
        bInSub = True
        If wsheet IsNot Nothing Then
            wsheet.WindowInfo.SetSelection(wsheet.Cells(MyWorkbookView1.ActiveCell.Row, 0).EntireRow, wsheet.Cells(MyWorkbookView1.ActiveCell.Row, 5), 0)
            'Use RangeSelectionChanged as an indicator of current selection
            btnShow.Enabled = Not wsheet.Cells(MyWorkbookView1.ActiveCell.Row + 1, 0).EntireRow.Hidden
            btnMakeCurrent.Enabled = frmestimate.clUserProfile.Versions AndAlso Not wsheet.Cells(MyWorkbookView1.ActiveCell.Row + 1, 0).EntireRow.Hidden
            ' Removal is offered on either of the last two visible rows: the latest stored version
            ' and, when unfrozen, the current row after it.
            btnRemove.Enabled = frmestimate.clUserProfile.Versions AndAlso Not estimate.VersionFrozen AndAlso LatestVersion >= 0 AndAlso MyWorkbookView1.ActiveCell.Row > 0 AndAlso (wsheet.Cells(MyWorkbookView1.ActiveCell.Row + 1, 0).EntireRow.Hidden OrElse wsheet.Cells(MyWorkbookView1.ActiveCell.Row + 2, 0).EntireRow.Hidden)
        End If
        bInSub = False
    End Sub

#End Region

#Region "Public functions"
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns False only when the estimate has a project id other than -1 and the API reports
    ''' NotInDomain; unlinked estimates pass.
    ''' </summary>
    Private Function IsConnectiontoPMPossible() As Boolean
        Dim ProjectId As Integer
        Dim ProjectName As String = ""
        Dim ComputerName As String = ""

        ' GetProjectInfo fills the three variables through its by-reference parameters.
        estimate.GetProjectInfo(ProjectId, ProjectName, ComputerName)
        If ProjectId <> -1 Then
            ' estimate of pm-project, controle of connectie naar pm-project verzekerd is
            If estimate.MyAPI.NotInDomain Then
                MsgBox(My.Resources.Resources.SynchroWithPMNotPossbile, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Freezes the current version: sets the frozen flag, runs a full reindex, stores a Type 2
    ''' record holding the closing comment, and makes the flag read-only. Every failure before the
    ''' record is written sets the flag back to 0 and returns False.
    ''' </summary>
    Public Function FreezeVersion(Optional FromUserAPI As Boolean = False, Optional CloseComment As String = "", Optional FireEvents As Boolean = False) As Boolean
        Dim Result As DialogResult
        Dim FreezeDate As Date
        Dim GlobalVariablesInError As List(Of String)

        'Freeze version = Reindex estimate to calculate current progress statement
        If Not IsConnectiontoPMPossible() Then Return False
        If estimate.OverheadHasErrors() Then
            MsgBox(My.Resources.Resources.OverheadHasErrors, MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
            Return False
        End If
        FreezeDate = Now

        If Not FromUserAPI Then
            If MsgBox(String.Format(My.Resources.Resources.FreezeCurrentVersion, vbCrLf), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                Return False
            End If
            ' Dialog mode 2 asks only for a closing comment, labelled with the letters of the
            ' version being frozen.
            Dim EnterTextVersion As frmEnterTextVersion = New frmEnterTextVersion(My.Resources.Resources.Frozen & " " & Common.GetColumnAsLetters(LatestVersion + 1), "", 2, estimate)
            Result = EnterTextVersion.ShowDialog()
            CloseComment = EnterTextVersion.CloseComment
            EnterTextVersion.Dispose()
            If Result = System.Windows.Forms.DialogResult.Cancel Then Return False
        End If
        If FireEvents Then If frmestimate.FireUserEvent("On_Before_Freeze") Then Return False
        ' The flag is written before ReIndexAll, so the reindex runs with the estimate already
        ' marked frozen.
        estimate.WriteGlobalVariable("SYS_Version_Frozen", Estimate.EGlobalVarType.type_integer, 1, Estimate.EGlobalVarAccess.Writing, False)
        GlobalVariablesInError = New List(Of String)
        ' Codes 1 to 3 abort as in CreateNewVersion; 0 and any other value continue.
        Select Case frmestimate.ReIndexAll(True, GlobalVariablesInError)
            Case 1
                MsgBox(My.Resources.Resources.SynchroWithPMNotPossbile, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                estimate.WriteGlobalVariable("SYS_Version_Frozen", Estimate.EGlobalVarType.type_integer, 0, Estimate.EGlobalVarAccess.Writing, False)
                Return False
            Case 2
                MsgBox(My.Resources.Resources.CalculationProblemsOnFreeze, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                estimate.WriteGlobalVariable("SYS_Version_Frozen", Estimate.EGlobalVarType.type_integer, 0, Estimate.EGlobalVarAccess.Writing, False)
                Return False
            Case 3
                Dim str As String = My.Resources.Resources.GlobalVariablesInError
                For Each item As String In GlobalVariablesInError
                    str = str & vbCrLf & "-" & item
                Next
                MsgBox(str, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                estimate.WriteGlobalVariable("SYS_Version_Frozen", Estimate.EGlobalVarType.type_integer, 0, Estimate.EGlobalVarAccess.Writing, False)
                Return False
        End Select

        If Not frmestimate.StoreBlobs() Then
            estimate.WriteGlobalVariable("SYS_Version_Frozen", Estimate.EGlobalVarType.type_integer, 0, Estimate.EGlobalVarAccess.Writing, False)
            Return False
        End If
        estimate.StoreBlobs(True, True, True)
        'no need to change version document to current
        estimate.CreateNewProgressStatement(2, CloseComment, frmestimate.CreationDate, frmestimate.CreationComment, Environment.UserName, FreezeDate)
        estimate.CommitTransaction()
        ' Rewrites the flag with read-only access once the frozen record is committed.
        estimate.WriteGlobalVariable("SYS_Version_Frozen", Estimate.EGlobalVarType.type_integer, 1, Estimate.EGlobalVarAccess.ReadOnly, False)
        estimate.VersionFrozen = True
        frmestimate.SaveEstimate()
        ' With the estimate frozen, LoadGrid adds no current row, so LatestVersion is the frozen
        ' version itself and labels the main window's button and the message directly, without +
        ' 1.
        LoadGrid()
        If Mainform IsNot Nothing Then Mainform.UpdateBtnVersion(Common.GetColumnAsLetters(LatestVersion), LatestProgress, True)
        If Not FromUserAPI Then MsgBox(String.Format(My.Resources.Resources.ANewVersionWasCreated2, Common.GetColumnAsLetters(LatestVersion)), MsgBoxStyle.Information, My.Resources.Resources.General_Information)
        frmestimate.Reindex()
        If FireEvents Then frmestimate.FireUserEvent("On_After_Freeze")
        Return True
    End Function
    Private Sub btnFreeze_Click(sender As Object, e As EventArgs) Handles btnFreeze.Click
        ' Freezes from the button with the dialogs shown and user events enabled.
        Call Me.FreezeVersion(,, True)
    End Sub

    Private Sub btnInfo_MouseHover(sender As Object, e As EventArgs) Handles btnInfo.MouseHover
        Dim point As Point

        ' Places the help label so its right edge sits 3 pixels left of the button and its bottom
        ' edge lines up with the button's top.
        point.X = btnInfo.Location.X - lblText.Width - 3
        point.Y = btnInfo.Location.Y - lblText.Height
        lblText.Location = point
        lblText.Visible = True
    End Sub

    Private Sub btnInfo_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo.MouseLeave
        lblText.Visible = False
    End Sub
#End Region

    Private Sub frmVersions_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ResizeColumn()
    End Sub

    ''' <summary>
    ''' Sets the seven visible column widths from the view width. The weights are 4, 4, 8, 8, 10, 10
    ''' and 7 fifty-firsts and add up to 1; they are applied to width / (8.6 - frac), where frac =
    ''' log10(width) - 2.6, floored at 0. Example: width 1000 gives frac 0.4 and 1000 / 8.2 ≈
    ''' 121.95, so column 4 gets about 23.9; below about 398 the divisor stays 8.6.
    ''' </summary>
    Private Sub ResizeColumn()
        Dim ColPercentage() As Double
        Dim frac As Double
        Dim i As Integer

        ' Resize can fire before the workbook is opened, when there is no sheet to size.
        If MyWorkbookView1.ActiveWorksheet Is Nothing Then Return

        frac = Math.Log10(CDbl(MyWorkbookView1.Width)) - 2.6
        frac = If(frac < 0, 0, frac)

        frac = MyWorkbookView1.Width / (8.6 - frac)
        ReDim ColPercentage(6)
        ColPercentage(0) = 0.078431373
        ColPercentage(1) = 0.078431373
        ColPercentage(2) = 0.156862745
        ColPercentage(3) = 0.156862745
        ColPercentage(4) = 0.196078431
        ColPercentage(5) = 0.196078431
        ColPercentage(6) = 0.137254902
        ' The view lock is held while the widths change, and released after the last column.
        MyWorkbookView1.GetLock()
        For i = 0 To 6
            MyWorkbookView1.ActiveWorksheet.Cells(0, i).ColumnWidth = frac * ColPercentage(i)
        Next
        MyWorkbookView1.ReleaseLock()
    End Sub
    ''' <summary>
    ''' Opens the Versions help topic and marks the request handled so it does not reach the parent.
    ''' </summary>
    Private Sub frmVersion_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        clHelp.GetHelp(Me, "Versions")
        hlpevent.Handled = True
    End Sub
End Class
End Namespace
