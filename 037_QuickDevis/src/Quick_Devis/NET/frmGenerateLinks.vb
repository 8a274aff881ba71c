' Dialog that finds tasks in an estimate's expanded WBS sheet with matching text and links each
' group of matches to its first member. Matching can also use the chapter, a comment and chosen
' column values. The constructor caches the estimate, both WBS worksheets and the column
' definitions, and Load fills four rows of criterion controls from those definitions. The combo
' handlers show or hide each row's match, value and case controls, and btnOK_Click scans the
' sheet, builds a grouping key per task row and calls the estimate's link API. The shared Busy
' flag keeps the handlers from reacting to changes made by Load or by each other.
Imports System.ComponentModel
Imports Ixdaza.CommonApi
Imports QDAPI.Estimate
Imports QDAPI.Common
Imports QDAPI.clGuiWrapper
Imports Ixdaza.Macro
Imports Ixdaza.UserApi

Namespace Quick_Devis.NET
Public Class frmGenerateLinks
    'Member Variables
    Private estimate As QDAPI.Estimate
    ''' <summary>
    ''' BoQ helper taken from the owning estimate form in the constructor.
    ''' </summary>
    Private clBoQ As clBoq
    ''' <summary>
    ''' Worksheet 1 of the WBS workbook: one row per task line, scanned row by row in btnOK_Click.
    ''' </summary>
    Private ExpandedSheet As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' Worksheet 0 of the WBS workbook: the expanded sheet's column 5 minus one gives the row to
    ''' read here, whose column 227 gives a task's row count.
    ''' </summary>
    Private CondensedSheet As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' False means the options panel is collapsed; BtnOptions flips it and ResizeForm applies it.
    ''' </summary>
    Private ToggleOption As Boolean = False
    ''' <summary>
    ''' WBS column definitions from which Load builds the list of selectable fields.
    ''' </summary>
    Private VarcolsWBS As Dictionary(Of Integer, QDAPI.Common.ColumnsWBS)
    ''' <summary>
    ''' The four field combos in screen order, so handlers and btnOK_Click can address criterion
    ''' rows by index 0 to 3.
    ''' </summary>
    Private CtrlFieldArr(3) As Elegant.Ui.ComboBox
    Private CtrlMatchArr(3) As Elegant.Ui.ComboBox
    Private CtrlContainArr(3) As Elegant.Ui.TextBox
    Private CtrlCaseArr(3) As CheckBox
    ''' <summary>
    ''' Starts True so that the SelectedItem and SelectedIndex assignments made in Load do not run
    ''' the handlers before every array slot is filled.
    ''' </summary>
    Private Busy As Boolean = True
    ''' <summary>
    ''' BoQ column map keyed by column ID, used in Load to check a column's field format.
    ''' </summary>
    Private Varcols As Dictionary(Of String, QDAPI.ColumnDefiner)
    ''' <summary>
    ''' Task key picked in the tree dialog; empty means the whole sheet is scanned.
    ''' </summary>
    Private SelectedTask As String = ""

    ''' <summary>
    ''' Needs the owning estimate form, whose MatchingEstimate must already expose a WBS workbook
    ''' with at least two worksheets.
    ''' </summary>
    Public Sub New(_frmEstimate As frmEstimate)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        Me.frmEstimate = _frmEstimate

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        estimate = Me.frmEstimate.MatchingEstimate
        clBoQ = Me.frmEstimate.clBoq
        CondensedSheet = estimate.GetWBSWorkbook.Worksheets(0)
        ExpandedSheet = estimate.GetWBSWorkbook.Worksheets(1)
        ' Starts collapsed, matching ToggleOption = False and the 300 pixel height that ResizeForm
        ' uses.
        Panel2.Visible = False
        Me.Height = 300
        ' The prefix box only matters when comments are part of the key, so it is shown only while
        ' that box is checked.
        lblWhenTheTask.Visible = chkUseComment.Checked
        txtStartsWith.Visible = chkUseComment.Checked
        VarcolsWBS = estimate.GetColumnDefinitionWBS()
        Varcols = estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.BoQ, False, "")
    End Sub

    ''' <summary>
    ''' Places the help label just left of the info button, with a 3 pixel gap and 6 pixels lower,
    ''' so its right edge sits next to the button.
    ''' </summary>
    Private Sub btnInfo_MouseHover(sender As Object, e As EventArgs) Handles btnInfo.MouseHover
        Dim xy As New Point
        xy.X = btnInfo.Location.X - lblText.Width - 3
        xy.Y = btnInfo.Location.Y + 6
        lblText.Location = xy
        lblText.Visible = True
    End Sub

    Private Sub btnInfo_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo.MouseLeave
        lblText.Visible = False
    End Sub

    Private Sub BtnOptions_Click(sender As Object, e As EventArgs) Handles BtnOptions.Click
        If ToggleOption Then
            ToggleOption = False
        Else
            ToggleOption = True
        End If
        ResizeForm()
    End Sub

    ''' <summary>
    ''' Resets the options button to a 25x25 icon-only button at a fixed spot. The right arrow with
    ''' height 300 hides the criteria panel; the left arrow with height 447 shows it.
    ''' </summary>
    Private Sub ResizeForm()
        BtnOptions.Size = New Size(25, 25)
        BtnOptions.Text = Nothing
        BtnOptions.Location = New Point(511, 3)
        If Not ToggleOption Then
            BtnOptions.Image = My.Resources.fleche_droite_16
            Panel2.Visible = False
            Me.Size = New Size(567, 300)
        Else
            BtnOptions.Image = My.Resources.fleche_gauche_16
            Panel2.Visible = True
            Me.Size = New Size(567, 447)
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the task tree modally. Only on OK are the chosen task key and its display text kept;
    ''' the dialog is disposed on both paths.
    ''' </summary>
    Private Sub btnRange_Click(sender As Object, e As EventArgs) Handles btnRange.Click
        Dim txt As String = ""
        Dim _frmTreeViewLinks As New frmTreeViewLinks(Me.frmEstimate)
        If (_frmTreeViewLinks.ShowDialog() = DialogResult.OK) Then
            SelectedTask = _frmTreeViewLinks.GetSelectedTask
            txt = _frmTreeViewLinks.GetSelectedText
            txtRangeTreeView.Text = txt
            _frmTreeViewLinks.Dispose()
        Else
            _frmTreeViewLinks.Dispose()
        End If
    End Sub

    Private Sub CheckBox7_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseComment.CheckedChanged
        lblWhenTheTask.Visible = chkUseComment.Checked
        txtStartsWith.Visible = chkUseComment.Checked
    End Sub

    Private Sub frmGenerateLinks_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        Call MelneRia.clHelp.GetHelp(Me, "Generate_Links", "")
        ' Marks the request handled so it does not bubble on to a parent control.
        hlpevent.Handled = True
    End Sub

    ''' <summary>
    ''' Represents the information about a column.
    ''' </summary>
    Class ColInfo
        ''' <summary>
        ''' -1 marks the blank "no field" entry that Load puts first in every field combo; the field
        ''' handler hides a row's controls when it is selected.
        ''' </summary>
        Public ColumnKey As Integer = -1
        Public TypeOfColumn As TypeOfBoQColumn = TypeOfBoQColumn.Article
        ''' <summary>
        ''' Left empty on the blank entry; btnOK_Click skips any criterion whose ID is empty.
        ''' </summary>
        Public ColumnID As String = ""
        ''' <summary>
        ''' Sheet column index read from the expanded worksheet for this field.
        ''' </summary>
        Public Column As Integer = 0
        Public ShownName As String = ""

        ''' <summary>
        ''' Combo boxes display items through ToString, so the list shows the column's caption.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ShownName
        End Function
    End Class

    ''' <summary>
    ''' Binds the designer controls into index-addressable arrays, then offers the same column list
    ''' in all four field combos. Each match combo gets Similar, = and &lt;&gt; in that order,
    ''' because the handlers and btnOK_Click rely on indices 0, 1 and 2.
    ''' </summary>
    Private Sub frmGenerateLinks_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CtrlFieldArr(0) = cmbBreakdownField1
        CtrlFieldArr(1) = cmbBreakdownField2
        CtrlFieldArr(2) = cmbBreakdownField3
        CtrlFieldArr(3) = cmbBreakdownField4
        CtrlMatchArr(0) = cmbMatch1
        CtrlMatchArr(1) = cmbMatch2
        CtrlMatchArr(2) = cmbMatch3
        CtrlMatchArr(3) = cmbMatch4
        CtrlContainArr(0) = txtContains1
        CtrlContainArr(1) = txtContains2
        CtrlContainArr(2) = txtContains3
        CtrlContainArr(3) = txtContains4
        CtrlCaseArr(0) = CheckBox1
        CtrlCaseArr(1) = CheckBox2
        CtrlCaseArr(2) = CheckBox3
        CtrlCaseArr(3) = CheckBox4

        Dim columns As New List(Of ColInfo)
        Dim columnsEN As New List(Of ColInfo)
        Dim col As New ColInfo
        ' Blank first entry, so every field combo can be left without a column.
        columnsEN.Add(col)

        For Each column As QDAPI.Common.ColumnsWBS In VarcolsWBS.Values
            'list columns then visible and associted to the boq
            Dim visCol As Boolean = False
            Dim keepCol As Boolean = False
            Dim isDescription As Boolean = False
            ' Only visible columns are offered. Article columns with key 0 or 2 are kept, and key
            ' 1 counts as a description.
            If column.Visible Then
                Select Case column.TypeOfColumn
                    Case TypeOfBoQColumn.Article
                        Select Case column.ColumnKey
                            Case 0, 2
                                visCol = True
                            Case 1
                                isDescription = True
                        End Select
                    Case TypeOfBoQColumn.WBS
                        ' WBS IDs are compared case-sensitively against "DESCRIPTION_" and "UNIT_"
                        ' prefixes.
                        If column.ColumnID.StartsWith("Description".ToUpper & "_") Then
                            isDescription = True
                        ElseIf column.ColumnID.StartsWith("Unit".ToUpper & "_") Then
                            visCol = True
                        ElseIf ExpandedSheet.Cells(8, column.Column).Text.Contains("C") Then
                            If Varcols.ContainsKey(column.ColumnID) AndAlso Varcols(column.ColumnID).FieldFormat = FieldFormat.DataXML Then
                                visCol = True
                            End If
                        Else
                            Select Case column.ColumnID
                                ' These internal merge and source columns are never offered; every
                                ' other WBS column is.
                                Case "_MergingDate", "_Document", "_Workbook", "_MergeId", "_SourceFile"
                                Case Else
                                    visCol = True
                            End Select
                        End If
                    Case Else
                End Select
            End If

            'list columns, columns then visible and associted to the boq or whose are accepted selection for this view
            keepCol = visCol Or isDescription

            If keepCol Then
                col = New ColInfo
                col.ColumnKey = column.ColumnKey
                col.TypeOfColumn = column.TypeOfColumn
                col.ColumnID = column.ColumnID
                col.Column = column.Column
                col.ShownName = column.ShownName

                If visCol Or isDescription Then
                    columnsEN.Add(col)
                End If
            End If
        Next
        Dim ColList As New List(Of String)
        ColList.Add(My.Resources.Resources.Similar)
        ColList.Add("=")
        ColList.Add("<>")
        Dim i As Integer = 0
        For i = 0 To 3
            CtrlFieldArr(i).Items.AddRange(columnsEN.ToArray)
            CtrlFieldArr(i).SelectedItem = columnsEN(0)
            CtrlMatchArr(i).Items.AddRange(ColList.ToArray)
            CtrlMatchArr(i).Visible = False
            CtrlMatchArr(i).SelectedIndex = 0
            CtrlContainArr(i).Visible = False
            CtrlContainArr(i).Text = ""
            CtrlCaseArr(i).Visible = False
            CtrlCaseArr(i).Checked = False
        Next
        ' Controls are now wired, so the handlers may respond from here on.
        Busy = False
    End Sub

    ''' <summary>
    ''' Shared by the four field combos: the sender decides the row index. Picking the blank entry
    ''' hides that row's match, value and case controls and resets them so btnOK_Click ignores them.
    ''' Any real column shows the match and case controls, while the value box stays under the match
    ''' handler's control.
    ''' </summary>
    Private Sub cmbBreakdownField1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbBreakdownField4.SelectedIndexChanged, cmbBreakdownField3.SelectedIndexChanged, cmbBreakdownField2.SelectedIndexChanged, cmbBreakdownField1.SelectedIndexChanged
        If Busy Then Exit Sub
        ' Setting SelectedIndex below raises the match handler, which Busy makes return at once.
        Busy = True
        Try
            Dim i As Integer = 0
            If sender Is cmbBreakdownField1 Then i = 0
            If sender Is cmbBreakdownField2 Then i = 1
            If sender Is cmbBreakdownField3 Then i = 2
            If sender Is cmbBreakdownField4 Then i = 3
            If DirectCast(CtrlFieldArr(i).SelectedItem, ColInfo).ColumnKey = -1 Then
                CtrlMatchArr(i).Visible = False
                CtrlContainArr(i).Visible = False
                CtrlCaseArr(i).Visible = False
                CtrlMatchArr(i).SelectedIndex = 0
                CtrlContainArr(i).Text = ""
                CtrlCaseArr(i).Checked = False
            Else
                CtrlMatchArr(i).Visible = True
                CtrlCaseArr(i).Visible = True
            End If
        Finally
            Busy = False
        End Try
    End Sub

    ''' <summary>
    ''' Shared by the four match combos. Similar (index 0) needs no value, so the box is hidden and
    ''' cleared; = and &lt;&gt; (indices 1 and 2) show it.
    ''' </summary>
    Private Sub cmbMatch1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbMatch4.SelectedIndexChanged, cmbMatch3.SelectedIndexChanged, cmbMatch2.SelectedIndexChanged, cmbMatch1.SelectedIndexChanged
        If Busy Then Exit Sub
        Busy = True
        Try
            Dim _itemIndex As Integer = 0
            If sender Is cmbMatch1 Then _itemIndex = 0
            If sender Is cmbMatch2 Then _itemIndex = 1
            If sender Is cmbMatch3 Then _itemIndex = 2
            If sender Is cmbMatch4 Then _itemIndex = 3
            Select Case CtrlMatchArr(_itemIndex).SelectedIndex
                Case 0
                    CtrlContainArr(_itemIndex).Visible = False
                    CtrlContainArr(_itemIndex).Text = ""
                Case 1, 2
                    CtrlContainArr(_itemIndex).Visible = True
                Case Else
            End Select
        Finally
            Busy = False
        End Try
    End Sub

    ''' <summary>
    ''' After a Yes/No confirmation, builds a key for each qualifying task row of the expanded sheet
    ''' and groups task keys by equal key. Each group of two or more is relinked: old links on all
    ''' members are deleted, then members 1 and up are linked to member 0. Only if some group was
    ''' relinked are the estimate form reindexed and its undo stack reset.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.LinkTasksConfirmation, vbNewLine), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.LinkTasks, MsgBoxResult.Yes) = MsgBoxResult.No Then Exit Sub
        'check if links exists for each task , delet link if exists 
        Dim _FirstCol As Integer = DirectCast(cmbBreakdownField1.SelectedItem, ColInfo).Column
        ' Holds the last chapter text seen at each level, filled by non-task rows and read at
        ' Level - 1 by the task rows below them.
        Dim dePath(9) As String
        Dim Comment As String = ""
        ' Maps each built key to the task keys that produced it, in sheet order, so the first one
        ' becomes the link master.
        Dim FirstKeyLink As New Dictionary(Of String, List(Of String))
        Dim OneKeyLink As New List(Of String)
        Dim DoubleDefinedTask As Boolean = False
        clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.Resources.CreatingLinks, 100, True, False)
        ' Data starts at row 13; only rows whose column 0 holds a 24-character key are considered.
        For i As Integer = 13 To ExpandedSheet.UsedRange.RowCount - 1
            If ExpandedSheet.Cells(i, 0).Text.Length = 24 Then
                Dim TaskKey As String = ExpandedSheet.Cells(i, 0).Text
                Dim Level As Integer = ExpandedSheet.Cells(i, 2).Value
                ' Column 1 equal to 1 marks the rows that are grouped and linked; any other value
                ' goes to the else branch, which records chapter text.
                If ExpandedSheet.Cells(i, 1).Value = 1 Then
                    If SelectedTask <> "" Then
                        ' With a selected task, grouped rows are skipped until the row carrying
                        ' that task's key has been met.
                        If Not DoubleDefinedTask Then Continue For
                    End If
                    'build key
                    Dim NoGoodRange As Boolean = False
                    ' Criterion rows 1 to 3 using = or <> act as filters: a row fails when its
                    ' trimmed cell differs (=) or equals (<>) the value. The compare is
                    ' upper-cased unless the row's case box is ticked.
                    For ctrl As Integer = 1 To 3
                        Dim item As ColInfo = DirectCast(CtrlFieldArr(ctrl).SelectedItem, ColInfo)
                        If item.ColumnID <> "" Then
                            Select Case CtrlMatchArr(ctrl).SelectedIndex
                                Case 0
                                Case 1
                                    If CtrlCaseArr(ctrl).Checked Then
                                        If ExpandedSheet.Cells(i, item.Column).Text.Trim <> CtrlContainArr(ctrl).Text.Trim Then
                                            NoGoodRange = True
                                            Exit For
                                        End If
                                    Else
                                        If Not ExpandedSheet.Cells(i, item.Column).Text.Trim.ToUpper = CtrlContainArr(ctrl).Text.Trim.ToUpper Then
                                            NoGoodRange = True
                                            Exit For
                                        End If
                                    End If
                                Case 2
                                    If CtrlCaseArr(ctrl).Checked Then
                                        If ExpandedSheet.Cells(i, item.Column).Text.Trim = CtrlContainArr(ctrl).Text.Trim Then
                                            NoGoodRange = True
                                            Exit For
                                        End If
                                    Else
                                        If ExpandedSheet.Cells(i, item.Column).Text.Trim.ToUpper = CtrlContainArr(ctrl).Text.Trim.ToUpper Then
                                            NoGoodRange = True
                                            Exit For
                                        End If
                                    End If
                            End Select

                        End If
                    Next
                    If NoGoodRange Then Continue For
                    Dim key As String = ""
                    ' Example: chapter "Walls", main text "Paint", CheckBox1 unticked, criterion 2
                    ' Similar on a Unit cell "m2" with its case box unticked gives key
                    ' "WALLS|PAINT|M2|".
                    If chkUseChapter.Checked Then key &= dePath(Level - 1).Trim & "|"
                    If chkUseComment.Checked Then
                        ' The last comment found is added only to rows whose main text starts with
                        ' the prefix box; an empty prefix matches every row.
                        If ExpandedSheet.Cells(i, _FirstCol).Text.StartsWith(txtStartsWith.Text) Then
                            key &= Comment.Trim & "|"
                        End If
                    End If
                    Dim NumTask As Integer = 1
                    ' With "all cells", the main text of every row in the task's block is joined,
                    ' the row count coming from the condensed sheet; otherwise only the task's own
                    ' row counts.
                    If rbAllCells.Checked Then
                        Dim rowc As Integer = ExpandedSheet.Cells(i, 5).Value - 1
                        NumTask = CondensedSheet.Cells(rowc, 227).Value
                    End If
                    For j As Integer = i To (i + NumTask - 1)
                        key &= ExpandedSheet.Cells(j, _FirstCol).Text.Trim & "|"
                    Next
                    ' Upper-casing comes before the Similar values are appended, so those keep
                    ' their own case setting.
                    If Not CheckBox1.Checked Then key = key.ToUpper
                    ' Criterion rows set to Similar add the row's cell value to the key, so only
                    ' tasks that agree on those columns share a group.
                    For ctrl As Integer = 1 To 3
                        Dim item As ColInfo = DirectCast(CtrlFieldArr(ctrl).SelectedItem, ColInfo)
                        If item.ColumnID <> "" Then
                            Select Case CtrlMatchArr(ctrl).SelectedIndex
                                Case 0
                                    If CtrlCaseArr(ctrl).Checked Then
                                        key &= ExpandedSheet.Cells(i, item.Column).Text.Trim & "|"
                                    Else
                                        key &= ExpandedSheet.Cells(i, item.Column).Text.Trim.ToUpper & "|"
                                    End If
                            End Select
                        End If
                    Next

                    If Not FirstKeyLink.ContainsKey(key) Then FirstKeyLink.Add(key, New List(Of String))
                    FirstKeyLink(key).Add(TaskKey)
                Else
                    'check loop 
                    If SelectedTask = TaskKey Then DoubleDefinedTask = True
                    If OneKeyLink.Contains(TaskKey) Then
                        If Not SelectedTask = TaskKey Then
                            ' Any other key seen a second time is skipped, so its chapter text is
                            ' not written again and the comment step below is not run for it.
                            Continue For
                        Else
                            Exit For
                        End If
                    Else
                        OneKeyLink.Add(TaskKey)
                        dePath(Level) = ExpandedSheet.Cells(i, _FirstCol).Text.Trim
                    End If
                End If
                'if comment 
                If chkUseComment.Checked Then
                    Dim rowc As Integer = ExpandedSheet.Cells(i, 5).Value - 1
                    Dim NumRows As Integer = CondensedSheet.Cells(rowc, 227).Value
                    If NumRows > 1 Then Comment = ExpandedSheet.Cells(i + NumRows - 1, _FirstCol).Text.Trim
                End If
            End If
        Next
        Dim DoUpdate As Boolean = False
        For Each ToLink As List(Of String) In FirstKeyLink.Values 'create link
            If ToLink.Count > 1 Then

                ' Existing links on every group member are removed first, so a task ends up linked
                ' only to this group's master.
                For ix As Integer = ToLink.Count - 1 To 0 Step -1
                    Dim _key As String = ToLink(ix)
                    estimate.DeleteLink(_key, "")
                Next
                Dim _master As String = ToLink(0)
                For ix As Integer = 1 To ToLink.Count - 1
                    Dim _key As String = ToLink(ix)
                    estimate.LinkTasks(_master, _key, False)
                Next
                DoUpdate = True
            End If
        Next
        clGuiWrapper.MainWaitingBar.StopAllProcesses()
        If DoUpdate Then
            ' The estimate form is refreshed after the new links, and its undo stack is reset.
            Me.frmEstimate.Reindex(True)
            Me.frmEstimate.clUndo.InitUndoStack()
        End If
        Me.Close()
    End Sub
End Class
End Namespace
