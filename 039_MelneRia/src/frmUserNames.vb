' Lists the owners registered directly under the estimate's user path in a spreadsheet grid, and
' saves the user's edits back to the UserNames table in a single transaction. On load, the
' UserNames rows whose name starts with the estimate's user path are read, and each direct child
' is written to a sheet row with a check box, dates, version, folder and hidden RowID. Edits,
' pastes, date clearing and row deletions change only the sheet and the RowsToDelete and
' ClearDates state until OK is pressed. OK then inserts new rows, updates renamed rows, cascades
' renames and deletions to child owners and BoQ task owners, and records renames in RenamedUsers.
' The sheet is unprotected only around each programmatic write and is protected again right after.
Imports Microsoft.VisualBasic.PowerPacks
Imports System.Data.SQLite
Imports LorsaTro.Common
Imports SpreadsheetGear
Imports System.Windows.Forms
Imports Dispatcher

Public Class frmUserNames
    Private estimate As QDAPI.Estimate

    ''' <summary>
    ''' Read-only display mode, set only by the constructor: on load it shows the delete and
    ''' clear-date buttons and hides the option check boxes.
    ''' </summary>
    Public ReadOnly ViewOnly As Boolean
    ''' <summary>
    ''' Option flags passed in by the caller, shown in the check boxes on load and overwritten from
    ''' them after a successful OK, so the caller can read them back after the form closes.
    ''' </summary>
    Public IDOwner As Boolean
    Public mergeID As Boolean
    Public MergingDate As Boolean
    Public MergingVersion As Boolean
    Public SourceFile As Boolean
    ''' <summary>
    ''' Values is the same worksheet seen through the low-level IValues interface; a cell with no
    ''' content comes back as Nothing, which the code uses to tell new rows from stored ones.
    ''' </summary>
    Private wsheet As IWorksheet
    Private Values As SpreadsheetGear.Advanced.Cells.IValues
    Private dt As DataTable
    Private transparencyList As New List(Of String)
    ''' <summary>
    ''' Characters rejected in an owner name on OK; a name containing any of them is reported and
    ''' left unsaved.
    ''' </summary>
    Private IllegalChars As String = "\/:*?""<>|"
    Private LastPath As String = ""
    Friend Settings As QDAPI.QDVSettingsMain
    ''' <summary>
    ''' RowIDs queued for deletion by the delete buttons or by clearing a stored owner's name;
    ''' nothing is deleted from the database until OK.
    ''' </summary>
    Private RowsToDelete As List(Of Long) = New List(Of Long)
    ''' <summary>
    ''' Set by the clear-date button; on OK it makes the update also reset the merge dates and
    ''' version and delete the merge free columns for the whole progress statement.
    ''' </summary>
    Private ClearDates As Boolean = False
    Public UpdateWBSNeeded As Boolean = False
    ''' <summary>
    ''' Stays False until the load has filled the sheet, so the range-changed handler does not add
    ''' check boxes while rows are being written during load.
    ''' </summary>
    Private Loaded As Boolean = False
    ''' <summary>
    ''' Maps an owner's full stored name before a rename to the full name after it, both ending in a
    ''' backslash; filled by OK and restored to its earlier content if OK fails.
    ''' </summary>
    Private _RenamedUsers As IDictionary(Of String, String) = New Dictionary(Of String, String)

    ''' <summary>
    ''' Zero-based sheet column indexes; row 0 holds the headers and data starts at row 1. RowID and
    ''' OwnerChecked are hidden, and OwnerChecked (column H) is the cell linked to the row's check
    ''' box in column 0.
    ''' </summary>
    Public Enum ColumnNames
        ProtectedOwner = 0
        OwnerName = 1
        LastIssued = 2
        LastMerged = 3
        Version = 4
        OwnerPath = 5
        RowID = 6
        OwnerChecked = 7
    End Enum

    ''' <summary>
    ''' The flags are stored before the components are built, and Init runs afterwards because it
    ''' needs the workbook view created by InitializeComponent.
    ''' </summary>
    Public Sub New(ByVal estimate As QDAPI.Estimate, ByVal ViewOnly As Boolean, ByVal IDOwner As Boolean, ByVal mergeID As Boolean, ByVal MergingDate As Boolean, ByVal SourceFile As Boolean, ByVal MergingVersion As Boolean)
        Me.estimate = estimate
        Me.ViewOnly = ViewOnly
        Me.IDOwner = IDOwner
        Me.mergeID = mergeID
        Me.MergingDate = MergingDate
        Me.MergingVersion = MergingVersion
        Me.SourceFile = SourceFile

        InitializeComponent()

        Init()
    End Sub

    ''' <summary>
    ''' Loads the sheet layout from the workbook file in the application folder, after closing any
    ''' open workbook, so every opening starts from the same empty template.
    ''' </summary>
    Private Sub Init()
        MyWorkbookView1.BackgroundCalculation = False
        MyWorkbookView1.ActiveWorkbookSet.Workbooks.Close()
        MyWorkbookView1.ActiveWorkbookSet.Workbooks.Open(CommonUtility.ApplicationStartupPath() & "\frmUserNames.xlsx")
        MyWorkbookView1.ContextMenuStrip = ContextMenuStrip1
        wsheet = MyWorkbookView1.ActiveWorksheet
        Values = wsheet

        Settings = estimate.MyAPI.QDVModuleSettings

        ' A saved size of -1 means none was stored, so the designer size is kept; the bounds are
        ' then constrained to the screen in case the saved size does not fit.
        Width = If(Settings.UserNamesWidth <> -1, Settings.UserNamesWidth, Width)
        Height = If(Settings.UserNamesHeight <> -1, Settings.UserNamesHeight, Height)

        Bounds = CommonUtility.ConstrainToScreen(Bounds)

        Localize()
    End Sub

    Private Sub frmUserNames_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Stores the final size in the module settings so the next opening restores it in Init.
        Settings.UserNamesWidth = Width
        Settings.UserNamesHeight = Height
    End Sub

    Private Sub frmUserNames_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ResizeColumn()

        wsheet.Unprotect("")
        ' Unhides every data row below the header, in case the template has hidden rows.
        wsheet.Cells(1, ColumnNames.ProtectedOwner, wsheet.UsedRange.RowCount - 1, ColumnNames.ProtectedOwner).EntireRow.Hidden = False

        If ViewOnly Then
            ' The extra view height is added only when called as a real Load event; a call with a
            ' Nothing sender skips it.
            If sender IsNot Nothing Then
                MyWorkbookView1.Height += 97
            End If
            btnDelete.Visible = True
            btnDeleteAll.Visible = True
            btnClearDate.Visible = True
            ChkMergeID.Visible = False
            ChkMergingDate.Visible = False
            ChkMergingVersion.Visible = False
            ChkOwner.Visible = False
            ChkSourceFile.Visible = False
            btnInfo.Visible = False
            Label1.Visible = False
        End If


        ChkOwner.Checked = IDOwner
        ChkMergeID.Checked = mergeID
        ChkMergingDate.Checked = MergingDate
        ChkMergingVersion.Checked = MergingVersion
        ChkSourceFile.Checked = SourceFile

        ' Selects every stored name that starts with the user path, excluding the user path row
        ' itself. LikePrefix escapes the LIKE wildcards with "!", and the trailing "%" makes this
        ' a prefix match. The ordering makes rows appear sorted by name.
        Dim cmd As New SQLiteCommand("Select * from UserNames Where UserName like '" & LikePrefix(estimate.UserPath) & "%' ESCAPE '!'" & " AND Username <> '" & estimate.UserPath.Replace("'", "''") & "'" & " ORDER BY UserName", estimate.EstimateConnection)
        Dim da As New SQLiteDataAdapter(cmd)
        dt = New DataTable

        da.Fill(dt)
        da.Dispose()
        cmd.Dispose()
        ' OwnEdit makes the view raise MyEndEdit for typed entries, which
        ' MyWorkbookView1_MyEndEdit writes into the protected sheet.
        Dim myView As New MyWorkbookView.ViewBehavior With _
                {
                    .OwnEdit = True
                }
        MyWorkbookView1.SetBehavior(myView)

        Dim CurrentRowInSheet As Integer = 0
        For indexRow As Integer = 0 To dt.Rows.Count - 1
            Dim row As DataRow = dt.Rows(indexRow)
            ' Strips the user path and the trailing backslash. For example, with user path "P\",
            ' the name "P\Ann\" gives "Ann", while "P\Ann\Bob\" gives "Ann\Bob", which holds a
            ' backslash and is skipped below, so only direct children get a sheet row.
            Dim ShortName = row("UserName").ToString().Substring(estimate.UserPath.Length).TrimEnd("\"c)
            Dim OwnerFolder = row("UserPath").ToString()
            ' Protected is compared with 1, so any other stored value leaves the check box
            ' unchecked.
            Dim OwnerChecked = If(row("Protected") = 1, True, False)

            If Not ShortName.Contains("\") Then
                CurrentRowInSheet += 1
                ApplyCheckBox(CurrentRowInSheet, OwnerChecked)

                Values.SetText(CurrentRowInSheet, ColumnNames.OwnerName, ShortName)
                ' Stored dates are Julian day numbers; only dates after 1900 are written as OLE
                ' automation dates, so a placeholder date leaves the cell empty.
                Dim SharedDate = QDAPI.Common.DateTimeFromJulianDay(row("LastShared"), 0).ToLocalTime()
                If SharedDate.Year > 1900 Then
                    Values.SetNumber(CurrentRowInSheet, ColumnNames.LastIssued, SharedDate.ToOADate)
                End If
                Dim MergedDate = QDAPI.Common.DateTimeFromJulianDay(row("LastMerged"), 0).ToLocalTime()
                If MergedDate.Year > 1900 Then
                    Values.SetNumber(CurrentRowInSheet, ColumnNames.LastMerged, MergedDate.ToOADate)
                End If
                Dim VersionText = row("MergingVersion").ToString()
                Values.SetText(CurrentRowInSheet, ColumnNames.Version, VersionText)
                Values.SetText(CurrentRowInSheet, ColumnNames.OwnerPath, OwnerFolder)
                ' The hidden RowID marks the sheet row as coming from the database; OK uses it to
                ' update instead of insert.
                Values.SetNumber(CurrentRowInSheet, ColumnNames.RowID, row("RowID"))
            End If
        Next
        ' Limits the visible area to columns A to F, which keeps the hidden RowID and OwnerChecked
        ' columns out of view.
        MyWorkbookView1.DisplayReference = "Sheet1!$A$1:$F$256"
        Loaded = True
        wsheet.Protect("")
    End Sub

    ''' <summary>
    ''' Applies every sheet change in one transaction: rows with a RowID are updated, or queued for
    ''' deletion when their name is empty; rows without one are inserted; then queued deletions run
    ''' with their cascades. Any exception rolls everything back. A call with a Nothing sender saves
    ''' without closing the form.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim i As Integer
        Dim cmd As SQLiteCommand
        Dim cmdDelete As SQLiteCommand
        Dim cmdUpdate As SQLiteCommand
        ' Snapshot of the renames made before this attempt, restored in the Catch block so a
        ' rolled-back attempt leaves no renames behind.
        Dim RenamedBefore As New Dictionary(Of String, String)(_RenamedUsers)
        Try
            estimate.BeginTransaction("frmUserNames1", False)

            ' The UpperUserName column may be missing from the table, so both the insert and the
            ' update set it only when it exists, always as Upper of the new name.
            Dim HasUpperUserName = estimate.GetAllColumnsFromTable("Usernames", False).Contains("UpperUserName")

            cmd = New SQLiteCommand("INSERT INTO UserNames (UserName, UserPath, Protected) Values(@UserName,@UserPath, @Protected)", estimate.EstimateConnection)
            If HasUpperUserName Then
                cmd.CommandText = "INSERT INTO UserNames (UserName, UserPath, Protected, UpperUserName) Values(@UserName,@UserPath, @Protected, Upper(@UserName))"
            End If

            QDAPI.Common.AddParameter2Cmd(cmd, "@UserName", DbType.String, 80, "")
            QDAPI.Common.AddParameter2Cmd(cmd, "@UserPath", DbType.String, 80, "")
            QDAPI.Common.AddParameter2Cmd(cmd, "@Protected", DbType.Int32, 4, 0)

            cmdDelete = New SQLiteCommand("Delete From UserNames Where RowID = @RowID", estimate.EstimateConnection)
            QDAPI.Common.AddParameter2Cmd(cmdDelete, "@RowID", DbType.Int64, 8, 0)

            cmdUpdate = New SQLiteCommand("", estimate.EstimateConnection)
            Dim UpdateUpperUsername As String = ""
            If HasUpperUserName Then
                UpdateUpperUsername = ", UpperUserName = Upper(@UserName)"
            End If

            If ClearDates Then
                Dim cmdUpdate1 As New SQLiteCommand("", estimate.EstimateConnection)
                ' Clearing dates deletes the source file, merging date and merging version
                ' free-column data of every BoQ item in the current progress statement, not only
                ' those of the listed owners.
                cmdUpdate1.CommandText = "Delete From DataBoqFreeCols Where ColumnId = '_SourceFile' And IdInBoq IN (Select RowID from BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & ")"
                cmdUpdate1.ExecuteNonQuery()
                cmdUpdate1.CommandText = "Delete From DataBoqFreeCols Where ColumnId = '_MergingDate' And IdInBoq IN (Select RowID from BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & ")"
                cmdUpdate1.ExecuteNonQuery()
                cmdUpdate1.CommandText = "Delete From DataBoqFreeCols Where ColumnId = '_MergingVersion' And IdInBoq IN (Select RowID from BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & ")"
                cmdUpdate1.ExecuteNonQuery()
                cmdUpdate1.Dispose()

                ' With ClearDates, each updated row also gets its fixed LastMerged and LastShared
                ' value and takes MergingVersion from the sheet, which the clear-date button has
                ' emptied.
                cmdUpdate.CommandText = "Update UserNames Set UserName = @UserName, UserPath = @UserPath, Protected = @Protected, LastMerged = 2415020.5, LastShared = 2415020.5, MergingVersion = @MergingVersion" & UpdateUpperUsername & " Where RowID = @RowID"
                UpdateWBSNeeded = True
            Else
                cmdUpdate.CommandText = "Update UserNames Set UserName = @UserName, UserPath = @UserPath, Protected = @Protected" & UpdateUpperUsername & " Where RowID = @RowID"
            End If

            QDAPI.Common.AddParameter2Cmd(cmdUpdate, "@RowID", DbType.Int64, 8, 0)
            QDAPI.Common.AddParameter2Cmd(cmdUpdate, "@UserName", DbType.String, 80, "")
            QDAPI.Common.AddParameter2Cmd(cmdUpdate, "@UserPath", DbType.String, 80, "")
            QDAPI.Common.AddParameter2Cmd(cmdUpdate, "@Protected", DbType.Int32, 4, 0)
            QDAPI.Common.AddParameter2Cmd(cmdUpdate, "@MergingVersion", DbType.String, 8, "")

            ' Row 0 is the header, so data rows run from 1 to the last used row. If an exception
            ' occurs, i still holds the failing row, which the Catch block selects.
            For i = 1 To wsheet.UsedRange.RowCount - 1
                'New name: add row
                'If UserName is empty: delete row

                If Values(i, ColumnNames.RowID) IsNot Nothing Then
                    'UserName exists : update row
                    If Values(i, ColumnNames.OwnerName) Is Nothing OrElse Values(i, ColumnNames.OwnerName).Text = "" Then
                        ' Clearing the name of a stored owner counts as a delete request; the
                        ' RowID is queued once and handled after the loop.
                        If Not RowsToDelete.Contains(Values(i, ColumnNames.RowID).Number) Then
                            RowsToDelete.Add(Values(i, ColumnNames.RowID).Number)
                        End If

                    Else
                        If Values(i, ColumnNames.OwnerName).Text.IndexOfAny(IllegalChars.ToCharArray()) >= 0 Then
                            MsgBox(String.Format(My.Resources.TheUserWithNameHasNotBeenChanged, Values(i, ColumnNames.OwnerName).Text), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                            Continue For
                        End If


                        'Verify if value exists in DB
                        Dim cmd5 As SQLiteCommand
                        ' Reads the stored full name before the update overwrites it; this old
                        ' name is the root used to find the children and task owners to rewrite.
                        cmd5 = New SQLiteCommand("Select UserName from Usernames Where RowID = " & Values(i, ColumnNames.RowID).Number, estimate.EstimateConnection)
                        Dim UpdateScopeRoot As String = cmd5.ExecuteScalar()

                        Dim da As SQLiteDataAdapter
                        da = New SQLiteDataAdapter(cmd5)
                        Dim dt As DataTable
                        dt = New DataTable

                        'Delete children
                        If UpdateScopeRoot IsNot Nothing AndAlso UpdateScopeRoot <> "" AndAlso UpdateScopeRoot <> estimate.UserPath & Values(i, ColumnNames.OwnerName).Text & "\" Then
                            'Cancel all WorkFlow tasks affected by merge
                            cmd5.CommandText = "Update BoQ Set BOQTheTaskOwner = '" & (estimate.UserPath & Values(i, ColumnNames.OwnerName).Text).Replace("'", "''") & "\" & "' Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BOQTheTaskOwner Like '" & LikePrefix(UpdateScopeRoot) & "' ESCAPE '!'"
                            If cmd5.ExecuteNonQuery > 0 Then
                                UpdateWBSNeeded = True
                            End If

                            cmd5.CommandText = "Select RowID, BOQTheTaskOwner From BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BOQTheTaskOwner Like '" & LikePrefix(UpdateScopeRoot) & "%' ESCAPE '!'"
                            da.Fill(dt)
                            For Each r1 As DataRow In dt.Rows
                                Dim rid As Long = r1.Item(0)
                                Dim owner As String = r1.Item(1).ToString
                                ' For example, old root "P\Ann\" renamed to "Eve": owner
                                ' "P\Ann\Bob\" becomes "P\Eve\" & "Bob\" = "P\Eve\Bob\".
                                Dim NewOwner As String = estimate.UserPath & Values(i, ColumnNames.OwnerName).Text & "\" & owner.Substring(UpdateScopeRoot.Length)
                                cmd5.CommandText = "Update BoQ Set BoQTheTaskOwner = '" & NewOwner.Replace("'", "''") & "' Where RowID = " & rid
                                cmd5.ExecuteNonQuery()
                                UpdateWBSNeeded = True
                            Next


                        End If

                        cmdUpdate.Parameters("@RowID").Value = Values(i, ColumnNames.RowID).Number
                        ' Stored names are always the user path plus the short name plus a
                        ' trailing backslash, matching the form stripped on load.
                        cmdUpdate.Parameters("@UserName").Value = estimate.UserPath & (Values(i, ColumnNames.OwnerName).Text & "\")
                        cmdUpdate.Parameters("@UserPath").Value = If(Values(i, ColumnNames.OwnerPath) IsNot Nothing, Values(i, ColumnNames.OwnerPath).Text, "")
                        ' The check box writes TRUE or FALSE into the hidden OwnerChecked cell;
                        ' that value is stored as 1 or 0.
                        cmdUpdate.Parameters("@Protected").Value = If(Values(i, ColumnNames.OwnerChecked).Logical = True, 1, 0)
                        cmdUpdate.Parameters("@MergingVersion").Value = If(Values(i, ColumnNames.Version) IsNot Nothing, Values(i, ColumnNames.Version).Text, "")
                        cmdUpdate.ExecuteNonQuery()
                        Dim NewName = estimate.UserPath & (Values(i, ColumnNames.OwnerName).Text & "\")
                        ' The comparison ignores case, so a change of case alone is not recorded
                        ' as a rename. A later rename of the same old name replaces the earlier
                        ' entry.
                        If Not UpdateScopeRoot.Equals(NewName, StringComparison.CurrentCultureIgnoreCase) Then
                            RenamedUsers(UpdateScopeRoot) = NewName
                        End If

                        'Update Children
                        cmd5.CommandText = "Select RowID, UserName From UserNames Where UserName Like '" & LikePrefix(UpdateScopeRoot) & "%' ESCAPE '!'"
                        dt = New DataTable
                        da.Fill(dt)
                        For Each r1 As DataRow In dt.Rows
                            Dim rid As Long = r1.Item(0)
                            Dim UserName As String = r1.Item(1).ToString
                            Dim NewUserName As String = estimate.UserPath & Values(i, ColumnNames.OwnerName).Text & "\" & UserName.Substring(UpdateScopeRoot.Length)
                            cmd5.CommandText = "Update UserNames Set UserName = '" & NewUserName.Replace("'", "''") & "' Where RowID = " & rid
                            cmd5.ExecuteNonQuery()
                        Next
                        cmd5.Dispose()
                        da.Dispose()
                    End If

                Else
                    'New UserName : insert row
                    If Values(i, ColumnNames.OwnerName) IsNot Nothing Then
                        ' Rows without a RowID are new; a name with an illegal character is
                        ' reported and not inserted, while an empty name is ignored.
                        If Values(i, ColumnNames.OwnerName).Text.IndexOfAny(IllegalChars.ToCharArray()) >= 0 Then
                            MsgBox(String.Format(My.Resources.TheUserWithNameHasNotBeenChanged, Values(i, ColumnNames.OwnerName).Text), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                            Continue For
                        End If

                        If Values(i, ColumnNames.OwnerName) IsNot Nothing AndAlso Values(i, ColumnNames.OwnerName).Text <> "" Then
                            cmd.Parameters("@UserName").Value = estimate.UserPath & (Values(i, ColumnNames.OwnerName).Text & "\")
                            cmd.Parameters("@UserPath").Value = If(Values(i, ColumnNames.OwnerPath) IsNot Nothing, Values(i, ColumnNames.OwnerPath).Text, "")
                            cmd.Parameters("@Protected").Value = If(Values(i, ColumnNames.OwnerChecked).Logical = True, 1, 0)
                            cmd.ExecuteNonQuery()
                        End If
                    End If
                End If
            Next

            For Each RowToRemove In RowsToDelete
                ' The stored name must be read before the delete, because afterwards the RowID no
                ' longer finds it and the child cascade could not run.
                Dim cmd1 As New SQLiteCommand("Select UserName From Usernames Where RowID = " & RowToRemove, estimate.EstimateConnection)
                Dim UpdateScopeRoot As String = cmd1.ExecuteScalar

                cmdDelete.Parameters("@RowID").Value = RowToRemove
                cmdDelete.ExecuteNonQuery()
                'Delete children
                If UpdateScopeRoot IsNot Nothing AndAlso Not IsDBNull(UpdateScopeRoot) AndAlso UpdateScopeRoot <> "" Then
                    ' Deletes the child owners, which start with the deleted owner's name; the
                    ' owner itself is already gone.
                    cmd1.CommandText = "Delete from UserNames where Username Like '" & LikePrefix(UpdateScopeRoot) & "%' ESCAPE '!'"
                    cmd1.ExecuteNonQuery()
                End If

                'Remove all data associated with deleted users
                If String.IsNullOrEmpty(UpdateScopeRoot) Then
                    cmd1.Dispose()
                    Continue For
                End If
                ' Only when BoQ items are owned by the deleted owner or its children does the code
                ' remove their source file, merging date and merging version free-column data and
                ' blank their task owner.
                cmd1.CommandText = "Select count(*) from BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND " & "BoQTheTaskOwner Like '" & LikePrefix(UpdateScopeRoot) & "%' ESCAPE '!'"
                Dim count As Integer = cmd1.ExecuteScalar
                If count > 0 Then
                    cmd1.CommandText = "Delete From DataBoqFreeCols Where ColumnId = '_SourceFile' And IdInBoq IN (Select RowID from BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND " & "BoQTheTaskOwner Like '" & LikePrefix(UpdateScopeRoot) & "%' ESCAPE '!')"
                    cmd1.ExecuteNonQuery()
                    cmd1.CommandText = "Delete From DataBoqFreeCols Where ColumnId = '_MergingDate' And IdInBoq IN (Select RowID from BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND " & "BoQTheTaskOwner Like '" & LikePrefix(UpdateScopeRoot) & "%' ESCAPE '!')"
                    cmd1.ExecuteNonQuery()
                    cmd1.CommandText = "Delete From DataBoqFreeCols Where ColumnId = '_MergingVersion' And IdInBoq IN (Select RowID from BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND " & "BoQTheTaskOwner Like '" & LikePrefix(UpdateScopeRoot) & "%' ESCAPE '!')"
                    cmd1.ExecuteNonQuery()


                    cmd1.CommandText = "Update BoQ Set BoQTheTaskOwner = '' Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND " & "BoQTheTaskOwner Like '" & LikePrefix(UpdateScopeRoot) & "%' ESCAPE '!'"
                    cmd1.ExecuteNonQuery()

                    UpdateWBSNeeded = True

                End If
                cmd1.Dispose()
            Next




            ' The option flags are read back only after a successful commit, so a failed save
            ' leaves the caller's values unchanged.
            estimate.CommitTransaction(False, False)
            IDOwner = ChkOwner.Checked

            mergeID = ChkMergeID.Checked
            MergingDate = ChkMergingDate.Checked

            MergingVersion = ChkMergingVersion.Checked
            SourceFile = ChkSourceFile.Checked

            If sender IsNot Nothing Then
                Close()
            End If

        Catch ex As Exception

            ' Every failure is reported as a uniqueness error after the rollback, with the row
            ' being processed selected so the user can correct it.
            estimate.RollbackTransaction(False)
            _RenamedUsers.Clear()
            For Each kv In RenamedBefore
                _RenamedUsers.Add(kv.Key, kv.Value)
            Next
            MyWorkbookView1.RangeSelection = wsheet.Cells(i, ColumnNames.OwnerName)
            MsgBox(My.Resources.UserNamesMustBeUnique, MsgBoxStyle.Exclamation, "")
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
            If cmdDelete IsNot Nothing Then cmdDelete.Dispose()
            If cmdUpdate IsNot Nothing Then cmdUpdate.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Escapes text for a LIKE pattern whose ESCAPE character is "!", and doubles single quotes for
    ''' the SQL literal. "!" is replaced first so the escapes added next are not doubled again. For
    ''' example, "a_b%'" becomes "a!_b!%''".
    ''' </summary>
    Private Shared Function LikePrefix(ByVal s As String) As String
        Return s.Replace("!", "!!").Replace("%", "!%").Replace("_", "!_").Replace("'", "''")
    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Writes the localized headers into row 0, applies the default date format to both date
    ''' columns, wraps the name and folder columns and hides the RowID and OwnerChecked columns.
    ''' </summary>
    Private Sub Localize()
        MyWorkbookView1.ActiveWorksheet.Unprotect("")
        btnOK.Text = My.Resources.General_OK
        btnCancel.Text = My.Resources.General_Cancel

        wsheet.Cells(0, ColumnNames.ProtectedOwner).Value = My.Resources.ProtectedOwner
        wsheet.Cells(0, ColumnNames.OwnerName).Value = My.Resources.UserName
        wsheet.Cells(0, ColumnNames.LastIssued).Value = My.Resources.LastIssued
        wsheet.Cells(0, ColumnNames.LastMerged).Value = My.Resources.LastMerged
        wsheet.Cells(0, ColumnNames.Version).Value = My.Resources.Version
        wsheet.Cells(0, ColumnNames.OwnerPath).Value = My.Resources.UserPath
        wsheet.Cells(0, ColumnNames.LastIssued).EntireColumn.NumberFormat = QDAPI.CommonFunctions.GetDefaultDateTimeFormat
        wsheet.Cells(0, ColumnNames.LastMerged).EntireColumn.NumberFormat = QDAPI.CommonFunctions.GetDefaultDateTimeFormat
        wsheet.Cells(0, ColumnNames.OwnerName).EntireColumn.WrapText = True
        wsheet.Cells(0, ColumnNames.OwnerPath).EntireColumn.WrapText = True


        wsheet.Cells(0, ColumnNames.RowID, 0, ColumnNames.OwnerChecked).EntireColumn.Hidden = True


        MyWorkbookView1.ActiveWorksheet.Protect("")
    End Sub

    ''' <summary>
    ''' Adds a check box over column 0 of the given row, linked to the hidden OwnerChecked cell, and
    ''' seeds that cell with the given state. If the cell already has content, the row already has a
    ''' box, so the call returns and keeps the current state.
    ''' </summary>
    Private Sub ApplyCheckBox(ByVal RowInSheet As Integer, ByVal OwnerChecked As Boolean)
        MyWorkbookView1.GetLock()
        Try
            If wsheet.Cells(RowInSheet, ColumnNames.OwnerChecked).Text <> "" Then
                Return
            End If

            Dim winfo As SpreadsheetGear.IWorksheetWindowInfo = wsheet.WindowInfo
            ' The box spans from a quarter into column 0 and from 0.1 to 0.9 of the row height, so
            ' it sits inside the row's cell.
            Dim boxLeft As Double = winfo.ColumnToPoints(0.25)
            Dim cx0 As Double = winfo.ColumnToPoints(0.5 + 0.4)
            Dim boxTop As Double = winfo.RowToPoints(RowInSheet + 0.1)
            Dim cy0 As Double = winfo.RowToPoints(RowInSheet + 0.9)

            Dim boxWidth As Double = 14
            Dim boxHeight As Double = cy0 - boxTop

            Dim shape As Shapes.IShape = wsheet.Shapes.AddFormControl(SpreadsheetGear.Shapes.FormControlType.CheckBox, boxLeft, boxTop, boxWidth, boxHeight)

            ' The shape is named after its row; delete finds boxes by their top-left cell instead.
            shape.Name = Str(RowInSheet)

            shape.Fill.Transparency = 0.0
            shape.TextFrame.Characters.Text = ""
            shape.Fill.ForeColor.RGB = SpreadsheetGear.Colors.Transparent
            shape.Fill.Solid()


            ' LinkedCell uses A1 notation, which counts rows from 1 while Cells counts from 0; for
            ' example, sheet row 3 links to "H4".
            shape.ControlFormat.LinkedCell = "H" & Trim(Val(RowInSheet + 1))
            wsheet.Cells(RowInSheet, ColumnNames.OwnerChecked).Value = OwnerChecked

        Finally
            ' The lock taken above is released even when the early Return runs.
            MyWorkbookView1.ReleaseLock()
        End Try
    End Sub


    ''' <summary>
    ''' Delete on a single-column selection of data rows in the last-merged column empties those
    ''' cells and marks the event handled; any other Delete goes on to the view's default handling.
    ''' </summary>
    Private Sub MyWorkbookView1_MyDelete(ByVal sender As MyWorkbookView, ByVal e As MyWorkbookView.myEventParams) Handles MyWorkbookView1.MyDelete
        If MyWorkbookView1.RangeSelection.Column = ColumnNames.LastMerged AndAlso MyWorkbookView1.RangeSelection.Row > 0 AndAlso MyWorkbookView1.RangeSelection.ColumnCount = 1 Then
            MyWorkbookView1.ActiveWorksheet.Unprotect("")
            MyWorkbookView1.RangeSelection.Value = ""
            MyWorkbookView1.RangeSelection.EntireRow.AutoFit()
            MyWorkbookView1.ActiveWorksheet.Protect("")
            e.handled = True
        End If

    End Sub

    ''' <summary>
    ''' Double-clicking a data cell in the folder column opens the folder browser, which starts at
    ''' the cell's folder or, when the cell is empty, at the last folder picked in this form.
    ''' </summary>
    Private Sub MyWorkbookView1_MyDoubleClick(ByVal sender As MyWorkbookView, ByVal e As MyWorkbookView.myEventParams) Handles MyWorkbookView1.MyDoubleClick
        If MyWorkbookView1.ActiveCell.Column = ColumnNames.OwnerPath AndAlso MyWorkbookView1.ActiveCell.Row > 0 Then

            Dim folder As String = MyWorkbookView1.ActiveCell.Text

            Dim FoldBrws As New frmBrowseNetwork
            FoldBrws.SelectedPath = If(folder <> "", folder, LastPath)
            FoldBrws.PathMustExist = True
            FoldBrws.ShowDialog(Me)
            If Not FoldBrws.Canceled Then
                MyWorkbookView1.ActiveWorksheet.Unprotect("")
                MyWorkbookView1.ActiveCell.Value = FoldBrws.SelectedPath.Trim
                LastPath = FoldBrws.SelectedPath.Trim
                MyWorkbookView1.ActiveCell.EntireRow.AutoFit()
                MyWorkbookView1.ActiveWorksheet.Protect("")
            End If
            FoldBrws.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Typed entries are written here because the sheet is normally protected; it is unprotected
    ''' only for the write.
    ''' </summary>
    Private Sub MyWorkbookView1_MyEndEdit(ByVal sender As MyWorkbookView, ByVal e As MyWorkbookView.myEventParams) Handles MyWorkbookView1.MyEndEdit
        MyWorkbookView1.ActiveWorksheet.Unprotect("")
        MyWorkbookView1.ActiveCell.Value = e.entry
        MyWorkbookView1.ActiveWorksheet.Protect("")
    End Sub

    Private Sub btnInfo_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo.MouseHover
        Dim loc As Point
        ' Places the help label just to the left of the info button, 3 pixels apart, and level
        ' with the button's top.
        loc.X = btnInfo.Location.X - lblText.Width - 3
        loc.Y = btnInfo.Location.Y
        lblText.Location = loc
        lblText.Visible = True
    End Sub

    Private Sub btnInfo_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo.MouseLeave
        lblText.Visible = False
    End Sub

    Private Sub frmUserNames_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ResizeColumn()
    End Sub

    ''' <summary>
    ''' Sizes only the name and folder columns from the view width. For example, a width of 1000
    ''' gives Log10 = 3 and a base of 1000 / 3 = 333.3, so the name column becomes 33.3 and the
    ''' folder column 36.7. Negative logarithms are clamped to 0.
    ''' </summary>
    Private Sub ResizeColumn()
        If MyWorkbookView1.ActiveWorksheet IsNot Nothing Then
            MyWorkbookView1.GetLock()
            MyWorkbookView1.ActiveWorksheet.Unprotect("")

            Dim colWidth As Double = Math.Log10(MyWorkbookView1.Width)
            colWidth = If(colWidth < 0, 0, colWidth)
            colWidth = MyWorkbookView1.Width / colWidth
            ' One fraction per column index; only the OwnerName and OwnerPath entries are read.
            Dim prct() As Double = {0.100406137184116, 0.1, 0.17937725631769, 0.17937725631769, 0.0794223826714801, 0.11}
            MyWorkbookView1.ActiveWorksheet.Cells(0, ColumnNames.OwnerName).ColumnWidth = colWidth * prct(ColumnNames.OwnerName)
            MyWorkbookView1.ActiveWorksheet.Cells(0, ColumnNames.OwnerPath).ColumnWidth = colWidth * prct(ColumnNames.OwnerPath)

            MyWorkbookView1.ActiveWorksheet.Protect("")
            MyWorkbookView1.ReleaseLock()
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        delete(False)
    End Sub

    Private Sub btnDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteAll.Click
        delete(True)
    End Sub

    ''' <summary>
    ''' Queues the RowIDs of the selected rows, or of all used rows, for deletion on OK, then
    ''' removes their check boxes and sheet rows. Only rows whose OwnerChecked cell has content are
    ''' removed from the sheet.
    ''' </summary>
    Private Sub delete(All As Boolean)
        Dim rng As IRange
        If All Then
            rng = wsheet.UsedRange
        Else
            rng = wsheet.UsedRange.Intersect(MyWorkbookView1.RangeSelection.EntireRow)
        End If
        MyWorkbookView1.ActiveWorksheet.Unprotect("")
        Dim Chkboxes As New List(Of Integer)

        For Each rw As IRange In rng.Rows
            If Values(rw.Row, ColumnNames.RowID) IsNot Nothing Then
                Dim RowID As Long = 0
                RowID = Values(rw.Row, ColumnNames.RowID).Number
                If Not RowsToDelete.Contains(RowID) Then
                    RowsToDelete.Add(RowID)
                End If

            End If
            If Values(rw.Row, ColumnNames.OwnerChecked) IsNot Nothing Then
                If Not Chkboxes.Contains(rw.Row) Then
                    Chkboxes.Add(rw.Row)
                End If
            End If
        Next
        ' Rows are sorted so the loop below can delete from the bottom up; deleting a row shifts
        ' the rows under it up, which would otherwise make the later indexes point at the wrong
        ' rows.
        Chkboxes.Sort()
        For Each ctrl As Shapes.IShape In wsheet.Shapes
            If Chkboxes.Contains(ctrl.TopLeftCell.Row) Then
                ctrl.Delete()
            End If
        Next

        For i = Chkboxes.Count - 1 To 0 Step -1
            Dim iRow As Integer = Chkboxes(i)
            wsheet.Cells(iRow, 0).EntireRow.Delete()
        Next
        MyWorkbookView1.ActiveWorksheet.Protect("")
    End Sub

    ''' <summary>
    ''' Empties the shared date, merged date and version of every stored row in the sheet only; the
    ''' database is changed on OK through the ClearDates flag.
    ''' </summary>
    Private Sub btnClearDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearDate.Click
        MyWorkbookView1.ActiveWorksheet.Unprotect("")
        Dim rng As IRange = wsheet.UsedRange

        For Each rw As IRange In rng.Rows
            If Values(rw.Row, ColumnNames.RowID) IsNot Nothing AndAlso rw.Row <> 0 Then
                Values.SetText(rw.Row, ColumnNames.LastIssued, "")
                Values.SetText(rw.Row, ColumnNames.LastMerged, "")
                Values.SetText(rw.Row, ColumnNames.Version, "")
            End If
        Next
        ClearDates = True
        MyWorkbookView1.ActiveWorksheet.Protect("")
    End Sub

    ''' <summary>
    ''' Copies through a scratch view so that column 0, which holds only check box shapes, carries
    ''' the TRUE or FALSE state from OwnerChecked; the scratch selection mirrors the user's
    ''' selection before the copy command runs.
    ''' </summary>
    Private Sub CopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToolStripMenuItem.Click
        Dim MyWorkbookView2 As New MyWorkbookView
        MyWorkbookView2.BackgroundCalculation = False
        Dim wsheet2 As IWorksheet = MyWorkbookView2.ActiveWorksheet

        MyWorkbookView1.ActiveWorksheet.UsedRange.Copy(wsheet2.Cells(0, 0), PasteType.ValuesAndNumberFormats, PasteOperation.None, False, False)
        ' Row 0 is skipped so the header in column 0 is kept.
        wsheet2.Cells(1, 0, wsheet2.UsedRange.RowCount - 1, 0).Value = wsheet2.Cells(1, ColumnNames.OwnerChecked, wsheet2.UsedRange.RowCount - 1, ColumnNames.OwnerChecked).Value
        MyWorkbookView2.RangeSelection = wsheet2.Cells(MyWorkbookView1.RangeSelection.Row, MyWorkbookView1.RangeSelection.Column, MyWorkbookView1.RangeSelection.Row + MyWorkbookView1.RangeSelection.RowCount - 1, MyWorkbookView1.RangeSelection.Column + MyWorkbookView1.RangeSelection.ColumnCount - 1)
        Dim Comm1 As New SpreadsheetGear.Commands.CommandRange.Copy(MyWorkbookView2.RangeSelection)
        MyWorkbookView2.ActiveCommandManager.Execute(Comm1)
    End Sub

    ''' <summary>
    ''' A paste that starts in the check box column goes through a scratch view at the same
    ''' coordinates. For each row, column 0 of the pasted data becomes the check box state, column 1
    ''' becomes the name when at least 2 columns were pasted, and column 5 becomes the folder when
    ''' at least 6 were pasted. Any other paste writes values only.
    ''' </summary>
    Private Sub PasteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteToolStripMenuItem.Click

        If MyWorkbookView1.RangeSelection.Column = ColumnNames.ProtectedOwner AndAlso MyWorkbookView1.RangeSelection.Row > 0 Then
            Dim MyWorkbookView2 As New MyWorkbookView
            MyWorkbookView2.BackgroundCalculation = False
            Dim wsheet2 As IWorksheet = MyWorkbookView2.ActiveWorksheet

            MyWorkbookView2.RangeSelection = wsheet2.Cells(MyWorkbookView1.RangeSelection.Row, MyWorkbookView1.RangeSelection.Column, MyWorkbookView1.RangeSelection.Row + MyWorkbookView1.RangeSelection.RowCount - 1, MyWorkbookView1.RangeSelection.Column + MyWorkbookView1.RangeSelection.ColumnCount - 1)
            Dim Comm1 As New SpreadsheetGear.Commands.CommandRange.PasteSpecial(MyWorkbookView2.RangeSelection, PasteType.Values, PasteOperation.None, False, False)
            MyWorkbookView2.ActiveCommandManager.Execute(Comm1)

            For i As Integer = MyWorkbookView2.RangeSelection.Row To MyWorkbookView2.RangeSelection.Row + MyWorkbookView2.RangeSelection.RowCount - 1
                ' ApplyCheckBox adds a box only where none exists, so the next line sets the state
                ' for rows that already had one.
                ApplyCheckBox(i, wsheet2.Cells(i, 0).Value)
                MyWorkbookView1.ActiveWorksheet.Cells(i, ColumnNames.OwnerChecked).Value = wsheet2.Cells(i, 0).Value
                If MyWorkbookView2.RangeSelection.ColumnCount >= 2 Then
                    MyWorkbookView1.ActiveWorksheet.Cells(i, ColumnNames.OwnerName).Value = wsheet2.Cells(i, ColumnNames.OwnerName).Value
                End If
                If MyWorkbookView2.RangeSelection.ColumnCount >= 6 Then
                    MyWorkbookView1.ActiveWorksheet.Cells(i, ColumnNames.OwnerPath).Value = wsheet2.Cells(i, ColumnNames.OwnerPath).Value
                End If
            Next i

        Else

            Dim Comm1 As New SpreadsheetGear.Commands.CommandRange.PasteSpecial(MyWorkbookView1.RangeSelection, PasteType.Values, PasteOperation.None, False, False)
            MyWorkbookView1.ActiveCommandManager.Execute(Comm1)
        End If
    End Sub


    ''' <summary>
    ''' After load, every edited data row that has a name or a folder gets a check box, which starts
    ''' in the state of the RegisterChildProtec setting. Row 0 is never given one, and protection is
    ''' restored only if it was on before.
    ''' </summary>
    Private Sub MyWorkbookView1_RangeChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs) _
    Handles MyWorkbookView1.RangeChanged
        If Loaded Then
            Dim ps As Boolean = wsheet.ProtectContents
            wsheet.Unprotect("")
            If e.Range.Row + e.Range.RowCount - 1 > 0 Then
                For j As Integer = Math.Max(1, e.Range.Row) To e.Range.Row + e.Range.RowCount - 1
                    If wsheet.Cells(j, ColumnNames.OwnerName).Text <> "" OrElse wsheet.Cells(j, ColumnNames.OwnerPath).Text <> "" Then
                        ApplyCheckBox(j, estimate.MyAPI.CommonSettings.RegisterChildProtec)
                    End If
                Next
            End If
            If ps Then wsheet.Protect("")
        End If
    End Sub


    Private Sub MyWorkbookView1_RangeSelectionChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) _
    Handles MyWorkbookView1.RangeSelectionChanged
        Dim behavior As MyWorkbookView.ViewBehavior = MyWorkbookView1.GetBehavior()
        ' NoDoubleClick is set only while a single cell in the folder column is selected and
        ' cleared for any other selection.
        If MyWorkbookView1.RangeSelection.CellCount = 1 AndAlso MyWorkbookView1.ActiveCell.Column = ColumnNames.OwnerPath Then
            behavior.NoDoubleClick = True
        Else
            behavior.NoDoubleClick = False
        End If
        MyWorkbookView1.SetBehavior(behavior)

    End Sub

    Private Sub MyWorkbookView1_ShowError(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.ShowErrorEventArgs) Handles MyWorkbookView1.ShowError
        ' InStr returns the match position, which converts to True when it is not zero, so the
        ' library's locked-cell error is replaced by the localized warning.
        If InStr(e.Message, "Operation is not valid on locked cells") Then
            MsgBox(My.Resources.OperationNotValidOnLocked, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            e.Handled = True
        End If
    End Sub

    Private Sub frmUserNames_HelpRequested(ByVal sender As System.Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        clHelp.GetHelp(Me, "Task_Sharing", "")
        hlpevent.Handled = True
    End Sub

    ''' <summary>
    ''' Returns the live dictionary, so a caller sees the renames of the last successful OK, or the
    ''' restored content after a failed one.
    ''' </summary>
    Public ReadOnly Property RenamedUsers() As IDictionary(Of String, String)
        Get
            Return _RenamedUsers
        End Get
    End Property


End Class
