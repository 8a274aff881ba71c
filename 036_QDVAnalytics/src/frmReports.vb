' Lets the user choose an analytics report template and the estimates and versions that feed it,
' then builds the data and shows the result. Templates come from a per-user XML list, from
' configured report folders and from the install's sample folders. Estimates and their versions
' appear in a tree, and the ticked version rows decide which data is used. Opening a report
' handles each ticked estimate once: it recalculates the current version when the report needs it,
' writes one temporary workbook per version, merges versions and then estimates into one file, and
' gives that file to a Stimulsoft report or to an Excel copy of the template. Per-estimate caches
' avoid repeating work between reports opened from the same form, and every temporary file is
' recorded so it can be deleted when the form closes.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraTreeList
Imports DevExpress.Utils
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports System.ComponentModel
Imports System.IO
Imports Ixdaza.UserApi
Imports LorsaTro.Common
Imports Stimulsoft.Report
Imports Stimulsoft.Report.Engine
Imports Stimulsoft.Report.Components
Imports SpreadsheetGear

''' <summary>
''' Both list views use one row layout: sub-item 0 is the display name, 1 the kind label, 2 the full
''' path, and an optional 3 holds the text PROTECTED for entries found in report folders. Tree rows
''' have eight cells: 0 the tick, 1 the display name, 2 and 3 the opening and closing comments, 4
''' the estimate path, 5 the version ID or the text waiting, 6 the version type and 7 the version
''' letter. Roots are level 0 and version rows are level 1.
''' </summary>
Public Class frmReports

    ''' <summary>
    ''' Sorts list view rows on one sub-item. Column 4 is compared as dates; every other column uses
    ''' a culture-aware string comparison. Descending order is produced by negating the ascending
    ''' result, so one comparison routine serves both directions.
    ''' </summary>
    Public Class ListViewItemComparer : Implements IComparer
        ''' <summary>
        ''' Index of the sub-item being compared, fixed when the comparer is built.
        ''' </summary>
        Private col As Integer
        Private order As SortOrder
        ''' <summary>
        ''' Default comparer: first column, ascending.
        ''' </summary>
        Public Sub New()
            col = 0
            order = SortOrder.Ascending
        End Sub
        ''' <summary>
        ''' Column and direction are captured here, so the click handlers build a new comparer
        ''' whenever either one changes.
        ''' </summary>
        Public Sub New(ByVal column As Integer, ByVal order As SortOrder)
            col = column
            Me.order = order
        End Sub
        ''' <summary>
        ''' Returns a negative, zero or positive value as x sorts before, equal to or after y. When
        ''' x has no sub-item at the compared index the result stays 0, and such rows count as equal
        ''' to everything.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim returnVal As Integer = 0
            ' determine whether the sort order (ascending or descending) should
            ' use a dateTime comparison
            If col = 4 Then
                ' parse the date time strings from the column state values 
                Try
                    ' Dates are parsed with the current culture. If either text does not parse,
                    ' for example a blank cell, the Catch compares the raw texts instead, so one
                    ' bad cell does not stop the sort.
                    If CType(x, ListViewItem).SubItems.Count > col Then
                        Dim firstValue, secondValue As Date
                        firstValue = Date.Parse(CType(x, ListViewItem).SubItems(col).Text)
                        secondValue = Date.Parse(CType(y, ListViewItem).SubItems(col).Text)
                        returnVal = Date.Compare(firstValue, secondValue)
                    End If
                Catch
                    If CType(x, ListViewItem).SubItems.Count > col Then
                        returnVal = [String].Compare(CType(x, ListViewItem).SubItems(col).Text, _
        CType(y, ListViewItem).SubItems(col).Text)
                    End If
                End Try
            Else
                If CType(x, ListViewItem).SubItems.Count > col Then
                    returnVal = [String].Compare(CType(x, ListViewItem).SubItems(col).Text, _
        CType(y, ListViewItem).SubItems(col).Text)
                End If
            End If

            ' determine whether the sort order is descending
            If order = SortOrder.Descending Then
                ' invert the value returnedby String.Compare
                returnVal *= -1
            End If
            ' Example: ascending with x before y gives -1; for descending the same pair gives 1.
            Return returnVal
        End Function
    End Class

#Region "Declarations"

    ''' <summary>
    ''' Cache for one open estimate, kept in _ListOfEstimatesInformation for the life of the form.
    ''' It lets a second report opened from the same form skip recalculation and workbook loading
    ''' that an earlier report already did. ComputeEstimateWhenNeeded sets the computation flags and
    ''' PrepareWorkbook sets the workbook state. FillListOfEstimates creates fresh instances with
    ''' cleared flags.
    ''' </summary>
    Private Class InfoOnEstimate
        ''' <summary>
        ''' Name shown in the tree and in progress texts; a suffix _(n) tells apart open estimates
        ''' that share a file name.
        ''' </summary>
        Public IndicedEstimateName As String = ""
        ''' <summary>
        ''' The live estimate object that all computation and workbook calls go through.
        ''' </summary>
        Public EstimateInQDAPIFormat As QDAPI.Estimate = Nothing
        Public EstimateFullPath As String = ""
        ''' <summary>
        ''' Workbook from GetWBSWorkbook. It is Nothing until PrepareWorkbook first runs, and that
        ''' Nothing is what forces the first load.
        ''' </summary>
        Public WbsWorkbook As SpreadsheetGear.IWorkbook = Nothing
        ''' <summary>
        ''' Set once ComputeTasksForReports has run for the current version, so later reports that
        ''' need report-only fields skip that step.
        ''' </summary>
        Public ReportOnlyFieldsWereComputed As Boolean = False
        ''' <summary>
        ''' True once selling prices are taken as current, either after ComputeAll or because no
        ''' recalculation was pending. For the current version it also decides the CallRecord flag
        ''' passed to CreateDataSource.
        ''' </summary>
        Public SellingPricesWereComputed As Boolean = False
        ''' <summary>
        ''' True after ComputeAll or ComputeCosts, so the costs-only pass is not repeated.
        ''' </summary>
        Public CostsWereComputed As Boolean = False
        ''' <summary>
        ''' Starts True, so the first report that needs selling prices forces a workbook load. After
        ''' each load PrepareWorkbook sets it from GetMightNeedRecalcSellingPrices.
        ''' </summary>
        Public WbsWorkbookIsPopulatedWithWrongSellingPrices As Boolean = True
        ''' <summary>
        ''' Guards the field-list read in PrepareWorkbook: the list is read again only when this is
        ''' False or the version changes.
        ''' </summary>
        Public DataGotFromEstimate As Boolean = False
        ''' <summary>
        ''' Fields available in PreparedVersion, filled by GetDataFromEstimate and used to resolve
        ''' the fields a report asks for.
        ''' </summary>
        Public ListOfAvailableFieldsInEstimate As Dictionary(Of String, QDAPI.clQDVAnalytics.ReturnedColumnInfo) = Nothing
        ''' <summary>
        ''' WBS worksheet filled by PopulateWBS. Its data rows start at row 2 and carry the
        ''' 24-character IDs and the Take/Ignore column read when the data source is built.
        ''' </summary>
        Public wbs As SpreadsheetGear.IWorksheet = Nothing
        ''' <summary>
        ''' Filled by reference in PopulateWBS; -1 until then.
        ''' </summary>
        Public LastColumnInExpanded As Integer = -1
        ''' <summary>
        ''' Lower-cased field keys whose values depend on selling prices. Report field keys are
        ''' matched against it to set IsSellingPriceDependent.
        ''' </summary>
        Public SellingPriceDependentVarsAndCols As List(Of String) = Nothing
        ''' <summary>
        ''' Quantity of the restricted branch, returned by PopulateWBS and passed on to
        ''' CreateDataSource; 1.0 until set.
        ''' </summary>
        Public InternalQuantityOfTheBranch As Double = 1.0
        ''' <summary>
        ''' Whether the restricted branch is an option, also from PopulateWBS and passed to
        ''' CreateDataSource.
        ''' </summary>
        Public MainBranchIsAnOption As Boolean = False
        ''' <summary>
        ''' Version that the workbook and field list were last prepared for. It starts at 0, which
        ''' equals the current version, so the first preparation happens because WbsWorkbook is
        ''' still Nothing rather than because the version differs.
        ''' </summary>
        Public PreparedVersion As Integer = 0
    End Class

    ''' <summary>
    ''' Counts open estimates that share a file name. Indice is the number of repeats seen so far
    ''' and gives the _(n) suffix.
    ''' </summary>
    Private Class AddedEstimateNames
        Public EstimateName As String
        Public Indice As Integer
    End Class

    ''' <summary>
    ''' -1 matches no column, so the first click on any header counts as a new column and sorts
    ''' ascending.
    ''' </summary>
    Private sortColumnMyReports As Integer = -1
    Private sortColumnSampleReports As Integer = -1
    ''' <summary>
    ''' Estimate the form was opened for; Nothing in selection-only mode. It is listed first, its
    ''' version 0 starts ticked, and only this estimate raises user events during the build.
    ''' </summary>
    Private _Estimate As QDAPI.Estimate = Nothing
    ''' <summary>
    ''' Hex branch index that limits the data to one branch; an empty value means the whole
    ''' estimate.
    ''' </summary>
    Private _RestrictToBranch As String = ""
    ''' <summary>
    ''' Item code used to find the same branch in other estimates, whose hex indices do not match
    ''' the form's estimate.
    ''' </summary>
    Private _RestictToItem As String = ""
    ''' <summary>
    ''' Keyed by the lower-cased, trimmed full path. This is the same key that tree cell 4 gives
    ''' after ToLower and Trim, and every lookup relies on that match.
    ''' </summary>
    Private _ListOfEstimatesInformation As Dictionary(Of String, InfoOnEstimate) = New Dictionary(Of String, InfoOnEstimate)
    ''' <summary>
    ''' Every temporary file written for reports, including the empty placeholder files that
    ''' Path.GetTempFileName creates. They are deleted when the form closes.
    ''' </summary>
    Private TempBuiltFiles As New List(Of String)
    ''' <summary>
    ''' Keeps selection and tab events from calling EnableDisableButtons before Load has run.
    ''' </summary>
    Private _FormIsLoaded As Boolean = False
    ''' <summary>
    ''' Set when reports are added or removed; SaveReportList writes the list only when this is
    ''' True.
    ''' </summary>
    Private _ReportListChanged As Boolean = False
    ''' <summary>
    ''' True when no estimate was passed. OpenReport then returns the chosen path and builds no
    ''' data.
    ''' </summary>
    Private _JustToSelectAReport As Boolean = False
    ''' <summary>
    ''' Path chosen in selection-only mode; it stays empty if the form is closed without a choice.
    ''' </summary>
    Public RetunedSelectedReportFullPath As String = ""
    ''' <summary>
    ''' Root node of _Estimate; it is painted blue and Remove All keeps it.
    ''' </summary>
    Private nodeCurrentEstimate As TreeListNode = Nothing
    ''' <summary>
    ''' Filled by LoadListOfEstimates from the module settings.
    ''' </summary>
    Private EstimatesToAppend As List(Of String) = Nothing
    ''' <summary>
    ''' Node that the one-shot CollapseNode timer collapses.
    ''' </summary>
    Private NodeToCollapse As TreeListNode = Nothing
    ''' <summary>
    ''' Read-only check editor put in the tick cell of root rows; it is configured in Load.
    ''' </summary>
    Private emptyEditor As New RepositoryItemCheckEdit()
    ''' <summary>
    ''' Bold font for root rows, created on first paint and disposed in FormClosed.
    ''' </summary>
    Private BoldRootFont As Font = Nothing
    Private _LatestEstimateVersionProcessed As String = ""
    ''' <summary>
    ''' Host API that supplies the open estimates, the user profile path and the module settings.
    ''' </summary>
    Private _MyAPI As QDAPI.Common
    ''' <summary>
    ''' Set after the start-up tick has finished filling the lists.
    ''' </summary>
    Private TimerStartElasped As Boolean = False

#End Region
    ''' <summary>
    ''' Passing Nothing as the estimate switches to selection-only mode: the view and close buttons
    ''' get picker captions and the estimate tab is removed. The lists are not filled here; the
    ''' start-up timer fills them after Load.
    ''' </summary>
    Public Sub New(ByRef TheEstimate As QDAPI.Estimate, ByVal RestrictToBranch As String, ByVal RestrictToItem As String, ByRef MyAPI As QDAPI.Common)
        InitializeComponent()
        _MyAPI = MyAPI
        If IsNothing(TheEstimate) Then
            _JustToSelectAReport = True
            ButtonViewReport.Text = My.Resources.SelectFieldsFromReport
            ButtonClose.Text = My.Resources.Cancel
        Else
            _Estimate = TheEstimate
        End If
        _RestrictToBranch = RestrictToBranch
        _RestictToItem = RestrictToItem
        Me.Text = My.Resources.SelectReport
        If _JustToSelectAReport Then
            TabControl1.TabPages.Remove(TabPageSelectEstimateAndVersions)
        End If
    End Sub

    ''' <summary>
    ''' Clicking the column that is already sorted reverses the direction; clicking another column
    ''' sorts it ascending. The new comparer takes the order from the list's Sorting property, so
    ''' the property is set before the comparer is built.
    ''' </summary>
    Private Sub ListViewMyReports_ColumnClick(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.ColumnClickEventArgs) _
        Handles ListViewMyReports.ColumnClick
        ' determine whether clicked column is already the column that is 
        ' being sorted
        If e.Column = sortColumnMyReports Then
            ' reverse the current sort direction for this column
            If (ListViewMyReports.Sorting = SortOrder.Ascending) Then
                ListViewMyReports.Sorting = SortOrder.Descending
            Else
                ListViewMyReports.Sorting = SortOrder.Ascending
            End If
        Else
            sortColumnMyReports = e.Column
            ' set the column to be sorted; default to ascending
            ListViewMyReports.Sorting = SortOrder.Ascending
        End If
        ListViewMyReports.ListViewItemSorter = New ListViewItemComparer(e.Column, _
                                                              ListViewMyReports.Sorting)
        ListViewMyReports.Sort()
    End Sub

    ''' <summary>
    ''' Same toggling as for the user list, with its own remembered column so the two lists sort
    ''' independently.
    ''' </summary>
    Private Sub ListViewSampleReports_ColumnClick(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.ColumnClickEventArgs) _
    Handles ListViewSampleReports.ColumnClick
        ' determine whether clicked column is already the column that is 
        ' being sorted
        If e.Column = sortColumnSampleReports Then
            ' reverse the current sort direction for this column
            If (ListViewSampleReports.Sorting = SortOrder.Ascending) Then
                ListViewSampleReports.Sorting = SortOrder.Descending
            Else
                ListViewSampleReports.Sorting = SortOrder.Ascending
            End If
        Else
            sortColumnSampleReports = e.Column
            ' set the column to be sorted; default to ascending
            ListViewSampleReports.Sorting = SortOrder.Ascending
        End If
        ListViewSampleReports.ListViewItemSorter = New ListViewItemComparer(e.Column, _
                                                              ListViewSampleReports.Sorting)
        ListViewSampleReports.Sort()
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        ' Closing runs the Closing handler, which saves the user list and deletes the temporary
        ' files.
        Me.Close()
    End Sub

    ''' <summary>
    ''' The button has two roles, chosen by its caption. With the add-estimate caption it adds one
    ''' estimate file to the tree; with any other caption it adds report templates to the user list.
    ''' </summary>
    Private Sub ButtonAddReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddReport.Click
        Dim FileDialog As New OpenFileDialog
        FileDialog.Title = My.Resources.SelectReportTemplateFiles
        FileDialog.FilterIndex = 1
        FileDialog.RestoreDirectory = False
        If Not ButtonAddReport.Text = My.Resources.AddEstimateText Then
            FileDialog.Multiselect = True
            FileDialog.Filter = My.Resources.ReportTemplateFiles
            If FileDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                If FileDialog.FileNames.Count > 0 Then
                    Dim lsiInserted As ListViewItem = Nothing
                    ' A file already in the list (same path, ignoring case) is not added again.
                    ' The existing row is remembered instead, so picking a known file just selects
                    ' it.
                    For Each FileName In FileDialog.FileNames
                        Dim OneAlreadyExists As Boolean = False
                        For Each li As ListViewItem In ListViewMyReports.Items
                            If li.SubItems.Item(2).Text.ToLower = FileName.ToLower Then
                                lsiInserted = li
                                OneAlreadyExists = True
                                Exit For
                            End If
                        Next
                        If Not OneAlreadyExists Then
                            Dim lsi As ListViewItem = ListViewMyReports.Items.Add(IO.Path.GetFileNameWithoutExtension(FileName))
                            ' Kind label from the extension: .mrt is a regular report, .xlsx
                            ' Excel, .xlsm Excel with macros, and any other extension is labelled
                            ' encrypted.
                            If Not IO.Path.GetExtension(FileName).ToLower = ".mrt" Then
                                If Not Path.GetExtension(FileName).ToLower = ".xlsx" Then
                                    If Not Path.GetExtension(FileName).ToLower = ".xlsm" Then
                                        lsi.SubItems.Add(My.Resources.Encrypted)
                                    Else
                                        lsi.SubItems.Add(My.Resources.ExcelMacros)
                                    End If
                                Else
                                    lsi.SubItems.Add(My.Resources.Excel)
                                End If
                            Else
                                lsi.SubItems.Add(My.Resources.Regular)
                            End If
                            ' Sub-item 2 holds the full path that ReportSelected and
                            ' SaveReportList read.
                            lsi.SubItems.Add(FileName)
                            lsiInserted = lsi
                            _ReportListChanged = True
                        End If
                    Next
                    ' Only the last file processed, new or already present, ends up selected and
                    ' focused.
                    If Not IsNothing(lsiInserted) Then
                        ListViewMyReports.SelectedIndices.Clear()
                        ListViewMyReports.SelectedIndices.Add(lsiInserted.Index)
                        ListViewMyReports.Focus()
                    End If
                    ' Button states depend on the item count and selection that just changed.
                    EnableDisableButtons()
                End If
            End If
        Else
            FileDialog.Multiselect = False
            FileDialog.Filter = My.Resources.FilterEstimates
            If FileDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                Dim OpeningFileName As String = FileDialog.FileName
                ' Only .qdv files are accepted; any other file gives a beep and adds nothing.
                If Path.GetExtension(OpeningFileName).ToLower = ".qdv" Then
                    ' An estimate already in the tree, compared on its path ignoring case, is
                    ' refused with a message.
                    For Each existingNode As TreeListNode In TreeListSettings.Nodes
                        If existingNode.Level = 0 Then
                            If existingNode.Item(4).ToString.ToLower = OpeningFileName.ToLower Then
                                MsgBox(My.Resources.SelectedEstimateExists, MsgBoxStyle.Exclamation, My.Resources.SelectedEstimateExistsYet)
                                Return
                            End If
                        End If
                    Next
                    ' Cell 0 is not filled in the array; the tick is set to False on the node
                    ' right after it is added.
                    Dim s() As String = New String(7) {}
                    s(1) = Path.GetFileName(OpeningFileName)
                    s(2) = ""
                    s(3) = ""
                    s(4) = OpeningFileName
                    s(5) = ""
                    s(6) = ""
                    s(7) = ""

                    Dim n As TreeListNode = Me.TreeListSettings.Nodes.Add(s)
                    n.Item(0) = False
                    ' A placeholder child marked waiting in cell 5 is added under the new root,
                    ' and NodeCellStyle paints such rows pink. It has no version letter in cell 7.
                    s(1) = My.Resources.GettingVersionsAvailable
                    s(2) = ""
                    s(3) = ""
                    s(4) = ""
                    s(5) = "waiting"
                    s(6) = ""
                    s(7) = ""

                    Dim nSub As TreeListNode = n.Nodes.Add(s)
                    nSub.Item(0) = False
                    ' Selecting the new root shows the user where it was added.
                    n.Selected = True
                    ' Saves the paths of the tree's added estimates into the module settings.
                    UpdateListOfEstimates()
                Else
                    Beep()
                End If
                EnableDisableButtons()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Sets button enabling and captions from the active tab and its selection. Tab 0 is the user
    ''' list, tab 1 the samples, and any other tab disables all four buttons. The remove buttons
    ''' need items or a selection; the view button needs a selected row.
    ''' </summary>
    Private Sub EnableDisableButtons()
        If TabControl1.SelectedTab Is TabControl1.TabPages.Item(0) Then
            ButtonAddReport.Enabled = True
            If Not IsNothing(ListViewMyReports.Items) AndAlso ListViewMyReports.Items.Count > 0 Then
                ButtonRemoveAllReports.Enabled = True
                If Not IsNothing(ListViewMyReports.SelectedItems) AndAlso ListViewMyReports.SelectedItems.Count > 0 Then
                    ButtonRemoveReport.Enabled = True
                Else
                    ButtonRemoveReport.Enabled = False
                End If
            Else
                ButtonRemoveAllReports.Enabled = False
                ButtonRemoveReport.Enabled = False
            End If
            If Not IsNothing(ListViewMyReports.SelectedItems) AndAlso ListViewMyReports.SelectedItems.Count > 0 Then
                ButtonViewReport.Enabled = True
            Else
                ButtonViewReport.Enabled = False
            End If
            ' The captions are reset on the report tabs, so the add button does not keep an
            ' estimate-mode caption there.
            ButtonAddReport.Text = My.Resources.AddReportText
            ButtonRemoveReport.Text = My.Resources.RemoveReportText
            ButtonRemoveAllReports.Text = My.Resources.RemoveAllReportsText
            If _JustToSelectAReport Then
                ButtonViewReport.Text = My.Resources.SelectFieldsFromReport
            Else
                ButtonViewReport.Text = My.Resources.BuildAndDisplayReportText
            End If
        ElseIf TabControl1.SelectedTab Is TabControl1.TabPages.Item(1) Then
            ButtonAddReport.Enabled = False
            ButtonRemoveAllReports.Enabled = False
            ButtonRemoveReport.Enabled = False
            If Not IsNothing(ListViewSampleReports.SelectedItems) AndAlso ListViewSampleReports.SelectedItems.Count > 0 Then
                ' Generic samples open with bundled demo data, so the view button gets a different
                ' caption for them.
                If IsReportSelectedGeneric() Then
                    ButtonViewReport.Text = My.Resources.ViewWithSampleData
                Else
                    If _JustToSelectAReport Then
                        ButtonViewReport.Text = My.Resources.SelectFieldsFromReport
                    Else
                        ButtonViewReport.Text = My.Resources.BuildAndDisplayReportText
                    End If
                End If
                ButtonViewReport.Enabled = True
            Else
                ButtonViewReport.Enabled = False
                If _JustToSelectAReport Then
                    ButtonViewReport.Text = My.Resources.SelectFieldsFromReport
                Else
                    ButtonViewReport.Text = My.Resources.BuildAndDisplayReportText
                End If
            End If
            ButtonAddReport.Text = My.Resources.AddReportText
            ButtonRemoveReport.Text = My.Resources.RemoveReportText
            ButtonRemoveAllReports.Text = My.Resources.RemoveAllReportsText
        Else
            ButtonRemoveReport.Text = My.Resources.RemoveReportText
            ButtonRemoveAllReports.Text = My.Resources.RemoveAllReportsText
            ButtonViewReport.Enabled = False
            ButtonAddReport.Enabled = False
            ButtonRemoveAllReports.Enabled = False
            ButtonRemoveReport.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Removes only the first selected row. Rows found in report folders carry PROTECTED in
    ''' sub-item 3 and are refused with a message.
    ''' </summary>
    Private Sub ButtonRemoveReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveReport.Click
        If ListViewMyReports.SelectedItems.Count = 0 Then
            MsgBox(My.Resources.SelectReportFirst, MsgBoxStyle.Exclamation, My.Resources.PleaseSelectReport)
        Else
            Dim itme As ListViewItem = ListViewMyReports.SelectedItems.Item(0)
            If itme.SubItems.Count > 3 Then
                If itme.SubItems.Item(3).Text = "PROTECTED" Then
                    MsgBox(My.Resources.DeleteProfiles, MsgBoxStyle.Exclamation, "")
                    Return
                End If
            End If
            ListViewMyReports.SelectedItems.Item(0).Remove()
            _ReportListChanged = True
            EnableDisableButtons()
        End If
    End Sub

    ''' <summary>
    ''' The same caption test as in ButtonAddReport_Click chooses between clearing reports and
    ''' clearing estimates.
    ''' </summary>
    Private Sub ButtonRemoveAllReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveAllReports.Click
        If Not ButtonAddReport.Text = My.Resources.AddEstimateText Then
            If MsgBox(My.Resources.RemoveAllReports, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.RemoveAllReportsTitle) = MsgBoxResult.Yes Then
                For Each it As ListViewItem In ListViewMyReports.Items
                    ' Protected rows are skipped and stay in the list.
                    If it.SubItems.Count > 3 Then
                        If it.SubItems.Item(3).Text = "PROTECTED" Then
                            Continue For
                        End If
                    End If
                    it.Remove()
                Next
                _ReportListChanged = True
                EnableDisableButtons()
            End If
        Else
            If MsgBox(My.Resources.RemoveAllEstimates, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.RemoveAllEstimatesTitle) = MsgBoxResult.Yes Then
                ' Root nodes are gathered first and removed afterwards, so the node collection is
                ' not changed while it is being enumerated. The form's own estimate is kept.
                Dim RootNodesToRemove As New List(Of TreeListNode)
                For Each nd As TreeListNode In TreeListSettings.Nodes
                    If nd.Level = 0 Then
                        If Not nd Is nodeCurrentEstimate Then
                            RootNodesToRemove.Add(nd)
                        End If
                    End If
                Next
                For Each nd As TreeListNode In RootNodesToRemove
                    TreeListSettings.Nodes.Remove(nd)
                Next
                EnableDisableButtons()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns the full path (sub-item 2) of the first selected row in the active tab's list; tab 0
    ''' is the user list and any other tab uses the samples. It returns an empty string when nothing
    ''' is selected, and callers treat that as no choice.
    ''' </summary>
    Private Function ReportSelected() As String
        Dim lstvw As ListView = Nothing
        If TabControl1.SelectedTab Is TabControl1.TabPages.Item(0) Then
            lstvw = ListViewMyReports
        Else
            lstvw = ListViewSampleReports
        End If
        If lstvw.SelectedItems.Count > 0 Then
            Return lstvw.SelectedItems.Item(0).SubItems.Item(2).Text
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' True only on the samples tab when the selected row's kind label equals the Generic label
    ''' that LoadReportsList gives to files from the generic folder.
    ''' </summary>
    Private Function IsReportSelectedGeneric() As Boolean
        Dim lstvw As ListView = Nothing
        If TabControl1.SelectedTab Is TabControl1.TabPages.Item(0) Then
            Return False
        Else
            lstvw = ListViewSampleReports
        End If
        If lstvw.SelectedItems.Count > 0 Then
            If lstvw.SelectedItems.Item(0).SubItems.Item(1).Text = My.Resources.Generic Then
                Return True
            Else
                Return False
            End If
        End If
        Return False
    End Function

    Private Sub ButtonViewReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonViewReport.Click
        OpenReport()
    End Sub

    ''' <summary>
    ''' Takes one of three paths by report type. Excel templates (.xlsx or .xlsm) get the data
    ''' pasted into a copy that opens in Excel. Generic samples get bundled demo data. Any other
    ''' file is loaded as a Stimulsoft report whose Excel database is pointed at the generated data
    ''' file. The data helpers return an empty string when nothing was built or the user cancelled,
    ''' and ERROR after an error message; both end here without another message.
    ''' </summary>
    Private Sub OpenReport()
        Dim ReportFullPath As String = ReportSelected()
        If ReportFullPath = "" Then
            MsgBox(My.Resources.MustSelectReportFirst, MsgBoxStyle.Exclamation, My.Resources.MustSelectReportFirstTitle)
            Return
        End If
        ' Selection-only mode: return the path and close without building anything.
        If _JustToSelectAReport Then
            RetunedSelectedReportFullPath = ReportFullPath
            Me.Close()
            Return
        End If

        Dim ReportIsGeneric As Boolean = False
        Dim ReportIsExcel As Boolean = False
        Dim ReturnedPastedDataFileName As String = ""
        Dim InitialMacroInvokedByQDV As String = ""

        ' The extension decides whether the report is Excel; the generic check runs only
        ' otherwise, so an Excel sample is never treated as generic.
        If Path.GetExtension(ReportFullPath).ToLower = ".xlsx" Or Path.GetExtension(ReportFullPath).ToLower = ".xlsm" Then
            ReportIsExcel = True
        Else
            ReportIsGeneric = IsReportSelectedGeneric()
        End If

        Dim WaitingForm As New QDAPI.frmEditableProgressPanel
        WaitingForm.ShowWaitingForm()
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim Report As StiReport = New StiReport()
            ' The report interface language is changed only when no debugger is attached.
            If Not Debugger.IsAttached Then
                If Not IsNothing(WaitingForm) Then WaitingForm.SetDescription = My.Resources.WaitingMessage11
                If Not IsNothing(_MyAPI) Then
                    QDAPI.clQDVAnalytics.SetLanguageForStimulsoftUserInterface(_MyAPI.CommonSettings.UserInterfaceLanguageCode.ToUpper)
                End If
            End If
            If Not IsNothing(WaitingForm) Then WaitingForm.SetDescription = My.Resources.WaitingMessage12

            If Not ReportIsGeneric And Not ReportIsExcel Then
                Report.Load(ReportFullPath)
                Dim TheDatabaseName As String = ""
                If Not IsNothing(WaitingForm) Then WaitingForm.SetDescription = My.Resources.WaitingMessage13
                ' TheDatabaseName is passed by reference and comes back with the name of the
                ' report database to retarget.
                Dim FileNameOfStoredDataSource As String = GetDataFileAccordingToReport(Report, TheDatabaseName, WaitingForm, ReportFullPath)
                If FileNameOfStoredDataSource = "" Then
                    If Not IsNothing(WaitingForm) Then WaitingForm.Dispose()
                    ' There is no selected estimate: Return
                    Me.Cursor = Cursors.Default
                    Return
                ElseIf FileNameOfStoredDataSource = "ERROR" Then
                    If Not IsNothing(WaitingForm) Then WaitingForm.Dispose()
                    Me.Cursor = Cursors.Default
                    Return
                Else
                    Try
                        ' TryCast gives Nothing when that database is not an Excel database.
                        ' Setting PathData on Nothing then throws, and the Catch below reports it.
                        TryCast(Report.Dictionary.Databases.Item(TheDatabaseName), Stimulsoft.Report.Dictionary.StiExcelDatabase).PathData = FileNameOfStoredDataSource
                    Catch ex As Exception
                        If Not IsNothing(WaitingForm) Then WaitingForm.Dispose()
                        Me.Cursor = Cursors.Default
                        MsgBox(My.Resources.MakeSureContainsQDV & vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Exclamation, My.Resources.CannotSetDataSource)
                        Return
                    End Try
                End If
            ElseIf ReportIsExcel Then
                If Not IsNothing(WaitingForm) Then WaitingForm.SetDescription = My.Resources.WaitingMessage13
                ' InitialMacroInvokedByQDV is passed by reference and comes back with the name of
                ' a macro read from the template, if there is one.
                Dim FileNameOfStoredDataSource As String = GetDataFileAccordingToExcelReport(ReportFullPath, WaitingForm, InitialMacroInvokedByQDV)
                If FileNameOfStoredDataSource = "" Then
                    If Not IsNothing(WaitingForm) Then WaitingForm.Dispose()
                    ' There is no selected estimate: Return
                    Me.Cursor = Cursors.Default
                    Return
                ElseIf FileNameOfStoredDataSource = "ERROR" Then
                    If Not IsNothing(WaitingForm) Then WaitingForm.Dispose()
                    Me.Cursor = Cursors.Default
                    Return
                Else
                    Try
                        ' Pastes the generated data into a copy of the template and returns that
                        ' copy's path. TempBuiltFiles is passed along. An empty result means there
                        ' is nothing to open.
                        ReturnedPastedDataFileName = QDAPI.clQDVAnalytics.AppendDataSourceToExcelReport(FileNameOfStoredDataSource, ReportFullPath, _
                                                                                                        True, True, True, TempBuiltFiles)
                        If ReturnedPastedDataFileName = "" Then
                            Me.Cursor = Cursors.Default
                            Return
                        End If
                    Catch ex As Exception
                        Me.Cursor = Cursors.Default
                        MsgBox(My.Resources.CannotMergeDataSourceWithReport + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Exclamation, My.Resources.CannotMergeDS)
                        Return
                    End Try
                End If
            Else
                If Not IsNothing(WaitingForm) Then WaitingForm.SetDescription = My.Resources.WaitingMessage14
                Report.Load(ReportFullPath)
                Dim strDatasourceFolder As String = ""
                ' With a debugger attached on one developer account, a fixed install folder is
                ' used; otherwise the demo schema and data come from the application folder.
                If System.Diagnostics.Debugger.IsAttached AndAlso Environment.UserName = "jdoe" Then
                    strDatasourceFolder = "C:\program files\QDV 7\Samples\Reports\Analytics\DataSource\"
                Else
                    strDatasourceFolder = CommonUtility.ApplicationStartupPath() & "\Samples\Reports\Analytics\DataSource\"
                End If
                ' The schema is read before the XML so columns get their declared types. RegData
                ' registers the data set with the report, and Synchronize builds the report
                ' dictionary from it.
                Dim ds As New DataSet("Demo")
                ds.ReadXmlSchema(strDatasourceFolder + "Demo.xsd")
                ds.ReadXml(strDatasourceFolder + "\Demo.xml")
                Report.RegData(ds)
                Report.Dictionary.Synchronize()
            End If
            If Not IsNothing(WaitingForm) Then WaitingForm.SetDescription = My.Resources.WaitingMessage15
            If Not IsNothing(WaitingForm) Then WaitingForm.Dispose()
            ' Stimulsoft reports open in the viewer. Excel reports open in a visible Excel
            ' instance that is left to the user.
            If Not ReportIsExcel Then
                Report.Show()
            Else
                Dim xla As Microsoft.Office.Interop.Excel.Application = Nothing
                Dim wbk As Microsoft.Office.Interop.Excel.Workbook = Nothing
                Try
                    ' Excel is made visible and under user control, so it stays open after this
                    ' method. RefreshAll updates the copy's data connections, and the named macro,
                    ' if any, runs afterwards.
                    xla = New Microsoft.Office.Interop.Excel.Application
                    xla.Visible = True
                    xla.UserControl = True
                    wbk = xla.Workbooks.Open(ReturnedPastedDataFileName)
                    wbk.RefreshAll()
                    If Not InitialMacroInvokedByQDV = "" Then
                        xla.Run(InitialMacroInvokedByQDV)
                    End If
                    Me.Cursor = Cursors.Default
                Catch ex As Exception
                    ' On failure the workbook is closed without saving and Excel is quit. Each
                    ' step has its own Try, so a failure in one does not skip the other.
                    If Not IsNothing(wbk) Then
                        Try
                            wbk.Saved = True
                            wbk.Close()
                        Catch
                        End Try
                    End If
                    If Not IsNothing(xla) Then
                        Try
                            xla.Quit()
                        Catch
                        End Try
                    End If
                    Me.Cursor = Cursors.Default
                    MsgBox(My.Resources.ErrorWhileComputingReport & vbCrLf + vbCrLf + ex.Message,
           MsgBoxStyle.Exclamation, My.Resources.CannotComputeAllAndRefreh)
                End Try
            End If
            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(My.Resources.CannotLoadReport + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Exclamation, My.Resources.CannotLoadReportTitle)
        Finally
            ' Runs on every exit, including the early Returns inside the Try, so the progress
            ' panel is closed whatever path was taken.
            If Not IsNothing(WaitingForm) Then WaitingForm.Dispose()
        End Try
    End Sub

    Private Sub AssignAssemblyToReport()

    End Sub

    ''' <summary>
    ''' Best effort: a file that is still open, for example in Excel, stays on disk and the error is
    ''' ignored. The list is not cleared.
    ''' </summary>
    Private Sub DeleteAllTempBuiltFiles()
        For Each File As String In TempBuiltFiles
            Try
                IO.File.Delete(File)
            Catch

            End Try
        Next
    End Sub


    ''' <summary>
    ''' Builds one data file per ticked estimate and merges them. It walks each root's version rows.
    ''' The first ticked row of an estimate calls GetDataFileAccordingToAllSortOfReports, which
    ''' gathers all ticked versions of that estimate itself, so the path check skips the estimate's
    ''' other ticked rows. An empty result from any estimate stops the walk and returns an empty
    ''' string.
    ''' </summary>
    Private Function GetDataFileAccordingToExcelReport(ByRef TheExcelFileName As String, ByRef WaitingForm As QDAPI.frmEditableProgressPanel, ByRef InitialMacroInvokedByQDV As String) As String
        Dim EstimateFullPath As String = ""
        Dim ListOfResultsComputedByQDV As New List(Of String)
        For Each n As TreeListNode In TreeListSettings.Nodes
            If n.HasChildren Then
                For Each nSub As TreeListNode In n.Nodes
                    If nSub.Item(0) = True Then
                        If Not nSub.Item(4).ToString.ToLower.Trim = EstimateFullPath Then
                            Dim Estimate As InfoOnEstimate = _ListOfEstimatesInformation(nSub.Item(4).ToString.ToLower.Trim)
                            Dim FileGenerated As String = ""
                            ' The Excel file name is passed both as the Excel name and as the
                            ' report name; the user event inside the callee may replace both.
                            FileGenerated = GetDataFileAccordingToAllSortOfReports(Estimate, WaitingForm, Nothing, Nothing, TheExcelFileName, InitialMacroInvokedByQDV, TheExcelFileName)
                            ListOfResultsComputedByQDV.Add(FileGenerated)
                            If FileGenerated = "" Then
                                Return ""
                            End If
                            EstimateFullPath = nSub.Item(4).ToString.ToLower.Trim
                        End If
                    End If
                Next
            End If
        Next
        ' No ticked version gives an empty string, which OpenReport treats as no selection. One
        ' estimate returns its file unchanged. Several estimates go to MergeAllFiles, which builds
        ' one combined file.
        If ListOfResultsComputedByQDV.Count = 0 Then
            Return ""
        ElseIf ListOfResultsComputedByQDV.Count = 1 Then
            Return ListOfResultsComputedByQDV.ToArray()(0)
        Else
            Dim fileName As String = ListOfResultsComputedByQDV.ToArray()(0)
            WaitingForm.SetCaption = My.Resources.MergingAllEstimates
            WaitingForm.SetDescription = My.Resources.MergingAllEstimates
            Dim ReturnedfileMergedAllEstimatesName As String = ""
            Cursor = Cursors.WaitCursor
            Dim ReturnedMessageAfterMergeAll As List(Of String) = QDAPI.clQDVAnalytics.MergeAllFiles(ListOfResultsComputedByQDV, ReturnedfileMergedAllEstimatesName, TempBuiltFiles, WaitingForm, True)
            Cursor = Cursors.Default
            ' Success needs a merged file name and no messages. Otherwise the first two messages
            ' are shown as text and title.
            If Not ReturnedfileMergedAllEstimatesName = "" And IsNothing(ReturnedMessageAfterMergeAll) Then
                Return ReturnedfileMergedAllEstimatesName
            Else
                MsgBox(ReturnedMessageAfterMergeAll(0), MsgBoxStyle.Exclamation, ReturnedMessageAfterMergeAll(1))
                Return ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Same walk as the Excel variant, for a Stimulsoft report. Each estimate processed sets
    ''' TheDatabaseName by reference, and OpenReport uses the value left by the last one.
    ''' </summary>
    Private Function GetDataFileAccordingToReport(ByVal Report As StiReport, ByRef TheDatabaseName As String,
                                                  ByRef WaitingForm As QDAPI.frmEditableProgressPanel, ByRef TheReportFileName As String) As String

        Dim EstimateFullPath As String = ""
        Dim ListOfResultsComputedByQDV As New List(Of String)
        For Each n As TreeListNode In TreeListSettings.Nodes
            If n.HasChildren Then
                For Each nSub As TreeListNode In n.Nodes
                    If nSub.Item(0) = True Then
                        If Not nSub.Item(4).ToString.ToLower.Trim = EstimateFullPath Then
                            Dim Estimate As InfoOnEstimate = _ListOfEstimatesInformation(nSub.Item(4).ToString.ToLower.Trim)
                            Dim FileGenerated As String = ""
                            FileGenerated = GetDataFileAccordingToAllSortOfReports(Estimate, WaitingForm, Report, TheDatabaseName, "", "", TheReportFileName)
                            ListOfResultsComputedByQDV.Add(FileGenerated)
                            If FileGenerated = "" Then
                                Return ""
                            End If
                            EstimateFullPath = nSub.Item(4).ToString.ToLower.Trim
                        End If
                    End If
                Next
            End If
        Next
        If ListOfResultsComputedByQDV.Count = 0 Then
            Return ""
        ElseIf ListOfResultsComputedByQDV.Count = 1 Then
            Return ListOfResultsComputedByQDV.ToArray()(0)
        Else
            Dim fileName As String = ListOfResultsComputedByQDV.ToArray()(0)
            WaitingForm.SetDescription = My.Resources.MergingAllEstimates
            Dim ReturnedfileMergedAllEstimatesName As String = ""
            Cursor = Cursors.WaitCursor
            Dim ReturnedMessageAfterMergeAll As List(Of String) = QDAPI.clQDVAnalytics.MergeAllFiles(ListOfResultsComputedByQDV, ReturnedfileMergedAllEstimatesName, TempBuiltFiles, WaitingForm, True)
            Cursor = Cursors.Default
            If Not ReturnedfileMergedAllEstimatesName = "" And IsNothing(ReturnedMessageAfterMergeAll) Then
                Return ReturnedfileMergedAllEstimatesName
            Else
                MsgBox(ReturnedMessageAfterMergeAll(0), MsgBoxStyle.Exclamation, ReturnedMessageAfterMergeAll(1))
                Return ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Finds an open estimate by path, ignoring case and surrounding spaces; returns Nothing when
    ''' it is not open.
    ''' </summary>
    Private Function GetEstimateInOpenedEstimates(ByVal FullPath As String) As QDAPI.Estimate
        Dim ListOfEstimates As List(Of QDAPI.Estimate) = _MyAPI.GetAllOpenedEstimates
        For Each et As QDAPI.Estimate In ListOfEstimates
            If et.FullPathOnDisk.ToLower.Trim = FullPath.ToLower().Trim Then
                Return et
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the data workbook for one estimate and returns its path, or returns an empty string
    ''' or ERROR after a message. The steps run in order: resolve the branch restriction, collect
    ''' the ticked versions, recalculate and prepare the main version, read the fields the report
    ''' asks for, write the main version's file, write one file per other ticked version, then merge
    ''' them all. For the estimate the form was opened for, user events around each created file can
    ''' cancel the build or change the calling file name.
    ''' </summary>
    Private Function GetDataFileAccordingToAllSortOfReports(ByRef Estimate As InfoOnEstimate, ByRef WaitingForm As QDAPI.frmEditableProgressPanel,
                                                            ByVal Report As StiReport, ByRef TheDatabaseName As String,
                                                            ByRef TheExcelFileName As String, ByRef InitialMacroInvokedByQDV As String,
                                                            ByRef TheReportFileName As String) As String
        ' Each return path sets the cursor back, except some early ERROR returns that leave the
        ' restoring to the caller.
        Cursor = Cursors.WaitCursor
        Dim LastFullRefreshSheetName As String = ""
        Dim LastFullRefreshColumnNumber As Integer = -1


        ' A non-empty restriction other than the default branch identifier (the one used below for
        ' whole-version builds) limits the data to one branch. That branch is recorded as a sheet
        ' identifier in LastFullRefreshSheetName.
        If Not _RestrictToBranch = "" Then
            ' Processing an item only
            If _RestrictToBranch <> "001000000000000000000000" Then
                ' For the form's own estimate the given hex index is valid as it is.
                If Estimate.EstimateInQDAPIFormat Is _Estimate Then
                    ' all subitems have been requested:
                    LastFullRefreshSheetName = Estimate.EstimateInQDAPIFormat.GetGuidFromHexIndex(_RestrictToBranch)
                Else
                    ' must identify the corresponding WBS number in the latest version of the estimate:
                    If _RestictToItem = "" Then
                        ' Other estimates have different hex indices, so the branch is found by
                        ' item code; without an item code no match is possible.
                        Cursor = Cursors.Default
                        MsgBox(String.Format(My.Resources.CannotMatchTaskIDsMessage, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.CannotMatchTaskIDs)
                        Return ""
                    End If
                    Dim wbsWB As SpreadsheetGear.IWorksheet = Estimate.EstimateInQDAPIFormat.GetWBSWorkbook().Worksheets(0)
                    Dim FoundTheItem As Boolean = False
                    ' Scans data rows from row 2. A row counts when column 220 holds a
                    ' 24-character hex index and column 0 equals the item code. Exactly one match
                    ' is required: a second match or no match stops the build with a message.
                    For x As Integer = 2 To wbsWB.UsedRange.RowCount - 1
                        If wbsWB.Cells(x, 220).Text.Length = 24 Then
                            If wbsWB.Cells(x, 0).Text.Trim = _RestictToItem Then
                                If FoundTheItem Then
                                    Cursor = Cursors.Default
                                    MsgBox(String.Format(My.Resources.CannotMatchTaskIDsMessage2, _RestictToItem, vbCrLf, Estimate.EstimateFullPath),
                                           MsgBoxStyle.Exclamation, My.Resources.TooManyTaskIDs)
                                    Return ""
                                Else
                                    LastFullRefreshSheetName = Estimate.EstimateInQDAPIFormat.GetGuidFromHexIndex(wbsWB.Cells(x, 220).Text)
                                    FoundTheItem = True
                                End If
                            End If
                        End If
                    Next
                    If Not FoundTheItem Then
                        Cursor = Cursors.Default
                        MsgBox(String.Format(My.Resources.CannotMatchTaskIDsMessage3, _RestictToItem, vbCrLf, Estimate.EstimateFullPath),
                              MsgBoxStyle.Exclamation, My.Resources.NoMatchingBranch)
                        Return ""
                    End If
                End If
            End If
        End If

        Dim LastVersion As Integer = 0

        Dim EstimateOpenedToCreateDataSet As Boolean = False

        ' get the list of versions to process
        Dim VersionsToCalculate As New Dictionary(Of Integer, String)
        ' Versions other than the main one; they are built after it and merged with it.
        Dim UniversalVersionsToCalculate As New Dictionary(Of Integer, String)
        ' Cell 5 holds the version ID, converted to the Integer key, and cell 7 the letter. A
        ' ticked row that lacks either stops the build. A version ticked twice would make Add
        ' throw, since the ID is the key.
        For Each n As TreeListNode In TreeListSettings.Nodes
            For Each nSub As TreeListNode In n.Nodes
                If nSub.Item(0) = True Then
                    If nSub.Item(4).ToString.ToLower.Trim = Estimate.EstimateInQDAPIFormat.FullPathOnDisk.ToLower.Trim Then
                        If Not nSub.Item(5).ToString = "" And Not nSub.Item(7).ToString = "" Then
                            VersionsToCalculate.Add(nSub.Item(5).ToString, nSub.Item(7).ToString)
                        Else
                            MsgBox("MESSAGE FOR DEVELOPMENT: Internal error: Must check versions") 'Not serious, my be hidden to the non professional
                            Return ""
                        End If
                    End If
                End If
            Next
        Next

        Dim LastVersionProcessedInTheList As Integer = 0
        If Not VersionsToCalculate.Count = 0 Then
            ' at least one version has been checked; process this: before that process the latest
            ' version available to give field instances to other branches (used if this is the latest version)
            Dim iMaxVersion As Integer = -1
            ' The main version is 0 if it is ticked, otherwise the highest ID. Example: ticked IDs
            ' 3, 0 and 5 give 0 and leave 3 and 5 for later; ticked IDs 3 and 5 give 5 and leave
            ' 3.
            For Each i As Integer In VersionsToCalculate.Keys
                If i = 0 Then
                    iMaxVersion = 0
                    Exit For
                ElseIf i > iMaxVersion Then
                    iMaxVersion = i
                End If
            Next

            LastVersionProcessedInTheList = iMaxVersion
            ' Put aside the latest version as it will be processed last
            For Each kvp As KeyValuePair(Of Integer, String) In VersionsToCalculate
                If Not kvp.Key = LastVersionProcessedInTheList Then
                    UniversalVersionsToCalculate.Add(kvp.Key, kvp.Value)
                End If
            Next

        Else
            'no version selected (only the estimate name), add the latest version available
            LastVersionProcessedInTheList = 0
        End If

        Dim ListOfMinutesThatReportAccesstoOnly As New List(Of String)
        ' Analytics helper bound to this estimate. It works on whatever worksheet PopulateWBS and
        ' SelectedWorksheet give it.
        Dim clQDVAnalytics As New QDAPI.clQDVAnalytics(Estimate.EstimateInQDAPIFormat)
        Dim ListOfAvailableFieldsInEstimate As Dictionary(Of String, QDAPI.clQDVAnalytics.ColumnInfo) = Nothing
        ' Local list of minute fields, separate from the cached
        ' Estimate.ListOfAvailableFieldsInEstimate.
        ListOfAvailableFieldsInEstimate = clQDVAnalytics.GetAvailableFieldsInMinutes()

        ' Report-only columns are checked only when the main version is the current one (0 or
        ' below); for older versions the list stays empty.
        If LastVersionProcessedInTheList <= 0 Then
            For Each cInfo As QDAPI.clQDVAnalytics.ColumnInfo In ListOfAvailableFieldsInEstimate.Values
                If cInfo.ReportOnlyField Then
                    ListOfMinutesThatReportAccesstoOnly.Add(cInfo.ColumnMnemonic.ToLower)
                End If
            Next
        End If

        ' Overhead named ranges valid in the main version; they are narrowed later to those the
        ' report asks for.
        Dim ListOfValidNamedRangesInOverhead As List(Of QDAPI.clQDVAnalytics.OverheadNamedRange) =
                                                            clQDVAnalytics.GetValidNamedRangesInOverhead(LastVersionProcessedInTheList)

        ' The caption tells the user that several versions are being built.
        If UniversalVersionsToCalculate.Count > 0 Then
            WaitingForm.SetCaption = My.Resources.BuildingActiveVersion
        End If

        ' Only the form's own estimate raises user events. The calling file name, an empty data
        ' file name and the CreateDataSource origin are set on its interface, then
        ' On_Before_Create_Analytic_Report fires, and a True result cancels the build.
        If Not IsNothing(_Estimate) Then
            If Estimate.EstimateInQDAPIFormat Is _Estimate Then
                ' Report launched by user from QDV general interface
                Dim ReportLaunchedByUser As Boolean = False
                ' An empty Excel file name means a Stimulsoft report.
                If TheExcelFileName = "" Then
                    ReportLaunchedByUser = True
                End If
                Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCallingReportFileName = If(ReportLaunchedByUser, TheReportFileName, TheExcelFileName)
                Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceFileName = ""
                Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCaller = DataSourceOrigin.CreateDataSource
                If Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.FireUserEvent("On_Before_Create_Analytic_Report") Then
                    ' will cancel the export
                    Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                    Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceFileName = ""
                    Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCaller = DataSourceOrigin.nothing
                    Me.Cursor = Cursors.Default
                    Return ""
                End If
                ' A handler may change the calling file name, so the value is copied back into the
                ' ByRef parameters and later events and the caller use it. For Excel, both names
                ' take the new value.
                If ReportLaunchedByUser Then
                    TheReportFileName = Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCallingReportFileName
                    TheExcelFileName = ""
                Else
                    TheExcelFileName = Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCallingReportFileName
                    TheReportFileName = TheExcelFileName
                End If
                ' The interface fields are cleared after the event, so the values are not left on
                ' the interface for later event calls.
                Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCallingReportFileName =
                                    ""
                Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceFileName = ""
                Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCaller = DataSourceOrigin.nothing
            End If
        End If

        Dim ListOfReportOnlyColumns As New List(Of String)
        Dim ExcelTable As Stimulsoft.Report.Dictionary.StiExcelDatabase = Nothing

        WaitingForm.SetDescription = Estimate.IndicedEstimateName & ": " & My.Resources.WaitingMessage16

        Dim FieldsFoundInReport As Dictionary(Of String, QDAPI.clQDVAnalytics.ReturnedColumnInfo) = Nothing
        Dim DoesReportRequestsReportOnlyFields As Boolean = False
        Dim ReportRequiresSellingPrices As Boolean = True
        Dim DoesReportNeedsLoadingGroups As Boolean = False
        Dim SampleFieldRequestedInExcelReport As String = ""

        If TheExcelFileName = "" Then
            ' It's a normal report
            TheDatabaseName = clQDVAnalytics.GetQDVDatabaseNameFromReport(Report)
            If TheDatabaseName = "" Then
                ' Internal error
                Cursor = Cursors.Default
                MsgBox(String.Format(My.Resources.MissingQDVDatabase, vbCrLf, vbCrLf),
                MsgBoxStyle.Exclamation, My.Resources.CannotSetDataSource)
                Return ""
            End If
            ' Implicit conversion to an Excel database; a database of another kind is not handled
            ' here.
            ExcelTable = Report.Dictionary.Databases.Item(TheDatabaseName)
            If IsNothing(ExcelTable) Then
                ' Internal error
                Cursor = Cursors.Default
                MsgBox(String.Format(My.Resources.MissingQDVDatabase, vbCrLf, vbCrLf),
               MsgBoxStyle.Exclamation, My.Resources.CannotSetDataSource)
                Return ""
            End If

            ' The report-only scan runs only for the current version, matching the list built
            ' above.
            If LastVersionProcessedInTheList <= 0 Then
                DoesReportRequestsReportOnlyFields = clQDVAnalytics.DoesReportContainReportOnlyColumns(Report, ListOfMinutesThatReportAccesstoOnly)
            End If

            WaitingForm.SetDescription = Estimate.IndicedEstimateName & ": " & My.Resources.WaitingMessage17

            ' True when the report uses values that need exact selling prices; this decides how
            ' much is computed next.
            ReportRequiresSellingPrices = clQDVAnalytics.DoesReportRequiresAccurateSellingPrices(Report)

            ' A result above 0 means the computation failed and a message was already shown.
            If ComputeEstimateWhenNeeded(Estimate, DoesReportRequestsReportOnlyFields, ReportRequiresSellingPrices, clQDVAnalytics,
                                         LastVersionProcessedInTheList, Estimate.EstimateInQDAPIFormat.FullPathOnDisk, WaitingForm) > 0 Then
                Return "ERROR"
            End If
            ' ComputeEstimateWhenNeeded already prepares the workbook for the current, unfrozen
            ' version. For older versions it returns before preparing, so this call is the one
            ' that loads their workbook. When nothing has changed, the call does nothing.
            PrepareWorkbook(Estimate, ReportRequiresSellingPrices, clQDVAnalytics, LastVersionProcessedInTheList)

            SampleFieldRequestedInExcelReport = ""
            ' Resolves the report's fields against the cached field list and the overhead ranges.
            ' On Nothing, SampleFieldRequestedInExcelReport names one missing field for the
            ' message.
            FieldsFoundInReport = clQDVAnalytics.GetFieldsRequestedByReport(Report, SampleFieldRequestedInExcelReport, Estimate.ListOfAvailableFieldsInEstimate, ListOfValidNamedRangesInOverhead)

            If IsNothing(FieldsFoundInReport) Then
                Cursor = Cursors.Default
                MsgBox(String.Format(My.Resources.OneColumnMissingAtLeast, SampleFieldRequestedInExcelReport, vbCrLf, Estimate.EstimateFullPath),
                    MsgBoxStyle.Exclamation, String.Format(My.Resources.MissingColumn, SampleFieldRequestedInExcelReport))
                Return "ERROR"
            End If
            ' Whether the data must include collapsed group rows; CreateDataSource gets this flag.
            DoesReportNeedsLoadingGroups = clQDVAnalytics.DoesReportRequiresCollapsedGroups(Report)
        Else

            ' Reads the Excel template's reserved names and fills, by reference, the group flag,
            ' the selling-price flag and the macro to run after opening. A non-empty string is an
            ' error to show.
            Dim strError As String = clQDVAnalytics.GetFieldsReservedNamesInExcelReport(TheExcelFileName, DoesReportNeedsLoadingGroups, ReportRequiresSellingPrices, InitialMacroInvokedByQDV)
            If Not strError = "" Then
                Cursor = Cursors.Default
                MsgBox(strError, MsgBoxStyle.Exclamation, "Cannot read from selected report!")
                Return ""
            End If

            If LastVersionProcessedInTheList <= 0 Then
                Dim ErrorMessageAboutColumns As String = ""
                DoesReportRequestsReportOnlyFields = clQDVAnalytics.DoesExcelReportContainReportOnlyColumns(TheExcelFileName, ListOfMinutesThatReportAccesstoOnly, ErrorMessageAboutColumns)
                ' A non-empty error text from the column check ends the build with an empty
                ' result.
                If Not ErrorMessageAboutColumns = "" Then
                    Me.Cursor = Cursors.Default
                    Return ""
                End If
            End If
            WaitingForm.SetDescription = Estimate.IndicedEstimateName & ": " & My.Resources.WaitingMessage17

            If ComputeEstimateWhenNeeded(Estimate, DoesReportRequestsReportOnlyFields, ReportRequiresSellingPrices, clQDVAnalytics,
                                         LastVersionProcessedInTheList, Estimate.EstimateInQDAPIFormat.FullPathOnDisk, WaitingForm) > 0 Then
                Return "ERROR"
            End If
            PrepareWorkbook(Estimate, ReportRequiresSellingPrices, clQDVAnalytics, LastVersionProcessedInTheList)

            SampleFieldRequestedInExcelReport = ""
            Try
                ' Errors while reading the template become a message and an empty result; a
                ' Nothing result means a requested field is missing.
                FieldsFoundInReport = clQDVAnalytics.GetFieldsRequestedByExcelReport(TheExcelFileName, DoesReportNeedsLoadingGroups,
                                                                                        ReportRequiresSellingPrices, InitialMacroInvokedByQDV,
                                                                                        Estimate.ListOfAvailableFieldsInEstimate,
                                            SampleFieldRequestedInExcelReport, ListOfValidNamedRangesInOverhead)
            Catch ex As Exception
                Cursor = Cursors.Default
                MsgBox("Cannot read requested columns from selected report!" & vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Exclamation, "Cannot find columns in selected report!")
                Return ""
            End Try

            If IsNothing(FieldsFoundInReport) Then
                ' An error message was issued
                Cursor = Cursors.Default
                MsgBox(String.Format(My.Resources.OneColumnMissingAtLeast, SampleFieldRequestedInExcelReport, vbCrLf, Estimate.EstimateFullPath),
                    MsgBoxStyle.Exclamation, String.Format(My.Resources.MissingColumn, SampleFieldRequestedInExcelReport))
                Return "ERROR"
            End If

        End If

        ' Create or refresh the WBS worksheet of the spreadsheet withing the Estimate object
        WaitingForm.SetDescription = Estimate.IndicedEstimateName & ": " & My.Resources.WaitingMessage18
        Dim ListOfMinutesToInclude As New List(Of QDAPI.Estimate.WBSInfoForAnalytics)
        Dim ListOfWBSLinesToInclude As New List(Of QDAPI.Estimate.WBSInfoForAnalytics)

        ' Get the two lists: minutes and WBS lines
        ' (1) Get the lines to pick only (by definition: only minutes can be picked)
        ' (2) Get the WBS lines to include water mark
        ' The list in (1) is populated by global variables (RangeAndLookups) on selected lines

        Estimate.wbs.WorkbookSet.BackgroundCalculation = False
        ' Data rows start at row 2. Column 25 holds the Take or Ignore choice, compared with
        ' localized words; column 0 the 24-character ID; column 1 is 1 for a minute; column 4 the
        ' option flag. Take rows go into the first list and Ignore rows into the second. Rows with
        ' other values or shorter IDs are skipped.
        For Row As Integer = 2 To Estimate.wbs.UsedRange.RowCount - 1
            If Estimate.wbs.Cells(Row, 25).Value = My.Resources.WordTake Then
                If Estimate.wbs.Cells(Row, 0).Text.Length = 24 Then
                    Dim Info As New QDAPI.Estimate.WBSInfoForAnalytics
                    Info.HexID = Estimate.wbs.Cells(Row, 0).Text
                    If Estimate.wbs.Cells(Row, 1).Value = 1 Then
                        Info.IsAMinute = True
                    Else
                        Info.IsAMinute = False
                    End If
                    Info.IsOption = Estimate.wbs.Cells(Row, 4).Value
                    Info.RowInWBSSource = Row
                    ListOfMinutesToInclude.Add(Info)
                End If
            ElseIf Estimate.wbs.Cells(Row, 25).Value = My.Resources.WordIgnore Then
                If Estimate.wbs.Cells(Row, 0).Text.Length = 24 Then
                    Dim Info As New QDAPI.Estimate.WBSInfoForAnalytics
                    Info.HexID = Estimate.wbs.Cells(Row, 0).Text
                    If Estimate.wbs.Cells(Row, 1).Value = 1 Then
                        Info.IsAMinute = True
                    Else
                        Info.IsAMinute = False
                    End If
                    Info.IsOption = Estimate.wbs.Cells(Row, 4).Value
                    Info.RowInWBSSource = Row
                    ListOfWBSLinesToInclude.Add(Info)
                End If
            End If
        Next

        Dim ReturnedError As String = ""
        ' CreateDataSource reads from this worksheet.
        clQDVAnalytics.SelectedWorksheet = Estimate.wbs

        ' For now only do it for the wbs table:
        ' Displays minutes in grey if they are not selected in the filter and add red lines and hides lines with ignore in column "take"
        Dim ListOfMinutesToAdd As New Dictionary(Of String, QDAPI.clQDVAnalytics.ReturnedColumnInfo)
        ' The report's fields are split by key prefix ({Minutes}, {Wbs}, {GlobalVariables},
        ' {RangesFromOverhead}), compared ignoring case. For the current version, selling-price
        ' dependence comes from the cached list; for older versions it is set to False.
        For Each kvp As KeyValuePair(Of String, QDAPI.clQDVAnalytics.ReturnedColumnInfo) In FieldsFoundInReport
            If kvp.Key.ToLower.StartsWith("{Minutes}".ToLower) Then
                Dim rci As QDAPI.clQDVAnalytics.ReturnedColumnInfo = kvp.Value
                If LastVersionProcessedInTheList <= 0 Then
                    If Estimate.SellingPriceDependentVarsAndCols.Contains(kvp.Key.ToLower) Then
                        rci.IsSellingPriceDependent = True
                    End If
                Else
                    rci.IsSellingPriceDependent = False
                End If
                ' Keyed by mnemonic, so two fields with the same mnemonic in one category make Add
                ' throw.
                ListOfMinutesToAdd.Add(kvp.Value.Mnemonic, rci)
            End If
        Next

        Dim ListOfWBSInfoToAdd As New Dictionary(Of String, QDAPI.clQDVAnalytics.ReturnedColumnInfo)
        For Each kvp As KeyValuePair(Of String, QDAPI.clQDVAnalytics.ReturnedColumnInfo) In FieldsFoundInReport
            If kvp.Key.ToLower.StartsWith("{Wbs}".ToLower) Then
                Dim rci As QDAPI.clQDVAnalytics.ReturnedColumnInfo = kvp.Value
                If LastVersionProcessedInTheList <= 0 Then
                    If Estimate.SellingPriceDependentVarsAndCols.Contains(kvp.Key.ToLower) Then
                        rci.IsSellingPriceDependent = True
                    End If
                Else
                    rci.IsSellingPriceDependent = False
                End If
                ' Same rule as for minutes: mnemonics must be unique among Wbs fields.
                ListOfWBSInfoToAdd.Add(kvp.Value.Mnemonic, rci)
            End If
        Next

        Dim ListOfGlobalVariables As New Dictionary(Of String, QDAPI.clQDVAnalytics.ReturnedColumnInfo)
        For Each kvp As KeyValuePair(Of String, QDAPI.clQDVAnalytics.ReturnedColumnInfo) In FieldsFoundInReport
            If kvp.Key.ToLower.StartsWith("{GlobalVariables}".ToLower) Then
                Dim rci As QDAPI.clQDVAnalytics.ReturnedColumnInfo = kvp.Value
                If LastVersionProcessedInTheList <= 0 Then
                    If Estimate.SellingPriceDependentVarsAndCols.Contains(kvp.Key.ToLower) Then
                        rci.IsSellingPriceDependent = True
                    End If
                Else
                    rci.IsSellingPriceDependent = False
                End If
                ' Same rule again for global variables.
                ListOfGlobalVariables.Add(kvp.Value.Mnemonic, rci)
            End If
        Next

        Dim RestrictedListOfValidNamedRangesInOverhead As New List(Of QDAPI.clQDVAnalytics.OverheadNamedRange)
        ' For each requested overhead field, every valid range whose English native name matches
        ' the field's displayed name, ignoring case, is copied into a new object. The restricted
        ' list is built from these copies, so the reordering below does not touch the source list.
        For Each kvp As KeyValuePair(Of String, QDAPI.clQDVAnalytics.ReturnedColumnInfo) In FieldsFoundInReport
            If kvp.Key.ToLower.StartsWith("{RangesFromOverhead}".ToLower) Then
                ' sheet is valid in both collection:
                For Each o As QDAPI.clQDVAnalytics.OverheadNamedRange In ListOfValidNamedRangesInOverhead
                    If QDAPI.clQDVAnalytics.GetEnglishNativeNames(o).ToLower = kvp.Value.DisplayedName.ToLower Then
                        ' the two sheet names are matching: don't change the range name, the sheet or the kind of sheet
                        Dim OverheadRange As New QDAPI.clQDVAnalytics.OverheadNamedRange
                        OverheadRange.KindOfSheet = o.KindOfSheet
                        OverheadRange.Name = o.Name
                        OverheadRange.RefersToRange = o.RefersToRange
                        OverheadRange.SheetName = o.SheetName
                        RestrictedListOfValidNamedRangesInOverhead.Add(OverheadRange)
                    End If
                Next
            End If
        Next

        ' Order sheets in alphabetic order
        If RestrictedListOfValidNamedRangesInOverhead.Count > 1 Then
            ' OrderBy is a stable sort, so ranges on the same sheet keep their relative order.
            RestrictedListOfValidNamedRangesInOverhead = RestrictedListOfValidNamedRangesInOverhead.OrderBy(Function(x) x.SheetName).ToList
        End If

        ' CallRecord for CreateDataSource is True for older versions. For the current version it
        ' is True only when selling prices were computed or taken as current in this form.
        Dim CallRecord As Boolean = False
        If LastVersionProcessedInTheList <= 0 Then
            If Estimate.SellingPricesWereComputed Then
                CallRecord = True
            End If
        Else
            CallRecord = True
        End If

        Dim ListOfTempDataToMerge As New List(Of String)

        ' Create new WB and WS
        Dim wbssNew As IWorkbookSet = Factory.GetWorkbookSet(System.Globalization.CultureInfo.InvariantCulture)
        ' A separate workbook set with the invariant culture, so values written into it do not
        ' follow the user's regional settings.
        Dim wbMain As IWorkbook = wbssNew.Workbooks.Add
        Dim ActiveWS As IWorksheet = wbMain.Worksheets(0)
        ActiveWS.Name = "WBSData"

        Dim SourceFile As String = ""
        ' One timestamp shared by the main version's file and every other version's file.
        Dim ExtractDate As DateTime = DateTime.Now

        ' Reminder: Always use the wbs of Estimate !!!!!!
        ReturnedError = clQDVAnalytics.CreateDataSource(SourceFile, ExtractDate, Estimate.wbs, ListOfMinutesToInclude, ListOfWBSLinesToInclude, ActiveWS,
                                                             ListOfWBSInfoToAdd, ListOfMinutesToAdd, ListOfGlobalVariables, DoesReportNeedsLoadingGroups, CallRecord, RestrictedListOfValidNamedRangesInOverhead, LastVersionProcessedInTheList, Estimate.InternalQuantityOfTheBranch, Estimate.MainBranchIsAnOption,
                                                             WaitingForm, True, Estimate.IndicedEstimateName)

        If ReturnedError = "" Then
            '  Save file (temporary, but view it for control purpose)
            Dim DataSourceFileName As String = Path.GetTempFileName() + ".xlsx"
            ' Path.GetTempFileName creates an empty file on disk, and appending .xlsx gives a
            ' second name. Both the placeholder (without the suffix) and the saved workbook are
            ' recorded for deletion.
            TempBuiltFiles.Add(DataSourceFileName.Substring(0, DataSourceFileName.Length - ".xlsx".Length))
            WaitingForm.SetDescription = Estimate.IndicedEstimateName & ": " & My.Resources.WaitingMessage19
            wbMain.SaveAs(DataSourceFileName, FileFormat.OpenXMLWorkbook)
            TempBuiltFiles.Add(DataSourceFileName)

            ' The form's own estimate gets On_After_Create_DataSource with the new file's name; a
            ' True result discards the build.
            If Not IsNothing(_Estimate) Then
                If Estimate.EstimateInQDAPIFormat Is _Estimate Then
                    ' Report launched by user from QDV general interface
                    Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCallingReportFileName =
                                        TheReportFileName
                    Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceFileName = DataSourceFileName
                    Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCaller = DataSourceOrigin.CreateDataSource
                    If Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.FireUserEvent("On_After_Create_DataSource") Then
                        ' will cancel the export
                        Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                        Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceFileName = ""
                        Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCaller = DataSourceOrigin.nothing
                        Me.Cursor = Cursors.Default
                        Return ""
                    Else
                        Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                        Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceFileName = ""
                        Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCaller = DataSourceOrigin.nothing
                    End If
                End If
            End If

            If UniversalVersionsToCalculate.Count > 0 Then
                For Each kvp As KeyValuePair(Of Integer, String) In UniversalVersionsToCalculate
                    ' The caption shows the version as letters computed from its ID minus 1.
                    WaitingForm.SetCaption = String.Format(My.Resources.BuildingVersion, QDAPI.Common.GetColumnAsLetters(kvp.Key - 1))
                    ' Default identifier for a whole-version build. When a branch restriction
                    ' applies, it is replaced by the matching branch in this version. If none
                    ' matches, a notice is shown and the build goes on with an empty identifier.
                    Dim GuidInVersion As String = "001000000000000000000000"
                    If Not LastFullRefreshSheetName = "" Then
                        Dim CorrespondingGuidInVersion As String = Estimate.EstimateInQDAPIFormat.GetCorrespondingGuidInVersion(LastFullRefreshSheetName, kvp.Key)
                        If CorrespondingGuidInVersion = "" Then
                            MsgBox(String.Format(My.Resources.BranchDoesntExist, kvp.Value, Estimate.EstimateFullPath),
                                                 MsgBoxStyle.Information, My.Resources.NoMatchingBranch)
                        End If
                        GuidInVersion = CorrespondingGuidInVersion
                    End If
                    Dim wbsLine As IWorksheet = Nothing
                    Dim wbLine As IWorkbook = Nothing
                    Dim ItIsASubBranch As Boolean = False
                    Dim wbsMainRowForSubBranch = 0
                    Dim ItIsAnOption As Boolean = False
                    Dim ItIsAMinuteInsteadOfASubBranch As Boolean = False
                    Dim clest As New QDAPI.clQDVAnalytics(Estimate.EstimateInQDAPIFormat)
                    Dim InternalQuantityOfTheBranch As Double = 1
                    Dim MainBranchIsAnOption As Boolean = False
                    ' Loads this version's WBS into wbsLine and returns by reference whether the
                    ' target is a sub-branch, the branch quantity and its option state.
                    clest.PopulateWBS(GuidInVersion, wbsLine, ItIsASubBranch, wbLine, wbsMainRowForSubBranch, kvp.Key, InternalQuantityOfTheBranch, MainBranchIsAnOption)
                    clest.SelectedWorksheet = wbsLine
                    wbsLine.WorkbookSet.BackgroundCalculation = False
                    ' Check that this version includes all fields to export
                    Dim ListOfAvailableFieldsInThisVersion As Dictionary(Of String, QDAPI.clQDVAnalytics.ReturnedColumnInfo) =
                        clQDVAnalytics.GetAllAvailableFieldsInEstimate(wbsLine.Workbook, kvp.Key)
                    Dim ListOfAvailableFieldsInMinutesOfThisVersion As Dictionary(Of String, QDAPI.clQDVAnalytics.ColumnInfo) =
                        clest.GetAvailableFieldsInMinutes
                    Dim ListOfValidNamedRangesInThisVersionOverhead As List(Of QDAPI.clQDVAnalytics.OverheadNamedRange) = clest.GetValidNamedRangesInOverhead(kvp.Key)
                    ' Every requested global variable must exist in this version under the key
                    ' {GlobalVariables} plus the mnemonic, lower-cased; a missing one stops the
                    ' whole build.
                    For Each rci As QDAPI.clQDVAnalytics.ReturnedColumnInfo In ListOfGlobalVariables.Values
                        If Not ListOfAvailableFieldsInThisVersion.ContainsKey(("{GlobalVariables}" & rci.Mnemonic).ToLower) Then
                            Cursor = Cursors.Default
                            MsgBox(String.Format(My.Resources.VersionDoesNotContainRequestedVariable, QDAPI.Common.GetColumnAsLetters(kvp.Key - 1), rci.Mnemonic, Estimate.EstimateFullPath),
                                                 MsgBoxStyle.Critical, My.Resources.MissingGlobalVariable)
                            Return ""
                        End If
                    Next
                    Dim LastSheetFound As String = ""
                    ' Only the sheet names of the requested overhead ranges are checked against
                    ' this version, ignoring case; a missing sheet stops the build.
                    For Each onr As QDAPI.clQDVAnalytics.OverheadNamedRange In RestrictedListOfValidNamedRangesInOverhead
                        ' for the moment only sheet is checked (and not the named ranges itself which has been checked in QDV)
                        LastSheetFound = onr.SheetName
                        Dim SheetFound As Boolean = False
                        For Each onrThisVersion As QDAPI.clQDVAnalytics.OverheadNamedRange In ListOfValidNamedRangesInThisVersionOverhead
                            If onrThisVersion.SheetName.ToLower = LastSheetFound.ToLower Then
                                SheetFound = True
                                Exit For
                            End If
                        Next
                        If SheetFound = False Then
                            Cursor = Cursors.Default
                            MsgBox(String.Format(My.Resources.SheetNotFoundInEstimate, LastSheetFound, QDAPI.Common.GetColumnAsLetters(kvp.Key - 1), Estimate.EstimateFullPath),
                                                 MsgBoxStyle.Critical, My.Resources.MissingSheet)
                            Return ""
                        End If
                    Next
                    ' Make a table which has only values from this wbsLine (restricting possibly to one or to a single subbranch)
                    Dim ColWbsInfoCreatedByLine As New List(Of QDAPI.Estimate.WBSInfoForAnalytics)
                    Dim ColMinutesInfoCreatedByLine As New List(Of QDAPI.Estimate.WBSInfoForAnalytics)
                    ' Retrieve the whole branch
                    ' Even if a subbranch is queried (by user or automatically at generation time because data is missing' the custed column
                    ' must reflect the whole tree under an option
                    wbsLine.WorkbookSet.BackgroundCalculation = False
                    ' Finds the row whose ID equals the branch identifier, then takes that row and
                    ' every later row whose ID starts with that ID's significant part. Only the
                    ' first matching row starts this walk.
                    For Row As Integer = 2 To wbsLine.UsedRange.RowCount - 1
                        If wbsLine.Cells(Row, 0).Text.Length = 24 Then
                            If wbsLine.Cells(Row, 0).Text = GuidInVersion Then
                                Dim GuidRootPart As String = QDAPI.Common.SignificantPart(wbsLine.Cells(Row, 0).Text)
                                ' Retrieve the whole tree
                                For Row1 As Integer = Row To wbsLine.UsedRange.RowCount - 1
                                    If wbsLine.Cells(Row1, 0).Text.Length = 24 Then
                                        If wbsLine.Cells(Row1, 0).Text.Substring(0, GuidRootPart.Length) = GuidRootPart Then
                                            Dim Info As New QDAPI.Estimate.WBSInfoForAnalytics
                                            Info.HexID = wbsLine.Cells(Row1, 0).Text
                                            If wbsLine.Cells(Row1, 1).Value = 1 Then
                                                Info.IsAMinute = True
                                            Else
                                                Info.IsAMinute = False
                                            End If
                                            Info.IsOption = wbsLine.Cells(Row1, 4).Value
                                            Info.RowInWBSSource = Row1
                                            ColWbsInfoCreatedByLine.Add(Info)
                                        End If
                                    End If
                                Next
                                Exit For
                            End If
                        End If
                    Next

                    ' Create a WS specific for this line
                    Dim wbsFinalLine As IWorkbookSet = Factory.GetWorkbookSet(System.Globalization.CultureInfo.InvariantCulture)
                    ' Each version gets its own workbook set, so its file is built apart from the
                    ' main one.
                    Dim wbLineOnly As IWorkbook = wbsFinalLine.Workbooks.Add
                    Dim ActiveWSLine As IWorksheet = wbLineOnly.Worksheets(0)
                    ActiveWSLine.Name = "WBSData"

                    Dim SourceFileLine As String = ""
                    ' The branch rows go where the Take list went for the main version, and an
                    ' empty list goes where the Ignore list went. CallRecord is passed as True for
                    ' every older version.
                    ReturnedError = clest.CreateDataSource(SourceFileLine, ExtractDate, wbsLine, ColWbsInfoCreatedByLine, ColMinutesInfoCreatedByLine, ActiveWSLine,
                                                                       ListOfWBSInfoToAdd, ListOfMinutesToAdd, ListOfGlobalVariables, DoesReportNeedsLoadingGroups, True, RestrictedListOfValidNamedRangesInOverhead, kvp.Key, InternalQuantityOfTheBranch, MainBranchIsAnOption, WaitingForm, True, Estimate.IndicedEstimateName)

                    If ReturnedError = "" Then
                        '  Save file
                        Dim DataSourceLineFileName As String = Path.GetTempFileName() + ".xlsx"
                        TempBuiltFiles.Add(DataSourceLineFileName.Substring(0, DataSourceLineFileName.Length - ".xlsx".Length))
                        WaitingForm.SetDescription = Estimate.IndicedEstimateName & ": " & My.Resources.WaitingMessage19
                        wbLineOnly.SaveAs(DataSourceLineFileName, FileFormat.OpenXMLWorkbook)
                        TempBuiltFiles.Add(DataSourceLineFileName)
                        ' Only version files are collected here; the main file is added just
                        ' before merging.
                        ListOfTempDataToMerge.Add(DataSourceLineFileName)
                        If Not IsNothing(_Estimate) Then
                            If Estimate.EstimateInQDAPIFormat Is _Estimate Then
                                ' Report launched by user from QDV general interface
                                Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCallingReportFileName =
                                                    TheReportFileName
                                Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceFileName = DataSourceLineFileName
                                Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCaller = DataSourceOrigin.CreateDataSource
                                If Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.FireUserEvent("On_After_Create_DataSource") Then
                                    ' will cancel the export
                                    Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                                    Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceFileName = ""
                                    Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCaller = DataSourceOrigin.nothing
                                    Me.Cursor = Cursors.Default
                                    Return ""
                                Else
                                    Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                                    Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceFileName = ""
                                    Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCaller = DataSourceOrigin.nothing
                                End If
                            End If
                        End If
                    Else
                        ' error to display
                        Me.Cursor = Cursors.Default
                        ' A failed version stops the whole build; the version letters and the
                        ' estimate path tell the user which one failed.
                        MsgBox(String.Format(My.Resources.ErrorMergingVersion, QDAPI.Common.GetColumnAsLetters(kvp.Key - 1), Estimate.EstimateFullPath) & vbCrLf & vbCrLf & ReturnedError,
                               MsgBoxStyle.Critical, My.Resources.ErrorProcessingData)
                        Return ""
                    End If
                Next
            End If

            If UniversalVersionsToCalculate.Count > 0 Then
                'Merge all
                WaitingForm.SetCaption = My.Resources.MergingAllVersions
                ' The main version's file is added last to the merge list.
                ListOfTempDataToMerge.Add(DataSourceFileName)
                Dim ReturnedfileMergedAllVersionFileName As String = ""
                Cursor = Cursors.WaitCursor
                Dim ReturnedMessageAfterMerge As List(Of String) = clQDVAnalytics.MergeAllFiles(ListOfTempDataToMerge, ReturnedfileMergedAllVersionFileName, TempBuiltFiles, WaitingForm, True)
                Cursor = Cursors.Default
                If Not ReturnedfileMergedAllVersionFileName = "" And IsNothing(ReturnedMessageAfterMerge) Then
                    ' Other estimates return the merged file directly. The form's own estimate
                    ' first fires On_After_Create_DataSource with the MergeAllVersions origin, and
                    ' a True result cancels.
                    If IsNothing(_Estimate) OrElse Not Estimate.EstimateInQDAPIFormat Is _Estimate Then
                        Return ReturnedfileMergedAllVersionFileName
                    End If
                    Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCallingReportFileName = TheReportFileName
                    Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceFileName = ReturnedfileMergedAllVersionFileName
                    Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCaller = DataSourceOrigin.MergeAllVersions
                    If Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.FireUserEvent("On_After_Create_DataSource") Then
                        ' will cancel the export
                        Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                        Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceFileName = ""
                        Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCaller = DataSourceOrigin.nothing
                        Me.Cursor = Cursors.Default
                        Return ""
                    Else
                        Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                        Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceFileName = ""
                        Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.DataSourceCaller = DataSourceOrigin.nothing
                        Return ReturnedfileMergedAllVersionFileName
                    End If
                Else
                    MsgBox(ReturnedMessageAfterMerge(0), MsgBoxStyle.Exclamation, ReturnedMessageAfterMerge(1))
                    Return ""
                End If
            Else
                Cursor = Cursors.Default
                ' Single-version build: the main file is the result.
                Return DataSourceFileName
            End If
        Else
            Cursor = Cursors.Default
            MsgBox(ReturnedError, MsgBoxStyle.Critical, My.Resources.ErrorProcessingData)
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Makes sure the current version's results are recent enough for the report, then prepares the
    ''' workbook. Returns 0 on success and 1 after showing an error. Versions above 0 and frozen
    ''' versions return 0 without computing or preparing. Work is skipped when the cache flags show
    ''' it was already done in this form.
    ''' </summary>
    Private Function ComputeEstimateWhenNeeded(ByRef Estimate As InfoOnEstimate, ByVal ReportContainsColumnsWhichAreReportOnly As Boolean, _
                                               ByVal ReportRequiresSellingPrices As Boolean, clQDVAnalytics As QDAPI.clQDVAnalytics, _
                                               ByVal SelectedVersion As Integer, ByVal SelectedEstimate As String, _
                                               Optional ByVal WaitingForm As QDAPI.frmEditableProgressPanel = Nothing) As Integer
        If Not SelectedVersion <= 0 Then
            ' Only the latest version should be recalculated
            Return 0
        End If
        If Estimate.EstimateInQDAPIFormat.VersionFrozen Then
            Return 0
        End If
        ' The previous cursor is restored before each return.
        Dim CurrentCursor As Cursor = Cursor
        Cursor = Cursors.WaitCursor
        Try
            If SelectedVersion > 0 Then
                Estimate.CostsWereComputed = True
                Estimate.SellingPricesWereComputed = True
                Estimate.ReportOnlyFieldsWereComputed = True
            Else

                ' Report-only fields need selling prices first and then ComputeTasksForReports;
                ' each step runs at most once while its flag stays True.
                If ReportContainsColumnsWhichAreReportOnly Then
                    If Not Estimate.ReportOnlyFieldsWereComputed Then
                        ' If user removes minute with recalc to not, this var is set from true to false
                        If Not Estimate.SellingPricesWereComputed Then
                            ' When no recalculation might be needed, the prices are taken as
                            ' current without computing.
                            If Estimate.EstimateInQDAPIFormat.GetMightNeedRecalcSellingPrices Then
                                ' possibly a minute has been removed from filter or toggles, this is tentative to true
                                If Not IsNothing(WaitingForm) Then WaitingForm.SetDescription = Estimate.IndicedEstimateName & ": " & My.Resources.WaitingMessage20
                                ' ComputeAll returns 0 on success; any other value is reported and
                                ' the method returns 1.
                                If Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.ComputeAll(False, False, True) = 0 Then
                                    ' Must recalculate if necessary here: fields which are modified by next call are maintained as recalc
                                    Estimate.CostsWereComputed = True
                                    Estimate.SellingPricesWereComputed = True
                                Else
                                    Cursor = Cursors.Default
                                    MsgBox(String.Format(My.Resources.ErrorWhileComputing, vbCrLf), MsgBoxStyle.Critical, My.Resources.CannotCompute)
                                    Cursor = CurrentCursor
                                    Return 1
                                End If
                            Else
                                Estimate.CostsWereComputed = True
                                Estimate.SellingPricesWereComputed = True
                            End If
                        End If
                        If Not IsNothing(WaitingForm) Then WaitingForm.SetDescription = Estimate.IndicedEstimateName & ": " & My.Resources.WaitingMessage21
                        Estimate.EstimateInQDAPIFormat.ComputeTasksForReports()
                        Estimate.ReportOnlyFieldsWereComputed = True
                    End If
                ElseIf ReportRequiresSellingPrices Then
                    If Not Estimate.SellingPricesWereComputed Then
                        ' If user removes minute with recalc to not, this var is set from true to false
                        If Estimate.EstimateInQDAPIFormat.GetMightNeedRecalcSellingPrices Then
                            ' possibly a minute has been removed from filter or toggles, this is tentative to true
                            If Not IsNothing(WaitingForm) Then WaitingForm.SetDescription = Estimate.IndicedEstimateName & ": " & My.Resources.WaitingMessage20
                            If Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.ComputeAll(False, False, True) = 0 Then
                                ' Must recalculate if necessary here: fields which are modified by next call are maintained as recalc
                                Estimate.CostsWereComputed = True
                                Estimate.SellingPricesWereComputed = True
                            Else
                                Cursor = Cursors.Default
                                MsgBox(String.Format(My.Resources.ErrorWhileComputing, vbCrLf), MsgBoxStyle.Critical, My.Resources.CannotCompute)
                                Cursor = CurrentCursor
                                Return 1
                            End If
                        Else
                            Estimate.CostsWereComputed = True
                            Estimate.SellingPricesWereComputed = True
                        End If
                    End If
                Else
                    ' Neither case: only costs are computed when recalculation might be needed,
                    ' and SellingPricesWereComputed stays False, so a later report that depends on
                    ' prices still computes them.
                    If Not Estimate.SellingPricesWereComputed Then
                        ' If user removes minute with recalc to not, this var is set from true to false
                        If Estimate.EstimateInQDAPIFormat.GetMightNeedRecalcSellingPrices Then
                            ' possibly a minute has been removed from filter or toggles, this is tentative to true
                            If Not Estimate.CostsWereComputed Then
                                Estimate.EstimateInQDAPIFormat._InterfaceFrmEstimate.ComputeCosts()
                                Estimate.CostsWereComputed = True
                            End If
                        Else
                            Estimate.CostsWereComputed = True
                            Estimate.SellingPricesWereComputed = True
                        End If
                    End If
                End If
            End If

            If Not IsNothing(WaitingForm) Then WaitingForm.SetDescription = Estimate.IndicedEstimateName & ": " & My.Resources.WaitingMessage22
            ' Prepares the workbook with the state just computed.
            PrepareWorkbook(Estimate, ReportRequiresSellingPrices, clQDVAnalytics, SelectedVersion)
            Cursor = CurrentCursor
            Return 0
        Catch ex As Exception
            Cursor = Cursors.Default
            MsgBox(String.Format(My.Resources.ErrorWhileComputing, vbCrLf) & vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Critical, My.Resources.CannotCompute)
            Cursor = CurrentCursor
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Reads the available fields from the cached workbook for the given version. WbsWorkbook must
    ''' already be loaded, which PrepareWorkbook does before calling this.
    ''' </summary>
    Private Sub GetDataFromEstimate(ByRef Estimate As InfoOnEstimate, clQDVAnalytics As QDAPI.clQDVAnalytics, ByVal SelectedVersion As Integer)
        ' Make a data collection to display reportonly
        Estimate.ListOfAvailableFieldsInEstimate = clQDVAnalytics.GetAllAvailableFieldsInEstimate(Estimate.WbsWorkbook, SelectedVersion)
    End Sub

    ''' <summary>
    ''' One-shot start-up work that runs after Load has returned. The timer turns itself off first
    ''' so it runs once, then the report lists and the estimate tree are filled and the first user
    ''' report is selected.
    ''' </summary>
    Private Sub TimerStart_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerStart.Tick
        Cursor = Cursors.WaitCursor
        TimerStart.Enabled = False
        LoadReportsList()
        FillListOfEstimates()
        If ListViewMyReports.Enabled Then
            If ListViewMyReports.Items.Count > 0 Then
                ListViewMyReports.Items(0).Selected = True
                ListViewMyReports.Focus()
            End If
        End If
        EnableDisableButtons()
        TimerStartElasped = True
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Loads the WBS workbook and fills the estimate's cached field lists. It reloads only when no
    ''' workbook exists yet, when another version is asked for, or when the report needs selling
    ''' prices and the cached workbook was filled while prices might still be out of date. In
    ''' selection-only mode it does nothing.
    ''' </summary>
    Private Sub PrepareWorkbook(ByRef Estimate As InfoOnEstimate, ByVal ReportRequiresSellingPrices As Boolean, clQDVAnalytics As QDAPI.clQDVAnalytics,
                                ByVal SelectedVersion As Integer)
        Dim EstimateName As String = Estimate.EstimateFullPath.ToLower.Trim
        If _JustToSelectAReport Then
            ' Do nothing
        ElseIf IsNothing(Estimate.WbsWorkbook) Or (ReportRequiresSellingPrices And Estimate.WbsWorkbookIsPopulatedWithWrongSellingPrices) Or Estimate.PreparedVersion <> SelectedVersion Then
            ' The workbook is fetched again on every reload; Estimate.wbs below is refilled
            ' separately by PopulateWBS.
            Estimate.WbsWorkbook = Estimate.EstimateInQDAPIFormat.GetWBSWorkbook()

            ' The available-field list is read once per estimate and version, even when the
            ' workbook itself is reloaded.
            If Not Estimate.DataGotFromEstimate Or Estimate.PreparedVersion <> SelectedVersion Then
                GetDataFromEstimate(Estimate, clQDVAnalytics, SelectedVersion)
                Estimate.DataGotFromEstimate = True
            End If
            Estimate.PreparedVersion = SelectedVersion

            ' The wbs worksheet may not be populated with the version info
            Dim ItIsASubBranch As Boolean = False
            Dim wbLine As IWorkbook = Nothing
            ' PopulateWBS fills Estimate.wbs, LastColumnInExpanded, the branch quantity and the
            ' option flag by reference, for the form's branch restriction and the given version.
            clQDVAnalytics.PopulateWBS(_RestrictToBranch, Estimate.wbs, ItIsASubBranch, wbLine,
                                       Estimate.LastColumnInExpanded, SelectedVersion, Estimate.InternalQuantityOfTheBranch, Estimate.MainBranchIsAnOption)
            ' If it is included in the output, set the IsSellingPriceDependant parameter
            Dim MinuteFieldsDependingOnCalcSellingProcess As List(Of String) = clQDVAnalytics.GetMinuteFieldsDependingOnCalcSellingProcess()
            ' Rebuilt on every reload from the field list and the minute fields tied to the
            ' selling-price calculation.
            Estimate.SellingPriceDependentVarsAndCols = QDAPI.clQDVAnalytics.ListToPredictTheUseOfSellingPrices(Estimate.ListOfAvailableFieldsInEstimate,
                                                                     MinuteFieldsDependingOnCalcSellingProcess)
            ' Example: the current version with a pending recalculation sets the flag True, so the
            ' next report needing prices reloads even for the same version, while a report without
            ' prices reuses the workbook. Older versions set it False.
            If SelectedVersion <= 0 Then
                If Estimate.EstimateInQDAPIFormat.GetMightNeedRecalcSellingPrices Then
                    Estimate.WbsWorkbookIsPopulatedWithWrongSellingPrices = True
                Else
                    Estimate.WbsWorkbookIsPopulatedWithWrongSellingPrices = False
                End If
            Else
                Estimate.WbsWorkbookIsPopulatedWithWrongSellingPrices = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills both lists. The user list gets paths from the profile XML first, then protected
    ''' entries from the configured report folders. The sample list gets the install's sample
    ''' templates and the generic templates.
    ''' </summary>
    Private Sub LoadReportsList()
        ' Gets the files listed in the user profile
        Dim UserReportListFile = _MyAPI.GetUserProfilePath() + "QDVAnalyticsReports.xml"
        If File.Exists(UserReportListFile) Then
            Dim HasCorruptAssembly As Boolean = False
            Dim ImportedList As New List(Of String)
            If File.Exists(UserReportListFile) Then
                Dim xmlReader As StreamReader = Nothing
                Try
                    xmlReader = New StreamReader(UserReportListFile)
                    Dim listSerializer As New System.Xml.Serialization.XmlSerializer(ImportedList.GetType)
                    ImportedList = DirectCast(listSerializer.Deserialize(xmlReader), List(Of String))
                Catch ex As Exception
                    ' An unreadable list file is deleted below, so the next start begins with an
                    ' empty user list.
                    HasCorruptAssembly = True
                Finally
                    Try
                        ' xmlReader is Nothing when opening the file failed; the empty Catch
                        ' absorbs the error from closing it.
                        xmlReader.Close()
                    Catch
                    End Try
                End Try
                If HasCorruptAssembly Then
                    Try
                        File.Delete(UserReportListFile)
                    Catch
                    End Try
                End If
            End If
            ' The user list is cleared only when a list file exists; protected folder entries are
            ' added either way.
            ListViewMyReports.Items.Clear()
            ' Kinds follow the same extension rule as when reports are added by hand.
            For Each f As String In ImportedList
                Dim lstvwitm As ListViewItem = ListViewMyReports.Items.Add(Path.GetFileNameWithoutExtension(f))
                If Path.GetExtension(f).ToLower = ".mrt" Then
                    lstvwitm.SubItems.Add(My.Resources.Regular)
                ElseIf Path.GetExtension(f).ToLower = ".xlsx" Then
                    lstvwitm.SubItems.Add(My.Resources.Excel)
                ElseIf Path.GetExtension(f).ToLower = ".xlsm" Then
                    lstvwitm.SubItems.Add(My.Resources.ExcelMacros)
                Else
                    lstvwitm.SubItems.Add(My.Resources.Encrypted)
                End If
                lstvwitm.SubItems.Add(f)
            Next
        End If


        ' Gets the files in the QDV "Sample" list
        Dim ReportPath As String = CommonUtility.ApplicationStartupPath() & "\Samples\Reports\Analytics\Reports"
        Dim ModelReportPath As String = CommonUtility.ApplicationStartupPath() & "\Samples\Reports\Analytics\GenericReports"
        Dim UserFolderToSaveSelectedReport As String = CommonUtility.ApplicationStartupPath() & "\DefaultFolderForReports.inf"
        ' With a debugger attached, some developer accounts use fixed install folders instead of
        ' the application folder.
        If Debugger.IsAttached Then
            If Environment.UserName = "jdoe" OrElse Environment.UserName = "asmith" Then
                ReportPath = "C:\program files\QDV 7\Samples\Reports\Analytics\Reports"
                ModelReportPath = "C:\program files\QDV 7\Samples\Reports\Analytics\GenericReports"
                UserFolderToSaveSelectedReport = "C:\Program Files\QDV 7\DefaultFolderForReports.inf"
            ElseIf Environment.UserName = "bjones" Then
                ReportPath = "D:\program files\QDV 7\Samples\Reports\Analytics\Reports"
                ModelReportPath = "D:\program files\QDV 7\Samples\Reports\Analytics\GenericReports"
                UserFolderToSaveSelectedReport = "D:\Program Files\QDV 7\DefaultFolderForReports.inf"
            End If
        End If

        ' now check for the existence of a UserFolderToSaveSelectedReport on the disk
        Dim fiUserPath As New FileInfo(UserFolderToSaveSelectedReport)

        ' determine a list to load
        Dim ReportPaths As New List(Of String)

        ' The folders file lists report folders one per line; without it the install report folder
        ' is used.
        If fiUserPath.Exists Then
            ' extract the paths from the file
            ReportPaths = ExtractPath(UserFolderToSaveSelectedReport)
        Else
            ' Done by default in "ExtractPath" (back compat)
            ReportPaths.Add(ReportPath)
        End If

        ' displays the file names found in any reports path found
        ' check that folders exist: if not rem the folder
        Dim FoldersToRemove As New List(Of String)
        Try
            For Each sFolder As String In ReportPaths
                ' FileInfo.Directory is the parent of the last path part. For a path ending in a
                ' backslash, as ExtractPath returns, that is the folder itself; for the default
                ' path without one, it is that folder's parent. Paths whose directory is missing
                ' are dropped, and the default path is put back if none remain.
                Dim fi As New FileInfo(sFolder)
                If Not fi.Directory.Exists Then
                    ' path does not indeed exist: must remove it
                    FoldersToRemove.Add(sFolder)
                End If
            Next
            ' remove from fold list
            For Each sFolderToRemove As String In FoldersToRemove
                ReportPaths.Remove(sFolderToRemove)
            Next
            If ReportPaths.Count = 0 Then
                ' only the appli path remain, re add it
                ReportPaths.Add(ReportPath)
            End If
        Catch ex As Exception
            ' something went wrong (access to registry use extract path that deals with errors)
            ' so add appli path:
            ReportPaths.Add(ReportPath)
        End Try

        ' Add the protected regular reports
        For Each sFolder As String In ReportPaths
            ' Folder entries are marked PROTECTED in sub-item 3, so they cannot be removed and
            ' SaveReportList does not write them back. The same folder listed twice gives
            ' duplicate rows.
            For Each sFileName As String In My.Computer.FileSystem.GetFiles(sFolder, FileIO.SearchOption.SearchTopLevelOnly, "*.mrt")
                Dim lstvwitm As ListViewItem = ListViewMyReports.Items.Add(Path.GetFileNameWithoutExtension(sFileName))
                lstvwitm.SubItems.Add(My.Resources.Regular)
                lstvwitm.SubItems.Add(sFileName)
                lstvwitm.SubItems.Add("PROTECTED")
            Next
        Next
        ' Add the protected Excel reports
        For Each sFolder As String In ReportPaths
            For Each sFileName As String In My.Computer.FileSystem.GetFiles(sFolder, FileIO.SearchOption.SearchTopLevelOnly, "*.xlsx")
                Dim lstvwitm As ListViewItem = ListViewMyReports.Items.Add(Path.GetFileNameWithoutExtension(sFileName))
                lstvwitm.SubItems.Add(My.Resources.Excel)
                lstvwitm.SubItems.Add(sFileName)
                lstvwitm.SubItems.Add("PROTECTED")
            Next
        Next
        ' Add the protected Excel reports
        For Each sFolder As String In ReportPaths
            For Each sFileName As String In My.Computer.FileSystem.GetFiles(sFolder, FileIO.SearchOption.SearchTopLevelOnly, "*.xlsm")
                Dim lstvwitm As ListViewItem = ListViewMyReports.Items.Add(Path.GetFileNameWithoutExtension(sFileName))
                lstvwitm.SubItems.Add(My.Resources.ExcelMacros)
                lstvwitm.SubItems.Add(sFileName)
                lstvwitm.SubItems.Add("PROTECTED")
            Next
        Next
        ' ==> GenericReports
        ListViewSampleReports.Items.Clear()
        ' Samples come only from the install folder and get fixed kind labels. Templates in the
        ' generic folder get the Generic label that IsReportSelectedGeneric tests.
        For Each sFileName As String In My.Computer.FileSystem.GetFiles(ReportPath, FileIO.SearchOption.SearchTopLevelOnly, "*.mrt")
            Dim lstvwitm As ListViewItem = ListViewSampleReports.Items.Add(Path.GetFileNameWithoutExtension(sFileName))
            lstvwitm.SubItems.Add("QDV")
            lstvwitm.SubItems.Add(sFileName)
        Next
        For Each sFileName As String In My.Computer.FileSystem.GetFiles(ReportPath, FileIO.SearchOption.SearchTopLevelOnly, "*.xlsx")
            Dim lstvwitm As ListViewItem = ListViewSampleReports.Items.Add(Path.GetFileNameWithoutExtension(sFileName))
            lstvwitm.SubItems.Add("Excel")
            lstvwitm.SubItems.Add(sFileName)
        Next
        For Each sFileName As String In My.Computer.FileSystem.GetFiles(ReportPath, FileIO.SearchOption.SearchTopLevelOnly, "*.xlsm")
            Dim lstvwitm As ListViewItem = ListViewSampleReports.Items.Add(Path.GetFileNameWithoutExtension(sFileName))
            lstvwitm.SubItems.Add("Excel")
            lstvwitm.SubItems.Add(sFileName)
        Next
        For Each sFileName As String In My.Computer.FileSystem.GetFiles(ModelReportPath, FileIO.SearchOption.SearchTopLevelOnly, "*.mrt")
            Dim lstvwitm As ListViewItem = ListViewSampleReports.Items.Add(Path.GetFileNameWithoutExtension(sFileName))
            lstvwitm.SubItems.Add(My.Resources.Generic)
            lstvwitm.SubItems.Add(sFileName)
        Next
    End Sub


    ''' <summary>
    ''' Reads folder paths one per line until the first empty line or the end of the file; at the
    ''' end ReadLine gives Nothing, which compares equal to an empty string. Each path gets a
    ''' trailing backslash: a line Reports becomes Reports\.
    ''' </summary>
    Private Function ExtractPath(ByVal AppPathDefaultFolderForReports As String) As List(Of String)
        Dim ListOfFolders As New List(Of String)

        Try
            Using sr As New StreamReader(AppPathDefaultFolderForReports)
                Do
                    Dim line As String = sr.ReadLine()
                    'this line needed just in case last line has chr+10 at end- if that is true this will prevent error occuring
                    If line = "" Then Exit Do

                    If line.Last = "\" Then
                        ListOfFolders.Add(line)
                    Else
                        ListOfFolders.Add(line & "\")
                    End If

                Loop
            End Using
        Catch ex As Exception
            ' In doubt always return the appli path
            ListOfFolders.Add(CommonUtility.ApplicationStartupPath)
        Finally
            ' On any read error the application path is added after whatever was already read; the
            ' Finally sets the result in both cases.
            ExtractPath = ListOfFolders
        End Try

    End Function

    ''' <summary>
    ''' Writes the non-protected paths to the profile XML, but only when the list changed. If
    ''' serializing fails, the partly written file is deleted.
    ''' </summary>
    Private Sub SaveReportList()
        If _ReportListChanged Then
            Dim ListOfReports As New List(Of String)
            For Each li As ListViewItem In ListViewMyReports.Items
                ' Rows with three or fewer sub-items have no protection marker and are always
                ' saved.
                If li.SubItems.Count <= 3 OrElse Not li.SubItems.Item(3).Text = "PROTECTED" Then
                    Dim ReportFullPath As String = li.SubItems.Item(2).Text
                    ListOfReports.Add(ReportFullPath)
                End If
            Next
            Dim UserReportListFile = _MyAPI.GetUserProfilePath() + "QDVAnalyticsReports.xml"

            Dim xmlWriter As StreamWriter = Nothing
            Dim ErrorWhileSerializing As Boolean = False
            Try
                xmlWriter = New StreamWriter(UserReportListFile)
                Dim listSerializer As New System.Xml.Serialization.XmlSerializer(ListOfReports.GetType)
                listSerializer.Serialize(xmlWriter, ListOfReports)
            Catch ex As Exception
                ErrorWhileSerializing = True
            Finally
                Try
                    xmlWriter.Close()
                Catch
                End Try
            End Try
            If ErrorWhileSerializing Then
                Try
                    File.Delete(UserReportListFile)
                Catch
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets up the read-only tick editor for root rows, starts the one-shot timer and opens the
    ''' event handlers gated on _FormIsLoaded.
    ''' </summary>
    Private Sub frmReports_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        emptyEditor.ReadOnly = True
        emptyEditor.CheckStyle = CheckStyles.Style14
        TimerStart.Enabled = True
        _FormIsLoaded = True
    End Sub

    ''' <summary>
    ''' Saves the user list and deletes the temporary files; files still in use stay behind.
    ''' </summary>
    Private Sub frmReports_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        SaveReportList()
        DeleteAllTempBuiltFiles()
    End Sub

    ''' <summary>
    ''' Disposes the shared bold font created during painting.
    ''' </summary>
    Private Sub frmReports_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        If Not IsNothing(BoldRootFont) Then
            BoldRootFont.Dispose()
            BoldRootFont = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Selection and tab events only refresh the buttons once Load has run.
    ''' </summary>
    Private Sub ListViewMyReports_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewMyReports.SelectedIndexChanged
        If _FormIsLoaded Then
            EnableDisableButtons()
        End If
    End Sub

    Private Sub ListViewSampleReports_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewSampleReports.SelectedIndexChanged
        If _FormIsLoaded Then
            EnableDisableButtons()
        End If
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TabControl1.SelectedIndexChanged
        If _FormIsLoaded Then
            EnableDisableButtons()
        End If
    End Sub

    ''' <summary>
    ''' A double-click acts like the view button when a row is selected.
    ''' </summary>
    Private Sub ListViewMyReports_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewMyReports.DoubleClick
        Dim ReportFullPath As String = ReportSelected()
        If ReportFullPath = "" Then Return
        OpenReport()
    End Sub

    Private Sub ListViewSampleReports_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewSampleReports.DoubleClick
        Dim ReportFullPath As String = ReportSelected()
        If ReportFullPath = "" Then Return
        OpenReport()
    End Sub

    '#########################################################################################
    '#########################################################################################
    '#
    '# Fill list of estimates
    '#
    '#########################################################################################
    '#########################################################################################

    Private Sub FillListOfEstimates()
        ' Builds one cache entry per open estimate, with the form's estimate first, then fills the
        ' tree in the same order. Nothing is done in selection-only mode.
        If _JustToSelectAReport Then
            ' Do nothing
        Else
            Dim ListOfAddedEstimateNames As New Dictionary(Of String, AddedEstimateNames)
            Dim ListOfEstimatesOpenedInQDV As List(Of QDAPI.Estimate) = _MyAPI.GetAllOpenedEstimates
            Dim ListOfSortedEstimates As New List(Of QDAPI.Estimate)
            ListOfSortedEstimates.Add(_Estimate)
            For Each et As QDAPI.Estimate In ListOfEstimatesOpenedInQDV
                If Not et Is _Estimate Then
                    ListOfSortedEstimates.Add(et)
                End If
            Next
            Dim RestOfSortedEstimates As New List(Of QDAPI.Estimate)
            ' Estimates that share a file name get suffixes, compared ignoring case. Example: the
            ' first Plant.qdv keeps its name, the second becomes Plant_(1).qdv and the third
            ' Plant_(2).qdv.
            For Each et As QDAPI.Estimate In ListOfSortedEstimates
                If Not et Is _Estimate Then RestOfSortedEstimates.Add(et)

                Dim Indice As Integer = 0
                If Not ListOfAddedEstimateNames.ContainsKey(Path.GetFileName(et.FullPathOnDisk).ToLower.Trim) Then
                    Dim NewAdded As New AddedEstimateNames()
                    NewAdded.EstimateName = Path.GetFileName(et.FullPathOnDisk)
                    NewAdded.Indice = 0
                    ListOfAddedEstimateNames.Add(Path.GetFileName(et.FullPathOnDisk).ToLower.Trim, NewAdded)
                    Indice = 0
                Else
                    ListOfAddedEstimateNames(Path.GetFileName(et.FullPathOnDisk).ToLower.Trim).Indice += 1
                    Indice = ListOfAddedEstimateNames(Path.GetFileName(et.FullPathOnDisk).ToLower.Trim).Indice
                End If

                Dim InfoAboutEstimate As New InfoOnEstimate
                If Indice = 0 Then
                    InfoAboutEstimate.IndicedEstimateName = Path.GetFileNameWithoutExtension(et.FullPathOnDisk) + ".qdv"
                Else
                    InfoAboutEstimate.IndicedEstimateName = Path.GetFileNameWithoutExtension(et.FullPathOnDisk) + "_" + "(" + Indice.ToString + ")" + ".qdv"
                End If
                InfoAboutEstimate.EstimateInQDAPIFormat = et
                InfoAboutEstimate.EstimateFullPath = et.FullPathOnDisk
                InfoAboutEstimate.CostsWereComputed = False
                InfoAboutEstimate.DataGotFromEstimate = False
                InfoAboutEstimate.ReportOnlyFieldsWereComputed = False
                InfoAboutEstimate.WbsWorkbookIsPopulatedWithWrongSellingPrices = True
                InfoAboutEstimate.ListOfAvailableFieldsInEstimate = New Dictionary(Of String, QDAPI.clQDVAnalytics.ReturnedColumnInfo)
                InfoAboutEstimate.wbs = Nothing
                InfoAboutEstimate.LastColumnInExpanded = -1
                InfoAboutEstimate.WbsWorkbook = Nothing
                InfoAboutEstimate.SellingPriceDependentVarsAndCols = Nothing
                InfoAboutEstimate.InternalQuantityOfTheBranch = 1.0
                InfoAboutEstimate.MainBranchIsAnOption = False

                ' Keyed by the lower-cased, trimmed full path, the key used by every lookup in
                ' this form.
                _ListOfEstimatesInformation.Add(et.FullPathOnDisk.ToLower.Trim, InfoAboutEstimate)
            Next

            ' The tree is rebuilt from scratch. The form's estimate is added first and kept as
            ' nodeCurrentEstimate.
            TreeListSettings.Nodes.Clear()
            If Not IsNothing(_Estimate) Then
                nodeCurrentEstimate = AddEstimateToList(_ListOfEstimatesInformation(_Estimate.FullPathOnDisk.ToLower.Trim))
            End If
            For Each et As QDAPI.Estimate In RestOfSortedEstimates
                AddEstimateToList(_ListOfEstimatesInformation(et.FullPathOnDisk.ToLower.Trim))
            Next

        End If
    End Sub

    ''' <summary>
    ''' Adds a root row for the estimate and one child row per version from GetFullVersionsInfo,
    ''' then returns the expanded root. The same array is refilled for each child row.
    ''' </summary>
    Private Function AddEstimateToList(ByVal Estimate As InfoOnEstimate) As TreeListNode
        Dim s() As String = New String(7) {}
        s(0) = ""
        s(1) = ""
        s(2) = ""
        s(3) = ""
        s(4) = ""
        s(5) = ""
        s(6) = ""
        s(7) = ""
        s(1) = Path.GetFileName(Estimate.IndicedEstimateName)
        s(2) = ""
        s(3) = ""
        s(4) = Estimate.EstimateInQDAPIFormat.FullPathOnDisk
        s(5) = ""
        s(6) = ""
        s(7) = ""

        Dim n As TreeListNode = Nothing
        n = Me.TreeListSettings.Nodes.Add(s)
        n.Item(0) = False
        Dim VersionsInfo As Dictionary(Of Integer, QDAPI.Estimate.VersionInfo) = Estimate.EstimateInQDAPIFormat.GetFullVersionsInfo()
        For Each viz As QDAPI.Estimate.VersionInfo In VersionsInfo.Values
            s(2) = viz.OpeningComment
            s(3) = viz.ClosingComment
            s(4) = Estimate.EstimateFullPath
            s(5) = viz.ID.ToString
            s(7) = viz.Letter
            Select Case viz.VersionType
                Case QDAPI.Estimate.TypeOfVersion.Estimate
                    ' Cell 1 shows the letter with the type, and cell 6 the type alone.
                    s(1) = viz.Letter.ToString & " (" & My.Resources.Type & " " & My.Resources.Estimate & ")"
                    s(6) = My.Resources.Estimate
                Case QDAPI.Estimate.TypeOfVersion.Progress
                    s(1) = viz.Letter.ToString & " (" & My.Resources.Type & " " & My.Resources.Progress & ")"
                    s(6) = My.Resources.Progress
                Case QDAPI.Estimate.TypeOfVersion.Version
                    s(1) = viz.Letter.ToString & " (" & My.Resources.Type & " " & My.Resources.Version & ")"
                    s(6) = My.Resources.Version
                Case QDAPI.Estimate.TypeOfVersion.Unknown
                    s(1) = viz.Letter.ToString & " (" & My.Resources.Type & " " & My.Resources.Unknown & ")"
                    s(6) = My.Resources.Unknown
            End Select
            Dim Sub_n As TreeListNode = n.Nodes.Add(s)
            ' Only version 0 of the form's estimate starts ticked, so a report built right away
            ' uses that version.
            If viz.ID = 0 AndAlso Estimate.EstimateInQDAPIFormat Is _Estimate Then
                Sub_n.Item(0) = True
            Else
                Sub_n.Item(0) = False
            End If
        Next
        n.Expanded = True
        Return n
    End Function

    ''' <summary>
    ''' Blue for the form's estimate and its version rows, pink for placeholder rows marked waiting,
    ''' bold for all roots. Blue takes priority over pink.
    ''' </summary>
    Private Sub TreeListSettings_NodeCellStyle(ByVal sender As Object, ByVal e As GetCustomNodeCellStyleEventArgs) Handles TreeListSettings.NodeCellStyle
        If Not IsNothing(e.Node) Then
            Dim FontBlue As Boolean = False
            If e.Node Is nodeCurrentEstimate Then
                FontBlue = True
            End If
            If Not FontBlue AndAlso e.Node.Level = 1 Then
                If e.Node.ParentNode Is nodeCurrentEstimate Then
                    FontBlue = True
                End If
            End If
            If FontBlue Then
                e.Appearance.ForeColor = Color.Blue
            ElseIf e.Node.Level = 1 AndAlso e.Node.Item(5).ToString = "waiting" Then
                e.Appearance.ForeColor = Color.Pink
            End If
            If e.Node.Level = 0 Then
                Dim ft As Font = e.Appearance.GetFont
                ' A bold copy of the current font is made once and reused.
                If IsNothing(BoldRootFont) Then BoldRootFont = New Font(ft, FontStyle.Bold)
                e.Appearance.Font = BoldRootFont
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the extra estimate paths kept in the module settings.
    ''' </summary>
    Private Sub LoadListOfEstimates()
        EstimatesToAppend = DirectCast(_MyAPI.QDVModuleSettings, QDAPI.QDVSettingsMain).EstimatesInBI
    End Sub

    ''' <summary>
    ''' Writes the paths (cell 4) of every root except the form's estimate into the module settings,
    ''' replacing the stored list.
    ''' </summary>
    Private Sub UpdateListOfEstimates()
        Dim NewListOfEstimates As New List(Of String)
        For Each n As TreeListNode In TreeListSettings.Nodes
            If n.Level = 0 AndAlso Not n Is nodeCurrentEstimate Then
                NewListOfEstimates.Add(n.Item(4).ToString)
            End If
        Next
        DirectCast(_MyAPI.QDVModuleSettings, QDAPI.QDVSettingsMain).EstimatesInBI = NewListOfEstimates
    End Sub

    ''' <summary>
    ''' One-shot: the timer stops itself and collapses the chosen node, if there is one.
    ''' </summary>
    Private Sub CollapseNode_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles CollapseNode.Tick
        CollapseNode.Enabled = False
        If Not IsNothing(NodeToCollapse) Then NodeToCollapse.Expanded = False
    End Sub

    ''' <summary>
    ''' Root rows get the read-only tick editor in the first visible column, so only version rows
    ''' can be ticked.
    ''' </summary>
    Private Sub TreeListSettings_CustomNodeCellEdit(sender As Object, e As DevExpress.XtraTreeList.GetCustomNodeCellEditEventArgs) Handles TreeListSettings.CustomNodeCellEdit
        If e.Column.VisibleIndex = 0 Then
            If e.Node.Level = 0 Then
                e.RepositoryItem = emptyEditor
            End If
        End If
    End Sub
End Class
