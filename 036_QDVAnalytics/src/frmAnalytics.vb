' Drives a WinForms dialog where the user picks WBS branches and estimate fields, then builds an
' Excel data source for reporting. The constructor only stores the estimate and version. A
' one-shot timer started on Load calls FillInData, which fills the SpreadsheetGear sheet wbs
' through clQDVAnalytics, paints its Take/Ignore states, and calls FillTreeView to list fields,
' global variables and overhead ranges in a DevExpress tree whose checks are reloaded from a
' per-user XML file. Sheet edits go through WorkbookView1_RangeChanged to PaintRow and
' CheckTakeIgnoreInBranches, and tree clicks go through the two check handlers, SetCheckBox and
' ResetParentNodes. ButtonBuildDataSource_Click turns the Take rows and checked nodes into lists
' for CreateDataSource and saves the result to a temp .xlsx file. BlockChangeEvent and
' UnBlockCheckedChanged gate the handlers during bulk updates, and closing the form saves the
' checks and deletes the temp files.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml.Serialization
Imports System.Globalization
Imports DevExpress.Utils
Imports System.Windows.Forms
Imports SpreadsheetGear
Imports QDAPI
Imports QDAPI.clQDVAnalytics
Imports Ixdaza.UserApi

''' <summary>
''' Holds the worksheet wbs, its unpainted copy wbsinfo and the settings tree. The tree has four
''' root nodes whose column 1 keys are WBS_FIELDS, DETAILLED_FIELDS, GLOBAL_VARIABLES and
''' OVERHEAD_RANGES. Node columns are 0 the check state, 1 the key, 2 the display name, 3 the type
''' text and 4 the all-levels flag.
''' </summary>
Public Class frmAnalytics


#Region "Public Interface"

    ''' <summary>
    ''' Only stores state and prepares the waiting screen; the loading itself runs later in
    ''' FillInData through the load timer, after the form is shown. A negative version is clamped to
    ''' 0, and every later test treats a version of 0 or less as the current estimate, where the
    ''' selling-price and report-only rules apply.
    ''' </summary>
    Public Sub New(ByRef TheEstimate As QDAPI.Estimate, ByVal RestrictToBranch As String, ByVal TheSelectedVersion As Integer, ByVal VersionOrProgressName As String, ByRef MyAPI As QDAPI.Common)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        _Estimate = TheEstimate
        _MyAPI = MyAPI
        _RestrictToBranch = RestrictToBranch
        _SelectedVersion = TheSelectedVersion
        If _SelectedVersion < 0 Then
            _SelectedVersion = 0
        End If
        ' _WbsWorkbook is the WBS of the chosen version and is used later only by FillTreeView, to
        ' test whether a supplementary column holds numbers.
        _WbsWorkbook = _Estimate.GetWBSWorkbook(_SelectedVersion)
        clQDVAnalytics = New QDAPI.clQDVAnalytics(_Estimate)
        'hide the tab pages
        TabControl1.Visible = False
        'center the label
        Label1.Left = CInt(Me.Width / 2 - Label1.Width / 2)
        ' Label1 serves as the waiting message; FillInData hides it and reveals TabControl1 once
        ' the sheet is ready.
        Label1.Top = CInt(Me.Height / 2 - Label1.Height / 2)
        Label1.Visible = True
        'set search prompt
        TreeListSettings.OptionsFind.FindNullPrompt = My.Resources.Resources.EnterTextToSearch
        Me.Text = String.Format(My.Resources.BuildDataSourceFor, VersionOrProgressName)
        ' Index 1 is the default groups state. Index 0 means collapsed groups: it is passed as
        ' WaitCollapsed to CreateDataSource and saved as the {Status}groupscollapsed entry.
        ComboBoxGroupsStatus.SelectedIndex = 1
        Dim fake As New Stimulsoft.Report.Design.StiCrossTabStyleEditor ' Forces the linker to include Stimulsoft.Report.Design.dll
    End Sub
#End Region

#Region "Treelist Check Behaviour"

    ''' <summary>
    ''' Handles the check column. It runs only while UnBlockCheckedChanged is True, so the bulk
    ''' updates in DeserialiseData and ButtonSelectFieldsUsedInReport_Click don't trigger it. The
    ''' focused node's stored value is inverted, so it is treated as the state before the click. A
    ''' null (indeterminate) value counts as unchecked, and the click then checks the node.
    ''' </summary>
    Private Sub RepositoryItemCheckEdit1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RepositoryItemCheckEdit1.CheckedChanged
        ' Update children nodes.
        If UnBlockCheckedChanged Then
            Dim SaveValue As Boolean = UnBlockCheckedChanged
            UnBlockCheckedChanged = True
            If Not IsNothing(TreeListSettings.FocusedNode) Then
                ' A null value would make the ToString call below fail, so it is first turned into
                ' False.
                If IsNothing(TreeListSettings.FocusedNode.GetValue(0)) Then
                    TreeListSettings.FocusedNode.Item(0) = False
                End If
                If TreeListSettings.FocusedNode.GetValue(0).ToString.ToLower <> "true" Then
                    ' Checking the whole overhead ranges root would select every range on every
                    ' sheet, so the user must confirm. Answering No restores the saved value and
                    ' leaves children and parents untouched.
                    If TreeListSettings.FocusedNode.GetValue(1) = "OVERHEAD_RANGES" Then
                        Dim TempCheck As Object = TreeListSettings.FocusedNode.Item(0)
                        If MsgBox(My.Resources.Resources.CheckingAllNotRecommended & vbCrLf & vbCrLf & My.Resources.Resources.SelectAllAnyway, CType(MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, MsgBoxStyle), My.Resources.Resources.SelectAllRanges) <> vbYes Then
                            TreeListSettings.FocusedNode.Item(0) = TempCheck
                            UnBlockCheckedChanged = SaveValue
                            Exit Sub
                        End If
                    End If
                    ' Order matters. Children are set first, then the node itself, and then
                    ' ResetParentNodes recomputes the ancestors from the new values. EnableButtons
                    ' then refreshes the build and unselect buttons from the new selection.
                    SetCheckBox(TreeListSettings.FocusedNode, True)
                    TreeListSettings.FocusedNode.Item(0) = True
                    ResetParentNodes(TreeListSettings.FocusedNode, True)
                Else
                    SetCheckBox(TreeListSettings.FocusedNode, False)
                    TreeListSettings.FocusedNode.Item(0) = False
                    ResetParentNodes(TreeListSettings.FocusedNode, False)
                End If
                EnableButtons()
                UnBlockCheckedChanged = SaveValue
                ' ACheckWasChanged makes frmAnalytics_Closing write the selection to the per-user
                ' QDVAnalyticsFields.xml file.
                ACheckWasChanged = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles the all-levels column (column 4), which becomes MustSplitInto8Levels when the data
    ''' source is built. Root nodes at level 0 are skipped. A null value is treated as False and
    ''' then flipped, so a first click sets it to True. No parent or child node is updated.
    ''' </summary>
    Private Sub RepositoryItemCheckEdit2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RepositoryItemCheckEdit2.CheckedChanged
        ' Update children nodes.
        If UnBlockCheckedChanged Then
            Dim SaveValue As Boolean = UnBlockCheckedChanged
            UnBlockCheckedChanged = True
            If Not IsNothing(TreeListSettings.FocusedNode) Then
                If TreeListSettings.FocusedNode.Level <> 0 Then
                    If IsNothing(TreeListSettings.FocusedNode.GetValue(4)) Then
                        TreeListSettings.FocusedNode.Item(4) = False
                    End If
                    If TreeListSettings.FocusedNode.GetValue(4).ToString.ToLower <> "true" Then
                        TreeListSettings.FocusedNode.Item(4) = True
                    Else
                        TreeListSettings.FocusedNode.Item(4) = False
                    End If
                    UnBlockCheckedChanged = SaveValue
                    ACheckWasChanged = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the tri-state check of ChildNode's parent after ChildNode became Value. A parent
    ''' that already has a definite state different from Value becomes indeterminate (Nothing), and
    ''' the change is pushed up recursively. A parent that is already indeterminate is rebuilt by
    ''' counting its children.
    ''' </summary>
    Private Sub ResetParentNodes(ByVal ChildNode As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal Value As Boolean)

        If Not IsNothing(ChildNode.ParentNode) Then
            If Not IsNothing(ChildNode.ParentNode.GetValue(0)) Then
                ' The Object value is compared with the Boolean under late binding. A parent
                ' already equal to Value is left as it is, and the upward walk stops there.
                If ChildNode.ParentNode.GetValue(0) <> Value Then
                    ChildNode.ParentNode.Item(0) = Nothing
                    ResetParentNodes(ChildNode.ParentNode, Value)
                End If
            Else
                Dim CountTrue As Integer = 0
                Dim CountNulls As Integer = 0
                ' Counts checked and indeterminate children. Any null child keeps the parent null,
                ' all checked makes it True, none checked makes it False, and a mix makes it null.
                ' Example: three children holding True, False and True give CountTrue 2 and no
                ' nulls, so the parent becomes Nothing.
                For Each node As DevExpress.XtraTreeList.Nodes.TreeListNode In ChildNode.ParentNode.Nodes
                    If Not IsNothing(node.GetValue(0)) Then
                        If node.GetValue(0) = True Then
                            CountTrue += 1
                        End If
                    Else
                        CountNulls += 1
                    End If
                Next
                If CountNulls > 0 Then
                    ChildNode.ParentNode.Item(0) = Nothing
                ElseIf CountTrue >= ChildNode.ParentNode.Nodes.Count Then
                    ChildNode.ParentNode.Item(0) = True
                ElseIf CountTrue = 0 Then
                    ChildNode.ParentNode.Item(0) = False
                Else
                    ChildNode.ParentNode.Item(0) = Nothing
                End If
            End If
            ' Level 2 nodes are created only under the overhead-range sheets. For them the
            ' grandparent, the OVERHEAD_RANGES root, is also recounted from its sheet nodes with
            ' the same rules.
            If ChildNode.Level = 2 Then
                Dim CountTrue As Integer = 0
                Dim CountNulls As Integer = 0
                For Each node As DevExpress.XtraTreeList.Nodes.TreeListNode In ChildNode.ParentNode.ParentNode.Nodes
                    If Not IsNothing(node.GetValue(0)) Then
                        If node.GetValue(0) = True Then
                            CountTrue += 1
                        End If
                    Else
                        CountNulls += 1
                    End If
                Next
                If CountNulls > 0 Then
                    ChildNode.ParentNode.ParentNode.Item(0) = Nothing
                ElseIf CountTrue >= ChildNode.ParentNode.ParentNode.Nodes.Count Then
                    ChildNode.ParentNode.ParentNode.Item(0) = True
                ElseIf CountTrue = 0 Then
                    ChildNode.ParentNode.ParentNode.Item(0) = False
                Else
                    ChildNode.ParentNode.ParentNode.Item(0) = Nothing
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Pushes Value down to every descendant of ParentNode, depth first. The node passed in is not
    ''' changed, so callers set it separately.
    ''' </summary>
    Private Sub SetCheckBox(ByVal ParentNode As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal Value As Boolean)
        ' Set the check box state according to the checked state of the selected node's parent node.

        For Each ChildNode As DevExpress.XtraTreeList.Nodes.TreeListNode In ParentNode.Nodes
            ChildNode.Item(0) = Value
            SetCheckBox(ChildNode, Value)
        Next

    End Sub

#End Region

    ''' <summary>
    ''' Makes emptyEditor a read-only check editor with a user-defined check style and registers it
    ''' with the tree. TreeListSettings_CustomNodeCellEdit swaps it in for cells that must not be
    ''' toggled. The data load itself is started from TimerStart rather than here.
    ''' </summary>
    Private Sub frmAnalytics_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        emptyEditor.ReadOnly = True
        emptyEditor.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.UserDefined
        TreeListSettings.RepositoryItems.Add(emptyEditor)
        TimerStart.Enabled = True
    End Sub

    ''' <summary>
    ''' The timer is disabled first so FillInData runs once. BlockChangeEvent stays True until the
    ''' sheet has been filled and painted. As a result, the cell writes made by FillInData and
    ''' PaintRow aren't processed by WorkbookView1_RangeChanged, and the combo change made by
    ''' DeserialiseData during the load shows no collapsed-groups warning.
    ''' </summary>
    Private Sub TimerStart_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerStart.Tick
        TimerStart.Enabled = False
        FillInData()
        BlockChangeEvent = False
        EnableButtons()
    End Sub

    ''' <summary>
    ''' Loads the WBS into wbs and prepares it for Take/Ignore editing. It then builds the field
    ''' tree and, for the current version, the lists that guard selling-price and report-only
    ''' fields. The sheet columns used throughout the form are: 0 the 24-character branch ID, 1
    ''' equal to 1 for minutes, 2 the child level, 4 greater than 0 for options, 24 the option
    ''' marker, 25 Take or Ignore, and 26 onward the displayed data up to LastColumnInExpanded.
    ''' </summary>
    Private Sub FillInData()

        Dim AcceptEditing As Boolean = False
        Dim TheWbsWorkbook As SpreadsheetGear.IWorkbook = Nothing
        ' PopulateWBS receives wbs, AcceptEditing, TheWbsWorkbook, LastColumnInExpanded,
        ' _InternalQuantityOfTheBranch and _MainBranchIsAnOption, and the code below reads them
        ' back as filled-in results. Nothing below may run before this call.
        clQDVAnalytics.PopulateWBS(_RestrictToBranch, wbs, AcceptEditing, TheWbsWorkbook, LastColumnInExpanded, _SelectedVersion, _InternalQuantityOfTheBranch, _MainBranchIsAnOption)
        'copy columns starting at column 25 now they are not in memory (to force row heights to be evaluated)
        wbsinfo = wbs.Workbook.Worksheets.Add()
        ' wbsinfo keeps an unpainted copy of columns 24 to LastColumnInExpanded. PaintRow copies
        ' it back when a branch is taken again, so the copy must be taken before the first
        ' PaintRow below paints ignored options.
        wbs.Cells(2, 24, wbs.UsedRange.RowCount - 1, LastColumnInExpanded).Copy(wbsinfo.Range(2, 24, wbs.UsedRange.RowCount - 1, LastColumnInExpanded), PasteType.All, PasteOperation.None, False, False)

        ' Columns 0 to 23 hold the ID, flags and levels that the code reads but that are not shown
        ' to the user.
        wbs.Range(0, 0, 0, 23).EntireColumn.Hidden = True
        ' Rows 0 and 1 are headers. Option rows get a Yes marker in column 24. If the analysed
        ' branch is not itself an option, options start as Ignore through PaintRow; otherwise they
        ' are marked Take in red.
        For i As Integer = 2 To wbs.UsedRange.RowCount - 2
            If CInt(wbs.Cells(i, 4).Value) > 0 Then
                wbs.Cells(i, 24).Value = My.Resources.WordYes
                wbs.Cells(i, 24).Font.Color = Colors.DarkBlue
                wbs.Cells(i, 24).Font.Bold = True
                If Not _MainBranchIsAnOption Then
                    PaintRow(i, True)
                Else
                    wbs.Cells(i, 25).Value = My.Resources.Resources.WordTake
                    wbs.Cells(i, 25).Font.Color = Colors.Red
                    wbs.Cells(i, 25).Font.Bold = True
                End If
            End If
        Next
        ' The first two rows are frozen as headers. This matches the rows skipped by PaintRow and
        ' by the loops that start at row 2.
        wbs.WindowInfo.ScrollRow = 0
        wbs.WindowInfo.SplitRows = 2
        wbs.WindowInfo.FreezePanes = True

        ' Column 25 gets a Take/Ignore drop-down. WorkbookView1_RangeChanged reacts only to
        ' single-cell changes in cells that have such a list validation.
        wbs.Range(2, 25, wbs.UsedRange.RowCount - 2, 25).Validation.Add(ValidationType.List,
                                                                        ValidationAlertStyle.Stop,
                                                                        ValidationOperator.Equal,
                                                                        My.Resources.Resources.WordTake & "," & My.Resources.WordIgnore,
                                                                        Nothing)
        ' Only columns 24 onward are displayed, which keeps the hidden data columns out of view.
        WorkbookView1.DisplayReference = wbs.Range(0, 24, wbs.UsedRange.RowCount - 2, LastColumnInExpanded).Address
        ' When PopulateWBS returns AcceptEditing as False, an AutoFilter on the data columns and
        ' the outline are shown; otherwise the outline is hidden.
        If AcceptEditing = False Then
            wbs.Range(2, 26, wbs.UsedRange.RowCount - 1, LastColumnInExpanded).AutoFilter()
            wbs.WindowInfo.DisplayOutline = True
        Else
            wbs.WindowInfo.DisplayOutline = False
        End If
        ' Unlocking the used range lets the user edit the Take/Ignore cells in the view.
        wbs.UsedRange.Locked = False
        WorkbookView1.ActiveWorkbook = TheWbsWorkbook
        Label1.Visible = False
        TabControl1.Visible = True

        ' FillTreeView must run before the block below, because it fills AvailableFieldsInMinutes
        ' and ListOfAvailableFieldsInEstimate, which that block reads.
        FillTreeView()

        ' Selling-price and report-only checks apply only to the current version (0 or less).
        ' _SellingPricesWereComputed is False when the estimate reports that selling prices might
        ' need recalculation. ButtonBuildDataSource_Click then refuses or questions the fields
        ' found in _SellingPriceDependentVarsAndCols.
        If _SelectedVersion <= 0 Then

            'STEP: Get the columns involved in ReportOnly fields
            For Each info In AvailableFieldsInMinutes.Values
                If info.ReportOnlyField Then
                    ' Report-only mnemonics are stored lowercased. ButtonBuildDataSource_Click,
                    ' ContainsReportOnlyColumns and ButtonUnSelectReportOnlyColumns_Click compare
                    ' lowercased mnemonics against them.
                    _ColumnsForWhichAreReportOnly.Add(info.ColumnMnemonic.ToLower)
                End If
            Next

            Dim ListOfLowLevelCalcSellingPriceFields As List(Of String) = clQDVAnalytics.GetMinuteFieldsDependingOnCalcSellingProcess()
            ' Later lookups in this list use lowercased keys with the {Wbs}, {Minutes} or
            ' {GlobalVariables} prefix. That is the same form as the keys of
            ' ListOfAvailableFieldsInEstimate, which is passed in here.
            _SellingPriceDependentVarsAndCols = clQDVAnalytics.ListToPredictTheUseOfSellingPrices(Me.ListOfAvailableFieldsInEstimate, ListOfLowLevelCalcSellingPriceFields)
            If _Estimate.GetMightNeedRecalcSellingPrices Then
                _SellingPricesWereComputed = False
            Else
                _SellingPricesWereComputed = True
            End If
        Else
            _SellingPricesWereComputed = True
        End If

        ' The build button is enabled here without any test. TimerStart_Tick then calls
        ' EnableButtons, which disables it again when no field is checked.
        ButtonBuildDataSource.Enabled = True

    End Sub

    ''' <summary>
    ''' Reacts to a single edited cell that has a list validation, which in this form is the column
    ''' 25 Take/Ignore drop-down, and repaints the branch under that row. BlockChangeEvent is raised
    ''' while PaintRow writes cells, so those writes don't re-enter this handler. It is also True
    ''' before the initial load finishes.
    ''' </summary>
    Private Sub WorkbookView1_RangeChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs) Handles WorkbookView1.RangeChanged
        If Not BlockChangeEvent Then
            BlockChangeEvent = True
            If e.Range.CellCount = 1 Then

                Dim RangeChanged As SpreadsheetGear.IRange = e.Range
                If RangeChanged.HasValidation Then
                    Dim CurrentValidation As SpreadsheetGear.IValidation = e.Range.Validation
                    If CurrentValidation.Type = ValidationType.List Then
                        ' Validation.Value is True only when the new value passes the list rule,
                        ' so typed text outside Take and Ignore is not acted on.
                        If CurrentValidation.Value = True Then
                            Dim RowNumber As Integer = RangeChanged.Row
                            ' The default differs by row kind. An option row is taken unless its
                            ' text is Ignore, while a normal row is ignored unless its text is
                            ' Take.
                            If CInt(WorkbookView1.ActiveWorksheet.Cells(RowNumber, 4).Value) > 0 Then
                                If RangeChanged.Text = My.Resources.WordIgnore Then
                                    PaintRow(RowNumber, True)
                                Else
                                    PaintRow(RowNumber, False)
                                End If
                            Else
                                If RangeChanged.Text = My.Resources.Resources.WordTake Then
                                    PaintRow(RowNumber, False)
                                Else
                                    PaintRow(RowNumber, True)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            BlockChangeEvent = False
        End If
    End Sub

#Region "Treelist Filling"

    ''' <summary>
    ''' Rebuilds the tree from scratch. It adds four root nodes, then one child per minutes field,
    ''' WBS field and global variable, and one node per overhead sheet with its ranges. At the same
    ''' time it fills ListOfAvailableFieldsInEstimate and the sum-field lists. The same Entry array
    ''' is reused for every Nodes.Add, so a column not assigned in an iteration keeps the value from
    ''' the previous row.
    ''' </summary>
    Private Sub FillTreeView()
        TreeListSettings.Nodes.Clear()
        ' Entry columns are: 0 the check state, 1 the key used for lookups and saved
        ' configurations, 2 the displayed name, 3 the type text (Text, Number, Boolean, Date,
        ' Worksheet or Name), and 4 the all-levels flag.
        Dim Entry(4) As String
        Entry(0) = ""
        Entry(1) = ""
        Entry(2) = ""
        Entry(3) = ""
        Entry(4) = ""
        Entry(1) = "WBS_FIELDS"
        Entry(2) = My.Resources.Resources.FieldsFromWBS
        nodeWBS = TreeListSettings.Nodes.Add(Entry)
        nodeWBS.Item(0) = True
        Entry(1) = "DETAILLED_FIELDS"
        Entry(2) = My.Resources.Resources.FieldsFromMinutes
        nodeMinutes = TreeListSettings.Nodes.Add(Entry)
        nodeMinutes.Item(0) = True
        Entry(1) = "GLOBAL_VARIABLES"
        Entry(2) = My.Resources.Resources.GlobalVariables
        nodeGlobalVariables = TreeListSettings.Nodes.Add(Entry)
        nodeGlobalVariables.Item(0) = True
        Entry(1) = "OVERHEAD_RANGES"
        Entry(2) = My.Resources.Resources.RangesFromOverhead
        nodeRangesFromOverhead = TreeListSettings.Nodes.Add(Entry)
        ' The ranges root starts unchecked, unlike the three field roots. DeserialiseData, called
        ' at the end, overwrites all four root states.
        nodeRangesFromOverhead.Item(0) = False

        ' Minutes fields are listed first because WBS item columns below borrow their format from
        ' AvailableFieldsInMinutes.
        Dim TempAvailableFieldsInWBS As Dictionary(Of String, ColumnInfo)
        Dim TempGlobalVars As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo)

        'Detailled fields
        ListOfAvailableFieldsInEstimate.Clear()
        AvailableFieldsInMinutes = clQDVAnalytics.GetAvailableFieldsInMinutes()
        ' ListOfAvailableFieldsInEstimate is cleared above, so a second fill doesn't meet existing
        ' keys. Dictionary.Add still throws if two fields produce the same lowercased key.
        For Each AColInfo In AvailableFieldsInMinutes.Values
            Dim ReturnedInfo As New ReturnedColumnInfo
            ReturnedInfo.Mnemonic = AColInfo.ColumnMnemonic
            ReturnedInfo.DisplayedName = (AColInfo.ParentName & " / " & AColInfo.ColumnName).Trim
            Entry(1) = AColInfo.ColumnMnemonic
            ' A trailing space is appended to the displayed name when the field may have a
            ' structure. TreeListSettings_CustomNodeCellEdit, ButtonBuildDataSource_Click,
            ' DeserialiseData and ButtonSelectFieldsUsedInReport_Click test EndsWith(" ") to allow
            ' the all-levels flag only on such minutes fields.
            Entry(2) = (AColInfo.ParentName & " / " & AColInfo.ColumnName).Trim & If(AColInfo.HasPotentiallyAStructure, " ", "")
            ' Maps the minutes field format to the tree type text and to the data source format.
            ' Combination proxies count as numbers; picture, reference, attachment and invisible
            ' fields count as text. A format not listed leaves Entry(3) from the previous field
            ' and ReturnedInfo.Format at its default.
            Select Case AColInfo.FieldFormatMinutes
                Case Ixdaza.CommonApi.FieldFormat.YesNoBool
                    Entry(3) = "Boolean"
                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbBoolean
                Case Ixdaza.CommonApi.FieldFormat.FldDate
                    Entry(3) = "Date"
                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbDate
                Case Ixdaza.CommonApi.FieldFormat.FldDecimal
                    Entry(3) = "Number"
                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbdouble
                Case Ixdaza.CommonApi.FieldFormat.FldText
                    Entry(3) = "Text"
                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbString
                Case Ixdaza.CommonApi.FieldFormat.CombinationProxy
                    Entry(3) = "Number"
                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbDouble
                Case Ixdaza.CommonApi.FieldFormat.PictureProxy
                    Entry(3) = "Text"
                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbString
                Case Ixdaza.CommonApi.FieldFormat.ReferToDetails
                    Entry(3) = "Text"
                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbString
                Case Ixdaza.CommonApi.FieldFormat.AttachmentField
                    Entry(3) = "Text"
                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbString
                Case Ixdaza.CommonApi.FieldFormat.FldInvisible
                    Entry(3) = "Text"
                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbString
            End Select
            nodeMinutes.Nodes.Add(Entry)
            ReturnedInfo.IsASumField = AColInfo.IsASumField
            If ReturnedInfo.IsASumField Then
                ' Sum fields are remembered by lowercased mnemonic, so ButtonBuildDataSource_Click
                ' can set IsASumField on the wanted columns.
                ListOfSumFieldsMinutes.Add(Entry(1).ToLower)
            End If
            ReturnedInfo.MustSplitInto8Levels = False
            ' Keys are lowercased and carry the source prefix: a mnemonic ABC becomes
            ' {minutes}abc. The selling-price prediction and the report-driven selection look
            ' fields up in this form.
            ListOfAvailableFieldsInEstimate.Add(("{Minutes}" & AColInfo.ColumnMnemonic).ToLower, ReturnedInfo)
        Next

        'WBS Fields
        TempAvailableFieldsInWBS = clQDVAnalytics.GetAvailableFieldsInWBS()
        ' WBS field keys combine the WBS column key and the mnemonic. For example, KeyForWBS 0
        ' with WBS_Item gives _0_WBS_Item, stored here as {wbs}_0_wbs_item. The defaults in
        ' DeserialiseData rely on _0_WBS_Item and _1_WBS_Description having exactly this form.
        For Each AColInfo In TempAvailableFieldsInWBS.Values
            Dim ReturnedInfo As New ReturnedColumnInfo
            ReturnedInfo.Mnemonic = "_" & AColInfo.KeyForWBS.ToString & "_" & AColInfo.ColumnMnemonic
            ReturnedInfo.DisplayedName = AColInfo.ColumnName
            Entry(1) = "_" & AColInfo.KeyForWBS.ToString & "_" & AColInfo.ColumnMnemonic
            ' Here the trailing space marks a sum field. TreeListSettings_CustomNodeCellEdit hides
            ' the all-levels box for WBS fields that carry it, which is the reverse of the rule
            ' used for minutes fields.
            Entry(2) = AColInfo.ColumnName & If(AColInfo.IsASumField, " ", "")
            ' Coefficient and value columns get a type only for the listed mnemonics. Item columns
            ' borrow the format of the minutes field with the same mnemonic and fall back to Text.
            ' Supplementary columns are Number when IsNumericInColumn finds numbers in that column
            ' of _WbsWorkbook, and Text otherwise.
            Select Case AColInfo.FieldFormatWBS
                Case QDAPI.Common.TypeOfBoQColumn.CoeffsAndValues
                    Select Case AColInfo.ColumnMnemonic
                        Case "WBS_Item", "WBS_Description", "WBS_Unit"
                            Entry(3) = "Text"
                            ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbString
                        Case "WBS_Quantity", "WBS_CostPerUnit", "WBS_CostTotal", "WBS_Incidence", "WBS_SellingPriceBeforeCoeffPerUnit", "WBS_SellingPriceBeforeCoeffTotal",
                            "WBS_MarketCoeff1", "WBS_MarketCoeff2", "WBS_MarketCoeff3", "WBS_MarketCoeff4", "WBS_MarketCoeff5", "WBS_ResultingFactor", "WBS_SellingPricePerunit",
                            "WBS_SellingPriceTotal", "WBS_Incidence2", "WBS_CalculatedSellingPricePerUnit", "WBS_CalculatedSellingPriceTotal"
                            Entry(3) = "Number"
                            ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbdouble
                    End Select
                Case QDAPI.Common.TypeOfBoQColumn.ItemBoQColumn
                    If AvailableFieldsInMinutes.ContainsKey(AColInfo.ColumnMnemonic) Then
                        Dim ColInfo As ColumnInfo = AvailableFieldsInMinutes.Item(AColInfo.ColumnMnemonic)
                        If Not IsNothing(ColInfo) Then
                            Select Case ColInfo.FieldFormatMinutes
                                Case Ixdaza.CommonApi.FieldFormat.YesNoBool
                                    Entry(3) = "Boolean"
                                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbBoolean
                                Case Ixdaza.CommonApi.FieldFormat.FldDate
                                    Entry(3) = "Date"
                                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbDate
                                Case Ixdaza.CommonApi.FieldFormat.FldDecimal
                                    Entry(3) = "Number"
                                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbdouble
                                Case Ixdaza.CommonApi.FieldFormat.FldText
                                    Entry(3) = "Text"
                                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbString
                                Case Ixdaza.CommonApi.FieldFormat.CombinationProxy
                                    Entry(3) = "Number"
                                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbDouble
                                Case Ixdaza.CommonApi.FieldFormat.PictureProxy
                                    Entry(3) = "Text"
                                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbString
                                Case Ixdaza.CommonApi.FieldFormat.ReferToDetails
                                    Entry(3) = "Text"
                                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbString
                                Case Ixdaza.CommonApi.FieldFormat.AttachmentField
                                    Entry(3) = "Text"
                                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbString
                                Case Ixdaza.CommonApi.FieldFormat.FldInvisible
                                    Entry(3) = "Text"
                                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbString
                            End Select
                        Else
                            Entry(3) = "Text"
                            ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbString
                        End If

                    Else
                        'The column is not in minutes at all
                        Entry(3) = "Text"
                        ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbString
                    End If
                Case QDAPI.Common.TypeOfBoQColumn.SuppColumn
                    If clQDVAnalytics.IsNumericInColumn(_WbsWorkbook, AColInfo.KeyForWBS) Then
                        Entry(3) = "Number"
                        ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbDouble
                    Else
                        Entry(3) = "Text"
                        ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbString
                    End If
            End Select
            nodeWBS.Nodes.Add(Entry)
            ReturnedInfo.IsASumField = AColInfo.IsASumField
            If ReturnedInfo.IsASumField Then
                ListOfSumFieldsWBS.Add(Entry(1).ToLower)
            End If
            ReturnedInfo.MustSplitInto8Levels = False
            ListOfAvailableFieldsInEstimate.Add(("{Wbs}" & ReturnedInfo.Mnemonic).ToLower, ReturnedInfo)
        Next

        'Variables
        TempGlobalVars = clQDVAnalytics.GetGlobalVariables(_SelectedVersion)
        ' Global variables are keyed by their dictionary key with the {globalvariables} prefix.
        ' Numbers, dates and text map directly, and any other type is treated as text. Variables
        ' never get the all-levels flag or sum status.
        For Each pair As KeyValuePair(Of String, QDAPI.Estimate.GlobalVarInfo) In TempGlobalVars
            Dim ReturnedInfo As New ReturnedColumnInfo
            ReturnedInfo.Mnemonic = pair.Key
            ReturnedInfo.DisplayedName = pair.Value.VarName
            Entry(1) = pair.Key
            Entry(2) = pair.Value.VarName
            Select Case pair.Value.VarType
                Case QDAPI.Estimate.EGlobalVarType.NumberVar
                    Entry(3) = "Number"
                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbDouble
                Case QDAPI.Estimate.EGlobalVarType.DateVar
                    Entry(3) = "Date"
                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbDate
                Case QDAPI.Estimate.EGlobalVarType.Text
                    Entry(3) = "Text"
                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbString
                Case Else
                    Entry(3) = "Text"
                    ReturnedInfo.Format = ClQDVAnalytics.FieldFormat.dbString
            End Select
            nodeGlobalVariables.Nodes.Add(Entry)
            ReturnedInfo.IsASumField = False
            ReturnedInfo.MustSplitInto8Levels = False
            ListOfAvailableFieldsInEstimate.Add(("{GlobalVariables}" & pair.Key).ToLower, ReturnedInfo)
        Next

        'Ranges
        _NamedRangesInOverhead = clQDVAnalytics.GetValidNamedRangesInOverhead(_SelectedVersion)
        ' Ranges are grouped into sheet nodes by watching for a change of SheetName. Ranges of one
        ' sheet must therefore be consecutive in _NamedRangesInOverhead to share a node; a sheet
        ' that reappears later gets a second node.
        Dim SheetName As String = ""
        Dim FirstLevelNode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing
        For Each aRange In _NamedRangesInOverhead
            If aRange.SheetName <> SheetName Then
                Entry(1) = aRange.SheetName
                Entry(2) = aRange.LocalizedSheetName
                Entry(3) = "Worksheet"
                Entry(4) = CStr(False)
                FirstLevelNode = nodeRangesFromOverhead.Nodes.Add(Entry)
                FirstLevelNode.Item(0) = False
                SheetName = aRange.SheetName
            End If
            Entry(1) = aRange.SheetName
            Entry(2) = aRange.LocalizedSheetName
            Entry(3) = "Name"
            Entry(4) = CStr(False)
            ' Each range row repeats its sheet's name and localized name, with the type Name. Its
            ' check cell is replaced by emptyEditor, so selection works per sheet node, and
            ' ButtonBuildDataSource_Click takes every range of a checked sheet.
            Dim ThirdLevelNode As DevExpress.XtraTreeList.Nodes.TreeListNode = FirstLevelNode.Nodes.Add(Entry)
            ThirdLevelNode.Item(0) = False
        Next

        ' Reload the checked state from a previous search.
        DeserialiseData(_Estimate.MyAPI.GetUserProfilePath & "QDVAnalyticsFields.xml", True)
    End Sub
#End Region

#Region "Paint data source"
    ''' <summary>
    ''' Returns True when the merge area containing cell IV3 of Sheet, or IV3 alone when it is not
    ''' merged, displays the text NATIVE.
    ''' </summary>
    Private Function IsNativeSheet(Sheet As SpreadsheetGear.IWorksheet) As Boolean
        Dim Result As Boolean = False
        If Not Result Then
            If Sheet.Range("IV3").MergeArea.Text = "NATIVE" Then
                Result = True
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Sets the Take/Ignore state of the branch that starts at RowNumber. It finds the rows below
    ''' that share the branch prefix, paints or restores their data columns, writes Take or Ignore
    ''' with a colour in column 25, and then lets CheckTakeIgnoreInBranches recompute the parent
    ''' rows. Header rows 0 and 1 are ignored.
    ''' </summary>
    Public Sub PaintRow(ByVal RowNumber As Integer, ByVal Ignored As Boolean)

        If RowNumber < 2 Then Exit Sub

        Dim ChildLevel As Integer = CInt(wbs.Cells(RowNumber, 2).Value)
        ' IDs are 24 characters, read three per level, so the branch prefix keeps the first
        ' (ChildLevel+1)*3 characters. For a child level of 1 that is the first 6 characters,
        ' which every descendant shares.
        Dim Branch As String = wbs.Cells(RowNumber, 0).Text.Substring(0, (ChildLevel + 1) * 3)
        Dim LastRowInBranch As Integer = RowNumber
        ' The scan stops at the first row whose ID isn't 24 characters or doesn't start with the
        ' prefix; the row before it is the last one in the branch. If the loop ends without
        ' finding such a row, LastRowInBranch stays equal to RowNumber.
        For l As Integer = RowNumber + 1 To wbs.UsedRange.RowCount
            If wbs.Cells(l, 0).Text.Length = 24 Then
                If wbs.Cells(l, 0).Text.Substring(0, Branch.Length) = Branch Then
                    'do nothing
                Else
                    LastRowInBranch = l - 1
                    Exit For
                End If
            Else
                LastRowInBranch = l - 1
                Exit For
            End If
        Next
        ' Row 2 itself is never repainted: painting starts at row 3 when RowNumber is 2. The
        ' column 25 text below still starts at RowNumber.
        Dim FirstRowInBranch As Integer = CInt(IIf(RowNumber > 2, RowNumber, 3))

        ' The colour change needs at least one row and at least one data column from 24 onward.
        ' Ignored rows are filled Moccasin. Taken rows get their original look back by copying the
        ' same block from wbsinfo.
        If LastRowInBranch >= FirstRowInBranch AndAlso LastColumnInExpanded >= 24 Then
            If Ignored Then
                wbs.Range(FirstRowInBranch, 24, LastRowInBranch, LastColumnInExpanded).Interior.Color = Colors.Moccasin
            Else
                wbsinfo.Cells(FirstRowInBranch, 24, LastRowInBranch, LastColumnInExpanded).Copy(wbs.Range(CInt(IIf(RowNumber > 2, RowNumber, 3)), 24, LastRowInBranch, LastColumnInExpanded), _
                                                                                                PasteType.All, PasteOperation.None, False, False)
            End If
        End If

        For k As Integer = RowNumber To LastRowInBranch
            Dim ChildLevelFromK As Integer = CInt(wbs.Cells(k, 4).Value)
            ' Red bold marks a state that differs from the default for the row's kind, and plain
            ' dark green marks the default. A normal row (column 4 equal to 0) shown as Ignore, or
            ' an option shown as Take, is red; the other two cases are green.
            If Ignored Then
                If ChildLevelFromK = 0 Then
                    wbs.Cells(k, 25).Value = My.Resources.WordIgnore
                    wbs.Cells(k, 25).Font.Color = Colors.Red
                    wbs.Cells(k, 25).Font.Bold = True
                Else
                    wbs.Cells(k, 25).Value = My.Resources.WordIgnore
                    wbs.Cells(k, 25).Font.Color = Colors.DarkGreen
                    wbs.Cells(k, 25).Font.Bold = False
                End If
            Else
                If ChildLevelFromK = 0 Then
                    wbs.Cells(k, 25).Value = My.Resources.Resources.WordTake
                    wbs.Cells(k, 25).Font.Color = Colors.DarkGreen
                    wbs.Cells(k, 25).Font.Bold = False
                Else
                    wbs.Cells(k, 25).Value = My.Resources.Resources.WordTake
                    wbs.Cells(k, 25).Font.Color = Colors.Red
                    wbs.Cells(k, 25).Font.Bold = True
                End If
            End If
        Next
        ' Parent rows must be recomputed after every change, because a partial Take/Ignore under a
        ' parent changes what that parent shows.
        CheckTakeIgnoreInBranches()
    End Sub

    ''' <summary>
    ''' Walks the sheet bottom-up and rewrites each parent's column 25 from its children. If all
    ''' children at the level just below share one status, the parent shows it; otherwise it shows
    ''' -. TakeIgnore holds, for each level 0 to 8, the status collected so far among the siblings
    ''' being scanned.
    ''' </summary>
    Private Sub CheckTakeIgnoreInBranches()
        ' *** FIRST SUBROUTINE : "TAKE/IGNORE" STATUS IS HONORED IF SET AT HIGHEST BRANCH LEVEL
        Dim TakeIgnore(8) As String
        Dim CurrentLevel As Integer = -1
        Dim NewStatus As String
        For RowNumber As Integer = wbs.UsedRange.RowCount - 1 To 2 Step -1
            Dim IDofrow As String = wbs.Cells(RowNumber, 0).Text
            If IDofrow.Length <> 24 Then Continue For
            Dim Level As Integer = QDAPI.CommonFunctions.GetLevel(IDofrow)
            Dim OldStatus As String = wbs.Cells(RowNumber, 25).Text
            NewStatus = wbs.Cells(RowNumber, 26).Text
            ' This row is at the same level as the previous, lower row, so a sibling with a
            ' different status turns the slot into -. Example: if the children read Take and
            ' Ignore, the slot becomes - and their parent will show -.
            If Level = CurrentLevel Then
                'we are at the same level as before
                If TakeIgnore(Level) <> OldStatus Then
                    TakeIgnore(Level) = "-"
                End If
            ElseIf Level < CurrentLevel Then
                'This is a higher level 
                wbs.Cells(RowNumber, 25).Value = TakeIgnore(Level + 1)
                TakeIgnore(Level + 1) = ""
                OldStatus = CStr(wbs.Cells(RowNumber, 25).Value)
                If TakeIgnore(Level) <> "" AndAlso TakeIgnore(Level) <> OldStatus Then
                    TakeIgnore(Level) = "-"
                End If
            ElseIf Level > CurrentLevel Then
                ' Moving down into a new group of deeper rows starts that level's slot afresh.
                TakeIgnore(Level) = ""
            End If
            ' An empty slot takes the row's status as the first value of its group.
            If TakeIgnore(Level) = "" Then
                TakeIgnore(Level) = OldStatus
            End If
            CurrentLevel = Level
        Next
    End Sub

#End Region

#Region "Build Dataview and Summary"

    ''' <summary>
    ''' Builds the data source. It collects the Take and Ignore rows from the sheet and reads the
    ''' checked tree nodes into one dictionary per source. For the current version it applies the
    ''' selling-price and report-only rules. It then calls CreateDataSource and saves the result to
    ''' a temp .xlsx file, which is announced through the On_After_Create_DataSource user event.
    ''' </summary>
    Private Sub ButtonBuildDataSource_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonBuildDataSource.Click

        Me.Cursor = Cursors.WaitCursor
        Dim Branches As New List(Of QDAPI.Estimate.WBSInfoForAnalytics)
        Dim ListOfOptions As New List(Of QDAPI.Estimate.WBSInfoForAnalytics)
        wbs.WorkbookSet.BackgroundCalculation = False

        ' Rows whose column 25 holds - (mixed), or that have no 24-character ID, are left out of
        ' both lists. Ignore rows, whether options or not, go to ListOfOptions.
        For i As Integer = 2 To wbs.UsedRange.RowCount - 1
            If wbs.Cells(i, 25).Value = My.Resources.Resources.WordTake Then
                If wbs.Cells(i, 0).Text.Length = 24 Then
                    Dim NewInfo As New QDAPI.Estimate.WBSInfoForAnalytics
                    NewInfo.HexID = wbs.Cells(i, 0).Text
                    ' Column 1 equal to 1 marks a minutes row. Column 4 is passed on unchanged as
                    ' IsOption.
                    If wbs.Cells(i, 1).Value = 1 Then
                        NewInfo.IsAMinute = True
                    Else
                        NewInfo.IsAMinute = False
                    End If
                    NewInfo.IsOption = CInt(wbs.Cells(i, 4).Value)
                    NewInfo.RowInWBSSource = i
                    Branches.Add(NewInfo)
                End If
            ElseIf wbs.Cells(i, 25).Value = My.Resources.WordIgnore Then
                If wbs.Cells(i, 0).Text.Length = 24 Then
                    Dim NewInfo As New QDAPI.Estimate.WBSInfoForAnalytics
                    NewInfo.HexID = wbs.Cells(i, 0).Text
                    If wbs.Cells(i, 1).Value = 1 Then
                        NewInfo.IsAMinute = True
                    Else
                        NewInfo.IsAMinute = False
                    End If
                    NewInfo.IsOption = CInt(wbs.Cells(i, 4).Value)
                    NewInfo.RowInWBSSource = i
                    ListOfOptions.Add(NewInfo)
                End If
            End If
        Next

        ' At least one Take row is required; with none, the build stops before any field is read.
        If Branches.Count = 0 Then
            Me.Cursor = Cursors.Default
            MsgBox(My.Resources.MustSelectSomeTasksFirst, MsgBoxStyle.Exclamation, My.Resources.NothingSelected)
            Exit Sub
        End If

        clQDVAnalytics.SelectedWorksheet = wbs

        'STEP: Get posted list of columns that are in minutes
        Dim ListOfMinuteWanted As New Dictionary(Of String, ReturnedColumnInfo)
        For Each ColNode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeMinutes.Nodes
            ' Only fields whose check value reads true are collected. The dictionary is keyed by
            ' mnemonic as typed, so two nodes with the same mnemonic would make Add throw.
            If ColNode.Item(0).ToString.ToLower = "true" Then
                Dim IsChecked = ColNode.GetValue(0)
                Dim mnemonic = ColNode.GetValue(1)
                Dim DisplayedName = ColNode.GetValue(2)
                Dim Format = ColNode.GetValue(3)
                Dim AllLevels = ColNode.GetValue(4)
                Dim ReturnData As New ReturnedColumnInfo
                ReturnData.Mnemonic = mnemonic.ToString
                ReturnData.DisplayedName = DisplayedName.ToString
                ' The type text in column 3 is turned back into a format; any other text gives
                ' FieldFormat.None.
                Select Case Format
                    Case "Text"
                        ReturnData.Format = ClQDVAnalytics.FieldFormat.dbString
                    Case "Number"
                        ReturnData.Format = ClQDVAnalytics.FieldFormat.dbdouble
                    Case "Boolean"
                        ReturnData.Format = ClQDVAnalytics.FieldFormat.dbBoolean
                    Case "Date"
                        ReturnData.Format = ClQDVAnalytics.FieldFormat.dbDate
                    Case Else
                        ReturnData.Format = ClQDVAnalytics.FieldFormat.None
                End Select
                ' For minutes fields the all-levels flag counts only when the name carries the
                ' trailing-space structure marker, so a flag set on a field without structure is
                ' dropped here.
                If ColNode.Item(4).ToString.ToLower = "true" AndAlso ColNode.Item(2).ToString.EndsWith(" ") Then
                    ReturnData.MustSplitInto8Levels = True
                Else
                    ReturnData.MustSplitInto8Levels = False
                End If
                ' Selling-price dependence is flagged only for the current version, using the
                ' {minutes} key form.
                If _SelectedVersion <= 0 Then
                    If _SellingPriceDependentVarsAndCols.Contains(("{Minutes}" & mnemonic.ToString).ToLower) Then
                        ReturnData.IsSellingPriceDependent = True
                    Else
                        ReturnData.IsSellingPriceDependent = False
                    End If
                Else
                    ReturnData.IsSellingPriceDependent = False
                End If
                ' IsASumField is set only when the mnemonic is found in the list; otherwise it
                ' keeps its default.
                If ListOfSumFieldsMinutes.Contains(ReturnData.Mnemonic.ToLower) Then
                    ReturnData.IsASumField = True
                End If
                ListOfMinuteWanted.Add(CStr(mnemonic), ReturnData)
            End If
        Next

        'STEP: Get posted list of columns that are in WBS
        Dim ListOfWbsWanted As New Dictionary(Of String, ReturnedColumnInfo)
        For Each ColNode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeWBS.Nodes
            If ColNode.Item(0).ToString.ToLower = "true" Then 'status of the check button
                Dim IsChecked = ColNode.GetValue(0)
                Dim mnemonic = ColNode.GetValue(1)
                Dim DisplayedName = ColNode.GetValue(2)
                Dim Format = ColNode.GetValue(3)
                Dim AllLevels = ColNode.GetValue(4)
                Dim ReturnData As New ReturnedColumnInfo
                ReturnData.Mnemonic = mnemonic.ToString
                ReturnData.DisplayedName = DisplayedName.ToString
                ' WBS fields use the all-levels flag as it is, without the trailing-space test
                ' applied to minutes fields.
                If ColNode.Item(4).ToString.ToLower = "true" Then
                    ReturnData.MustSplitInto8Levels = True
                Else
                    ReturnData.MustSplitInto8Levels = False
                End If
                Select Case Format
                    Case "Text"
                        ReturnData.Format = ClQDVAnalytics.FieldFormat.dbString
                    Case "Number"
                        ReturnData.Format = ClQDVAnalytics.FieldFormat.dbdouble
                    Case "Boolean"
                        ReturnData.Format = ClQDVAnalytics.FieldFormat.dbBoolean
                    Case "Date"
                        ReturnData.Format = ClQDVAnalytics.FieldFormat.dbDate
                    Case Else
                        ReturnData.Format = ClQDVAnalytics.FieldFormat.None
                End Select
                If _SelectedVersion <= 0 Then
                    If _SellingPriceDependentVarsAndCols.Contains(("{Wbs}" & mnemonic.ToString).ToLower) Then
                        ReturnData.IsSellingPriceDependent = True
                    Else
                        ReturnData.IsSellingPriceDependent = False
                    End If
                Else
                    ReturnData.IsSellingPriceDependent = False
                End If
                If ListOfSumFieldsWBS.Contains(ReturnData.Mnemonic.ToLower) Then
                    ReturnData.IsASumField = True
                End If
                ListOfWbsWanted.Add(CStr(mnemonic), ReturnData)
            End If
        Next

        'STEP: Get posted list of columns that are in GlobalVariables
        Dim ListOfVarsWanted As New Dictionary(Of String, ReturnedColumnInfo)
        For Each ColNode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeGlobalVariables.Nodes
            If ColNode.Item(0).ToString.ToLower = "true" Then
                Dim IsChecked = ColNode.GetValue(0)
                Dim mnemonic = ColNode.GetValue(1)
                Dim DisplayedName = ColNode.GetValue(2)
                Dim Format = ColNode.GetValue(3)
                Dim AllLevels = ColNode.GetValue(4)
                Dim ReturnData As New ReturnedColumnInfo
                ReturnData.Mnemonic = mnemonic.ToString
                ReturnData.DisplayedName = DisplayedName.ToString
                Select Case Format
                    Case "Text"
                        ReturnData.Format = ClQDVAnalytics.FieldFormat.dbString
                    Case "Number"
                        ReturnData.Format = ClQDVAnalytics.FieldFormat.dbdouble
                    Case "Boolean"
                        ReturnData.Format = ClQDVAnalytics.FieldFormat.dbBoolean
                    Case "Date"
                        ReturnData.Format = ClQDVAnalytics.FieldFormat.dbDate
                    Case Else
                        ReturnData.Format = ClQDVAnalytics.FieldFormat.None
                End Select
                If _SelectedVersion <= 0 Then
                    If _SellingPriceDependentVarsAndCols.Contains(("{GlobalVariables}" & mnemonic.ToString).ToLower) Then
                        ReturnData.IsSellingPriceDependent = True
                    Else
                        ReturnData.IsSellingPriceDependent = False
                    End If
                Else
                    ReturnData.IsSellingPriceDependent = False
                End If
                ReturnData.IsASumField = False
                ListOfVarsWanted.Add(CStr(mnemonic), ReturnData)
            End If
        Next


        'STEP: Get posted list of columns that are in OverheadRanges
        Dim ListOfOverheadNamedRanges As New List(Of OverheadNamedRange)
        ' For each sheet node whose check reads true, copies of all named ranges on that sheet are
        ' added. Indeterminate (null) sheet nodes are skipped.
        If Not IsNothing(_NamedRangesInOverhead) Then
            For Each ColNode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeRangesFromOverhead.Nodes
                If Not IsNothing(ColNode.GetValue(0)) Then
                    If ColNode.GetValue(0).ToString.ToLower = "true" Then
                        Dim SheetName As String = ColNode.GetValue(1).ToString
                        For Each nr As OverheadNamedRange In _NamedRangesInOverhead
                            If nr.SheetName = SheetName Then
                                Dim NewNr As New OverheadNamedRange
                                NewNr.Name = nr.Name
                                NewNr.KindOfSheet = nr.KindOfSheet
                                NewNr.RefersToRange = nr.RefersToRange
                                NewNr.SheetName = nr.SheetName
                                ListOfOverheadNamedRanges.Add(NewNr)
                            End If
                        Next
                    End If
                End If
            Next
        End If

        'Test if the analysis should go on if there is a selling price dependent Var or field
        Dim MightNeedSellingPricesRecalc As Boolean = False
        Dim AFieldAlraedyComputed As String
        Dim SellingPriceDependentField As String
        Dim AVar As String
        ' Applies to the current version only. Report-only fields are searched for only until
        ' ComputeTasksForReports has run once for this form. A report-only field with uncomputed
        ' selling prices stops the build. With uncomputed prices, a selling-price-dependent field
        ' in WBS, minutes or variables (checked in that order) also stops it; with none found, the
        ' user is asked whether to continue without recalculation. With computed prices,
        ' recalculation is allowed and report-only fields are computed first.
        If _SelectedVersion <= 0 Then
            'check select data is selling price dependent
            AFieldAlraedyComputed = ""

            If Not _ReportOnlyFieldsWereComputed Then
                For Each ColName In ListOfMinuteWanted.Keys
                    If _ColumnsForWhichAreReportOnly.Contains(ColName.ToLower) Then
                        AFieldAlraedyComputed = ColName & " " & My.Resources.Resources.InMinutes
                        Exit For
                    End If
                Next
            End If

            If AFieldAlraedyComputed <> "" AndAlso Not _SellingPricesWereComputed Then
                ' Fields alrady computed to build the DS can not be sure that they this are the right fields and values
                Me.Cursor = Cursors.Default
                MsgBox(String.Format(My.Resources.DSContainsReportOnlyFields, AFieldAlraedyComputed, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.DataSourceNeedsSellingPrices)
                Exit Sub
            ElseIf Not _SellingPricesWereComputed Then
                SellingPriceDependentField = ""

                For Each ColName In ListOfWbsWanted.Keys
                    If _SellingPriceDependentVarsAndCols.Contains(("{Wbs}" & ColName).ToLower) Then
                        SellingPriceDependentField = ColName & " " & My.Resources.Resources.InWBS
                        Exit For
                    End If
                Next
                If SellingPriceDependentField = "" Then
                    For Each ColName In ListOfMinuteWanted.Keys
                        If _SellingPriceDependentVarsAndCols.Contains(("{Minutes}" & ColName).ToLower) Then
                            SellingPriceDependentField = ColName & " " & My.Resources.Resources.InMinutes
                            Exit For
                        End If
                    Next
                End If
                If SellingPriceDependentField = "" Then
                    For Each ColName In ListOfVarsWanted.Keys
                        If _SellingPriceDependentVarsAndCols.Contains(("{GlobalVariables}" & ColName).ToLower) Then
                            SellingPriceDependentField = ColName & " " & My.Resources.Resources.InGlobalVariables
                            Exit For
                        End If
                    Next
                End If
                If SellingPriceDependentField <> "" Then
                    Me.Cursor = Cursors.Default
                    MsgBox(String.Format(My.Resources.DataSourceContainsSellingPrices, vbCrLf, SellingPriceDependentField), MsgBoxStyle.Exclamation, My.Resources.DataSourceNeedsSellingPrices)
                    Exit Sub
                Else
                    Me.Cursor = Cursors.Default
                    ' Answering Yes continues with MightNeedSellingPricesRecalc False; answering
                    ' No leaves without building anything.
                    If MsgBox(String.Format(My.Resources.MightNeedSellingPrices, vbCrLf), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.SellingPricesAreNotComputed) = MsgBoxResult.Yes Then
                        Me.Cursor = Cursors.WaitCursor
                        MightNeedSellingPricesRecalc = False
                    Else
                        Exit Sub
                    End If
                End If
            Else
                ' Prices are known to be computed here, so the builder may recalculate them.
                ' ComputeTasksForReports runs once per form, and _ReportOnlyFieldsWereComputed
                ' then skips the report-only search on later builds.
                MightNeedSellingPricesRecalc = True
                If AFieldAlraedyComputed <> "" Then
                    _Estimate.ComputeTasksForReports(False)
                    _ReportOnlyFieldsWereComputed = True
                End If
            End If
        Else
            ' Older versions skip all these checks and allow recalculation.
            MightNeedSellingPricesRecalc = True
        End If

        ' Create data source workbook.
        Dim dsWb As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbookSet(CultureInfo.InvariantCulture).Workbooks.Add()
        ' Get first worksheet where the data source is built.
        Dim dsWs As SpreadsheetGear.IWorksheet = dsWb.Worksheets(0)
        ' A new workbook in an invariant-culture workbook set receives the data on its first
        ' sheet, named WBSData.
        dsWs.Name = "WBSData"

        'STEP : No errors. Go ahead and build data source
        Dim WaitCollapsed As Boolean = False
        ' Index 0 of the groups combo means collapsed groups.
        If ComboBoxGroupsStatus.SelectedIndex = 0 Then
            WaitCollapsed = True
        End If

        ' An empty result leads to saving; any other text is shown as the error. _ReturnedHeadItem
        ' and _CreationDate are passed in here and later handed to frmAnalyticsReports as the data
        ' source's head item and date.
        Dim ErrorCreate As String = clQDVAnalytics.CreateDataSource(_ReturnedHeadItem, _CreationDate, wbs, Branches, ListOfOptions, dsWs, ListOfWbsWanted, _
                                                                    ListOfMinuteWanted, ListOfVarsWanted, WaitCollapsed, MightNeedSellingPricesRecalc, ListOfOverheadNamedRanges, _
                                                                    _SelectedVersion, _InternalQuantityOfTheBranch, _MainBranchIsAnOption, Nothing, True, "")
        If ErrorCreate = "" Then
            ' GetTempFileName creates an empty file. Both it and the .xlsx built from its name are
            ' added to TempBuiltFiles, so frmAnalytics_Closing deletes them.
            Dim TempBaseName As String = Path.GetTempFileName
            TempBuiltFiles.Add(TempBaseName)
            Dim TempPathName As String = TempBaseName & ".xlsx"
            dsWb.SaveAs(TempPathName, FileFormat.OpenXMLWorkbook)
            _LastDataFileBuilt = TempPathName
            TempBuiltFiles.Add(_LastDataFileBuilt)
            ' The estimate interface fields describe the new file only while the user event runs;
            ' they are cleared afterwards on both paths.
            _Estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
            _Estimate._InterfaceFrmEstimate.DataSourceFileName = TempPathName
            _Estimate._InterfaceFrmEstimate.DataSourceCaller = DataSourceOrigin.BuildFromStandardDSUI
            ' A True return from FireUserEvent is treated as failed post-processing and reported
            ' as an error.
            If _Estimate._InterfaceFrmEstimate.FireUserEvent("On_After_Create_DataSource") Then
                _Estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                _Estimate._InterfaceFrmEstimate.DataSourceFileName = ""
                _Estimate._InterfaceFrmEstimate.DataSourceCaller = DataSourceOrigin.None
                Me.Cursor = Cursors.Default
                MsgBox(My.Resources.ErrorPostProcessing, MsgBoxStyle.Critical, My.Resources.ErrorProcessingData)
                EnableButtons()
                Exit Sub
            End If
            _Estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
            _Estimate._InterfaceFrmEstimate.DataSourceFileName = ""
            _Estimate._InterfaceFrmEstimate.DataSourceCaller = DataSourceOrigin.None
            Me.Cursor = Cursors.Default
            MsgBox(My.Resources.DataSourceWasBuilt, MsgBoxStyle.Information, My.Resources.DataSourceBuilt)
        Else
            Me.Cursor = Cursors.Default
            MsgBox(ErrorCreate, MsgBoxStyle.Critical, My.Resources.ErrorProcessingData)
        End If
        EnableButtons()
        Me.Cursor = Cursors.Default
    End Sub
#End Region

#Region "Configuration Buttons"
    ''' <summary>
    ''' Returns True when any checked WBS, minutes or global-variable node has its prefixed,
    ''' lowercased key in _SellingPriceDependentVarsAndCols. Older versions return False at once,
    ''' since that list is built only for the current version.
    ''' </summary>
    Private Function ContainsSellingPriceDepdentData() As Boolean
        If _SelectedVersion > 0 Then
            Return False
        End If
        For Each colnode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeWBS.Nodes
            If colnode.Item(0).ToString.ToLower = "true" AndAlso _
                    _SellingPriceDependentVarsAndCols.Contains(("{Wbs}" & colnode.Item(1)).ToLower) Then
                Return True
            End If
        Next
        For Each colnode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeMinutes.Nodes
            If colnode.Item(0).ToString.ToLower = "true" AndAlso _
                    _SellingPriceDependentVarsAndCols.Contains(("{Minutes}" & colnode.Item(1)).ToLower) Then
                Return True
            End If
        Next
        For Each colnode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeGlobalVariables.Nodes
            If colnode.Item(0).ToString.ToLower = "true" AndAlso _
                    _SellingPriceDependentVarsAndCols.Contains(("{GlobalVariables}" & colnode.Item(1)).ToLower) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Same test for report-only columns, which exist only among minutes fields. Keys are compared
    ''' as lowercased mnemonics without a prefix.
    ''' </summary>
    Private Function ContainsReportOnlyColumns() As Boolean
        If _SelectedVersion > 0 Then
            Return False
        End If
        For Each colnode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeMinutes.Nodes
            If colnode.Item(0).ToString.ToLower = "true" AndAlso _
                    _ColumnsForWhichAreReportOnly.Contains(colnode.Item(1).ToLower) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns True when any field node or overhead sheet node is checked. EnableButtons uses it to
    ''' enable the build button.
    ''' </summary>
    Private Function SomeSelected() As Boolean
        For Each colnode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeWBS.Nodes
            If colnode.Item(0).ToString.ToLower = "true" Then
                Return True
            End If
        Next
        For Each colnode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeMinutes.Nodes
            If colnode.Item(0).ToString.ToLower = "true" Then
                Return True
            End If
        Next
        For Each colnode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeGlobalVariables.Nodes
            If colnode.Item(0).ToString.ToLower = "true" Then
                Return True
            End If
        Next
        For Each colnode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeRangesFromOverhead.Nodes
            If colnode.Item(0).ToString.ToLower = "true" Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Refreshes every button from the current state. The save-as button needs a built file. The
    ''' two unselect buttons are enabled only when matching fields are checked, and are hidden for
    ''' older versions. The build button needs at least one checked node.
    ''' </summary>
    Private Sub EnableButtons()
        ButtonLoadConfiguration.Enabled = True
        ButtonSaveConfiguration.Enabled = True
        ButtonSelectFieldsUsedInReport.Enabled = True
        ButtonReportingEngine.Enabled = True
        If _LastDataFileBuilt = "" Then
            ButtonSaveDataSourceAs.Enabled = False
        Else
            ButtonSaveDataSourceAs.Enabled = True
        End If
        If _SelectedVersion <= 0 Then
            If ContainsSellingPriceDepdentData() Then
                ButtonUnselectSellingPriceFields.Enabled = True
            Else
                ButtonUnselectSellingPriceFields.Enabled = False
            End If
            If ContainsReportOnlyColumns() Then
                ButtonUnSelectReportOnlyColumns.Enabled = True
            Else
                ButtonUnSelectReportOnlyColumns.Enabled = False
            End If
        Else
            ButtonUnSelectReportOnlyColumns.Enabled = False
            ButtonUnselectSellingPriceFields.Enabled = False
            ButtonUnSelectReportOnlyColumns.Visible = False
            ButtonUnselectSellingPriceFields.Visible = False
        End If
        If SomeSelected() Then
            ButtonBuildDataSource.Enabled = True
        Else
            ButtonBuildDataSource.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Deletion errors, such as a file still in use, are ignored so the remaining files are still
    ''' tried.
    ''' </summary>
    Private Sub DeleteAllTempBuiltFiles()
        For Each FileName As String In TempBuiltFiles
            Try
                File.Delete(FileName)
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Copies the last built file to a path the user chooses, overwriting any existing file. On
    ''' success _LastDataFileBuilt points at the copy, so the report engine opens the copy. The copy
    ''' is not in TempBuiltFiles, so it survives closing the form.
    ''' </summary>
    Private Sub ButtonSaveDataSourceAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSaveDataSourceAs.Click
        'allows a saveas of the temp files built to a specified excel file name of choice
        If _LastDataFileBuilt = "" OrElse Not File.Exists(_LastDataFileBuilt) Then
            MsgBox(My.Resources.MissingDataSource, MsgBoxStyle.Exclamation, My.Resources.MissingDataSourceTitle)
            Exit Sub
        End If
        Dim SaveFileDlg As New SaveFileDialog
        SaveFileDlg.CheckFileExists = False
        SaveFileDlg.Title = My.Resources.SaveDataSource
        SaveFileDlg.Filter = My.Resources.ExcelFilesFormat
        SaveFileDlg.FilterIndex = 1
        SaveFileDlg.RestoreDirectory = False
        If SaveFileDlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Dim FileName As String = SaveFileDlg.FileName
            Try
                File.Copy(_LastDataFileBuilt, SaveFileDlg.FileName, True)
                _LastDataFileBuilt = SaveFileDlg.FileName
            Catch ex As Exception
                MsgBox(My.Resources.CannotCopyCurrentDataSource & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, My.Resources.CannotCopyFiles)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Restores checks from an XML list of SelectedFieldsStatus written by SerialiseData.
    ''' UnBlockCheckedChanged is lowered so the many writes below don't run the check handler, and
    ''' it is raised again on each exit path.
    ''' </summary>
    Private Sub DeserialiseData(ByVal FileName As String, Optional ByVal AtLoadingTime As Boolean = False)

        UnBlockCheckedChanged = False

        Dim FileNotDeserialized As Boolean = False
        Dim ListOfStatus As New List(Of SelectedFieldsStatus)
        If File.Exists(FileName) Then
            Dim myXmlReader As StreamReader = Nothing
            Try
                myXmlReader = New StreamReader(FileName)
                Dim mySerializer As New XmlSerializer(ListOfStatus.GetType)
                ' If the file is missing, ListOfStatus stays empty and the default selection below
                ' is applied.
                ListOfStatus = CType(mySerializer.Deserialize(myXmlReader), List(Of SelectedFieldsStatus))
            Catch ex As Exception
                FileNotDeserialized = True
            Finally
                Try
                    myXmlReader.Close()
                Catch e As Exception
                End Try
            End Try
            ' An unreadable file found at load time is deleted without a message, and the defaults
            ' are used. When the user picked the file, a message is shown and the tree is left as
            ' it was.
            If FileNotDeserialized Then
                If AtLoadingTime Then
                    Try
                        File.Delete(FileName)
                    Catch e As Exception
                    End Try
                Else
                    MsgBox(String.Format(My.Resources.UnableToReadFile, FileName), MsgBoxStyle.Exclamation, "")
                    UnBlockCheckedChanged = True
                    Exit Sub
                End If
            End If
        End If

        'All checks are cancelled
        For Each Wb As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeWBS.Nodes
            ' Every check and every all-levels flag is cleared before the saved list is applied.
            Wb.Item(0) = False
            Wb.Item(4) = False
        Next
        nodeWBS.Item(0) = False

        For Each MnDetails As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeMinutes.Nodes
            MnDetails.Item(0) = False
            MnDetails.Item(4) = False
        Next
        nodeMinutes.Item(0) = False

        For Each gv As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeGlobalVariables.Nodes
            gv.Item(0) = False
            gv.Item(4) = False
        Next
        nodeGlobalVariables.Item(0) = False

        For Each r As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeRangesFromOverhead.Nodes
            r.Item(0) = False
            r.Item(4) = False
            For Each rr As DevExpress.XtraTreeList.Nodes.TreeListNode In r.Nodes
                rr.Item(0) = False
                rr.Item(4) = False
            Next
        Next
        nodeRangesFromOverhead.Item(0) = False

        ' Defaults: every WBS, minutes and global-variable field is checked, all-levels is set for
        ' _0_WBS_Item and _1_WBS_Description, and no overhead range is selected.
        If IsNothing(ListOfStatus) OrElse ListOfStatus.Count = 0 Then
            'A set of default values is proposed.
            For Each Wb As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeWBS.Nodes
                Wb.Item(0) = True
                Select Case Wb.Item(1).ToLower
                    Case "_0_WBS_Item".ToLower, "_1_WBS_Description".ToLower
                        Wb.Item(4) = True
                End Select
            Next
            nodeWBS.Item(0) = True

            For Each MnDetails As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeMinutes.Nodes
                MnDetails.Item(0) = True
            Next
            nodeMinutes.Item(0) = True

            For Each gv As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeGlobalVariables.Nodes
                gv.Item(0) = True
            Next
            nodeGlobalVariables.Item(0) = True

            UnBlockCheckedChanged = True

            Exit Sub
        End If

        Dim FoundExpandedCollapsed As Boolean = False
        For Each StatusInfo As SelectedFieldsStatus In ListOfStatus
            ' The status entry is matched case-insensitively, and its presence selects collapsed
            ' groups. Changing the combo raises ComboBoxGroupsStatus_SelectedIndexChanged, which
            ' acts only when BlockChangeEvent is False, so not during the initial load.
            If StatusInfo.ID.ToLower = "{Status}groupscollapsed".ToLower Then
                ComboBoxGroupsStatus.SelectedIndex = 0
                FoundExpandedCollapsed = True
                Exit For
            End If
        Next
        If Not FoundExpandedCollapsed Then
            ComboBoxGroupsStatus.SelectedIndex = 1
        End If

        ' IDs are matched case-sensitively through this dictionary, and for duplicate IDs the
        ' first entry wins.
        Dim CopyCheck As New Dictionary(Of String, Boolean)
        For Each StatusInfo As SelectedFieldsStatus In ListOfStatus
            If Not CopyCheck.ContainsKey(StatusInfo.ID) Then
                CopyCheck.Add(StatusInfo.ID, StatusInfo.UseEightLevels)
            End If
        Next

        Dim CountTrue As Integer = 0
        For Each Node As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeWBS.Nodes
            If CopyCheck.ContainsKey("{Wbs}" & CStr(Node.Item(1))) Then
                Node.Item(0) = True
                CountTrue += 1
                If CopyCheck.Item("{Wbs}" & CStr(Node.Item(1))) Then
                    Node.Item(4) = True
                End If
            End If
        Next
        ' Parent state: all children checked gives True, none gives False, and some gives
        ' indeterminate. A group with no children gets True, since 0 >= 0 is tested first.
        If CountTrue >= nodeWBS.Nodes.Count Then
            nodeWBS.Item(0) = True
        ElseIf CountTrue = 0 Then
            nodeWBS.Item(0) = False
        Else
            nodeWBS.Item(0) = Nothing
        End If
        CountTrue = 0
        For Each Node As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeMinutes.Nodes
            If CopyCheck.ContainsKey("{Minutes}" & CStr(Node.Item(1))) Then
                Node.Item(0) = True
                CountTrue += 1
                ' As when building, a saved all-levels flag is applied to a minutes field only if
                ' its name carries the structure marker.
                If Node.Item(2).ToString.EndsWith(" ") AndAlso CopyCheck.Item("{Minutes}" & CStr(Node.Item(1))) Then
                    Node.Item(4) = True
                End If
            End If
        Next
        If CountTrue >= nodeMinutes.Nodes.Count Then
            nodeMinutes.Item(0) = True
        ElseIf CountTrue = 0 Then
            nodeMinutes.Item(0) = False
        Else
            nodeMinutes.Item(0) = Nothing
        End If

        CountTrue = 0
        For Each Node As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeGlobalVariables.Nodes
            If CopyCheck.ContainsKey("{GlobalVariables}" & CStr(Node.Item(1))) Then
                Node.Item(0) = True
                CountTrue += 1
                Node.Item(4) = False
            End If
        Next
        If CountTrue >= nodeGlobalVariables.Nodes.Count Then
            nodeGlobalVariables.Item(0) = True
        ElseIf CountTrue = 0 Then
            nodeGlobalVariables.Item(0) = False
        Else
            nodeGlobalVariables.Item(0) = Nothing
        End If

        CountTrue = 0
        For Each Node As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeRangesFromOverhead.Nodes
            ' Ranges are stored per sheet node, with the key {RangesFromOverhead} followed by the
            ' sheet name.
            If CopyCheck.ContainsKey("{RangesFromOverhead}" & CStr(Node.Item(1))) Then
                Node.Item(0) = True
                Node.Item(4) = False
            End If
        Next

        CountTrue = 0
        Dim CountNull As Integer = 0
        ' The ranges root becomes indeterminate if any sheet is null or only some are checked, and
        ' True if all are checked. With none checked it keeps the False set above.
        For Each Node As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeRangesFromOverhead.Nodes
            If IsNothing(Node.Item(0)) Then
                CountNull += 1
            ElseIf Not IsNothing(Node.Item(0)) Then
                If Node.Item(0).ToString.ToLower = "true" Then
                    CountTrue += 1
                End If
            End If
        Next
        If CountNull > 0 Then
            nodeRangesFromOverhead.Item(0) = Nothing
        ElseIf CountTrue >= nodeRangesFromOverhead.Nodes.Count Then
            nodeRangesFromOverhead.Item(0) = True
        ElseIf CountTrue > 0 Then
            nodeRangesFromOverhead.Item(0) = Nothing
        End If
        UnBlockCheckedChanged = True
    End Sub

    ''' <summary>
    ''' Writes the checked nodes as SelectedFieldsStatus entries, using the same prefixed IDs that
    ''' DeserialiseData reads. A {Status}groupscollapsed entry is added when the combo isn't on
    ''' index 1. Indeterminate range sheet nodes are skipped. If writing fails, the partial file is
    ''' deleted.
    ''' </summary>
    Private Sub SerialiseData(ByVal FileName As String)
        Dim ListOfStatus As New List(Of SelectedFieldsStatus)

        For Each Node As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeWBS.Nodes
            If Node.Item(0).ToString.ToLower = "true" Then
                Dim Status As New SelectedFieldsStatus
                If Node.Item(4).ToString.ToLower = "true" Then
                    Status.UseEightLevels = True
                Else
                    Status.UseEightLevels = False
                End If
                Status.ID = "{Wbs}" & CStr(Node.Item(1))
                ListOfStatus.Add(Status)
            End If
        Next

        For Each Node As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeMinutes.Nodes
            If Node.Item(0).ToString.ToLower = "true" Then
                Dim Status As New SelectedFieldsStatus
                If Node.Item(4).ToString.ToLower = "true" Then
                    Status.UseEightLevels = True
                Else
                    Status.UseEightLevels = False
                End If
                Status.ID = "{Minutes}" & CStr(Node.Item(1))
                ListOfStatus.Add(Status)
            End If
        Next

        For Each Node As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeGlobalVariables.Nodes
            If Node.Item(0).ToString.ToLower = "true" Then
                Dim Status As New SelectedFieldsStatus
                Status.ID = "{GlobalVariables}" & CStr(Node.Item(1))
                Status.UseEightLevels = False
                ListOfStatus.Add(Status)
            End If
        Next

        For Each Node As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeRangesFromOverhead.Nodes
            If Not IsNothing(Node.Item(0)) Then
                If Node.Item(0).ToString.ToLower = "true" Then
                    Dim Status As New SelectedFieldsStatus
                    Status.ID = "{RangesFromOverhead}" & CStr(Node.Item(1))
                    Status.UseEightLevels = False
                    ListOfStatus.Add(Status)
                End If
            End If
        Next

        If ComboBoxGroupsStatus.SelectedIndex <> 1 Then
            Dim ExpandedOnly As New SelectedFieldsStatus
            ExpandedOnly.ID = "{Status}groupscollapsed"
            ExpandedOnly.UseEightLevels = False
            ListOfStatus.Add(ExpandedOnly)
        End If

        Dim objStreamWriter As StreamWriter = Nothing
        Dim FileNotSerialized As Boolean = False
        Try
            objStreamWriter = New StreamWriter(FileName)
            Dim x As New XmlSerializer(ListOfStatus.GetType)
            x.Serialize(objStreamWriter, ListOfStatus)
        Catch ex As Exception
            FileNotSerialized = True
        Finally
            Try
                objStreamWriter.Close()
            Catch e As Exception
            End Try
        End Try
        If FileNotSerialized Then
            Try
                File.Delete(FileName)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the report engine with the last built data source. It passes the file path, the
    ''' estimate's version ID, the estimate file name without extension, and the head item and date
    ''' from the last build. With no build, the engine opens without a data source.
    ''' </summary>
    Private Sub ButtonReportingEngine_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonReportingEngine.Click
        'Calls the report engine
        Dim MyForm As frmAnalyticsReports = Nothing
        If _LastDataFileBuilt <> "" Then
            Dim ItemDataSource As New ItemDataSourceInfo
            ItemDataSource.FullFileName = _LastDataFileBuilt
            ItemDataSource.Version = _Estimate.GetVersionID()
            ItemDataSource.SourceEstimate = IO.Path.GetFileNameWithoutExtension(_Estimate.FullPathOnDisk)
            ItemDataSource.HeadItem = _ReturnedHeadItem
            ItemDataSource.DateOfIssue = _CreationDate
            MyForm = New frmAnalyticsReports(_Estimate.MyAPI, ItemDataSource, _Estimate)
        Else
            MyForm = New frmAnalyticsReports(_Estimate.MyAPI, Nothing, _Estimate)
        End If
        MyForm.ShowDialog()
        If Not IsNothing(MyForm) Then
            MyForm.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Loads a field configuration chosen by the user through DeserialiseData, which reports
    ''' unreadable files itself, then refreshes the buttons.
    ''' </summary>
    Private Sub ButtonLoadConfiguration_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonLoadConfiguration.Click

        'Select config file
        Dim SaveFileDlg As New OpenFileDialog
        SaveFileDlg.Title = My.Resources.SelectFileConfiguration
        SaveFileDlg.Filter = My.Resources.FieldsConfigurationFiles
        SaveFileDlg.FilterIndex = 1
        SaveFileDlg.RestoreDirectory = False
        If SaveFileDlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            DeserialiseData(SaveFileDlg.FileName)
            EnableButtons()
            MsgBox(My.Resources.ColumnWereSuccessfullySelected, MsgBoxStyle.Information, My.Resources.SelectionSuccessful)
        End If

    End Sub

    ''' <summary>
    ''' Saves the current checks to a file chosen by the user, in the format DeserialiseData reads.
    ''' </summary>
    Private Sub ButtonSaveConfiguration_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSaveConfiguration.Click
        Dim SaveFileDlg As New SaveFileDialog
        SaveFileDlg.CheckFileExists = False
        SaveFileDlg.Title = My.Resources.SaveFieldsConfiguration
        SaveFileDlg.Filter = My.Resources.FieldsConfigurationFiles
        SaveFileDlg.FilterIndex = 1
        SaveFileDlg.RestoreDirectory = False
        If SaveFileDlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            SerialiseData(SaveFileDlg.FileName)
        End If
    End Sub

    ''' <summary>
    ''' The per-user file is written only when ACheckWasChanged is set, that is, after a check click
    ''' or a groups combo change handled by the user handlers. Temp data source files are deleted in
    ''' every case.
    ''' </summary>
    Private Sub frmAnalytics_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        If ACheckWasChanged Then
            SerialiseData(_Estimate.MyAPI.GetUserProfilePath & "QDVAnalyticsFields.xml")
        End If
        DeleteAllTempBuiltFiles()
    End Sub

    ''' <summary>
    ''' Swaps in the read-only emptyEditor for cells that must not be toggled. These are the check
    ''' column of range rows (level 2), and the all-levels column on roots, range rows, global
    ''' variables, sheet nodes, minutes fields without the structure marker and WBS sum fields. The
    ''' tests use the column's VisibleIndex, so reordering columns changes which cells are affected.
    ''' </summary>
    Private Sub TreeListSettings_CustomNodeCellEdit(ByVal sender As Object, ByVal e As DevExpress.XtraTreeList.GetCustomNodeCellEditEventArgs) Handles TreeListSettings.CustomNodeCellEdit
        If e.Column.VisibleIndex = 0 And e.Node.Level = 2 Then 'check box in third level
            e.RepositoryItem = emptyEditor
            Exit Sub
        ElseIf e.Column.VisibleIndex = 4 And e.Node.Level = 0 Then 'no all levels check box in level 0
            e.RepositoryItem = emptyEditor
            Exit Sub
        ElseIf e.Column.VisibleIndex = 4 And e.Node.Level = 2 Then 'no all levels check box in range rows
            If e.Node.ParentNode.ParentNode.Item(1) = "OVERHEAD_RANGES" Then
                e.RepositoryItem = emptyEditor
                Exit Sub
            End If
        ElseIf e.Column.VisibleIndex = 4 And e.Node.Level = 1 Then 'no all levels check box in range rows
            If e.Node.ParentNode.Item(1) = "GLOBAL_VARIABLES" OrElse e.Node.ParentNode.Item(1) = "OVERHEAD_RANGES" Then
                e.RepositoryItem = emptyEditor
                Exit Sub
            End If
            If e.Node.ParentNode.Item(1) = "DETAILLED_FIELDS" Then
                If Not e.Node.Item(2).ToString.EndsWith(" ") Then
                    e.RepositoryItem = emptyEditor
                    Exit Sub
                End If
            ElseIf e.Node.ParentNode.Item(1) = "WBS_FIELDS" Then
                If e.Node.Item(2).ToString.EndsWith(" ") Then
                    e.RepositoryItem = emptyEditor
                    Exit Sub
                End If
            End If
        End If
    End Sub

#End Region

#Region "Button to use report fields in datasource"

    ''' <summary>
    ''' Selects exactly the fields a chosen report needs. frmReports returns a report path. Excel
    ''' reports (.xlsx or .xlsm) are analysed by GetFieldsRequestedByExcelReport; other files are
    ''' loaded as Stimulsoft reports with VB script. The returned dictionary is keyed by prefixed,
    ''' lowercased mnemonics. A Nothing result means a required column is missing, and that column
    ''' is named in ColumnRefusingListOfFields.
    ''' </summary>
    Private Sub ButtonSelectFieldsUsedInReport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSelectFieldsUsedInReport.Click
        Dim MyForm As frmReports = Nothing
        Dim NeverNeeded As QDAPI.Estimate = Nothing
        ' frmReports gets no estimate and two empty strings here; only its
        ' RetunedSelectedReportFullPath is used afterwards.
        MyForm = New frmReports(NeverNeeded, "", "", _MyAPI)
        MyForm.ShowDialog(Me)

        If Not IsNothing(MyForm) Then
            Dim ReturnedString As String = MyForm.RetunedSelectedReportFullPath
            MyForm.Dispose()
            If ReturnedString = "" Then
                Exit Sub
            End If

            Dim CollapsedIsRequiredByAtLeastOneReport As Boolean = False
            Dim GroupsEstablishedByTheReports As String = ""
            Dim ListOfFieldsOnReport As Dictionary(Of String, ReturnedColumnInfo) = Nothing
            Dim KeepList As Boolean = True
            Me.Cursor = Cursors.WaitCursor
            Dim ColumnRefusingListOfFields As String = ""
            Try
                If Path.GetExtension(ReturnedString).ToLower = ".xlsx" Or Path.GetExtension(ReturnedString).ToLower = ".xlsm" Then
                    ListOfFieldsOnReport = clQDVAnalytics.GetFieldsRequestedByExcelReport(ReturnedString, CollapsedIsRequiredByAtLeastOneReport, KeepList, GroupsEstablishedByTheReports, Me.ListOfAvailableFieldsInEstimate, ColumnRefusingListOfFields, _NamedRangesInOverhead)
                    If IsNothing(ListOfFieldsOnReport) Then
                        Me.Cursor = Cursors.Default
                        MsgBox(String.Format(My.Resources.OneColumnMissingAtLeast, ColumnRefusingListOfFields, vbCrLf), MsgBoxStyle.Information, String.Format(My.Resources.MissingColumn, ColumnRefusingListOfFields))
                        Exit Sub
                    End If
                Else
                    Dim TheReport = New Stimulsoft.Report.StiReport
                    TheReport.ScriptLanguage = Stimulsoft.Report.StiReportLanguageType.VB
                    TheReport.Load(ReturnedString)

                    ListOfFieldsOnReport = clQDVAnalytics.GetFieldsRequestedByReport(TheReport, ColumnRefusingListOfFields, Me.ListOfAvailableFieldsInEstimate, _NamedRangesInOverhead)
                    If IsNothing(ListOfFieldsOnReport) Then
                        Me.Cursor = Cursors.Default
                        MsgBox(String.Format(My.Resources.OneColumnMissingAtLeast, ColumnRefusingListOfFields, vbCrLf), MsgBoxStyle.Information, String.Format(My.Resources.MissingColumn, ColumnRefusingListOfFields))
                        Exit Sub
                    End If
                    If clQDVAnalytics.DoesReportRequiresCollapsedGroups(TheReport) Then
                        CollapsedIsRequiredByAtLeastOneReport = True
                    Else
                        CollapsedIsRequiredByAtLeastOneReport = False
                    End If
                End If

                ' BlockChangeEvent is raised while the combo is set, so this change shows no
                ' collapsed-groups warning and doesn't set ACheckWasChanged.
                Dim SaveBlockState As Boolean = BlockChangeEvent
                BlockChangeEvent = True
                If CollapsedIsRequiredByAtLeastOneReport Then
                    ComboBoxGroupsStatus.SelectedIndex = 0
                Else
                    ComboBoxGroupsStatus.SelectedIndex = 1
                End If
                BlockChangeEvent = SaveBlockState

                ' The check handlers are disabled during the bulk update and re-enabled before the
                ' summary message.
                UnBlockCheckedChanged = False
                ' Unckeck everything
                Dim CountSelected As Integer = 0
                Dim CountSelectedMin As Integer = 0
                Dim CountSelectedGlb As Integer = 0
                Dim CountSelectedRng As Integer = 0
                Dim CountSelected8 As Integer = 0

                For Each ColNode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeWBS.Nodes
                    ColNode.Item(0) = False
                    ColNode.Item(4) = False
                Next
                nodeWBS.Item(0) = False
                For Each ColNode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeMinutes.Nodes
                    ColNode.Item(0) = False
                    ColNode.Item(4) = False
                Next
                nodeMinutes.Item(0) = False
                For Each ColNode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeGlobalVariables.Nodes
                    ColNode.Item(0) = False
                    ColNode.Item(4) = False
                Next
                nodeGlobalVariables.Item(0) = False
                For Each ColNode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeRangesFromOverhead.Nodes
                    ColNode.Item(0) = False
                    ColNode.Item(4) = False
                Next
                nodeRangesFromOverhead.Item(0) = False

                Dim CountTrue As Integer = 0
                For Each ColNode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeWBS.Nodes
                    ' Mnemonics are trimmed and lowercased, with the source prefix added, before
                    ' lookup, matching the keys of ListOfFieldsOnReport.
                    If ListOfFieldsOnReport.ContainsKey(("{Wbs}" & ColNode.Item(1).ToString.Trim).ToLower) Then
                        If ListOfFieldsOnReport.Item(("{Wbs}" & ColNode.Item(1).ToString.Trim).ToLower).MustSplitInto8Levels Then
                            CountSelected8 += 1
                            ColNode.Item(4) = True
                        End If
                        CountSelected += 1
                        ColNode.Item(0) = True
                        CountTrue += 1
                    End If
                Next

                If CountTrue >= nodeWBS.Nodes.Count Then
                    nodeWBS.Item(0) = True
                ElseIf CountTrue = 0 Then
                    nodeWBS.Item(0) = False
                Else
                    nodeWBS.Item(0) = Nothing
                End If
                CountTrue = 0
                For Each ColNode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeMinutes.Nodes
                    If ListOfFieldsOnReport.ContainsKey(("{Minutes}" & ColNode.Item(1).ToString.Trim).ToLower) Then
                        ' The all-levels flag is set for a minutes field only if the report asks
                        ' for it and the field carries the structure marker.
                        If ColNode.Item(2).ToString.EndsWith(" ") AndAlso ListOfFieldsOnReport.Item(("{Minutes}" & ColNode.Item(1).ToString.Trim).ToLower).MustSplitInto8Levels Then
                            CountSelected8 += 1
                            ColNode.Item(4) = True
                        End If
                        CountSelectedMin += 1
                        ColNode.Item(0) = True
                        CountTrue += 1
                    End If
                Next
                If CountTrue >= nodeMinutes.Nodes.Count Then
                    nodeMinutes.Item(0) = True
                ElseIf CountTrue = 0 Then
                    nodeMinutes.Item(0) = False
                Else
                    nodeMinutes.Item(0) = Nothing
                End If
                CountTrue = 0
                For Each ColNode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeGlobalVariables.Nodes
                    If ListOfFieldsOnReport.ContainsKey(("{GlobalVariables}" & ColNode.Item(1).ToString.Trim).ToLower) Then
                        CountSelectedGlb += 1
                        ColNode.Item(0) = True
                        CountTrue += 1
                    End If
                Next
                If CountTrue >= nodeGlobalVariables.Nodes.Count Then
                    nodeGlobalVariables.Item(0) = True
                ElseIf CountTrue = 0 Then
                    nodeGlobalVariables.Item(0) = False
                Else
                    nodeGlobalVariables.Item(0) = Nothing
                End If
                CountTrue = 0
                ' Only sheet nodes are matched, using {RangesFromOverhead} followed by the sheet
                ' name.
                For Each ColNode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeRangesFromOverhead.Nodes
                    If ListOfFieldsOnReport.ContainsKey(("{RangesFromOverhead}" & ColNode.Item(1).ToString.Trim).ToLower) Then
                        CountSelectedRng += 1
                        ColNode.Item(0) = True
                        CountTrue += 1
                    End If
                Next
                If CountTrue >= nodeRangesFromOverhead.Nodes.Count Then
                    nodeRangesFromOverhead.Item(0) = True
                ElseIf CountTrue = 0 Then
                    nodeRangesFromOverhead.Item(0) = False
                Else
                    nodeRangesFromOverhead.Item(0) = Nothing
                End If

                UnBlockCheckedChanged = True
                ' The message reports the counts of WBS, minutes, variable, all-levels and range
                ' selections.
                MsgBox(String.Format(My.Resources.ColumnsWereSelected, CountSelected.ToString, vbCrLf, CountSelectedMin.ToString, CountSelectedGlb.ToString, _
                                     CountSelected8.ToString, CountSelectedRng.ToString), MsgBoxStyle.Information, My.Resources.SelectionSuccessful)

            Catch ex As Exception
                Me.Cursor = Cursors.Default
                MsgBox(My.Resources.ErrorReadingListOfFields & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, My.Resources.ErrorReadingReport)
            Finally
                Me.Cursor = Cursors.Default
            End Try
            EnableButtons()
        End If
    End Sub

#End Region

#Region "Button to unselect sellingprice dependent fields"
    ''' <summary>
    ''' Unchecks every selected field whose key is in _SellingPriceDependentVarsAndCols, then
    ''' recomputes each root from the fields left checked. For older versions that list is not
    ''' built, so the button is only disabled.
    ''' </summary>
    Private Sub ButtonUnselectSellingPriceFields_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonUnselectSellingPriceFields.Click
        If _SelectedVersion > 0 Then
            ButtonUnselectSellingPriceFields.Enabled = False
            Exit Sub
        End If
        UnBlockCheckedChanged = True
        Dim Count As Integer = 0
        Dim CountMin As Integer = 0
        Dim CountGlb As Integer = 0
        Dim CountTrue As Integer = 0
        For Each ColNode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeWBS.Nodes
            If ColNode.Item(0).ToString.ToLower = "true" Then
                If _SellingPriceDependentVarsAndCols.Contains(("{Wbs}" & ColNode.Item(1).ToString).ToLower) Then
                    ColNode.Item(0) = False
                    ColNode.Item(4) = False
                    Count += 1
                Else
                    CountTrue += 1
                End If
            End If
        Next
        ' Example: with five WBS fields of which three stay checked, CountTrue is 3 and the root
        ' becomes indeterminate; with all five still checked, it becomes True.
        If CountTrue >= nodeWBS.Nodes.Count Then
            nodeWBS.Item(0) = True
        ElseIf CountTrue = 0 Then
            nodeWBS.Item(0) = False
        Else
            nodeWBS.Item(0) = Nothing
        End If
        CountTrue = 0
        For Each ColNode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeMinutes.Nodes
            If ColNode.Item(0).ToString.ToLower = "true" Then
                If _SellingPriceDependentVarsAndCols.Contains(("{Minutes}" & ColNode.Item(1).ToString).ToLower) Then
                    ColNode.Item(0) = False
                    ColNode.Item(4) = False
                    CountMin += 1
                Else
                    CountTrue += 1
                End If
            End If
        Next
        If CountTrue >= nodeMinutes.Nodes.Count Then
            nodeMinutes.Item(0) = True
        ElseIf CountTrue = 0 Then
            nodeMinutes.Item(0) = False
        Else
            nodeMinutes.Item(0) = Nothing
        End If
        CountTrue = 0
        For Each ColNode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeGlobalVariables.Nodes
            If ColNode.Item(0).ToString.ToLower = "true" Then
                If _SellingPriceDependentVarsAndCols.Contains(("{GlobalVariables}" & ColNode.Item(1).ToString).ToLower) Then
                    ColNode.Item(0) = False
                    ColNode.Item(4) = False
                    CountGlb += 1
                Else
                    CountTrue += 1
                End If
            End If
        Next
        If CountTrue >= nodeGlobalVariables.Nodes.Count Then
            nodeGlobalVariables.Item(0) = True
        ElseIf CountTrue = 0 Then
            nodeGlobalVariables.Item(0) = False
        Else
            nodeGlobalVariables.Item(0) = Nothing
        End If

        EnableButtons()

        UnBlockCheckedChanged = True
        MsgBox(String.Format(My.Resources.DataDeselected, Count.ToString, vbCrLf, CountMin.ToString, CountGlb.ToString), MsgBoxStyle.Information, My.Resources.FieldsWereDeselected)

    End Sub
    ''' <summary>
    ''' A user change of the groups state marks the selection as changed, so it is saved on close,
    ''' and choosing collapsed (index 0) also shows a warning. Changes made while BlockChangeEvent
    ''' is True are ignored.
    ''' </summary>
    Private Sub ComboBoxGroupsStatus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxGroupsStatus.SelectedIndexChanged
        If Not BlockChangeEvent Then
            ACheckWasChanged = True
            If ComboBoxGroupsStatus.SelectedIndex = 0 Then
                MsgBox(My.Resources.WarnForCollasedGroups, MsgBoxStyle.Information, My.Resources.EnsureCollapsingGroupsOK)
            End If
        End If
    End Sub

#End Region

#Region "Button to un check those fields that are Report only"

    ''' <summary>
    ''' Unchecks the selected minutes fields listed in _ColumnsForWhichAreReportOnly, then
    ''' recomputes the minutes root from the fields left checked.
    ''' </summary>
    Private Sub ButtonUnSelectReportOnlyColumns_Click(sender As Object, e As EventArgs) Handles ButtonUnSelectReportOnlyColumns.Click
        If _SelectedVersion > 0 Then
            ButtonUnSelectReportOnlyColumns.Enabled = False
            Exit Sub
        End If
        UnBlockCheckedChanged = True
        Dim CountColsReportOnly As Integer = 0
        Dim CountColsCheckedNotMustCheck As Integer = 0

        For Each ColNode As DevExpress.XtraTreeList.Nodes.TreeListNode In nodeMinutes.Nodes
            If ColNode.Item(0).ToString.ToLower = "true" Then
                If _ColumnsForWhichAreReportOnly.Contains(ColNode.Item(1).ToString.ToLower) Then
                    ColNode.Item(0) = False
                    ColNode.Item(4) = False
                    CountColsReportOnly += 1
                Else
                    CountColsCheckedNotMustCheck += 1
                End If
            End If
        Next

        If CountColsCheckedNotMustCheck >= nodeMinutes.Nodes.Count Then
            nodeMinutes.Item(0) = True
        ElseIf CountColsCheckedNotMustCheck = 0 Then
            nodeMinutes.Item(0) = False
        Else
            nodeMinutes.Item(0) = Nothing
        End If

        EnableButtons()

        MsgBox(String.Format(My.Resources.ColumnsWereDeselected, CountColsReportOnly.ToString), MsgBoxStyle.Information, My.Resources.FieldsWereDeselected)

    End Sub

#End Region

#Region "Class members"

    ''' <summary>
    ''' The estimate being analysed. It supplies the WBS workbook, the interface fields set around
    ''' the user event, the version ID and the profile path.
    ''' </summary>
    Private _Estimate As QDAPI.Estimate = Nothing
    ''' <summary>
    ''' Helper that populates the sheet, lists the fields and builds the data source; the field has
    ''' the same name as its type.
    ''' </summary>
    Private clQDVAnalytics As clQDVAnalytics = Nothing
    ''' <summary>
    ''' True until the initial load finishes. It is also raised while WorkbookView1_RangeChanged
    ''' repaints and while the report-driven selection sets the combo.
    ''' </summary>
    Private BlockChangeEvent As Boolean = True
    Private _RestrictToBranch As String = ""
    ''' <summary>
    ''' Last data column of the WBS sheet, filled through PopulateWBS; PaintRow treats column 24 as
    ''' the first data column.
    ''' </summary>
    Private LastColumnInExpanded As Integer = 0
    ''' <summary>
    ''' wbs is the sheet the user edits. wbsinfo is an extra sheet in the same workbook holding the
    ''' unpainted copy of its data columns.
    ''' </summary>
    Private wbs As SpreadsheetGear.IWorksheet = Nothing
    Private wbsinfo As SpreadsheetGear.IWorksheet = Nothing
    Private _WbsWorkbook As SpreadsheetGear.IWorkbook = Nothing
    Private nodeWBS As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing
    Private nodeMinutes As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing
    Private nodeGlobalVariables As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing
    Private nodeListsFromOverhead As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing
    Private nodeRangesFromOverhead As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing
    ''' <summary>
    ''' Path of the last built data source, or of the copy saved from it. An empty value disables
    ''' save-as and makes the report engine open without data.
    ''' </summary>
    Private _LastDataFileBuilt As String = ""
    ''' <summary>
    ''' Gate for the two check handlers. It stays False until DeserialiseData finishes during the
    ''' load.
    ''' </summary>
    Private UnBlockCheckedChanged As Boolean = False
    ''' <summary>
    ''' Set by user check clicks and groups combo changes; it makes closing persist the selection.
    ''' </summary>
    Private ACheckWasChanged As Boolean = False
    ''' <summary>
    ''' Temp files created by builds, deleted when the form closes.
    ''' </summary>
    Private TempBuiltFiles As New List(Of String)
    Private _CreationDate As Date = Date.Now
    Private _ReturnedHeadItem As String = ""

    Private emptyEditor As New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    ''' <summary>
    ''' Every field the estimate offers, keyed by lowercased, prefixed mnemonic. Used by the
    ''' selling-price prediction and by the report-driven selection.
    ''' </summary>
    Private ListOfAvailableFieldsInEstimate As New Dictionary(Of String, ReturnedColumnInfo)
    Private _SellingPriceDependentVarsAndCols As List(Of String)
    ''' <summary>
    ''' False when the estimate may need its selling prices recomputed; meaningful only for the
    ''' current version.
    ''' </summary>
    Private _SellingPricesWereComputed As Boolean = False
    ''' <summary>
    ''' Named ranges from the overhead, grouped under sheet nodes by FillTreeView and also passed to
    ''' the report analysers.
    ''' </summary>
    Private _NamedRangesInOverhead As List(Of QDAPI.clQDVAnalytics.OverheadNamedRange) = Nothing
    Private _ColumnsForWhichAreReportOnly As New List(Of String)
    Private AvailableFieldsInMinutes As Dictionary(Of String, ColumnInfo) = Nothing
    ''' <summary>
    ''' Set once ComputeTasksForReports has run, so it isn't repeated on later builds.
    ''' </summary>
    Private _ReportOnlyFieldsWereComputed As Boolean = False
    Private _SelectedVersion As Integer = 0
    ''' <summary>
    ''' Lowercased tree keys of sum fields, used to set IsASumField on the wanted columns.
    ''' </summary>
    Private ListOfSumFieldsWBS As New List(Of String)
    Private ListOfSumFieldsMinutes As New List(Of String)
    ' the following is set with regard to the repetition calculations (analyzing an option)
    Private _InternalQuantityOfTheBranch As Double = 1
    ''' <summary>
    ''' Passed to PopulateWBS and read after it. When True, options start as Take instead of Ignore.
    ''' </summary>
    Private _MainBranchIsAnOption As Boolean = False
    ''' <summary>
    ''' API object passed to frmReports.
    ''' </summary>
    Private _MyAPI As QDAPI.Common

#End Region

End Class
