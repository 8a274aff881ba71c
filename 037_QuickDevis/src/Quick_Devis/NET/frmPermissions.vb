' Shows the estimate's user profiles in a worksheet grid, lets the user add, clone, edit and
' delete rows, and writes the result back in one transaction when OK is pressed. Row 0 is the
' header, and Admin is put in row 1. Columns 0 to 2 show ID, full name and NT group. Column 3
' keeps the ID as loaded from UserProfileNames, and is empty for added or cloned rows. Column 4
' holds the key of the row's UserProfile object in EditedProfiles. Objects are loaded lazily by
' ReadExistingProfile, and the default-profile combo is rebuilt from column 0 after each change.
Imports Microsoft.VisualBasic.PowerPacks
Imports QDAPI
Imports LorsaTro.Common
Imports My
Imports System.Data.SQLite
Imports System.Windows.Forms
Imports Ixdaza.EditorConnector
Imports LorsaTro.Data
Imports MelneRia
Imports SpreadsheetGear


Namespace Quick_Devis.NET


Public Class frmPermissions
    Dim estimate As Estimate
    Dim wbView As MyWorkbookView
    Dim wsheet As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' The same worksheet seen through the advanced cells interface, so SetText and SetNumber
    ''' address cells by zero-based row and column.
    ''' </summary>
    Dim Values As SpreadsheetGear.Advanced.Cells.IValues
    Dim dt As DataTable
    ''' <summary>
    ''' Index of the last profile row. Because row 0 is the header, it also equals the number of
    ''' profile rows, and every add, clone and delete adjusts it before the visible range is
    ''' recomputed.
    ''' </summary>
    Dim RowInSheet As Integer = 0
    ''' <summary>
    ''' Profile objects keyed by the number stored in column 4 of their row. A 0 in column 4 means
    ''' nothing is loaded yet, and only the objects held here are stored on OK.
    ''' </summary>
    Dim EditedProfiles As New Dictionary(Of Integer, UserProfile)
    ''' <summary>
    ''' Next key for EditedProfiles. It starts at 1 so that it never equals the 0 that marks an
    ''' unloaded row.
    ''' </summary>
    Dim EditId As Integer = 1
    Public Sub New(ByVal frmestimate As frmEstimate)

        Me.frmestimate = frmestimate
        estimate = frmestimate.MatchingEstimate
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        wbView = MyWorkbookView1
        wbView.BackgroundCalculation = False
        wbView.ActiveWorkbookSet.Workbooks.Close()
        ' The grid's layout comes from a workbook template in the application startup folder.
        wbView.ActiveWorkbookSet.Workbooks.Open(CommonUtility.ApplicationStartupPath & "\frmPermissions.xlsx")
        wbView.ContextMenuStrip = Nothing
        wsheet = MyWorkbookView1.ActiveWorksheet
        Values = wsheet
        wsheet.Unprotect("")

        Localize

        Dim beh As New MyWorkbookView.ViewBehavior
        beh.OwnEdit = True
        beh.SelectEntireRows = True
        wbView.SetBehavior(beh)

        ' These defaults are used when the database has no Admin row, so an Admin row with the
        ' localized name is still shown.
        Dim ProfileID As String = "Admin"
        Dim FullName As String = Resources.Profile_Admin
        Dim NTGroup As String = ""
        Dim OleDbSelectCommand = New SQLiteCommand("Select * from UserProfileNames Where ProfileID = 'Admin'", estimate.EstimateConnection)
        Dim SelectDataAdapter = New SQLiteDataAdapter(OleDbSelectCommand)
        dt = New DataTable
        SelectDataAdapter.Fill(dt)
        ' Only a single matching row overrides the defaults.
        If dt.Rows.Count = 1 Then
            With dt.Rows(0)
                ProfileID = .Item("ProfileId").ToString
                FullName = .Item("FullName").ToString
                Crypto.DecryptData(.Item("Password").ToString)
                NTGroup = .Item("NTGroup").ToString
            End With
        End If

        RowInSheet += 1
        Values.SetText(RowInSheet, 0, ProfileID)
        Values.SetText(RowInSheet, 1, FullName)
        Values.SetText(RowInSheet, 2, NTGroup)
        ' Copying the ID into column 3 marks the row as already stored. btnOK_Click compares it
        ' with column 0 to decide which stored IDs keep their data.
        Values.SetText(RowInSheet, 3, ProfileID)
        Values.SetNumber(RowInSheet, 4, 0)
        ' Only Admin's profile is loaded eagerly. Other rows are loaded on their first edit or
        ' clone.
        ReadExistingProfile(RowInSheet)

        OleDbSelectCommand.CommandText = "Select * from UserProfileNames order by ProfileID"
        Dim SelectDataAdapter2 = New SQLiteDataAdapter(OleDbSelectCommand)
        dt = New DataTable
        SelectDataAdapter2.Fill(dt)
        For i As Integer = 0 To dt.Rows.Count - 1
            With dt.Rows(i)
                ProfileID = .Item("ProfileId").ToString
                FullName = .Item("FullName").ToString
                Crypto.DecryptData(.Item("Password").ToString)
                NTGroup = .Item("NTGroup").ToString
            End With
            ' Admin was already written to row 1, so skipping it here keeps it from being listed
            ' twice.
            If ProfileID = "Admin" Then Continue For
            RowInSheet += 1
            Values.SetText(RowInSheet, 0, ProfileID)
            Values.SetText(RowInSheet, 1, FullName)
            Values.SetText(RowInSheet, 2, NTGroup)
            Values.SetText(RowInSheet, 3, ProfileID)
            Values.SetNumber(RowInSheet, 4, 0)
        Next

        AdaptDefaultCombo()

        ' The visible range covers columns A to C only, so columns 3 and 4 stay out of view. With
        ' three profiles, RowInSheet is 3 and the range is A1:C4.
        Dim rng As IRange = wsheet.Cells(0, 0, RowInSheet, 2)
        wbView.DisplayReference = rng.Address
        wsheet.Protect("")
        wsheet.Cells(1, 0).EntireRow.Select()
    End Sub

    ''' <summary>
    ''' Rebuilds the list as a "last used profile" entry followed by each non-empty ID in sheet
    ''' order, then restores the estimate's default, falling back to index 0 when it is blank or no
    ''' longer listed. With only the Admin row the combo stays empty, and btnOK_Click then clears
    ''' the default.
    ''' </summary>
    Private Sub AdaptDefaultCombo()
        cmbDefaultProfile.Items.Clear()
        If RowInSheet > 1 Then
            cmbDefaultProfile.Items.Add(Resources.LastUsedProfile)
            For i As Integer = 1 To RowInSheet
                If wsheet.Cells(i, 0).Text <> "" Then
                    cmbDefaultProfile.Items.Add(wsheet.Cells(i, 0).Text)
                End If
            Next
            If estimate.DefaultProfileID = "" Then
                cmbDefaultProfile.SelectedIndex = 0
            ElseIf cmbDefaultProfile.Items.Contains(estimate.DefaultProfileID) Then
                cmbDefaultProfile.SelectedItem = estimate.DefaultProfileID
            Else
                cmbDefaultProfile.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub Localize()
        Me.Text = Resources.Profile_UserProfiles
        btnAdd.Text = Resources.General_Add
        btnDelete.Text = Resources.General_Delete
        btnClone.Text = Resources.General_Clone
        btnEdit.Text = Resources.General_Edit
        btnOK.Text = Resources.General_OK
        btnCancel.Text = Resources.General_Cancel
        wsheet.Cells("A1").Value = Resources.Profile_ProfileID
        wsheet.Cells("B1").Value = Resources.Profile_FullName
        wsheet.Cells("C1").Value = Resources.Profile_NTGroup
    End Sub

    Private Sub MyWorkbookView1_MyDoubleClick(sender As MyWorkbookView, e As MyWorkbookView.myEventParams) Handles MyWorkbookView1.MyDoubleClick
        btnEdit_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' With OwnEdit set, the view raises this event, and the entered value is written into the
    ''' active cell here.
    ''' </summary>
    Private Sub MyWorkbookView1_MyEndEdit(sender As MyWorkbookView, e As MyWorkbookView.myEventParams) Handles MyWorkbookView1.MyEndEdit
        MyWorkbookView1.ActiveCell.Value = e.entry
    End Sub

    ''' <summary>
    ''' The new row has an empty column 3, so the Edit call below treats it as a new profile. If
    ''' that dialog is cancelled, the blank row stays, and OK refuses to save until it gets an ID.
    ''' </summary>
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        RowInSheet += 1
        Values.SetText(RowInSheet, 0, "")
        Values.SetText(RowInSheet, 1, "")
        Values.SetText(RowInSheet, 2, "")
        Values.SetText(RowInSheet, 3, "")
        Dim rng As IRange = wsheet.Cells(0, 0, RowInSheet, 2)
        wbView.DisplayReference = rng.Address
        wsheet.Cells(RowInSheet, 0).EntireRow.Select()

        btnEdit_Click(Nothing, Nothing)

    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Dim cnt As Integer = 0
        ' Counts the rows in every selected area and drops their profile objects, so that deleted
        ' rows are not stored on OK.
        For Each rng As IRange In wbView.RangeSelection.Areas
            cnt += rng.RowCount
            For i As Integer = rng.Row To rng.Row + rng.RowCount - 1
                If EditedProfiles.ContainsKey(wsheet.Cells(i, 4).Value) Then
                    EditedProfiles.Remove(wsheet.Cells(i, 4).Value)
                End If
            Next
        Next
        wsheet.Unprotect("")
        ' Deleting entire rows shifts the rows below upward, and each row carries its own column-4
        ' key with it.
        wbView.RangeSelection.EntireRow.Delete()
        wsheet.Protect("")
        RowInSheet -= cnt

        ' If the selection now lies past the last row, the last row is selected. With rows 1 to 4
        ' and row 4 deleted, RowInSheet becomes 3, so row 3 is selected.
        If wbView.RangeSelection.Row > RowInSheet Then wsheet.Cells(RowInSheet, 0).EntireRow.Select()
        Dim rng2 As IRange = wsheet.Cells(0, 0, RowInSheet, 2)
        wbView.DisplayReference = rng2.Address
        AdaptDefaultCombo()
    End Sub

    Private Sub btnClone_Click(sender As Object, e As EventArgs) Handles btnClone.Click
        ' The whole row, hidden columns included, is copied to a new last row. The copy keeps the
        ' source ID, so OK reports a duplicate until the copy is renamed through Edit.
        If wbView.RangeSelection.AreaCount = 1 AndAlso wbView.RangeSelection.RowCount = 1 Then
            Dim RowToClone As Integer = wbView.ActiveCell.Row
            wsheet.Unprotect("")
            RowInSheet += 1
            wbView.RangeSelection.Copy(wsheet.Cells(RowInSheet, 0).EntireRow)
            Dim rng2 As IRange = wsheet.Cells(0, 0, RowInSheet, 2)
            wbView.DisplayReference = rng2.Address
            wsheet.Protect("")
            ' Clearing column 3 makes the copy count as new, and zeroing column 4 keeps it from
            ' sharing the source's profile object.
            Values.SetText(RowInSheet, 3, "")  ' Empty the hidden cell that allows to remember the "source" real Profile Id 
            Values.SetNumber(RowInSheet, 4, 0)
            ' Loads the source's profile if needed, so that it can be cloned under a fresh key. A
            ' never-saved source has an object only if its edit dialog was confirmed; otherwise
            ' the copy gets none.
            ReadExistingProfile(RowToClone)

            If EditedProfiles.ContainsKey(wsheet.Cells(RowToClone, 4).Value) Then
                Dim NewUserProfile As UserProfile = EditedProfiles(wsheet.Cells(RowToClone, 4).Value).Clone
                Values.SetNumber(RowInSheet, 4, EditId)
                EditedProfiles.Add(EditId, NewUserProfile)
                EditId += 1
            End If

            wsheet.Cells(RowInSheet, 0).EntireRow.Select()
        End If
    End Sub

    Private Sub ReadExistingProfile(ByVal Row As Integer)
        ' Rows without a stored ID (added or cloned rows) are not loaded from the database. A row
        ' whose column-4 key is already present is not reloaded either, which keeps unsaved edits.
        If wsheet.Cells(Row, 3).Text = "" Then Exit Sub
        If Not EditedProfiles.ContainsKey(wsheet.Cells(Row, 4).Value) Then
            Dim UserProfile As New UserProfile(wsheet.Cells(Row, 3).Text, estimate, False, "")
            ' An Admin profile stored without a full name is shown with the localized Admin name.
            If UserProfile.ProfileID = "Admin" AndAlso UserProfile.FullName = "" Then UserProfile.FullName = Resources.Profile_Admin
            Values.SetNumber(Row, 4, EditId)
            EditedProfiles.Add(EditId, UserProfile)
            EditId += 1
        End If
    End Sub

    Private Sub btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click
        ' Acts only on a single one-row selection, which is also what enables the button.
        If wbView.RangeSelection.AreaCount = 1 AndAlso wbView.RangeSelection.RowCount = 1 Then
            Dim RowToEdit As Integer = wbView.ActiveCell.Row
            ReadExistingProfile(RowToEdit)
            If EditedProfiles.ContainsKey(wsheet.Cells(RowToEdit, 4).Value) Then
                Dim ProfileId As String = wsheet.Cells(RowToEdit, 0).Text
                ' The loaded profile object is handed to the dialog and edited in place. Only the
                ' visible columns are refreshed from it afterwards.
                Dim frm As New frmEditProfile(frmestimate, EditedProfiles(wsheet.Cells(RowToEdit, 4).Value))
                If frm.ShowDialog(Me) = DialogResult.OK Then
                    wbView.BeginUpdate()
                    Values.SetText(RowToEdit, 0, frm.UserProfile.ProfileID)
                    Values.SetText(RowToEdit, 1, frm.UserProfile.FullName)
                    Values.SetText(RowToEdit, 2, frm.UserProfile.NTGroup)
                    wbView.EndUpdate()
                    AdaptDefaultCombo()
                End If
                frm.Dispose()
            Else  ' New Profile
                ' A row with neither a loaded object nor a stored ID gets a new profile from the
                ' dialog, which is then registered under a fresh key.
                If wsheet.Cells(RowToEdit, 3).Text = "" Then
                    Dim frm As New frmEditProfile(frmestimate, Nothing)
                    If frm.ShowDialog(Me) = DialogResult.OK Then
                        wbView.BeginUpdate()
                        Values.SetText(RowToEdit, 0, frm.UserProfile.ProfileID)
                        Values.SetText(RowToEdit, 1, frm.UserProfile.FullName)
                        Values.SetText(RowToEdit, 2, frm.UserProfile.NTGroup)
                        Values.SetNumber(RowToEdit, 4, EditId)
                        wbView.EndUpdate()
                        EditedProfiles.Add(EditId, frm.UserProfile)
                        EditId += 1
                        AdaptDefaultCombo()
                    End If
                    frm.Dispose()
                End If
            End If
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim ProfileNames As New List(Of String)
        Dim NamesToKeep As New List(Of String)
        ' Admin counts as restricted when its row (row 1) has an NT group.
        Dim IsAdmin As Boolean = wsheet.Cells(1, 2).Text <> ""
        Dim CurrentUserNTGroups As List(Of String) = clActiveDirectory.GetCurrentUserNTGroups(estimate.MyAPI.CommonSettings.DomainSettings)
        ' All rows are validated before any database change. The first empty ID, duplicate ID or
        ' forbidden NT group stops the save and leaves the form open.
        For i As Integer = 1 To RowInSheet
            Dim ProfileId As String = wsheet.Cells(i, 0).Text
            Dim ProfileIdToKeep As String = wsheet.Cells(i, 3).Text
            If ProfileId = "" Then
                MdlCommonQDV.MsgBox(Resources.ProfileIDMayNotBeEmpty, vbExclamation, Resources.General_Warning)
                Exit Sub
            End If
            If Not ProfileNames.Contains(ProfileId) Then
                ProfileNames.Add(ProfileId)
            Else
                MdlCommonQDV.MsgBox(Resources.ProfileIDsMustBeUnique, vbExclamation, Resources.General_Warning)
                Exit Sub
            End If
            ' When Admin has no NT group, no other row may use an NT group that the current user
            ' belongs to.
            If i > 1 AndAlso Not IsAdmin AndAlso CurrentUserNTGroups.Contains(wsheet.Cells(i, 2).Text) Then
                MdlCommonQDV.MsgBox(String.Format(Resources.NotNTGroupForAdmin, wsheet.Cells(i, 2).Text), vbCritical, Resources.General_Error)
                Exit Sub
            End If
            ' Only rows whose ID is unchanged since loading keep their stored data. If "Sales" is
            ' renamed "Sales2", column 3 still holds "Sales", so the data stored under "Sales" is
            ' deleted below.
            If ProfileIdToKeep = ProfileId Then NamesToKeep.Add(ProfileIdToKeep)
        Next
        Dim OleDbSelectCommand = New SQLiteCommand("Select distinct ProfileID from UserProfileNames", estimate.EstimateConnection)
        Dim SelectDataAdapter = New SQLiteDataAdapter(OleDbSelectCommand)
        Dim dt = New DataTable
        SelectDataAdapter.Fill(dt)
        Try
            estimate.BeginTransaction("frmPermissions1", False)

            For Each rw As DataRow In dt.Rows
                Dim ProfileId As String = rw.Item("ProfileID").ToString
                ' Every stored ID not kept has its rows removed from all profile-related tables.
                ' Parameters are cleared first because the same command is reused for each ID.
                If Not NamesToKeep.Contains(ProfileId) Then
                    OleDbSelectCommand.Parameters.Clear()
                    OleDbSelectCommand.Parameters.AddWithValue("@ProfileId", ProfileId)
                    OleDbSelectCommand.CommandText = "Delete from UserProfileNames Where ProfileID = @ProfileId"
                    OleDbSelectCommand.ExecuteNonQuery()
                    OleDbSelectCommand.CommandText = "Delete from UserProfileCols Where ProfileID = @ProfileId"
                    OleDbSelectCommand.ExecuteNonQuery()
                    ' Removes User values that start with the ID and an underscore. For ID
                    ' "Sales", "Sales_1" is removed but "Sales2_1" is not.
                    OleDbSelectCommand.CommandText = "Delete from MincolsFormatting Where substr(User, 1, length(@ProfileId) + 1) = @ProfileId || '_'"
                    OleDbSelectCommand.ExecuteNonQuery()
                    OleDbSelectCommand.CommandText = "Delete from MincolsFormatting Where User = @ProfileId"
                    OleDbSelectCommand.ExecuteNonQuery()
                    OleDbSelectCommand.CommandText = "Delete from WbsFieldsFormatting Where User = @ProfileId"
                    OleDbSelectCommand.ExecuteNonQuery()
                    OleDbSelectCommand.CommandText = "Delete from GlobalOptions Where Profile = @ProfileId"
                    OleDbSelectCommand.ExecuteNonQuery()
                    ' The LIKE pattern matches IDs that end with one character followed by "#",
                    ' the profile ID and "#".
                    OleDbSelectCommand.CommandText = "Delete from Environ Where ID Like '%_#' || @ProfileId || '#'"
                    OleDbSelectCommand.ExecuteNonQuery()
                End If
            Next
            ' After the deletions, every loaded profile is stored, whether or not it was edited.
            For Each prof As UserProfile In EditedProfiles.Values
                prof.Store()
            Next
            estimate.CommitTransaction(False, False)
        Catch ex As Exception
            ' Any failure rolls back all deletions and stores, and the form stays open.
            estimate.RollbackTransaction(False)
            MyError(ex, True)
            Exit Sub
        End Try

        ' Index 0 is the "last used profile" entry, which is saved as an empty default ID.
        If cmbDefaultProfile.Items.Count = 0 OrElse cmbDefaultProfile.SelectedIndex = 0 Then
            estimate.DefaultProfileID = ""
        Else
            estimate.DefaultProfileID = cmbDefaultProfile.SelectedItem.ToString
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub MyWorkbookView1_RangeSelectionChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles MyWorkbookView1.RangeSelectionChanged
        ' Delete, Edit and Clone need a single selected data row, so the header row disables them.
        If wbView.RangeSelection.AreaCount = 1 AndAlso wbView.RangeSelection.RowCount = 1 AndAlso wbView.RangeSelection.Row >= 1 Then
            btnDelete.Enabled = True
            btnEdit.Enabled = True
            btnClone.Enabled = True
        Else
            btnDelete.Enabled = False
            btnEdit.Enabled = False
            btnClone.Enabled = False
        End If
        ' The Admin row can be edited but never deleted or cloned through these buttons.
        If wbView.ActiveWorksheet.Cells(wbView.ActiveCell.Row, 0).Text = "Admin" Then
            btnDelete.Enabled = False
            btnClone.Enabled = False
        End If

    End Sub

    Private Sub btnResetProfile_Click(sender As Object, e As EventArgs) Handles btnResetProfile.Click
        ' After confirmation, removes the per-profile formatting and option rows for every
        ' profile. These deletes run immediately, outside the OK transaction, so Cancel does not
        ' undo them; mustrecord marks the estimate as changed.
        If (MdlCommonQDV.MsgBox(String.Format(Resources.AllSpecificSettingsWillBeRemoved2, vbCrLf), vbQuestion Or vbYesNo, Resources.General_Question, MsgBoxResult.Yes) = vbYes) Then
            Dim oleDbCommand = New SQLiteCommand("Delete From MincolsFormatting Where User <> ''", estimate.EstimateConnection)
            oleDbCommand.ExecuteNonQuery()
            oleDbCommand.CommandText = "Delete From GlobalOptions Where Profile <> ''"
            oleDbCommand.ExecuteNonQuery()
            oleDbCommand.Dispose()
            estimate.mustrecord = True
            MdlCommonQDV.MsgBox(Resources.ProfileSettingsRemoved, vbInformation, Resources.General_Information)
        End If
    End Sub

    Private Sub frmPermissions_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Reset is available only when the current user's profile has Model set.
        If Not frmestimate.clUserProfile.Model Then btnResetProfile.Enabled = False
    End Sub

    Private Sub frmPermissions_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        clHelp.GetHelp(Me, "User _Profiles", "")
        hlpevent.Handled = True
    End Sub
End Class
End Namespace
