' Shows a dialog that refreshes estimate rows from their source databases: the user picks which
' columns to refresh, which identification fields must match, which extra identification fields to
' overwrite and which databases take part. One constructor scopes the dialog to a nomenclature
' task and optional row range, the other to a list of article-view task references. Initialize
' builds the column list and restores the choices saved on frmEstimate. frmUpdateRows_Load fills
' the database list and scope label, and runs again whenever the scope or the sets/articles choice
' changes. btnUpdate_Click turns the checked controls into Fields, an IdentifyOn bitmask and
' database lists, saves the choices, then calls DbaseUpdateRows, which runs set updates, plain row
' updates or undo-wrapped row updates; ContinueUpdate answers questions raised during the update.
Option Explicit On 

Imports SpreadsheetGear
Imports System.Data.SQLite
Imports QDAPI.clstdef 'QDAPI
Imports MelneRia
Imports QDAPI
Imports MelneRia.NET

Namespace Quick_Devis.NET
Partial Public Class frmUpdateRows
    ''' <summary>
    ''' Taken from frmEstimate.MatchingEstimate; every query, setting write and update in this
    ''' dialog goes through it.
    ''' </summary>
    Private estimate As Estimate
    ''' <summary>
    ''' Column id to ColumnDefiner for the current view, filled once in Initialize; btnUpdate_Click
    ''' resolves the checked items through it and finds each price column's currency companion in
    ''' it.
    ''' </summary>
    Private varcols As Dictionary(Of String, ColumnDefiner)
    ''' <summary>
    ''' Being a SortedList, it keeps lstUpdate in alphabetical order of display name.
    ''' </summary>
    Private ColNames As New SortedList(Of String, String)
    ' in sortedlist: 1) Displayname, 2) reference
    Private ColNamesDefaultChecked As New List(Of String)
    Private txtbox As TextBox
    ''' <summary>
    ''' Remembers the current layout so dimframe only resizes when the requested size differs;
    ''' starts True to match the large layout.
    ''' </summary>
    Private frmlarge As Boolean = True
    ''' <summary>
    ''' Filled by btnUpdate_Click with the database list entries the user left unchecked; passed to
    ''' the update as databases to skip.
    ''' </summary>
    Public ExcludeStr() As String
    ''' <summary>
    ''' Bitmask of identification fields that are not compared: 1 Reference, 2 Description, 4
    ''' Family, 8 Manufacturer, 16 UserDefinedField.
    ''' </summary>
    Public IdentifyOn As Integer = 0
    ''' <summary>
    ''' Set only by the nomenclature constructor; an empty value makes the filter fall back to
    ''' indexes starting with 001.
    ''' </summary>
    Private TaskIndex As String
    ''' <summary>
    ''' FirstRow 0 means the whole task; a range is applied only when FirstRow &gt; 0 and LastRow
    ''' &gt;= FirstRow.
    ''' </summary>
    Private FirstRow As Integer
    Private LastRow As Integer
    ''' <summary>
    ''' Handed to clUndo.BeginTransaction when a single minute is updated with undo.
    ''' </summary>
    Private PositionInfo As clUndoBase2.PositionInfo
    ''' <summary>
    ''' Mirrors btnWholeEstimate; when True the task and row filters are dropped and updates use the
    ''' task index "All".
    ''' </summary>
    Private EntireEstimate As Boolean = False
    ''' <summary>
    ''' Set by frmUpdateRows_Load: True when there is no task index, the whole estimate is chosen,
    ''' or the BoQ row is not a minute; a True value sends DbaseUpdateRows down the path without
    ''' undo.
    ''' </summary>
    Private Branch As Boolean = False
    ''' <summary>
    ''' Used only in article view, both to build the TaskReferences join table and to limit the row
    ''' update.
    ''' </summary>
    Private TaskRefs As List(Of Estimate.TaskReference) = Nothing
    ''' <summary>
    ''' Column ids that trigger a warning in btnUpdate_Click when they are among the fields to
    ''' update.
    ''' </summary>
    Private ExcludeFields As List(Of String) = Nothing
    Private ViewID As String = "" '"N" for article view, "M" for nomenclature view'
    Private View As Estimate.View  ' can be 0 (for nomenclature) or 1 (for article)'
    ''' <summary>
    ''' Rebuilt on each update click; its keys are the column ids to refresh and every value is
    ''' Nothing.
    ''' </summary>
    Public Fields As Dictionary(Of String, Object)

    ''' <summary>
    ''' Keeps clUndo and PositionInfo so a single-minute article update can be undone; ViewID and
    ''' View are set before Initialize because Initialize reads both.
    ''' </summary>
    Friend Sub New(frmEstimate As frmEstimate, TaskIndex As String, PositionInfo As clUndoBase2.PositionInfo, Optional FirstRow As Integer = 0, Optional LastRow As Integer = 0, Optional ExcludeFields As List(Of String) = Nothing)
        'Update called from nomenclature table'
        ' This call is made with constant taskindex, firstrow and lastrow during editing within nomenclature table '

        MyBase.New()
        'This call is required by Windows Form Designer.'
        InitializeComponent()
        Me.frmEstimate = frmEstimate
        estimate = frmEstimate.MatchingEstimate
        Me.clUndo = frmEstimate.clUndo
        Me.TaskIndex = TaskIndex
        Me.FirstRow = FirstRow
        Me.LastRow = LastRow
        Me.PositionInfo = PositionInfo
        Me.ExcludeFields = ExcludeFields
        ViewID = "M"
        View = Estimate.View.Nomenclature
        Initialize()

        'Initialize() is required after the InitializeComponent() call'
    End Sub

    ''' <summary>
    ''' Leaves clUndo, PositionInfo, TaskIndex and the row range unset; the article branch of
    ''' DbaseUpdateRows does not read them.
    ''' </summary>
    Friend Sub New(frmEstimate As frmEstimate, TaskRefs As List(Of Estimate.TaskReference), Optional ExcludeFields As List(Of String) = Nothing)
        'Update called from article view '

        MyBase.New()
        'This call is required by Windows Form Designer.'
        InitializeComponent()
        Me.frmEstimate = frmEstimate
        estimate = frmEstimate.MatchingEstimate
        Me.TaskRefs = TaskRefs
        Me.ExcludeFields = ExcludeFields
        ViewID = "N"
        View = Estimate.View.Article
        Initialize()

        'Initialize() is required after the InitializeComponent() call'
    End Sub


    ''' <summary>
    ''' Every query gets the base filter: rows of the current progress statement, line number above
    ''' zero and no internal article reference. A task filter is added only in nomenclature view
    ''' when the whole estimate is not chosen. The pattern is bound as a parameter on the SQL
    ''' command passed in, so the caller must run the clause on that same command.
    ''' </summary>
    Private Function GetWhereClause(ByVal SQL As SQLiteCommand) As String

        'generates filter for databases to be included in list boxes'

        Dim whereclause As String
        ' The progress statement number is concatenated into the text, not bound as a parameter.
        whereclause = " Where m.ProgressStatementItBelongs = " & estimate.ProgressStatement _
            & " AND m.Linenumber > 0 AND m.ReferenceToInternalArticle = ''"

        If Not EntireEstimate Then
            If ViewID = "M" Then
                If TaskIndex = "" Then
                    whereclause &= " AND m.TaskIndex like '001%'"
                Else
                    ' The trailing % makes LIKE match every task index that begins with the
                    ' significant part, so rows of the task and of any index under that prefix are
                    ' included.
                    Dim significantpart As String = CommonFunctions.GetSignificantPart(TaskIndex)
                    whereclause &= " AND m.TaskIndex like @TaskIndexPattern"
                    SQL.Parameters.AddWithValue("@TaskIndexPattern", significantpart & "%")
                    ' For FirstRow 5 and LastRow 12 this appends Linenumber >= 5 AND Linenumber <=
                    ' 12; FirstRow 0 leaves the whole task in scope.
                    If FirstRow > 0 And LastRow >= FirstRow Then whereclause &= " AND m.Linenumber >= " & FirstRow & " AND m.Linenumber <= " & LastRow
                End If
            End If
        End If

        Return whereclause

    End Function


    ''' <summary>
    ''' Builds the entries shown in lstDatabase as "NN - filename". Only set databases (.GRP) are
    ''' kept when chkSets is checked and only article databases (.QDB) when chkArticles is checked,
    ''' so with both unchecked the list is empty.
    ''' </summary>
    Private Function GetDatabases() As List(Of String)
        'returns unique list of databases'

        GetDatabases = New List(Of String)

        Dim SQL As SQLiteCommand = New SQLite.SQLiteCommand("", estimate.EstimateConnection)
        ' Nomenclature view and whole-estimate scope query Minutes directly; article view joins
        ' the TaskReferences table so only the referenced rows count.
        If ViewID = "M" Or EntireEstimate Then
            SQL.CommandText = "Select distinct DatabasePath, DatabaseSource from Minutes m " & GetWhereClause(SQL)
        Else
            'For article view!'
            estimate.CreateTaskRefTable(TaskRefs.ToArray)
            SQL.CommandText = "Select distinct DatabasePath, DatabaseSource from Minutes m Inner Join TaskReferences t On m.RowID = t.RowID " & GetWhereClause(SQL)
        End If
        Dim SQLAdapter As SQLite.SQLiteDataAdapter = New SQLite.SQLiteDataAdapter(SQL)
        Dim datatable As New DataTable
        SQLAdapter.Fill(datatable)
        For Each dro As DataRow In datatable.Rows

            ' DatabasePath is a numeric slot; rows with slot 0 or an empty source are skipped by
            ' the test below.
            Dim DatabasePath As Integer = dro("DatabasePath")
            Dim DatabaseSource As String = dro("DatabaseSource")

            ' ToUpper makes the extension test case-insensitive.
            If DatabasePath <> 0 And DatabaseSource <> "" _
                    And ((DatabaseSource.ToUpper.EndsWith(".GRP") And chkSets.Checked) Or (DatabaseSource.ToUpper.EndsWith(".QDB") And chkArticles.Checked)) Then
                ' Replaces the stored name with the file name of the latest database found in the
                ' folder for that slot, so rows pointing at older files of the same directory
                ' produce the same entry.
                DatabaseSource = IO.Path.GetFileName(Common.GetLatestDatabaseInDirectory(Common.CombineDatabasePath(frmEstimate.MyAPI.GetDatabasePath(DatabasePath, True, False), DatabaseSource)))
                ' PadLeft keeps the slot at two digits: slot 7 with file Base.qdb gives "07 -
                ' Base.qdb", while slot 12 stays "12".
                Dim newentry As String = DatabasePath.ToString.PadLeft(2, "0") & " - " & DatabaseSource
                ' Needed because different stored sources can resolve to the same latest file.
                If Not GetDatabases.Contains(newentry) Then GetDatabases.Add(newentry)
            End If
        Next

    End Function


    ''' <summary>
    ''' Runs from both constructors after the controls exist. It turns the view's column definitions
    ''' into lstUpdate items and restores the lstUpdate checks and the matching and update-also
    ''' checkboxes from frmEstimate's comma-separated setting strings.
    ''' </summary>
    Private Sub Initialize()
        'Fills colnames for both views'

        CheckchkAllCriteria()

        ' GetColumnDefinitionMap supplies the column set of the current view, so nomenclature and
        ' article views offer different columns.
        varcols = estimate.GetColumnDefinitionMap(View, True, "")

        'gets available columns to be updated'
        For Each column As ColumnDefiner In varcols.Values
            Dim forceprice As ColumnDefiner = Nothing
            Dim colname As String = column.HardColumnName
            ' Identification fields are handled by the matching and update-also checkboxes, and
            ' currency columns are attached to their price column below, so none of them gets its
            ' own item here.
            Select Case colname
                Case "Reference", "Description", "Manufacturer", "UserDefinedField", "Family", "DatabasePath", "DatabaseSource", "ArticleDate", "AlterDate", _
                    "CurrencyPL", "CurrencyOfForcedPrice", "CurrencyOfForcedPriceMT", "CurrencyOfForcedPriceWF", "CurrencyMT"
                    Continue For
            End Select

            ' Finds the currency companion of a price column by rewriting its id, e.g.
            ' "X_ForcedSellingPricePerUnit" becomes "X_CurrencyOfForcedPrice" and "X_CostPerUnit"
            ' becomes "X_Currency"; for other columns forceprice stays Nothing.
            Select Case column.HardColumnName
                Case "ForcedSellingPricePerUnit" : forceprice = varcols("CurrencyOfForcedPrice")
                Case "ForcedSellingPricePerUnitMT"  ' In case of multiple tasks'
                    forceprice = varcols(column.ColumnId.Replace("_ForcedSellingPricePerUnit", "_CurrencyOfForcedPrice"))
                Case "ForcedSellingPricePerUnitWF"  ' In case of workforce'
                    forceprice = varcols(column.ColumnId.Replace("_ForcedSellingPricePerUnit", "_CurrencyOfForcedPrice"))
                Case "CostPerUnitMT" : forceprice = varcols(column.ColumnId.Replace("_CostPerUnit", "_Currency"))
            End Select

            ' Only non-system columns flagged for articles are offered.
            If Not column.ReservedForSystem AndAlso column.ForArticles = 1 Then
                ' When two columns share a display name, only the first one met gets an item.
                If Not ColNames.ContainsKey(column.ShownName("")) Then
                    Select Case column.ColumnId
                        Case "EmbeddedExcel", "EmbeddedWord"
                            ' Embedded document columns are offered only when the user profile
                            ' marks them editable in this view.
                            If Not estimate.UserProfile.GetColumnProfile(ViewID, column.ColumnId, "", "").Editable Then Continue For
                        Case Else
                            ' A column that accepts no entry is kept only when it has a currency
                            ' companion that does.
                            If column.AllowEntry = 0 AndAlso (forceprice.ColumnId = "" OrElse forceprice.AllowEntry = 0) Then Continue For
                    End Select
                    ' Both price and currency editable gives one item with the PlusCurrency suffix
                    ' mapped to the price column, and btnUpdate_Click adds the currency column
                    ' later; if only one of them is editable, the item maps to that one under its
                    ' own name.
                    Select Case colname
                        Case "ForcedSellingPricePerUnit", "ForcedSellingPricePerUnitMT", "ForcedSellingPricePerUnitWF", "CostPerUnitMT"
                            If column.AllowEntry = 1 AndAlso forceprice.AllowEntry = 1 Then
                                ColNames.Add(column.ShownName("") & My.Resources.Resources.PlusCurrency, column.ColumnId)
                            ElseIf column.AllowEntry = 1 Then
                                ColNames.Add(column.ShownName(""), column.ColumnId)
                            ElseIf forceprice.AllowEntry = 1 Then
                                ColNames.Add(forceprice.ShownName(""), forceprice.ColumnId)
                            End If
                        Case Else
                            ' Line breaks in a display name are removed so the item fits on one
                            ' line of the list.
                            ColNames.Add(column.ShownName("").Replace(vbCrLf, ""), column.ColumnId)
                    End Select

                End If
                ' These columns form the default checked set used when no update list was saved.
                Select Case colname
                    Case "Unit", "MaterialKindID", "Rebate", "CostPerUnitMT", "TimeKindID", "TimePerUnit"
                        ColNamesDefaultChecked.Add(column.ColumnId)

                End Select
            End If
        Next column


        'Check and fill update and database lists''
        Dim formupdatefields() As String = frmEstimate.UpdateFields.Split(",")

        For Each dispname As String In ColNames.Keys

            Dim colref As Object = ColNames(dispname)

            ' With no saved list the defaults apply; otherwise an item is checked only when its
            ' column id appears in the saved list.
            If frmEstimate.UpdateFields = "" Then
                Me.lstUpdate.Items.Add(dispname, ColNamesDefaultChecked.Contains(CStr(colref)))
            Else
                Me.lstUpdate.Items.Add(dispname, formupdatefields.Contains(CStr(colref)))
            End If

        Next
        ' Collecting formmatching and formupdatealsofields to fill checkboxes according to value '
        ' if they are not empty otherwise all checkboxes are checked by default at start'
        Dim formmatchingfields() As String = frmEstimate.MatchingFields.Split(",")
        ' With no saved matching list all five criteria are checked; otherwise only the listed
        ' ones are set, and the rest keep their designer state.
        If frmEstimate.MatchingFields = "" Then
            chkMReference.Checked = True
            chkMDescription.Checked = True
            chkMManufacturer.Checked = True
            chkMUserField.Checked = True
            chkMFamily.Checked = True
        Else
            For Each colref As String In formmatchingfields

                Select Case colref
                    Case "Reference"
                        chkMReference.Checked = True
                    Case "Description"
                        chkMDescription.Checked = True
                    Case "Manufacturer"
                        chkMManufacturer.Checked = True
                    Case "UserDefinedField"
                        chkMUserField.Checked = True
                    Case "Family"
                        chkMFamily.Checked = True
                End Select
            Next
        End If

        ' Same rule for the fields that are overwritten together with the update.
        Dim formupdatealsofields() As String = frmEstimate.UpdateAlsoFields.Split(",")
        If frmEstimate.UpdateAlsoFields = "" Then
            chkUReference.Checked = True
            chkUDescription.Checked = True
            chkUManufacturer.Checked = True
            chkUUserField.Checked = True
            chkUFamily.Checked = True
        Else
            For Each colref As String In formupdatealsofields
                Select Case colref
                    Case "Reference"
                        chkUReference.Checked = True
                    Case "Description"
                        chkUDescription.Checked = True
                    Case "Manufacturer"
                        chkUManufacturer.Checked = True
                    Case "UserDefinedField"
                        chkUUserField.Checked = True
                    Case "Family"
                        chkUFamily.Checked = True
                End Select
            Next
        End If

    End Sub

    ''' <summary>
    ''' Also called with a Nothing sender by the scope and sets/articles handlers to refresh.
    ''' Rebuilds the database list, adds new entries checked and drops stale ones, so entries still
    ''' present keep the user's check state. It then chooses the scope label.
    ''' </summary>
    Private Sub frmUpdateRows_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Try
            ' get list of databases within current task'
            Dim dblist As List(Of String) = GetDatabases()

            If dblist.Count > 0 Then
                For Each dbase As String In dblist
                    ' An entry already listed keeps its current check state.
                    If Not lstDatabase.Items.Contains(dbase) Then
                        lstDatabase.Items.Add(dbase, True)
                    End If
                Next
                ' Emptying databases not in dblist first search'
                Dim newlist As New List(Of String)
                For Each dbase As String In lstDatabase.Items
                    If Not dblist.Contains(dbase) Then newlist.Add(dbase)
                Next
                For Each dbase As String In newlist
                    lstDatabase.Items.Remove(dbase)
                Next
            Else
                lstDatabase.Items.Clear()
            End If

            ' Filling info label according to what is to be updated'
            Dim scopelabel As String = ""
            If ViewID = "M" Then
                Dim lbl As String = ""
                ' Reads the task label and minute flag from BoQ; if the query does not return
                ' exactly one row, the label stays empty and Branch keeps its previous value.
                If Not EntireEstimate And TaskIndex <> "" Then
                    Dim SQLReader As New SQLiteCommand("SELECT BOQLabel, BOQIsAMinute FROM BoQ WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BOQHEXINDEX = @TaskIndex", estimate.EstimateConnection)
                    SQLReader.Parameters.AddWithValue("@TaskIndex", TaskIndex)
                    Dim dataad As New SQLiteDataAdapter(SQLReader)
                    Dim data As New DataTable
                    dataad.Fill(data)
                    If data.Rows.Count = 1 Then
                        lbl = data.Rows(0).Item("BOQLabel").ToString
                        Branch = Not CBool(data.Rows(0).Item("BOQIsAMinute"))
                    End If
                Else : Branch = True
                End If
                ' The label depends on the two estimate flags DatabaseOfEstimate and Hat; with
                ' neither set, Scope4 is used.
                If EntireEstimate Then
                    If estimate.DatabaseOfEstimate AndAlso estimate.Hat Then
                        scopelabel = My.Resources.Resources.Scope1
                    ElseIf estimate.DatabaseOfEstimate Then
                        scopelabel = My.Resources.Resources.Scope2
                    ElseIf estimate.Hat Then
                        scopelabel = My.Resources.Resources.Scope3
                    Else
                        scopelabel = My.Resources.Resources.Scope4
                    End If
                Else
                    If TaskIndex = "" Then
                        If estimate.DatabaseOfEstimate AndAlso estimate.Hat Then
                            scopelabel = My.Resources.Resources.Scope5
                        ElseIf estimate.DatabaseOfEstimate Then
                            scopelabel = My.Resources.Resources.Scope6
                        ElseIf estimate.Hat Then
                            scopelabel = My.Resources.Resources.Scope7
                        Else
                            scopelabel = My.Resources.Resources.Scope4
                        End If
                    ElseIf TaskIndex = "Z".PadRight(24, "Z") Then
                        If FirstRow = 0 Then
                            scopelabel = My.Resources.Resources.ScopeOverheadMinute1
                        Else
                            ' The row range fills the format placeholders, e.g. rows 5 and 12 for
                            ' a range of 5 to 12.
                            scopelabel = String.Format(My.Resources.Resources.ScopeOverheadMinute2, FirstRow, LastRow)
                        End If
                    ElseIf TaskIndex = "Y".PadRight(24, "Y") Then
                        If FirstRow = 0 Then
                            scopelabel = My.Resources.Resources.ScopeDBOfEstimate1
                        Else
                            scopelabel = String.Format(My.Resources.Resources.ScopeDBOfEstimate2, FirstRow, LastRow)
                        End If
                    ElseIf Branch Then
                        scopelabel = String.Format(My.Resources.Resources.ScopeBranch, lbl)
                    Else
                        If FirstRow = 0 Then
                            scopelabel = String.Format(My.Resources.Resources.ScopeTask1, lbl)
                        Else
                            scopelabel = String.Format(My.Resources.Resources.ScopeTask2, lbl, FirstRow, LastRow)
                        End If
                    End If
                End If
                ' Refresh calls pass Nothing, so articles are forced on only during the real Load;
                ' setting the box raises chkArticles_CheckedChanged, which reloads again with
                ' Nothing.
                If sender IsNot Nothing Then
                    chkArticles.Checked = True
                End If
            Else
                If EntireEstimate Then
                    If estimate.DatabaseOfEstimate AndAlso estimate.Hat Then
                        scopelabel = My.Resources.Resources.Scope1
                    ElseIf estimate.DatabaseOfEstimate Then
                        scopelabel = My.Resources.Resources.Scope2
                    ElseIf estimate.Hat Then
                        scopelabel = My.Resources.Resources.Scope3
                    Else
                        scopelabel = My.Resources.Resources.Scope4
                    End If
                Else
                    scopelabel = My.Resources.Resources.ScopeNomenclatures
                End If
                ' In article view sets cannot be chosen, so articles are forced on and both boxes
                ' are locked.
                If sender IsNot Nothing Then
                    chkSets.Enabled = False
                    chkArticles.Checked = True
                    chkArticles.Enabled = False
                End If
            End If
            lblScope.Text = scopelabel
        Catch ex As Exception
            MyError(ex, True)
        End Try

    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Requires at least one checked update field, then builds Fields, the database lists and
    ''' IdentifyOn, saves the choices back to the estimate and frmEstimate, and closes with OK only
    ''' when DbaseUpdateRows succeeds.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpdate.Click

        Try
            If lstUpdate.CheckedIndices.Count = 0 Then
                MsgBox(My.Resources.Resources.UpdateRows_MsgAtLeastOneUpdateField, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                Exit Sub
            End If

            Fields = New Dictionary(Of String, Object)

            ' Starts from the saved id list so changes can be detected; ids no longer in varcols
            ' are dropped and force the list to be rewritten.
            Dim newcolids As List(Of String) = frmEstimate.UpdateFields.Split(",").ToList

            Dim updatefieldsneedfix As Boolean = False
            Dim nocols As New List(Of String)

            For Each colid As String In newcolids
                If Not varcols.ContainsKey(colid) Then nocols.Add(colid)
            Next

            ' Ids are removed in a second loop because newcolids cannot change while the first
            ' loop enumerates it.
            For Each colid As String In nocols
                updatefieldsneedfix = True
                newcolids.Remove(colid)
            Next

            ' Filling dictionary field with checked update fields
            ' if a previously checked no longer available, it is removed from newcolids
            ' similarily, if newly checked, it is added to newcolids'
            For Each dispname As String In lstUpdate.Items

                ' For an item shown with the PlusCurrency suffix the id is the price column, so
                ' its currency companion is added next.
                Dim colref As ColumnDefiner = varcols(ColNames(dispname))
                If lstUpdate.CheckedItems.Contains(dispname) Then
                    Fields.Add(ColNames(dispname), Nothing)
                    Dim forceprice As New ColumnDefiner

                    Select Case colref.HardColumnName
                        Case "ForcedSellingPricePerUnit" : forceprice = varcols("CurrencyOfForcedPrice")
                        Case "ForcedSellingPricePerUnitMT"  ' In case of multiple tasks'
                            forceprice = varcols(colref.ColumnId.Replace("_ForcedSellingPricePerUnit", "_CurrencyOfForcedPrice"))
                        Case "ForcedSellingPricePerUnitWF"  ' In case of workforce'
                            forceprice = varcols(colref.ColumnId.Replace("_ForcedSellingPricePerUnit", "_CurrencyOfForcedPrice"))
                        Case "CostPerUnitMT" : forceprice = varcols(colref.ColumnId.Replace("_CostPerUnit", "_Currency"))
                    End Select

                    ' The companion goes into Fields only when it has an id and accepts entry; an
                    ' item mapped directly to a currency column finds no companion here.
                    If forceprice.ColumnId <> "" AndAlso forceprice.AllowEntry = 1 Then
                        Fields.Add(forceprice.ColumnId, Nothing)
                    End If

                    ' Keeps the saved list in step with the checks: newly checked ids are added
                    ' and unchecked ones removed.
                    If Not newcolids.Contains(colref.ColumnId) Then
                        updatefieldsneedfix = True
                        newcolids.Add(colref.ColumnId)
                    End If
                Else
                    If newcolids.Contains(colref.ColumnId) Then
                        updatefieldsneedfix = True
                        newcolids.Remove(colref.ColumnId)
                    End If

                End If
            Next

            ' The list is rewritten when it changed or was never saved. If it would be empty,
            ' "#dummy#" is stored instead; on the next Initialize that value is non-empty, so no
            ' item is checked rather than the defaults.
            If updatefieldsneedfix Or frmEstimate.UpdateFields = "" Then
                ' Fill UpdateFields with columnids of update fields if these are changed to keep UpdateFields up-to date'
                Dim updatefields As String = ""
                For Each colid As String In newcolids
                    updatefields &= colid & ","
                Next
                updatefields = updatefields.TrimEnd(",")
                If updatefields = "" Then updatefields = "#dummy#"
                estimate.SetInformation("UpdateFields", 0.0, updatefields, True, True)
                frmEstimate.UpdateFields = updatefields
            End If

            ' Fill UpdateAlsoFields with checked update fields
            Dim updatealsofields As String = ""
            ' The update-also boxes add identification fields to Fields and build the saved string
            ' in the fixed order Description, Family, Manufacturer, Reference, UserDefinedField.
            If chkUDescription.Checked Then
                Fields.Add("Description", Nothing)
                updatealsofields &= "Description,"
            End If
            If chkUFamily.Checked Then
                Fields.Add("Family", Nothing)
                updatealsofields &= "Family,"
            End If
            If chkUManufacturer.Checked Then
                Fields.Add("Manufacturer", Nothing)
                updatealsofields &= "Manufacturer,"
            End If
            If chkUReference.Checked Then
                ' Reference is not overwritten while it is a matching criterion, whereas the other
                ' matched fields are still added because their update-also box is forced checked.
                If Not chkMReference.Checked Then Fields.Add("Reference", Nothing)
                updatealsofields &= "Reference,"
            End If
            If chkUUserField.Checked Then
                Fields.Add("UserDefinedField", Nothing)
                updatealsofields &= "UserDefinedField,"
            End If
            updatealsofields = updatealsofields.TrimEnd(",")
            ' Written back only when it differs from the saved value.
            If updatealsofields <> frmEstimate.UpdateAlsoFields Then
                estimate.SetInformation("UpdateAlsoFields", 0.0, updatealsofields, True, True)
                frmEstimate.UpdateAlsoFields = updatealsofields
            End If

            ' Create arrays to exclude and include databases from update'
            ' Checked databases are always included'
            Dim ExcludeDB As New Hashtable
            Dim IncludeDB As New List(Of String)
            For counter As Integer = 0 To lstDatabase.Items.Count - 1
                ExcludeDB.Add(lstDatabase.Items(counter), 0)
            Next
            For counter As Integer = 0 To lstDatabase.CheckedItems.Count - 1
                If ExcludeDB.ContainsKey(lstDatabase.CheckedItems(counter)) Then
                    ExcludeDB.Remove(lstDatabase.CheckedItems(counter))
                End If
                IncludeDB.Add(lstDatabase.CheckedItems(counter))
            Next
            ' With every entry checked the count is 0 and ReDim to -1 gives an empty array.
            ReDim Me.ExcludeStr(ExcludeDB.Count - 1)
            For counter As Integer = 0 To ExcludeDB.Count - 1
                Me.ExcludeStr(counter) = ExcludeDB.Keys(counter)
            Next

            ' Fill FormmatchingFields and Identifyon'
            IdentifyOn = 0
            Dim formmatchingfields As String = ""
            If Not chkMDescription.Checked Then
                Identifyon += 2
            Else
                formmatchingfields &= "Description,"
            End If
            If Not chkMFamily.Checked Then
                Identifyon += 4
            Else
                formmatchingfields &= "Family,"
            End If
            If Not chkMManufacturer.Checked Then
                Identifyon += 8
            Else
                formmatchingfields &= "Manufacturer,"
            End If
            If Not chkMReference.Checked Then
                Identifyon += 1
            Else
                formmatchingfields &= "Reference,"
            End If
            If Not chkMUserField.Checked Then
                Identifyon += 16
            Else : formmatchingfields &= "UserDefinedField,"
            End If
            formmatchingfields = formmatchingfields.TrimEnd(",")

            ' Saved only when the comma-separated list of checked criteria changed.
            If formmatchingfields <> frmEstimate.MatchingFields Then
                estimate.SetInformation("MatchingFields", 0.0, formmatchingfields, True, True)
                frmEstimate.MatchingFields = formmatchingfields
            End If

            ' Names each hosting-oriented field that is about to be updated; the warning is shown
            ' only for a limited scope and does not stop the update.
            If ExcludeFields IsNot Nothing Then
                Dim excludedfields As String = ""
                For Each fld As String In ExcludeFields
                    If Fields.ContainsKey(fld) Then excludedfields &= "  " & varcols(fld).ShownNameNoSlash("", False, False) & vbCrLf
                Next
                If excludedfields <> "" Then
                    If Not EntireEstimate Then
                        excludedfields = My.Resources.Resources.FollowingFieldsAreHostingOriented & vbCrLf & excludedfields
                        MsgBox(excludedfields, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                    End If
                End If
            End If

            ' On False the dialog stays open so the user can adjust the selection.
            If DbaseUpdateRows(Fields, IdentifyOn, ExcludeStr, IncludeDB) Then
                DialogResult = DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Unchecking the last criterion is undone by CheckCompareFields and the handler exits. A
    ''' matched field must also be written, so its update-also box is checked and locked, and
    ''' unchecking the criterion unlocks it again. The tri-state summary box is then recomputed.
    ''' </summary>
    Private Sub chkMDescription_CheckedChanged(sender As Object, e As EventArgs) Handles chkMDescription.CheckedChanged
        If CheckCompareFields(sender) Then
            Exit Sub
        End If
        chkUDescription.Enabled = Not chkMDescription.Checked
        If chkMDescription.Checked Then chkUDescription.Checked = True
        CheckchkAllCriteria()

    End Sub

    Private Sub chkMReference_CheckedChanged(sender As Object, e As EventArgs) Handles chkMReference.CheckedChanged
        ' Same pattern as the Description handler, applied to Reference.
        If CheckCompareFields(sender) Then Exit Sub
        chkUReference.Enabled = Not chkMReference.Checked
        If chkMReference.Checked Then chkUReference.Checked = True
        CheckchkAllCriteria()
    End Sub

    Private Sub chkMFamily_CheckedChanged(sender As Object, e As EventArgs) Handles chkMFamily.CheckedChanged
        ' Same pattern as the Description handler, applied to Family.
        If CheckCompareFields(sender) Then Exit Sub
        chkUFamily.Enabled = Not chkMFamily.Checked
        If chkMFamily.Checked Then chkUFamily.Checked = True
        CheckchkAllCriteria()
    End Sub

    Private Sub chkMManufacturer_CheckedChanged(sender As Object, e As EventArgs) Handles chkMManufacturer.CheckedChanged
        ' Same pattern as the Description handler, applied to Manufacturer.
        If CheckCompareFields(sender) Then Exit Sub
        chkUManufacturer.Enabled = Not chkMManufacturer.Checked
        If chkMManufacturer.Checked Then chkUManufacturer.Checked = True
        CheckchkAllCriteria()
    End Sub

    Private Sub chkMUserField_CheckedChanged(sender As Object, e As EventArgs) Handles chkMUserField.CheckedChanged
        ' Same pattern as the Description handler, applied to UserDefinedField.
        If CheckCompareFields(sender) Then Exit Sub
        chkUUserField.Enabled = Not chkMUserField.Checked
        If chkMUserField.Checked Then chkUUserField.Checked = True
        CheckchkAllCriteria()
    End Sub

    ''' <summary>
    ''' Returns True only when an uncheck would leave no matching criterion; it then warns and
    ''' re-checks the sender, which raises the handler again with the box checked so the normal path
    ''' runs.
    ''' </summary>
    Private Function CheckCompareFields(sender As CheckBox) As Boolean

        If sender.Checked = False Then
            If (chkMDescription.Checked Or chkMFamily.Checked Or chkMManufacturer.Checked Or
                chkMReference.Checked Or chkMUserField.Checked) = False Then
                MsgBox(My.Resources.Resources.UpdateRows_MsgAtLeastOneCompareField, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                sender.Checked = True
                Return True
            Else
                Return False
            End If
        Else : Return False
        End If

    End Function

    ''' <summary>
    ''' Joins three resource texts into one information message about the matching fields.
    ''' </summary>
    Private Sub btnInfo_Click(sender As Object, e As EventArgs) Handles btnInfo.Click
        MsgBox("" &
        My.Resources.Resources.FieldsHaveNoEffectForReferenceOnlyDatabases &
        My.Resources.Resources.RecommendedToLeaveAllCheckBoxesChecked &
        String.Format(My.Resources.Resources.WhenUncheckingBeSureThisIsWhatYouWant, vbCrLf),
        MsgBoxStyle.Information, My.Resources.Resources.MatchingFieldsInfo, 0)

    End Sub

    Private Sub ChkAllCriteriaSame_CheckedChanged(sender As Object, e As EventArgs) Handles ChkAllCriteriaSame.CheckedChanged
        'control minutes filters'
        'checked: all minutes of same criteria'
        'indeterminate: criteria mixed among minutes'
        'unchecked: choose one crit for all minutes'

        chkAllCheck()

    End Sub

    ''' <summary>
    ''' The compact layout is used when all criteria are marked the same or articles are not being
    ''' updated; the unchecked and indeterminate states expand it. The update-field controls are
    ''' visible only while articles are checked.
    ''' </summary>
    Public Sub chkAllCheck()

        If ChkAllCriteriaSame.CheckState = CheckState.Checked OrElse Not chkArticles.Checked Then
            dimframe(False)
        ElseIf ChkAllCriteriaSame.CheckState = CheckState.Unchecked Then
            dimframe(True)
        ElseIf ChkAllCriteriaSame.CheckState = CheckState.Indeterminate Then
            dimframe(True)
        End If

        LineShape1.Visible = chkArticles.Checked
        LineShape3.Visible = chkArticles.Checked
        LblUpdate.Visible = chkArticles.Checked
        Label1.Visible = chkArticles.Checked
        lstUpdate.Visible = chkArticles.Checked
        ChkAllCriteriaSame.Visible = chkArticles.Checked

    End Sub
    ''' <summary>
    ''' Does nothing when the layout already has the requested size. The large layout is 100 pixels
    ''' taller (panel 480, form 554, against 380 and 454). Shrinking also checks every criterion,
    ''' because the hidden matching boxes must all apply.
    ''' </summary>
    Private Sub dimframe(ByVal Large As Boolean)
        If frmlarge <> Large Then
            If Large Then
                Panel1.Height = 480
                Me.Height = 554
                LineShape2.Visible = True
                lblUpdatealso.Visible = True
                btnInfo.Visible = True
            Else
                Panel1.Height = 380
                Me.Height = 454
                LineShape2.Visible = False
                lblUpdatealso.Visible = False
                btnInfo.Visible = False
                checkAll()
            End If
            frmlarge = Large
        End If
    End Sub

    ''' <summary>
    ''' Sets Checked when all five criteria are on and refreshes the layout, otherwise
    ''' Indeterminate; it never sets Unchecked.
    ''' </summary>
    Private Sub CheckchkAllCriteria()
        If chkMDescription.Checked _
            AndAlso chkMFamily.Checked _
            AndAlso chkMManufacturer.Checked _
            AndAlso chkMReference.Checked _
            AndAlso chkMUserField.Checked Then
            ChkAllCriteriaSame.CheckState = CheckState.Checked
            chkAllCheck()
        Else
            ChkAllCriteriaSame.CheckState = CheckState.Indeterminate
        End If

    End Sub
    ''' <summary>
    ''' Each assignment raises that box's CheckedChanged handler, which locks and checks the
    ''' matching update-also box.
    ''' </summary>
    Private Sub checkAll()
        chkMDescription.Checked = True
        chkMFamily.Checked = True
        chkMManufacturer.Checked = True
        chkMReference.Checked = True
        chkMUserField.Checked = True

    End Sub
    ''' <summary>
    ''' Opens the Update_Article help topic and marks the event handled so no other help handling
    ''' runs.
    ''' </summary>
    Private Sub frmGlossary_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested
        clHelp.GetHelp(Me, "Update_Article", "")
        hlpevent.Handled = True
    End Sub

    ''' <summary>
    ''' Changing the scope reruns the load so the database list and scope label match the new
    ''' filter.
    ''' </summary>
    Private Sub btnWholeEstimate_CheckedChanged(sender As Object, e As EventArgs) Handles btnWholeEstimate.CheckedChanged
        EntireEstimate = btnWholeEstimate.Checked
        frmUpdateRows_Load(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Runs the selected updates and returns True on success. A set update with no database chosen
    ''' is refused before anything changes.
    ''' </summary>
    Friend Function DbaseUpdateRows(ByVal Fields As Dictionary(Of String, Object), ByVal Identifyon As Integer, ByVal ExcludeDB() As String,
                              ByVal RestrictedToDB As List(Of String)) As Boolean

        ' Continueontimeoutmessage "' is an Dim parm for the update procedure, as the procedure will restart from the last updated row, however it is need in-case a time-out occurs with lost connection, forcing another user to disallow for an other update to take place. This is not of use in case a timeout occurs while not performing -effectively- an update.
        'ContinueOnTimeOutMessage' is therefor used to check if the update procedure was not called within the purpose of finishing off a previously interrupted update. Style of a time-out update is 'ContinueOnTimeOutMessage' = 1

        Const ContinueOnTimeOutMessage As Integer = 0
        Const DuplicateString As String = ""

        If chkSets.Checked AndAlso RestrictedToDB.Count = 0 Then
            MsgBox(My.Resources.Resources.NoSetsSelected, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
            Return False
        End If

        ' The BoQ is unprotected for the update and the Finally block protects it again on every
        ' exit, including early returns.
        If ViewID = "M" Then
            Try
                Dim wb As IWorkbook = Nothing
                frmEstimate.UnprotectBOQ()
                ' Updates of the whole estimate, of no task or of a branch are not recorded for
                ' undo. When the estimate has unsaved changes the user chooses: Yes saves first
                ' and aborts if saving fails, No continues, Cancel aborts. The undo stack is reset
                ' afterwards.
                If TaskIndex = "" OrElse Branch OrElse EntireEstimate Then
                    If estimate.mustrecord Then
                        Select Case MsgBox(String.Format(My.Resources.Resources.NoUndoPossibleForUpdate, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, _
                                           My.Resources.Resources.General_Question, MsgBoxResult.No)
                            Case MsgBoxResult.Yes : If Not frmEstimate.Save_Executed(Nothing, Nothing) Then Return False
                            Case MsgBoxResult.No ' do nothing as lorsatro will continue '
                            Case MsgBoxResult.Cancel : Return False
                        End Select
                    End If
                    ' The whole estimate is passed as task index "All" with rows 0 to 0.
                    If EntireEstimate Then
                        If chkSets.Checked Then
                            wb = frmEstimate.UpdateSets(True, RestrictedToDB, True, False)
                        End If
                        If chkArticles.Checked Then
                            estimate.UpdateRows("All", 0, 0, Fields, Identifyon, ExcludeDB, AddressOf ContinueUpdate, ContinueOnTimeOutMessage, DuplicateString, Nothing, Nothing)
                        End If
                    Else
                        If chkSets.Checked Then
                            wb = frmEstimate.UpdateSetsExtended(TaskIndex, FirstRow, LastRow, RestrictedToDB, True, False)
                        End If
                        If chkArticles.Checked Then
                            estimate.UpdateRows(TaskIndex, FirstRow, LastRow, Fields, Identifyon, ExcludeDB, AddressOf ContinueUpdate, ContinueOnTimeOutMessage, DuplicateString, Nothing, Nothing)
                        End If
                    End If
                    clUndo.InitUndoStack()
                Else
                    'Undo creates positioninfo for the active cell'
                    If chkSets.Checked Then
                        If estimate.mustrecord Then
                            Select Case MsgBox(String.Format(My.Resources.Resources.NoUndoPossibleForUpdate, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, _
                                               My.Resources.Resources.General_Question, MsgBoxResult.No)
                                Case MsgBoxResult.Yes : If Not frmEstimate.Save_Executed(Nothing, Nothing) Then Return False
                                Case MsgBoxResult.No ' do nothing as lorsatro will continue '
                                Case MsgBoxResult.Cancel : Return False
                            End Select
                        End If
                        wb = frmEstimate.UpdateSetsExtended(TaskIndex, FirstRow, LastRow, RestrictedToDB, True, False)
                        clUndo.InitUndoStack()
                    End If
                    If chkArticles.Checked Then
                        ' An article-only update of a single minute runs inside an undo
                        ' transaction at the stored position, so it can be undone.
                        If Not chkSets.Checked Then
                            clUndo.BeginTransaction(My.Resources.Resources.ContextMenu_UpdateRows, PositionInfo, False)
                            clUndo.UpdateRows(TaskIndex, FirstRow, LastRow, Fields, Identifyon, ExcludeDB, AddressOf ContinueUpdate, ContinueOnTimeOutMessage, DuplicateString)
                            clUndo.CommitTransaction(Nothing)
                        Else
                            estimate.UpdateRows(TaskIndex, FirstRow, LastRow, Fields, Identifyon, ExcludeDB, AddressOf ContinueUpdate, ContinueOnTimeOutMessage, DuplicateString, Nothing, Nothing)
                        End If
                    End If
                End If
                ' A workbook returned by the set update holds remarks; it is saved as a temporary
                ' xlsx and opened with the default application, or skipped if no temporary name is
                ' obtained.
                If wb IsNot Nothing Then
                    MsgBox(My.Resources.Resources.UpdateOfSetsHasRemarks, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                    Dim MyTempFile As String = frmEstimate.MyAPI.GetQdvTempFileName("xlsx", "QDVtemp_", False)
                    If MyTempFile <> "" Then
                        wb.SaveAs(MyTempFile, FileFormat.OpenXMLWorkbook)
                        Process.Start(MyTempFile)
                    End If
                End If
                Return True
            Catch ex As Exception
                ' Any failure on this path rolls back the undo transaction before the error is
                ' reported.
                clUndo.RollBackTransaction()
                MyError(ex, True)
                Return False
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        Else
            ' Article view has no undo and no save prompt; TaskRefs limits the update to the
            ' referenced rows unless the whole estimate is chosen. Exceptions here are not caught
            ' locally and reach the catch in btnUpdate_Click.
            If EntireEstimate Then
                estimate.UpdateRows("All", 0, 0, Fields, Identifyon, ExcludeDB, AddressOf ContinueUpdate, ContinueOnTimeOutMessage, DuplicateString, Nothing, Nothing)
            Else
                estimate.UpdateRows("", 0, 0, Fields, Identifyon, ExcludeDB, AddressOf ContinueUpdate, ContinueOnTimeOutMessage, DuplicateString,
                                    TaskRefs, Nothing)
            End If
            Return True
        End If

    End Function

    ''' <summary>
    ''' Passed as a callback to every UpdateRows call; each call shows a modal question form built
    ''' from the row, error number, database and position, and returns the user's choice after the
    ''' form is disposed.
    ''' </summary>
    Private Function ContinueUpdate(ByVal drow As DataRow, ByVal ErrorNumber As Integer, ByVal DbaseFullName As String, ByVal CurrentRow As Integer, ByVal LastRow As Boolean, ByVal IdentifyOn As Integer) As Estimate.ContinueResult
        'Called from qdvapicalc within an update'
        Dim frmlocal As New frmUpdateRowsQuestions(drow, ErrorNumber, DbaseFullName, CurrentRow, LastRow, IdentifyOn)
        frmlocal.ShowDialog()
        ContinueUpdate = frmlocal.ContinueResult
        frmlocal.Dispose()
    End Function


    ''' <summary>
    ''' Articles and sets exclude each other; each change refreshes the layout and reloads the
    ''' database list so the .GRP or .QDB filter follows.
    ''' </summary>
    Private Sub chkArticles_CheckedChanged(sender As Object, e As EventArgs) Handles chkArticles.CheckedChanged
        If chkArticles.Checked Then chkSets.Checked = False
        chkAllCheck()
        frmUpdateRows_Load(Nothing, Nothing)
    End Sub

    Private Sub chkSets_CheckedChanged(sender As Object, e As EventArgs) Handles chkSets.CheckedChanged
        ' Unchecking articles here raises chkArticles_CheckedChanged, which reloads as well.
        If chkSets.Checked Then chkArticles.Checked = False
        chkAllCheck()
        frmUpdateRows_Load(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Context-menu command that checks every update field by index.
    ''' </summary>
    Private Sub SelectAllToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles SelectAllToolStripMenuItem1.Click
        For i As Integer = 0 To Me.lstUpdate.Items.Count - 1
            lstUpdate.SetItemChecked(i, True)
        Next
    End Sub

    ''' <summary>
    ''' Context-menu command that clears every update field; btnUpdate_Click refuses to run until
    ''' one is checked again.
    ''' </summary>
    Private Sub SelectNoneToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles SelectNoneToolStripMenuItem1.Click
        For i As Integer = 0 To Me.lstUpdate.Items.Count - 1
            lstUpdate.SetItemChecked(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Checks every database entry, so ExcludeStr will be empty.
    ''' </summary>
    Private Sub SelectAllToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles SelectAllToolStripMenuItem2.Click
        For i As Integer = 0 To Me.lstDatabase.Items.Count - 1
            lstDatabase.SetItemChecked(i, True)
        Next
    End Sub

    ''' <summary>
    ''' Clears every database entry; with sets selected DbaseUpdateRows then refuses to run.
    ''' </summary>
    Private Sub SelectNoneToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles SelectNoneToolStripMenuItem2.Click
        For i As Integer = 0 To Me.lstDatabase.Items.Count - 1
            lstDatabase.SetItemChecked(i, False)
        Next
    End Sub

End Class
End Namespace
