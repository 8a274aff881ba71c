' Lists rows of a missing-data table in a ListView, lets the user filter them by field/source
' pair, jumps to the matching cell in the Minutes or BoQ view, and resets every occurrence of a
' pair to the column's default value. RefreshList fills the list and, on its first run only, the
' filter combo. That first run happens in Load before Initialized is set; later runs come from
' filter or checkbox changes. AdaptDeleteButton computes the shared result string that
' btnDelete_Click shows for confirmation, and decides whether deleting is allowed. The window size
' is restored from the module settings and saved back on close.
Imports System.Data.SQLite
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

Namespace Quick_Devis.NET
Public Class frmMissinglist
    ''' <summary>
    ''' Column 0 is the field id, which may be a "parent,child" pair. Column 1 is the source value,
    ''' 2 the row id, 3 the ledger (an integer, where 0 means none) and 4 the position id.
    ''' </summary>
    Private MissingData As DataTable
    Private estimate As QDAPI.Estimate
    Private VarCols As Dictionary(Of String, QDAPI.ColumnDefiner)
    ''' <summary>
    ''' Stays False during the first RefreshList call so that the combo is populated only once and
    ''' the change handlers do not re-enter RefreshList.
    ''' </summary>
    Private Initialized As Boolean = False
    Private Settings As QDAPI.QDVSettingsMain
    ''' <summary>
    ''' Holds "fieldid/'source'" when the pair may be deleted, or is empty otherwise.
    ''' AdaptDeleteButton writes it and btnDelete_Click shows it in the confirmation.
    ''' </summary>
    Private result As String = ""

    Public Sub New(ByVal frmestimate As frmEstimate, ByVal MissingData As DataTable)
        InitializeComponent()
        _FrmEstimate = frmestimate
        estimate = frmestimate.MatchingEstimate
        Me.MissingData = MissingData

        btnReach.Enabled = False

        ListView1.View = View.Details
        ListView1.LabelEdit = False
        ListView1.AllowColumnReorder = False
        ListView1.CheckBoxes = False
        ListView1.FullRowSelect = True
        ListView1.GridLines = False
        ListView1.Sorting = SortOrder.None
        ListView1.HeaderStyle = ColumnHeaderStyle.Nonclickable
        ' Maps column ids of the Minutes view to their definers, which are used here for display
        ' names, column lookup during navigation, and deletion rules.
        VarCols = estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.Minutes, True, "")

        ' Entry 0 is the no-filter choice, and RefreshList appends the field/source pairs after
        ' it. A count of 2 therefore means exactly one distinct pair was found.
        cmbFilter.Items.Add(My.Resources.Resources.NoFilter)

        Settings = estimate.MyAPI.QDVModuleSettings

        ' A stored -1 means no saved size, so the designer size is kept. ConstrainToScreen then
        ' keeps the restored bounds on screen.
        Me.Width = If(Settings.MissingListWidth <> -1, Settings.MissingListWidth, Me.Width)
        Me.Height = If(Settings.MissingListHeight <> -1, Settings.MissingListHeight, Me.Height)
        Me.Bounds = LorsaTro.Common.CommonUtility.ConstrainToScreen(Me.Bounds)
    End Sub

    Private Sub frmMissinglist_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Settings.MissingListWidth = Me.Width
        Settings.MissingListHeight = Me.Height
    End Sub

    ''' <summary>
    ''' A row is collapsed only when it equals the row just before it, so only consecutive
    ''' duplicates are merged. For example, rows (A,x),(A,x),(B,y) give combo entries "A/'x'" and
    ''' "B/'y'", and with chkFirstOccurrence checked only two list rows appear.
    ''' </summary>
    Friend Sub RefreshList()
        ListView1.Items.Clear()
        Dim previousitem As String = ""
        Dim previoussource As String = ""
        Dim filteritem As String = ""
        Dim filtersource As String = ""

        ' On the first run SelectedItem is not set yet, hence the Initialized guard. The split
        ' limit of 2 keeps any later slash in the source, so "Code/'a/b'" gives "Code" and
        ' "'a/b'".
        If Initialized AndAlso cmbFilter.SelectedItem.ToString.Contains("/") Then
            Dim arr() As String = cmbFilter.SelectedItem.ToString.Split(New Char() {"/"c}, 2)
            filteritem = arr(0)
            filtersource = arr(1)
        End If

        For Each r As DataRow In MissingData.Rows
            Dim fieldid As String = r(0).ToString
            ' The source is wrapped in single quotes, so combo entries, list cells and
            ' FilterSource all carry the quotes. ToSqlLiteral strips them again before the SQL is
            ' built.
            Dim source As String = "'" & r(1).ToString & "'"
            If Not Initialized Then
                If fieldid <> previousitem OrElse source <> previoussource Then
                    cmbFilter.Items.Add(fieldid & "/" & source)
                End If
            End If
            If fieldid <> previousitem OrElse source <> previoussource OrElse Not chkFirstOccurrence.Checked Then ' skip additional occurrences if checkbox is checked
                If filteritem = "" OrElse (fieldid = filteritem AndAlso source = filtersource) Then
                    Dim rowid As String = r(2).ToString
                    Dim ledger As Integer = r(3)
                    Dim positionid As String = r(4).ToString
                    Dim nameshown As String = fieldid
                    ' A comma marks a parent/slave pair. The two shown names are joined only when
                    ' both ids are known, and the hint label switches to the invalid-combination
                    ' text.
                    If fieldid.Contains(",") Then
                        Dim arrfields() As String = fieldid.Split(",")
                        If VarCols.ContainsKey(arrfields(0)) AndAlso VarCols.ContainsKey(arrfields(1)) Then
                            nameshown = VarCols(arrfields(0)).ShownNameNoSlash("", False, False) & ", " & VarCols(arrfields(1)).ShownNameNoSlash("", False, False)
                        End If
                        Label4.Text = My.Resources.Resources.InvalidParentSlaveCombinations
                    ElseIf VarCols.ContainsKey(fieldid) Then
                        If fieldid = "InternalArticleName" Then
                            nameshown = String.Format(My.Resources.Resources.MultipleDefinitionsOf, VarCols(fieldid).ShownNameNoSlash("", False, False))
                        Else
                            nameshown = VarCols(fieldid).ShownNameNoSlash("", False, False)
                        End If
                    End If
                    ' The subitem order is relied on elsewhere: index 1 is the field id, 2 the
                    ' source, 3 the row id, 4 the ledger and 5 the position id. ReachMissingField,
                    ' AdaptDeleteButton and btnDelete_Click read them by index.
                    Dim lvi As New ListViewItem(nameshown)
                    lvi.SubItems.Add(fieldid)
                    lvi.SubItems.Add(source)
                    lvi.SubItems.Add(rowid)
                    lvi.SubItems.Add(If(ledger = 0, "", ledger.ToString))
                    lvi.SubItems.Add(positionid)
                    ListView1.Items.Add(lvi)
                End If
            End If
            ' The previous values advance on every row, including filtered-out ones, so collapsing
            ' follows the raw table order rather than the visible list.
            previousitem = fieldid
            previoussource = source
        Next

        ' Selecting entry 0 while Initialized is still False keeps ComboBox1_SelectedIndexChanged
        ' from starting a second refresh.
        If Not Initialized Then cmbFilter.SelectedIndex = 0
        AdaptDeleteButton()
        CheckButtons()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ListView1.DoubleClick
        ReachMissingField()
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListView1.SelectedIndexChanged
        CheckButtons()
    End Sub

    ''' <summary>
    ''' The Reach button needs exactly one selected item, and the delete state is re-evaluated only
    ''' in that case.
    ''' </summary>
    Private Sub CheckButtons()
        If ListView1.SelectedItems.Count = 1 Then
            btnReach.Enabled = True
            AdaptDeleteButton()
        Else
            btnReach.Enabled = False
        End If
    End Sub

    Private Sub btnReach_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReach.Click
        ReachMissingField()
    End Sub

    ''' <summary>
    ''' Navigation runs only when neither the BoQ nor the Minutes view holds an embedded workbook.
    ''' An empty ledger cell sends the user to the BoQ via the stored screen position of the task.
    ''' Otherwise the ledger value is used as the Minutes line number.
    ''' </summary>
    Private Sub ReachMissingField()
        If _FrmEstimate.clBoq Is Nothing OrElse Not _FrmEstimate.clBoq.IsEmbeddedWorkbook Then
            If _FrmEstimate.clMinutes Is Nothing OrElse Not _FrmEstimate.clMinutes.IsEmbeddedWorkbook Then
                If ListView1.SelectedItems.Count = 1 Then
                    Dim FieldID As String = ListView1.SelectedItems(0).SubItems(1).Text
                    Dim HexID As String = ListView1.SelectedItems(0).SubItems(5).Text
                    Dim LineNumberStr As String = ListView1.SelectedItems(0).SubItems(4).Text
                    If FieldID.Contains(",") Then
                        Dim arr() As String = FieldID.Split(",")
                        ' For a parent/slave pair the second (slave) id is the column that gets
                        ' selected.
                        FieldID = arr(1)
                    End If
                    If LineNumberStr = "" Then
                        Dim adp As New SQLiteDataAdapter("Select BOQPosOnScreen from BoQ Where ProgressStatementItBelongs = " &
                                                       estimate.ProgressStatement & " And BoQHexIndex = @HexID", estimate.EstimateConnection)
                        adp.SelectCommand.Parameters.AddWithValue("@HexID", HexID)
                        Dim tbl As New DataTable
                        adp.Fill(tbl)
                        ' The jump happens only when exactly one BoQ row of the current progress
                        ' statement has this hex index. The stored BOQPosOnScreen value plus one
                        ' is passed as the row.
                        If tbl.Rows.Count = 1 Then
                            Dim LineNumber As Integer = tbl.Rows(0)(0) + 1
                            SelectInWBS(HexID, LineNumber, FieldID, False)
                        End If
                    Else
                        SelectInMinutes(HexID, CInt(LineNumberStr), FieldID, 0)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the right Minutes view and searches the LineNumber column for an exact whole-word
    ''' match so that the active cell lands on that line. It then scans the screen columns left to
    ''' right for the one whose mnemonic equals ColumnMnemonic. The scan stops at the first column
    ''' whose definer lookup throws or whose id is empty. Any error is shown in a message box, and
    ''' Finally returns focus to this form.
    ''' </summary>
    Private Sub SelectInMinutes(ByVal HexID As String, ByVal LineNumber As Integer, ByVal ColumnMnemonic As String, ByVal PositionInTimeFrames As Integer)
        _FrmEstimate.Select()
        ' Two fixed 24-character hex markers pick special views. All-Z opens the Hat view, all-Y
        ' shows the line directly in the database view, and any other id opens that task's view.
        _FrmEstimate.SwitchToMinutes(HexID = "YYYYYYYYYYYYYYYYYYYYYYYY", HexID = "ZZZZZZZZZZZZZZZZZZZZZZZZ")
        Try
            If HexID = "ZZZZZZZZZZZZZZZZZZZZZZZZ" Then
                _FrmEstimate.clMinutes.OpenView(clMinutes.ViewType.Hat, "", False, True)
            ElseIf HexID = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                _FrmEstimate.ShowLineInDbase(LineNumber)
            Else
                _FrmEstimate.clMinutes.OpenView(HexID, False)
            End If

            Dim mySearchData As clMinutes.SearchData
            mySearchData.OptionInWholeEstimate = False
            mySearchData.ColumnID = "LineNumber"
            mySearchData.OptionMatch = True
            mySearchData.OptionWholeWord = True
            mySearchData.text = LineNumber.ToString
            _FrmEstimate.clMinutes.Search(mySearchData, True, False, "")
            Dim ColInScreen As String = ""
            Dim PositionCounter As Integer = 0
            With _FrmEstimate.wbViewMinutes.ActiveWorksheet
                For c As Integer = 1 To .UsedRange.ColumnCount - 1
                    Try
                        Dim definer As QDAPI.ColumnDefiner = VarCols(_FrmEstimate.clMinutes.VarInfoOnPosition(c).ColumnID)
                        Dim hardcolumnname As String = definer.HardColumnName
                        ' Kind/name display columns are matched through their set's _KindID field,
                        ' because that is the mnemonic recorded for them in the missing list.
                        If hardcolumnname = "KindAndNameMT" OrElse hardcolumnname = "NameAndKindMT" OrElse hardcolumnname = "FullNameMT" OrElse
                            hardcolumnname = "KindAndNameWF" OrElse hardcolumnname = "NameAndKindWF" OrElse hardcolumnname = "FullNameWF" Then ' In Minutes Mnemonic is the _KindID field
                            ColInScreen = definer.SetOfFields & "_KindID"
                        Else
                            ColInScreen = definer.ColumnId
                        End If
                    Catch
                        Exit For
                    End Try

                    If ColInScreen = "" Then Exit For
                    If ColInScreen = ColumnMnemonic Then
                        ' PositionInTimeFrames counts matching columns to skip. With 0 the first
                        ' match is selected; with 1 the first match is skipped and the second is
                        ' selected.
                        If PositionCounter >= PositionInTimeFrames Then ' This ensures we jump to the first occurrence of the field in the list
                            .Cells(_FrmEstimate.wbViewMinutes.ActiveCell.Row, c).Select()
                            Exit For
                        Else
                            PositionCounter = PositionCounter + 1
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "", 0)
        Finally
            Me.Select()
        End Try
    End Sub

    ''' <summary>
    ''' Scans header row 0 of the first WBS sheet from column 26 until a blank cell or column 255.
    ''' Row 7 holds each column's mnemonic and row 1 its column index in the condensed view. The
    ''' last match wins, and -1 is passed on when nothing matches.
    ''' </summary>
    Private Sub SelectInWBS(ByVal HexID As String, ByVal RowInCondensed As Integer, ByVal Mnemonic As String, ByVal totalrow As Boolean)
        _FrmEstimate.Select()
        _FrmEstimate.SwitchToBoQ(False)
        Dim Wk As IWorksheet = estimate.GetWBSWorkbook().Worksheets(1)
        Dim ColInCondensed As Integer = -1
        For c As Integer = 26 To 255
            If Wk.Cells(0, c).Text = "" Then Exit For
            If Wk.Cells(7, c).Text = Mnemonic Then ColInCondensed = Wk.Cells(1, c).Value
        Next

        _FrmEstimate.clBoq.NavigateToTaskAndRow(HexID, RowInCondensed, ColInCondensed, totalrow, True)
        Me.Select()
    End Sub

    Private Sub frmBookmark_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested

    End Sub

    Private Sub frmMissinglist_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RefreshList()
        Initialized = True
        ' Called by hand after Initialized is set, because SizeChanged events raised before this
        ' point were ignored.
        ListView1_SizeChanged(Nothing, Nothing)
    End Sub

    Private Sub ListView1_SizeChanged(sender As Object, e As EventArgs) Handles ListView1.SizeChanged
        If Initialized Then
            ' A 10-pixel margin is kept. Column 0 gets two sixths and columns 1 to 4 one sixth
            ' each, so a 610-pixel list gives 200 and then 100 for each. Column 5 keeps its own
            ' width.
            Dim width As Double = ListView1.Width - 10
            If width > 0 Then
                ListView1.Columns(0).Width = width * 2 / 6
                ListView1.Columns(1).Width = width / 6
                ListView1.Columns(2).Width = width / 6
                ListView1.Columns(3).Width = width / 6
                ListView1.Columns(4).Width = width / 6
            End If
        End If
    End Sub

    Private Sub chkFirstOccurrence_CheckedChanged(sender As Object, e As EventArgs) Handles chkFirstOccurrence.CheckedChanged
        If Initialized Then
            RefreshList()
        End If
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFilter.SelectedIndexChanged
        If Initialized Then
            RefreshList()
        End If
    End Sub

    ''' <summary>
    ''' Resolves the pair in this order: the single selected item, then a field/source filter in the
    ''' combo, then the only pair when the combo holds exactly one. The pair becomes result only for
    ''' fields with AllowEntry = 1 that are stored in the Minutes table or one of the DataMinutes
    ''' tables.
    ''' </summary>
    Private Sub AdaptDeleteButton() ' Define whether delete button is allowed
        Dim fieldid As String = ""
        Dim filtersource As String = ""
        result = ""
        If ListView1.SelectedItems.Count = 1 Then
            fieldid = ListView1.SelectedItems(0).SubItems(1).Text
            filtersource = ListView1.SelectedItems(0).SubItems(2).Text
        ElseIf cmbFilter.SelectedItem.ToString.Contains("/") AndAlso ListView1.Items.Count > 0 Then
            Dim arr() As String = cmbFilter.SelectedItem.ToString.Split(New Char() {"/"c}, 2)
            fieldid = arr(0)
            filtersource = arr(1)
        ElseIf cmbFilter.Items.Count = 2 AndAlso ListView1.Items.Count > 0 Then ' If there only one element in the list
            Dim arr() As String = cmbFilter.Items(1).ToString.Split(New Char() {"/"c}, 2)
            fieldid = arr(0)
            filtersource = arr(1)
        End If

        ' Define a function to define whether a field is generated automatically or not. If it is, then we can't allow deletion. If it's not entry allowed, ex Generator, we can't delete it either
        If fieldid <> "" AndAlso VarCols.ContainsKey(fieldid) Then
            If VarCols(fieldid).AllowEntry = 1 Then
                Select Case VarCols(fieldid).FromWhichTable
                    Case QDAPI.FromWhichTableEnum.Minutes,
                        QDAPI.FromWhichTableEnum.DataMinutesMT,
                        QDAPI.FromWhichTableEnum.DataMinutesWF,
                        QDAPI.FromWhichTableEnum.DataMinutesExtended,
                        QDAPI.FromWhichTableEnum.DataMinutesPL  ' There is possiblity to delete

                        result = fieldid & "/" & filtersource
                    Case Else
                        ' Do nothing
                End Select
            End If
        End If

        Dim enabled As Boolean = False
        If VarCols.ContainsKey(fieldid) Then
            Dim definer As QDAPI.ColumnDefiner = VarCols(fieldid)
            ' An editable field counts only when its column is visible, or, for a hidden KindID
            ' column, when a visible and editable KindAndName, NameAndKind or FullName sibling
            ' exists.
            If definer.IsVisible AndAlso definer.AllowEntry <> 0 Then
                enabled = True
            Else
                Dim soldCol As String = definer.HardColumnName
                If soldCol = "MaterialKindID" OrElse soldCol = "TimeKindID" Then
                    ' The sibling id is formed by replacing the suffix, for example "X_KindID"
                    ' becomes "X_KindAndName".
                    If VarCols(definer.ColumnId.Replace("_KindID", "_KindAndName")).IsVisible Then
                        If VarCols(definer.ColumnId.Replace("_KindID", "_KindAndName")).AllowEntry <> 0 Then enabled = True
                    End If
                    If VarCols(definer.ColumnId.Replace("_KindID", "_NameAndKind")).IsVisible Then
                        If VarCols(definer.ColumnId.Replace("_KindID", "_NameAndKind")).AllowEntry <> 0 Then enabled = True
                    End If
                    If VarCols(definer.ColumnId.Replace("_KindID", "_FullName")).IsVisible Then
                        If VarCols(definer.ColumnId.Replace("_KindID", "_FullName")).AllowEntry <> 0 Then enabled = True
                    End If
                End If
            End If
        End If

        ' Deleting requires a deletable pair, an editable visible column, and the
        ' HistoricalFieldDepthValid calculation flag; all three must hold.
        btnDelete.Enabled = result <> "" AndAlso enabled AndAlso estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.HistoricalFieldDepthValid)
    End Sub

    ''' <summary>
    ''' After confirmation, this resolves the pair the same way AdaptDeleteButton does. It builds a
    ''' subquery of Minutes RowIDs in the current progress statement whose column holds the source
    ''' value. Minutes and the MT/WF/PL tables get the column reset to the default text, restricted
    ''' to the field's SetOfFields. DataMinutesExtended rows with that ColumnID are deleted instead.
    ''' </summary>
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        If MsgBox(String.Format(My.Resources.Resources.DeleteAllInMinutes, result), MsgBoxStyle.YesNo Or MsgBoxStyle.Question,
                  My.Resources.Resources.General_Question, 0) = MsgBoxResult.No Then Exit Sub
        Dim FieldID As String
        Dim FilterSource As String
        If ListView1.SelectedItems.Count = 1 Then
            FieldID = ListView1.SelectedItems(0).SubItems(1).Text
            FilterSource = ListView1.SelectedItems(0).SubItems(2).Text
        ElseIf cmbFilter.SelectedItem.ToString.Contains("/") Then
            Dim arr() As String = cmbFilter.SelectedItem.ToString.Split(New Char() {"/"c}, 2)
            FieldID = arr(0)
            FilterSource = arr(1)
        ElseIf cmbFilter.Items.Count <> 2 Then
            Exit Sub ' we should not arrive here
        Else ' If there only one element in the list
            Dim arr() As String = cmbFilter.Items(1).ToString.Split(New Char() {"/"c}, 2)
            FieldID = arr(0)
            FilterSource = arr(1)
        End If

        ' For example "'O'Neil'" becomes "'O''Neil'", which can sit inside the IN list.
        Dim sourceLiteral As String = ToSqlLiteral(FilterSource)
        Dim condition As String = ""
        Using comm As New SQLiteCommand With {.Connection = estimate.EstimateConnection}
        If VarCols.ContainsKey(FieldID) Then
            If VarCols(FieldID).AllowEntry = 1 Then ' Double check this field can be changed
                Select Case VarCols(FieldID).FromWhichTable
                    Case QDAPI.FromWhichTableEnum.Minutes
                        condition = " (Select RowID From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND " &
                            VarCols(FieldID).HardColumnName & " IN (" & sourceLiteral & ")) "
                        comm.CommandText = "Update Minutes Set " & VarCols(FieldID).HardColumnName & " = '" & VarCols(FieldID).DefaultValueTextField & "' Where RowID IN " & condition
                    Case QDAPI.FromWhichTableEnum.DataMinutesMT
                        condition = " (Select m.RowID From Minutes m Inner Join DataMinutesMT d On m.RowID = d.IdInMinutes Where m.ProgressStatementItBelongs = " &
                            estimate.ProgressStatement &
                            " AND SetOfFields = '" & VarCols(FieldID).SetOfFields & "' AND " &
                            VarCols(FieldID).HardColumnName & " IN (" & sourceLiteral & ")) "
                        comm.CommandText = "Update DataMinutesMT Set " & VarCols(FieldID).HardColumnName & " = '" & VarCols(FieldID).DefaultValueTextField & "' Where IDInMinutes IN " &
                            condition & " AND SetOfFields = '" & VarCols(FieldID).SetOfFields & "'"
                    Case QDAPI.FromWhichTableEnum.DataMinutesWF
                        condition = " (Select m.RowID From Minutes m Inner Join DataMinutesWF d On m.RowID = d.IdInMinutes Where m.ProgressStatementItBelongs = " &
                            estimate.ProgressStatement &
                            " AND SetOfFields = '" & VarCols(FieldID).SetOfFields & "' AND " &
                            VarCols(FieldID).HardColumnName & " IN (" & sourceLiteral & ")) "
                        comm.CommandText = "Update DataMinutesWF Set " & VarCols(FieldID).HardColumnName & " = '" & VarCols(FieldID).DefaultValueTextField & "' Where IDInMinutes IN " &
                            condition & " AND SetOfFields = '" & VarCols(FieldID).SetOfFields & "'"
                    Case QDAPI.FromWhichTableEnum.DataMinutesPL
                        condition = " (Select m.RowID From Minutes m Inner Join DataMinutesPL d On m.RowID = d.IdInMinutes Where m.ProgressStatementItBelongs = " &
                            estimate.ProgressStatement &
                            " AND SetOfFields = '" & VarCols(FieldID).SetOfFields & "' AND " &
                            VarCols(FieldID).HardColumnName & " IN (" & sourceLiteral & ")) "
                        comm.CommandText = "Update DataMinutesPL Set " & VarCols(FieldID).HardColumnName & " = '" & VarCols(FieldID).DefaultValueTextField & "' Where IDInMinutes IN " &
                            condition & " AND SetOfFields = '" & VarCols(FieldID).SetOfFields & "'"
                    Case QDAPI.FromWhichTableEnum.DataMinutesExtended
                        condition = " (Select m.RowID From Minutes m Inner Join DataMinutesExtended d On m.RowID = d.IdInMinutes Where m.ProgressStatementItBelongs = " &
                            estimate.ProgressStatement &
                            " AND ColumnID = '" & VarCols(FieldID).ColumnId & "' AND TextValue IN (" & sourceLiteral & ")) "
                        comm.CommandText = "Delete From DataMinutesExtended Where IDInMinutes IN " & condition &
                            " AND ColumnID = '" & VarCols(FieldID).ColumnId & "'"
                    Case Else
                        ' Do nothing
                End Select
            End If
        End If

        If condition <> "" Then
            ' The affected rows are flagged before the update, because the condition selects rows
            ' by the very value that the update or delete then removes.
            estimate.SetDataIsWrongFlags("RowID IN " & condition, True, 1, True, False, Nothing)
            Dim rows As Integer = comm.ExecuteNonQuery ' Update All records for the this variable
            If _FrmEstimate.clUndo IsNot Nothing Then
                ' The undo stack is reset after this direct database change, and the current view
                ' is repainted.
                _FrmEstimate.clUndo.InitUndoStack()
            End If
            _FrmEstimate.RepaintCurrentView(False, True, True)

            ' Matching rows are found by re-quoting the table's source so it compares equal to
            ' FilterSource. AcceptChanges commits the deletions before the list and combo are
            ' rebuilt.
            For Each r As DataRow In MissingData.Rows ' Removes deleted fields from the list of missing field
                Dim rowFieldId As String = r(0).ToString
                Dim source As String = "'" & r(1).ToString & "'"
                If rowFieldId = FieldID AndAlso source = FilterSource Then
                    r.Delete()
                End If
            Next
            MissingData.AcceptChanges()
            RefreshList()

            ' rows is the count reported by ExecuteNonQuery for the update or delete.
            MsgBox(String.Format(My.Resources.Resources.XOccurrencesRemoved, rows, FieldID & "/" & FilterSource), MsgBoxStyle.Information,
                   My.Resources.Resources.General_Information, 0)
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Strips one outer pair of single quotes when present, doubles any inner quote, and wraps the
    ''' value again. For example "''" gives inner "" and returns "''".
    ''' </summary>
    Private Shared Function ToSqlLiteral(ByVal quotedValue As String) As String
        Dim inner As String = quotedValue
        If inner.Length >= 2 AndAlso inner.StartsWith("'") AndAlso inner.EndsWith("'") Then
            inner = inner.Substring(1, inner.Length - 2)
        End If
        Return "'" & inner.Replace("'", "''") & "'"
    End Function

    Private Sub btnInfo_MouseHover(sender As Object, e As EventArgs) Handles btnInfo.MouseHover
        ' Places the label so its right edge sits 3 pixels left of the button and its top 16
        ' pixels below the button's top.
        Dim infoPoint As New Point
        ' Show the tooltip on bottom left of the button
        infoPoint.X = btnInfo.Location.X - lblText.Width - 3
        infoPoint.Y = btnInfo.Location.Y + 16

        ' Position the label over the info button
        lblText.Location = infoPoint
        lblText.Visible = True
    End Sub

    Private Sub btnInfo_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo.MouseLeave
        lblText.Visible = False
    End Sub
End Class
End Namespace
