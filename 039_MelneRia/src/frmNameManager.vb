' Lists, filters and edits the defined names of the workbook shown in a SpreadsheetGear view. The
' names appear in a grid sheet loaded from a layout workbook, and the user can create, edit, add
' and delete them. Each name is classified by matching its text after any sheet qualifier against
' shared prefix lists; that classification drives the filter combo, the enabled buttons and the
' shared IsValidName check. The constructor opens the grid workbook first; Load then collects
' insertable values, fills the filter combo and calls LoadGrid, which calls GetFilterType to read
' the filter and refresh the buttons. Grid selection changes re-evaluate the buttons and move the
' main view to the selected name's range.
Imports QDAPI

Partial Public Class frmNameManager
    ''' <summary>
    ''' Member values 0 to 4 are used directly as grid column indexes; column 0 (Header) is hidden
    ''' in Load.
    ''' </summary>
    Private Enum Cols
        Header
        Name
        RefersTo
        Scope
        Comment
    End Enum
    Public Enum namefilters
        InputFields
        OutputFields
        LinkedToControl
        ProtectedNames
        GlobalVarsIn
        OverheadIn
        GlobalvarsOut
        MinutesIn
        MinutesOut
        UserDefined
        ProjectIn
        ProjectOut
        System
        All
        PredefinedForSet
    End Enum
    ''' <summary>
    ''' Shared by every instance and filled once by PopulateSharedLists: names maps each filter to
    ''' its localized combo text, and prefixes maps filters to the name prefixes that identify them.
    ''' </summary>
    Private Shared names As New Generic.Dictionary(Of namefilters, String)
    Private Shared prefixes As New Generic.Dictionary(Of namefilters, Generic.List(Of String))
    Private MyAPI As QDAPI.Common
    Private wbview As SpreadsheetGear.Windows.Forms.WorkbookView
    Private wbook As SpreadsheetGear.IWorkbook
    ''' <summary>
    ''' Set only when the main workbook is named "Report" and the set holds at least three
    ''' workbooks; deletions are then mirrored into this workbook.
    ''' </summary>
    Private wbookTemplate As SpreadsheetGear.IWorkbook
    Private Filters() As namefilters
    ''' <summary>
    ''' Holds the filter last read by LoadGrid; All until then, and btnNew_Click may switch it to
    ''' UserDefined.
    ''' </summary>
    Private filter As namefilters = namefilters.All
    ''' <summary>
    ''' A name whose prefix belongs to a filter in AllowedDelete can be deleted. A name in
    ''' AllowedDeletionOfGlobalVars is deletable only when AllowDeletionOfGlobalVarsIn is set.
    ''' AllowedEdit governs editing the same way.
    ''' </summary>
    Public Shared ReadOnly AllowedNew() As namefilters = {namefilters.UserDefined}
    Public Shared ReadOnly AllowedDelete() As namefilters = {namefilters.GlobalvarsOut, namefilters.ProjectOut,
                                                             namefilters.OutputFields, namefilters.UserDefined,
                                                             namefilters.PredefinedForSet, namefilters.LinkedToControl}
    Public Shared ReadOnly AllowedDeletionOfGlobalVars() As namefilters = {namefilters.GlobalVarsIn, namefilters.ProjectIn,
                                                                           namefilters.System}
    Public Shared ReadOnly AllowedEdit() As namefilters = {namefilters.GlobalvarsOut, namefilters.ProjectOut,
                                                           namefilters.UserDefined, namefilters.InputFields, namefilters.OutputFields,
                                                           namefilters.LinkedToControl, namefilters.PredefinedForSet}
    Private grid As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' When True, Delete is enabled for any non-header selection regardless of name prefixes.
    ''' </summary>
    Private AlwaysAllowDeletion As Boolean = False
    Private AllowDeletionOfGlobalVarsIn As Boolean = False
    Private GlobalVars As Generic.Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo)
    ''' <summary>
    ''' Variable values offered to frmAddName, keyed by variable name; filled in Load and empty
    ''' otherwise.
    ''' </summary>
    Private Values As New Generic.Dictionary(Of String, Object)
    Private Settings As QDAPI.QDVSettingsMain

    ''' <summary>
    ''' Returns a new dictionary, so callers adding or removing keys leave the shared one untouched;
    ''' the prefix lists inside are the same list objects.
    ''' </summary>
    Shared ReadOnly Property GetPrefixes() As Generic.Dictionary(Of namefilters, Generic.List(Of String))
        Get
            PopulateSharedLists()
            Return New Generic.Dictionary(Of namefilters, Generic.List(Of String))(prefixes)
        End Get
    End Property

    ''' <summary>
    ''' Set to True after a name is created, edited or deleted so the caller can check ChangesDone
    ''' once the form closes.
    ''' </summary>
    Private _ChangesDone As Boolean = False
    ReadOnly Property ChangesDone() As Boolean
        Get
            Return _ChangesDone
        End Get
    End Property

    ''' <summary>
    ''' InitializeComponent must precede the gridView calls, and the layout workbook must be open
    ''' before Localize, because Localize writes header texts into grid.
    ''' </summary>
    Sub New(ByVal myAPI As QDAPI.Common, ByVal wbview As SpreadsheetGear.Windows.Forms.WorkbookView,
            ByVal Filters() As namefilters, ByVal AlwaysAllowDeletion As Boolean,
            ByVal AllowDeletionOfGlobalVarsIn As Boolean, Optional ByVal globalVars As Generic.Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = Nothing)
        Me.MyAPI = myAPI
        Me.wbview = wbview
        wbook = wbview.ActiveWorkbook
        If wbook.Name = "Report" Then
            If wbview.ActiveWorkbookSet.Workbooks.Count >= 3 Then
                wbookTemplate = wbview.ActiveWorkbookSet.Workbooks(2)
            End If
        End If
        Me.Filters = Filters
        Me.AlwaysAllowDeletion = AlwaysAllowDeletion
        Me.AllowDeletionOfGlobalVarsIn = AllowDeletionOfGlobalVarsIn
        Me.GlobalVars = globalVars
        Call Me.InitializeComponent()
        gridView.BackgroundCalculation = False
        ' Replaces whatever the grid view holds with the layout workbook from the startup folder;
        ' its active sheet becomes grid.
        gridView.ActiveWorkbookSet.Workbooks.Close()
        gridView.ActiveWorkbookSet.Workbooks.Open(LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\frmNameManager.xlsx")
        grid = gridView.ActiveWorksheet
        Call Localize()
        Settings = CType(myAPI.QDVModuleSettings, QDAPI.QDVSettingsMain)
        ' A stored size of -1 means no size was saved, so the designer size is kept; the size is
        ' saved back in FormClosed.
        Me.Width = If(Me.Settings.NameManagerWidth <> -1,
                      Me.Settings.NameManagerWidth,
                      Me.Width)
        Me.Height = If(Me.Settings.NameManagerHeight <> -1,
                       Me.Settings.NameManagerHeight,
                       Me.Height)
        Bounds = LorsaTro.Common.CommonUtility.ConstrainToScreen(Bounds)
    End Sub

    Private Sub frmNameManager_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Settings.NameManagerWidth = Width
        Settings.NameManagerHeight = Height
    End Sub

    Private Sub frmNameManager_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        gridView.BackgroundCalculation = False
        ' Hides the Header column and gives the RefersTo column (index 2) the "@" text format, so
        ' the refers-to strings stay plain text.
        grid.Cells(0, 0).EntireColumn.Hidden = True
        grid.Cells(0, 2).EntireColumn.NumberFormat = "@"
        If GlobalVars IsNot Nothing Then
            Dim key As String
            ' Keys are checked case-insensitively against the three excluded SYS_ names, but
            ' case-sensitively against the prefixes. A key is kept only when its prefix's filter
            ' is enabled: GLV_ needs GlobalVarsIn, PMP_ or MGT_ needs ProjectIn, and SYS_ needs
            ' System.
            For Each key In GlobalVars.Keys
                If key.ToUpper = "SYS_LANG_REPORT" OrElse
                   key.ToUpper = "SYS_REPORT_PATH" OrElse
                   key.ToUpper = "SYS_REPORT_NAME" Then Continue For
                If Not (key.StartsWith("GLV_") And Filters.Contains(namefilters.GlobalVarsIn)) AndAlso
                   Not ((key.StartsWith("PMP_") OrElse key.StartsWith("MGT_")) And Filters.Contains(namefilters.ProjectIn)) AndAlso
                   Not (key.StartsWith("SYS_") And Filters.Contains(namefilters.System)) Then Continue For
                Dim Add As Boolean = True
                Dim vkey As String
                ' Skips the key if any value already collected has a name starting with it.
                For Each vkey In Values.Keys
                    If vkey.StartsWith(key) Then
                        Add = False
                        Exit For
                    End If
                Next
                If Add Then Values.Add(key, GlobalVars(key).Value)
            Next
        ElseIf Filters IsNot Nothing AndAlso Filters.Contains(namefilters.System) Then
            ' Without a global-variable dictionary, the System filter contributes only the UI
            ' language code and the Windows user name.
            If Not Values.ContainsKey("SYS_Lang_UI") Then Values.Add("SYS_Lang_UI", MyAPI.CommonSettings.UserInterfaceLanguageCode)
            If Not Values.ContainsKey("SYS_UserName") Then Values.Add("SYS_UserName", Environment.UserName)
        End If
        ' Add is only useful when there is at least one value to insert.
        If Values.Count > 0 Then btnAdd.Enabled = True Else btnAdd.Enabled = False
        PopulateNameFilter()
        LoadGrid()
    End Sub
    Private Sub Localize()
        grid.Cells(0, Cols.Name).Value = My.Resources.Name_Name
        grid.Cells(0, Cols.RefersTo).Value = My.Resources.Name_RefersTo
        grid.Cells(0, Cols.Comment).Value = My.Resources.Name_Comment
    End Sub
    ''' <summary>
    ''' Empty arguments are dropped, so ProjectIn and ProjectOut get two prefixes each and every
    ''' other list has one.
    ''' </summary>
    Private Shared Function CreateList(ByVal val1 As String, Optional ByVal val2 As String = "", Optional ByVal val3 As String = "") As Generic.List(Of String)
        Dim result As New Generic.List(Of String)
        If val1 <> "" Then result.Add(val1)
        If val2 <> "" Then result.Add(val2)
        If val3 <> "" Then result.Add(val3)
        Return result
    End Function
    Private Shared Sub PopulateSharedLists()
        ' The non-empty names dictionary marks both dictionaries as filled, so later calls add
        ' nothing and cause no duplicate-key errors.
        If names.Count = 0 Then
            names.Add(namefilters.All, My.Resources.Resources.FiltersAll)
            names.Add(namefilters.GlobalVarsIn, My.Resources.FiltersGlobalVariablesIn)
            names.Add(namefilters.OverheadIn, My.Resources.FiltersInputFromOverhead)
            names.Add(namefilters.GlobalvarsOut, My.Resources.FiltersGlobalVariablesOut)
            names.Add(namefilters.InputFields, My.Resources.FiltersInputFields)
            names.Add(namefilters.OutputFields, My.Resources.FiltersOutputFields)
            names.Add(namefilters.LinkedToControl, My.Resources.FiltersLinkedToControl)
            names.Add(namefilters.MinutesIn, My.Resources.FiltersInputFromRow)
            names.Add(namefilters.MinutesOut, My.Resources.FiltersOutputToRow)
            names.Add(namefilters.ProtectedNames, My.Resources.FiltersProtectedNames)
            names.Add(namefilters.UserDefined, My.Resources.FiltersUserDefined)
            names.Add(namefilters.ProjectIn, My.Resources.FiltersInputFromPM)
            names.Add(namefilters.ProjectOut, My.Resources.FiltersOutputToPM)
            names.Add(namefilters.System, My.Resources.FiltersSystemFields)
            names.Add(namefilters.PredefinedForSet, My.Resources.FiltersPredefinedForSet)

            ' GetNameType and IsValidName return the first filter whose prefix matches,
            ' case-insensitively. No prefix here begins with another (for example "GLVOUT_" does
            ' not start with "GLV_"), so the order of entries does not change the result.
            prefixes.Add(namefilters.GlobalVarsIn, CreateList("GLV_", "", ""))
            prefixes.Add(namefilters.OverheadIn, CreateList("OVH_", "", ""))
            prefixes.Add(namefilters.GlobalvarsOut, CreateList("GLVOUT_", "", ""))
            prefixes.Add(namefilters.InputFields, CreateList("QDV_Input_", "", ""))
            prefixes.Add(namefilters.OutputFields, CreateList("QDV_Output_", "", ""))
            prefixes.Add(namefilters.LinkedToControl, CreateList("QDV_Control_", "", ""))
            prefixes.Add(namefilters.MinutesIn, CreateList("IN_", "", ""))
            prefixes.Add(namefilters.MinutesOut, CreateList("RET_", "", ""))
            prefixes.Add(namefilters.ProtectedNames, CreateList("QDV_System_", "", ""))
            prefixes.Add(namefilters.ProjectIn, CreateList("PMP_", "MGT_", ""))
            prefixes.Add(namefilters.ProjectOut, CreateList("PMPOUT_", "MGTOUT_", ""))
            prefixes.Add(namefilters.System, CreateList("SYS_", "", ""))
            prefixes.Add(namefilters.PredefinedForSet, CreateList("Parent_", "", ""))
        End If
    End Sub
    ''' <summary>
    ''' Offers only the filters passed to the constructor, sorted by their localized text;
    ''' GetFilterType maps the chosen text back to a filter.
    ''' </summary>
    Private Sub PopulateNameFilter()

        PopulateSharedLists()
        Dim lilst As New Generic.List(Of String)
        If Filters IsNot Nothing Then
            For Each f As namefilters In Filters
                lilst.Add(names(f))
            Next
            lilst.Sort()
            If lilst.Count > 0 Then cmbFilter.Items.AddRange(lilst.ToArray)
        End If
    End Sub
    Private Sub AdaptDisplayReference()
        gridView.DisplayReference = gridView.ActiveWorksheet.UsedRange.Address
    End Sub
    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click, NewVariableToolStripMenuItem.Click
        Dim defname As SpreadsheetGear.IName
        ' With All selected, a new name defaults to the only creatable filter. The first prefix of
        ' that filter pre-fills the dialog, e.g. GlobalVarsIn gives "GLV_", while UserDefined has
        ' no prefix entry and gives "".
        If filter = namefilters.All And AllowedNew.Count = 1 Then filter = AllowedNew(0)
        Dim frm As New frmNewName("", wbook, prefixes, If(prefixes.ContainsKey(filter), prefixes(filter)(0), ""))
        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            _ChangesDone = True
            defname = frm.DefName
            frm.Dispose()
            ' Reloading with the returned name reselects its row, which also refreshes the
            ' buttons.
            LoadGrid(defname)
        Else
            frm.Dispose()
        End If
    End Sub
    Private Sub btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click, EditVariableToolStripMenuItem.Click
        Dim defname As SpreadsheetGear.IName
        ' Opens the dialog on the name in the active row, with no prefix suggestion.
        Dim frm As New frmNewName(grid.Cells(gridView.ActiveCell.Row, Cols.Name).Text, wbook, prefixes, "")
        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            _ChangesDone = True
            defname = frm.DefName
            frm.Dispose()
            LoadGrid(defname)
        Else
            frm.Dispose()
        End If
    End Sub
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click, DeleteVariableToolStripMenuItem.Click
        Dim rrow As Collections.Generic.List(Of Integer)
        rrow = New Collections.Generic.List(Of Integer)
        Dim rng As SpreadsheetGear.IRange
        For Each rng In gridView.RangeSelection.Areas
            ' Every row of every selected area is processed. Only rows whose name was found and
            ' deleted in the main workbook are removed from the grid; the template copy is deleted
            ' independently.
            For row As Integer = rng.Row To rng.Row + rng.RowCount - 1
                Dim refersTo As String
                refersTo = grid.Cells(row, Cols.Name).Text
                Dim defname As SpreadsheetGear.IName = wbook.Names(refersTo)
                If defname IsNot Nothing Then
                    _ChangesDone = True
                    defname.Delete()
                    rrow.Add(row)
                End If
                If wbookTemplate IsNot Nothing Then
                    defname = wbookTemplate.Names(refersTo)
                    If defname IsNot Nothing Then
                        defname.Delete()
                    End If
                End If
            Next
        Next
        ' Rows are removed from the bottom up so earlier deletions do not shift the indexes still
        ' to be removed; e.g. rows 2 and 5 are deleted as 5 then 2.
        rrow.Sort()
        For I As Integer = rrow.Count - 1 To 0 Step -1
            Dim ro As Integer = rrow(I)
            gridView.ActiveWorksheet.Cells(ro, 0).EntireRow.Delete()
        Next
    End Sub
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click, AddVariableToolStripMenuItem.Click
        ' frmAddName receives the main workbook and the collected values; the grid is reloaded
        ' only on OK.
        Dim frm As New frmAddName(wbook, Values)
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then LoadGrid()
        frm.Dispose()
    End Sub
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
    Private Sub cmbFilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFilter.SelectedIndexChanged
        LoadGrid()
    End Sub
    Private Sub LoadGrid(Optional ByVal DefName As SpreadsheetGear.IName = Nothing)
        ' GetFilterType also updates the button states. All data rows below the header are cleared
        ' before rewriting, so a shorter list leaves no stale rows.
        filter = GetFilterType()
        If grid.UsedRange.RowCount > 1 Then
            grid.Cells(1, 0, grid.UsedRange.RowCount - 1, 0).EntireRow.ClearContents()
        End If
        Dim r As Integer = 1
        For Each name As SpreadsheetGear.IName In wbook.Names
            ' Print areas and titles, boqxls_ names and, in the BoQ and Reports views, vatrate are
            ' never listed. These checks are case-insensitive.
            If name.Name.ToLower.EndsWith("print_area") Or
               name.Name.ToLower.EndsWith("print_titles") Then Continue For
            If name.Name.ToLower.StartsWith("boqxls_") Then Continue For
            If name.Name.ToLower = "vatrate" And (wbview.Name = "wbViewBoQ" Or wbview.Name.StartsWith("wbViewReports")) Then Continue For
            If filter = namefilters.All OrElse GetNameType(name) = filter Then
                Dim nm$ = name.Name
                If nm.StartsWith("'") Then nm = "'" & nm
                grid.Cells(r, Cols.Name).Value = nm
                grid.Cells(r, Cols.RefersTo).Value = name.RefersTo
                grid.Cells(r, Cols.Comment).Value = name.Comment
                ' The reference comparison reselects the row of the name just created or edited;
                ' selecting it fires the selection handler.
                If name Is DefName Then gridView.RangeSelection = grid.Cells(r, 0)
                r += 1
            End If
        Next
        ' With no name to reselect, the header cell is selected, and the selection handler turns
        ' that into the whole header row.
        If DefName Is Nothing Then gridView.RangeSelection = grid.Cells(0, 0)
    End Sub
    ''' <summary>
    ''' Classifies a name by its part after the first "!" so sheet-scoped names match too; e.g.
    ''' "Sheet1!pmp_cost" becomes "PMP_COST" and returns ProjectIn.
    ''' </summary>
    Private Function GetNameType(ByVal DefName As SpreadsheetGear.IName) As namefilters
        Dim RefersTo$ = DefName.Name
        If RefersTo.Contains("!") Then RefersTo = RefersTo.Substring(RefersTo.IndexOf("!") + 1)
        For Each key In prefixes.Keys
            For Each instance In prefixes(key)
                If RefersTo.ToUpper.StartsWith(instance.ToUpper) Then
                    Return key
                End If
            Next
        Next
        ' A name with no known prefix counts as UserDefined, except exact print_area or
        ' print_titles.
        If RefersTo.ToLower = "print_area" Or RefersTo.ToLower = "print_titles" Then
            Return namefilters.ProtectedNames
        Else
            Return namefilters.UserDefined
        End If
    End Function
    Private Function GetFilterType() As namefilters
        ' With no filters configured, every button is enabled and all names are shown.
        If cmbFilter.Items.Count = 0 Then
            btnNew.Enabled = True
            btnDelete.Enabled = True
            btnEdit.Enabled = True
            Return namefilters.All
        End If
        ' Selecting the first item raises SelectedIndexChanged, which runs LoadGrid again before
        ' this call goes on.
        If cmbFilter.SelectedItem = Nothing Then cmbFilter.SelectedItem = cmbFilter.Items(0)
        Dim selectedvalue As String
        selectedvalue = cmbFilter.SelectedItem
        ' Finds the filter by its display text. If nothing matches, the implicit return value
        ' stays at the enum default, InputFields. New is enabled for UserDefined, or for All while
        ' exactly one filter allows creation.
        For Each name As namefilters In names.Keys
            If names(name) = selectedvalue Then
                btnNew.Enabled = AllowedNew.Contains(name) Or
                                 name = namefilters.All And AllowedNew.Count = 1
                GetFilterType = name
                Exit For
            End If
        Next

        ' Row 0 is the header, so there is nothing to edit or delete.
        If gridView.ActiveCell.Row = 0 Then
            btnDelete.Enabled = False
            btnEdit.Enabled = False
        Else
            Dim allowdeletion As Boolean = True
            Dim allowedit As Boolean = True
            ' Editing needs a single row in a single area. Every selected row that carries a known
            ' prefix can then withdraw edit or delete rights; unprefixed names change neither
            ' flag.
            If gridView.RangeSelection.AreaCount > 1 Or gridView.RangeSelection.RowCount > 1 Then allowedit = False
            Dim rng As SpreadsheetGear.IRange
            For Each rng In gridView.RangeSelection.Areas
                For row As Integer = rng.Row To rng.Row + rng.RowCount - 1
                    Dim RefersTo As String = grid.Cells(row, Cols.Name).Text
                    If RefersTo.Contains("!") Then RefersTo = RefersTo.Substring(RefersTo.IndexOf("!") + 1)
                    For Each key In prefixes.Keys
                        For Each instance In prefixes(key)
                            If RefersTo.ToUpper.StartsWith(instance.ToUpper) Then
                                If Not AllowedEdit.Contains(key) Then
                                    allowedit = False
                                End If
                                ' Deletion stays allowed for the filters in AllowedDelete, or for
                                ' those in AllowedDeletionOfGlobalVars when the constructor flag
                                ' permits them.
                                If Not AllowedDelete.Contains(key) And
                                   Not (AllowDeletionOfGlobalVarsIn And AllowedDeletionOfGlobalVars.Contains(key)) Then
                                    allowdeletion = False
                                End If
                            End If
                        Next
                    Next
                Next
            Next
            btnDelete.Enabled = allowdeletion Or AlwaysAllowDeletion
            btnEdit.Enabled = allowedit
        End If
    End Function
    ''' <summary>
    ''' Shared check of whether a name belongs to one of the given filters. The first matching
    ''' prefix decides; a name with no prefix is valid only when UserDefined is listed. For example,
    ''' "Sheet1!SYS_x" with {System} returns True.
    ''' </summary>
    Public Shared Function IsValidName(ByVal Name As String, ByVal Filters() As namefilters) As Boolean
        PopulateSharedLists()
        If Name.Contains("!") Then Name = Name.Substring(Name.IndexOf("!") + 1)
        For Each key In prefixes.Keys
            For Each instance In prefixes(key)
                If Name.ToUpper.StartsWith(instance.ToUpper) Then
                    Return Filters.Contains(key)
                End If
            Next
        Next
        Return Filters.Contains(namefilters.UserDefined)
    End Function
    Private Sub wbView_RangeSelectionChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles gridView.RangeSelectionChanged
        ' The static flag persists across calls and blocks re-entry, because SetSelection below
        ' raises this event again.
        Static blnBusyProcessing As Boolean = False
        If blnBusyProcessing Or grid Is Nothing Then Exit Sub

        GetFilterType()

        ' A click in the header row selects the whole header row, with the active cell in column
        ' 0.
        If gridView.RangeSelection.Row = 0 Then
            blnBusyProcessing = True
            gridView.ActiveWorksheet.WindowInfo.SetSelection(gridView.RangeSelection.EntireRow, gridView.RangeSelection.EntireRow.Cells(0, 0), 0)
            blnBusyProcessing = False
            Exit Sub
        End If

        blnBusyProcessing = True
        ' For a single selected cell, the main view switches to the sheet of the name's range and
        ' selects that range, but only when the sheet is visible and the name refers to a range.
        If gridView.RangeSelection.CellCount = 1 Then
            Dim RefersTo$ = grid.Cells(gridView.RangeSelection.Row, Cols.Name).Text
            Dim defname As SpreadsheetGear.IName = wbook.Names(RefersTo)
            If defname IsNot Nothing AndAlso defname.RefersToRange IsNot Nothing Then
                Dim wks As SpreadsheetGear.IWorksheet = defname.RefersToRange.Worksheet
                If wks.Visible = SpreadsheetGear.SheetVisibility.Visible Then
                    wbview.ActiveSheet = wks
                    defname.RefersToRange.Select()
                End If
            End If
        End If
        ' The selection always widens to whole rows so a name is picked as a row.
        gridView.ActiveWorksheet.WindowInfo.SetSelection(gridView.RangeSelection.EntireRow, gridView.RangeSelection.EntireRow.Cells(0, 0), 0)
        blnBusyProcessing = False

    End Sub

    Private Sub frmNameManager_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If grid Is Nothing Then Exit Sub
        Dim W As Double = gridView.Width
        ' Scales the pixel width down to column-width units with a divisor that shrinks slowly as
        ' the view widens. At 800 px, alfa is 0.303 and W about 100, so each column gets 33. At
        ' 2000 px, W is about 263.2 and each third is 86.86.
        Dim alfa As Double = Math.Log10(W) - 2.6
        alfa = If(alfa < 0, 0, alfa)
        W = (gridView.Width / (8.3 - alfa))
        Dim nameExcess, refersToExcess As Double
        Dim thirdWidth As Double = W * 0.33
        grid.Cells(1, Cols.Name).ColumnWidth = thirdWidth
        ' Name is capped at 50 and RefersTo at 40, and the excess goes to Comment. At 2000 px,
        ' Comment gets 86.86 + 36.86 + 46.86, about 170.6.
        If thirdWidth > 50 Then
            grid.Cells(1, Cols.Name).ColumnWidth = 50
            nameExcess = thirdWidth - 50
        End If
        thirdWidth = W * 0.33
        grid.Cells(1, Cols.RefersTo).ColumnWidth = W * 0.33
        If thirdWidth > 40 Then
            grid.Cells(1, Cols.RefersTo).ColumnWidth = 40
            refersToExcess = thirdWidth - 40
        End If
        grid.Cells(1, Cols.Comment).ColumnWidth = W * 0.33 + nameExcess + refersToExcess
    End Sub

    Private Sub btn_EnabledChanged(sender As Object, e As EventArgs) Handles btnAdd.EnabledChanged, btnDelete.EnabledChanged, btnEdit.EnabledChanged, btnNew.EnabledChanged
        ' Keeps the context-menu items enabled exactly when their matching buttons are.
        AddVariableToolStripMenuItem.Enabled = btnAdd.Enabled
        DeleteVariableToolStripMenuItem.Enabled = btnDelete.Enabled
        EditVariableToolStripMenuItem.Enabled = btnEdit.Enabled
        NewVariableToolStripMenuItem.Enabled = btnNew.Enabled
    End Sub

    Private Sub btnInfo_MouseHover(sender As Object, e As EventArgs) Handles btnInfo.MouseHover
        Dim locat As New System.Drawing.Point
        ' Places the hint label just above and to the left of the info button, leaving a 3-pixel
        ' gap.
        locat.X = btnInfo.Location.X - lblText.Width - 3
        locat.Y = btnInfo.Location.Y - lblText.Height
        lblText.Location = locat
        lblText.Visible = True
    End Sub
    Private Sub btnInfo_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo.MouseLeave
        lblText.Visible = False
    End Sub

    Private Sub frmNameManager_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        clHelp.GetHelp(Me, "Global_Variables", "")
        ' Marking the event handled stops the default help handling after the Global_Variables
        ' topic is shown.
        hlpevent.Handled = True
    End Sub
End Class
