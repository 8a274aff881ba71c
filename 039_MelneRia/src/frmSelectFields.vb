' A dialog that lets the user pick one field from a list and binds the active cell, or a block
' starting there, of the embedded workbook in wbView to that field through a workbook name. The
' constructor stores the context and loads column-definition maps. frmSelectFields_Load then fills
' ListBox1 for the chosen EKindOfField, drops fields that already carry the opposite binding, and
' preloads current values into Fields or FieldsMinutes. OK or a double-click runs CreateTheName,
' which builds a prefixed name (IN_, RET_, OVH_ or the plain global variable name) and hands it to
' CreateNameInWorksheet. That method moves the name, deletes overlapping input names, recolors the
' affected cells through AdaptColorOfCells and writes the current value.
Imports System.Data.SQLite
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports QDAPI
Imports Ixdaza.CommonApi
Imports LorsaTro.Common
Imports SpreadsheetGear.Drawing
Public Class frmSelectFields

    ''' <summary>
    ''' Used for estimate rows and for the WBS sheet. When ForWBS is True, or estimate is Nothing,
    ''' no column maps are loaded, so VarCols stays Nothing and Load takes the WBS path instead. The
    ''' fields are set before InitializeComponent because Load reads them.
    ''' </summary>
    Public Sub New(estimate As QDAPI.Estimate, wbView As MyWorkbookView, KindOfField As EKindOfField, RowID As Long, TaskIndex As String, LineNumber As Integer, ForWBS As Boolean, BranchRow As Integer, TotalRow As Integer)
        Me.estimate = estimate
        Me.wbView = wbView
        Me.RowID = RowID
        Me.TaskIndex = TaskIndex
        Me.LineNumber = LineNumber
        Me.ForWBS = ForWBS
        Me.BranchRow = BranchRow
        Me.TotalRow = TotalRow
        Me.KindOfField = KindOfField
        If estimate IsNot Nothing Then
            If Not ForWBS Then
                ' In this constructor VarColsEstimate stays Nothing, so every later loop over that
                ' secondary map is skipped.
                VarCols = estimate.GetColumnDefinitionMap(Estimate.View.Undefined, False, "")
                DependsOnCalcSelling = estimate.GetFieldsDependingOnCalcSellingPrices()
                DependsOnCalcCosts = estimate.GetFieldsDependingOnCalcCosts()
            End If
        End If
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Article-database variant: VarCols comes from the article database, and the active estimate's
    ''' map, if an estimate is open, serves as a secondary source in VarColsEstimate. Load fills
    ''' Fields through GetArticleInfo for RowID.
    ''' </summary>
    Public Sub New(articleDatabase As ArticleDatabase, activeEstimate As Estimate, wbView As MyWorkbookView, KindOfField As EKindOfField, RowID As Long)
        Me.articleDatabase = articleDatabase
        estimate = activeEstimate
        Me.wbView = wbView
        Me.RowID = RowID
        Me.KindOfField = KindOfField
        VarCols = articleDatabase.GetColumnDefinitionMap()
        If estimate IsNot Nothing Then
            VarColsEstimate = estimate.GetColumnDefinitionMap(Estimate.View.Undefined, False, "")
            DependsOnCalcSelling = estimate.GetFieldsDependingOnCalcSellingPrices()
            DependsOnCalcCosts = estimate.GetFieldsDependingOnCalcCosts()
        End If
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Group-database variant of the article constructor. Fields are later filled through
    ''' GetGroupInfo for RowID.
    ''' </summary>
    Public Sub New(groupDatabase As GroupDatabase, activeEstimate As Estimate, wbView As MyWorkbookView, KindOfField As EKindOfField, RowID As Long)
        Me.GroupDatabase = groupDatabase
        estimate = activeEstimate
        Me.wbView = wbView
        Me.RowID = RowID
        Me.KindOfField = KindOfField
        VarCols = groupDatabase.GetColumnDefinitionMap(False)
        If estimate IsNot Nothing Then
            VarColsEstimate = estimate.GetColumnDefinitionMap(Estimate.View.Undefined, False, "")
            DependsOnCalcSelling = estimate.GetFieldsDependingOnCalcSellingPrices()
            DependsOnCalcCosts = estimate.GetFieldsDependingOnCalcCosts()
        End If
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Chooses both the list source and the name prefix built in CreateTheName. InputFromRow gives
    ''' IN_, OutputToRow gives RET_, InputFromOverhead gives OVH_, and InputFromGlobals uses the
    ''' variable name unchanged.
    ''' </summary>
    Public Enum EKindOfField
        InputFromRow
        InputFromGlobals
        InputFromOverhead
        OutputToRow
    End Enum

    Private estimate As Estimate
    Private articleDatabase As ArticleDatabase
    Private GroupDatabase As GroupDatabase
    Private KindOfField As EKindOfField
    Private wbView As MyWorkbookView
    Private RowID As Long
    Private TaskIndex As String
    Private LineNumber As Integer
    Private ForWBS As Boolean = False
    Private BranchRow As Integer = 0
    Private TotalRow As Integer = 0
    ''' <summary>
    ''' Looked up by the column id taken from a name suffix in Load and CreateNameInWorksheet.
    ''' Entries missing here are read from VarColsEstimate instead.
    ''' </summary>
    Private VarCols As Dictionary(Of String, ColumnDefiner)
    Private VarColsWBS As Dictionary(Of Integer, Common.ColumnsWBS)
    Private VarColsEstimate As Dictionary(Of String, ColumnDefiner)
    ''' <summary>
    ''' Filled only for InputFromGlobals. Its primary key on VarName lets CreateNameInWorksheet
    ''' fetch the chosen variable with Rows.Find.
    ''' </summary>
    Private GlobalVars As DataTable = New DataTable
    ''' <summary>
    ''' Current values keyed by column id. A key that is missing, or still Nothing, makes
    ''' CreateNameInWorksheet write N/A instead of a value.
    ''' </summary>
    Private Fields As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
    ''' <summary>
    ''' Task-level values, used when LineNumber is 0: column id maps to per-line values, and these
    ''' are matched against the "WorkbookID" entry of the same structure.
    ''' </summary>
    Private FieldsMinutes As Dictionary(Of String, Dictionary(Of Integer, Object)) = New Dictionary(Of String, Dictionary(Of Integer, Object))
    ''' <summary>
    ''' Maps the text shown in ListBox1 to a column id, or to a WBS column index. SortedList.Add
    ''' throws on a duplicate key, hence the ContainsKey checks before every Add.
    ''' </summary>
    Private ListByName As SortedList(Of String, String) = New SortedList(Of String, String)
    Private DependsOnCalcSelling As SortedList = New SortedList()
    Private DependsOnCalcCosts As SortedList = New SortedList()
    Private BreakdownFields As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

    Private Sub frmSelectFields_Load(sender As Object, e As EventArgs) Handles Me.Load

        Localize()

        ' The workbook-id picker stays hidden unless LoadWorkbookIds finds a task-level context.
        ' CreateTheName uses its visibility to decide whether an id is required.
        lblID.Visible = False
        cmbID.Visible = False

        Dim VerfügbareDaten As New List(Of String)
        Select Case KindOfField
            Case EKindOfField.InputFromGlobals
                If estimate IsNot Nothing Then
                    ' Only variables of the estimate's current progress statement are loaded. The
                    ' ORDER BY has no lasting effect, because the list is sorted again before
                    ' display.
                    Using scmd As SQLiteCommand = New SQLiteCommand("Select * from GlobalVars Where ProgressStatementItBelongs = @ProgressStatement ORDER BY VarName", estimate.EstimateConnection)
                        scmd.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                        Using sda = New SQLiteDataAdapter(scmd)
                            sda.Fill(GlobalVars)
                        End Using
                    End Using
                    ' Setting the key requires VarName to be unique among the loaded rows;
                    ' DataTable rejects the key otherwise.
                    Dim pk(0) As DataColumn
                    pk(0) = GlobalVars.Columns("VarName")
                    GlobalVars.PrimaryKey = pk
                    For i As Integer = 0 To GlobalVars.Rows.Count - 1
                        Dim VarName As String = GlobalVars.Rows(i)("VarName").ToString()
                        ' These three report-related system variables are never offered, even
                        ' though they stay in GlobalVars.
                        If VarName.ToUpper() = "SYS_LANG_REPORT" OrElse VarName.ToUpper() = "SYS_REPORT_PATH" OrElse VarName.ToUpper() = "SYS_REPORT_NAME" Then
                        Else
                            VerfügbareDaten.Add(VarName)
                        End If
                    Next
                End If
            Case EKindOfField.InputFromOverhead
                If estimate IsNot Nothing Then
                    Dim OverheadWorkbook As IWorkbook = estimate.GetOverheadWorkbook()
                    ' Only workbook-level names that resolve to a range are listed. A "!" in the
                    ' name marks a sheet-qualified name, which is skipped.
                    For Each name As IName In OverheadWorkbook.Names
                        If name.RefersToRange IsNot Nothing And Not name.Name.Contains("!") Then
                            VerfügbareDaten.Add(name.Name)
                        End If
                    Next
                End If
            Case EKindOfField.InputFromRow
                If ForWBS Then
                    Dim ws As IWorksheet
                    Dim ColEndFixedPart As Integer
                    ' The limit picks which "Condensed" columns are hidden below: 8 for the two
                    ' estimate modes, 16 for every other mode.
                    Select Case estimate.IdiqMode
                        Case Estimate.IdiqModeKind.EstimateNoIDIQ, Estimate.IdiqModeKind.EstimateWithIDIQ
                            ColEndFixedPart = 8
                        Case Else
                            ColEndFixedPart = 16
                    End Select
                    ws = estimate.GetWBSWorkbook().Worksheets(1)
                    ' Columns are scanned from 26 up to the first one whose row-0 cell is empty.
                    ' Row 0 holds the column kind, row 1 the column index, and rows 10 and 11 the
                    ' two heading parts.
                    For Col As Integer = 26 To 255
                        If ws.Cells(0, Col).Text = "" Then Exit For
                        ' MergeArea(0, 0) reads the top-left cell of a merged heading, so every
                        ' column under a merged header gets that header's text.
                        Dim ColHeading = ws.Cells(10, Col).MergeArea(0, 0).Text
                        If ws.Cells(11, Col).Text <> "" Then
                            ColHeading = ColHeading & "/" & ws.Cells(11, Col).Text
                        End If
                        If ColHeading = "" Then Continue For
                        If ws.Cells(0, Col).Text = "Condensed" Then
                            ' Condensed columns whose row-1 index is above the mode limit are left
                            ' out.
                            If ws.Cells(1, Col).Value > ColEndFixedPart Then
                                Continue For
                            End If
                        End If
                        ' The column-letter suffix keeps display keys distinct even when two
                        ' columns share the same heading text, so ListByName.Add cannot collide
                        ' here.
                        ColHeading = ColHeading & " (Col: " & Common.GetColumnAsLetters(Col) & ")"
                        ' The stored value is the row-1 index as an integer string. CreateTheName
                        ' turns it into "IN_<index>", and CreateNameInWorksheet matches that
                        ' suffix against row 1 again.
                        ListByName.Add(ColHeading, CInt(ws.Cells(1, Col).Value).ToString)
                        VerfügbareDaten.Add(ColHeading)
                    Next
                Else
                    For Each v In VarCols.Values
                        ' Offered inputs must be allowed and not reserved for the system, must not
                        ' use the Mixed format, must not be one of the two quantity columns, and
                        ' must have no progress field or level. Columns from the Calculations
                        ' table and those the estimate rejects for embedded input are also
                        ' skipped.
                        If v.Allowed = 1 And Not v.ReservedForSystem And Not v.FieldFormat = Ixdaza.CommonApi.FieldFormat.Mixed And Not v.ColumnId = "QuantityInOptions" And Not v.ColumnId = "QuantityInMinutes" And v.ProgressField = "" And v.ProgressLevel = 0 Then
                            If v.FromWhichTable = FromWhichTableEnum.Calculations Then
                                Continue For
                            End If
                            ' When two definitions share a display name, the first one reached
                            ' wins.
                            If Not ListByName.ContainsKey(v.ShownNameCur("")) Then
                                If estimate IsNot Nothing AndAlso Not estimate.FieldAllowedAsInputForEmbedded(v, 0) Then
                                    Continue For
                                End If
                                ListByName.Add(v.ShownNameCur(""), v.ColumnId)
                                VerfügbareDaten.Add(v.ShownNameCur(""))
                            End If
                        End If
                    Next
                    If VarColsEstimate IsNot Nothing Then
                        For Each v In VarColsEstimate.Values
                            If v.Allowed = 1 And Not v.ReservedForSystem And Not v.FieldFormat = Ixdaza.CommonApi.FieldFormat.Mixed And Not v.ColumnId = "QuantityInOptions" And Not v.ColumnId = "QuantityInMinutes" And v.ProgressField = "" And v.ProgressLevel = 0 Then
                                If v.FromWhichTable = FromWhichTableEnum.Calculations Then
                                    Continue For
                                End If
                                ' The secondary map only adds columns whose id and display name
                                ' are not already present from VarCols.
                                If Not ListByName.ContainsValue(v.ColumnId) Then
                                    If Not ListByName.ContainsKey(v.ShownNameCur("")) Then
                                        If estimate IsNot Nothing AndAlso Not estimate.FieldAllowedAsInputForEmbedded(v, 0) Then
                                            Continue For
                                        End If
                                        ListByName.Add(v.ShownNameCur(""), v.ColumnId)
                                        VerfügbareDaten.Add(v.ShownNameCur(""))
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' Fields the workbook already returns through a RET_ name are removed from the
                    ' input choices, matched by display name. A field therefore cannot be bound as
                    ' both input and output.
                    Dim names As INames = wbView.ActiveWorkbook.Names
                    For Each name As IName In names
                        If name.Name.StartsWith("RET_") Then
                            Dim varname As String = name.Name.Substring("RET_".Length)
                            If VarCols.ContainsKey(varname) OrElse (VarColsEstimate IsNot Nothing AndAlso VarColsEstimate.ContainsKey(varname)) Then
                                Dim v As ColumnDefiner
                                If VarCols.ContainsKey(varname) Then
                                    v = VarCols(varname)
                                Else
                                    v = VarColsEstimate(varname)
                                End If
                                If VerfügbareDaten.Contains(v.ShownNameCur("")) Then
                                    VerfügbareDaten.Remove(v.ShownNameCur(""))
                                End If
                            End If
                        End If
                    Next
                    ' Input from rows may need a workbook id; the picker is filled in a task-level
                    ' context.
                    LoadWorkbookIds()
                End If
            Case EKindOfField.OutputToRow
                For Each v In VarCols.Values
                    ' With LineNumber 0 (task level), fields marked unique are never offered as
                    ' outputs.
                    If LineNumber = 0 AndAlso v.IsUniqueField Then Continue For
                    Select Case v.ColumnId
                        ' QuantityInMinutes is never offered as an output.
                        Case "QuantityInMinutes"
                        Case "TaskInGantt"
                            ' TaskInGantt is offered only when TaskIndex differs from the fixed
                            ' all-Y constant, when there is no estimate, or when the Gantt feature
                            ' works by original task.
                            If TaskIndex <> "YYYYYYYYYYYYYYYYYYYYYYYY" OrElse estimate Is Nothing OrElse estimate.GanttFeature = Estimate.EGantt.GanttByOriginalTask Then
                                If v.AllowEntry = 1 Then
                                    If Not ListByName.ContainsKey(v.ShownNameCur("")) Then
                                        ListByName.Add(v.ShownNameCur(""), v.ColumnId)
                                        VerfügbareDaten.Add(v.ShownNameCur(""))
                                    End If
                                End If
                            End If
                        Case Else
                            If v.AllowEntry = 1 Then
                                Select Case v.HardColumnName
                                    ' The four combined kind-and-name columns are never offered as
                                    ' outputs, whichever map they come from.
                                    Case "KindAndNameMT", "KindAndNameWF", "NameAndKindMT", "NameAndKindWF"
                                    Case Else
                                        If Not ListByName.ContainsKey(v.ShownNameCur("")) Then
                                            ListByName.Add(v.ShownNameCur(""), v.ColumnId)
                                            VerfügbareDaten.Add(v.ShownNameCur(""))
                                        End If
                                End Select
                            End If
                    End Select
                Next
                If VarColsEstimate IsNot Nothing Then
                    For Each v In VarColsEstimate.Values
                        If v.AllowEntry = 1 Then
                            Select Case v.HardColumnName
                                Case "KindAndNameMT", "KindAndNameWF", "NameAndKindMT", "NameAndKindWF"
                                Case Else
                                    If Not ListByName.ContainsValue(v.ColumnId) AndAlso Not ListByName.ContainsKey(v.ShownNameCur("")) Then
                                        ListByName.Add(v.ShownNameCur(""), v.ColumnId)
                                        VerfügbareDaten.Add(v.ShownNameCur(""))
                                    End If
                            End Select
                        End If
                    Next
                End If
                ' Mirror of the input case: fields already bound as IN_ inputs are removed from
                ' the output choices.
                Dim names As INames = wbView.ActiveWorkbook.Names
                For Each name As IName In names
                    If name.Name.StartsWith("IN_") Then
                        Dim varname As String = name.Name.Substring("IN_".Length)
                        If VarCols.ContainsKey(varname) OrElse (VarColsEstimate IsNot Nothing AndAlso VarColsEstimate.ContainsKey(varname)) Then
                            Dim v As ColumnDefiner
                            If VarCols.ContainsKey(varname) Then
                                v = VarCols(varname)
                            Else
                                v = VarColsEstimate(varname)
                            End If
                            If VerfügbareDaten.Contains(v.ShownNameCur("")) Then
                                VerfügbareDaten.Remove(v.ShownNameCur(""))
                            End If
                        End If
                    End If
                Next
                LoadWorkbookIds()
        End Select
        ' Sorted with the default string comparison, so ListBox1 shows the names alphabetically
        ' regardless of source order.
        VerfügbareDaten.Sort()
        ListBox1.Items.AddRange(VerfügbareDaten.ToArray())

        ' Every VarCols key is seeded with Nothing before the info call. Keys the call leaves as
        ' Nothing later make CreateNameInWorksheet write N/A.
        If articleDatabase IsNot Nothing Then
            For Each s In VarCols.Keys
                Fields.Add(s, Nothing)
            Next
            Dim InfoStatus As ArticleDatabase.ArticleInfoStatus = Nothing
            articleDatabase.GetArticleInfo(RowID, Fields, True, "", False, Nothing, InfoStatus)
        ElseIf GroupDatabase IsNot Nothing Then
            For Each s In VarCols.Keys
                Fields.Add(s, Nothing)
            Next
            GroupDatabase.GetGroupInfo(RowID, Fields, False)
        ElseIf Not ForWBS Then
            ' LineNumber 0 means a whole task. Values are fetched per line for every column id in
            ' ListByName; otherwise the single line LineNumber is read into Fields.
            If LineNumber = 0 Then
                FieldsMinutes = New Dictionary(Of String, Dictionary(Of Integer, Object))
                For Each s In ListByName.Values
                    FieldsMinutes.Add(s, Nothing)
                Next
                estimate.GetRowInfo(TaskIndex, -1, -1, FieldsMinutes, False, True, True, False, Estimate.KindAndNames.None, False, 0, False, False, False)
            Else
                estimate.GetRowInfo(TaskIndex, LineNumber, Estimate.GetRowInfoMode.Normal, Fields, False, 0, True, True, Estimate.KindAndNames.None, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs only for a non-empty TaskIndex at task level with an estimate. It lists the distinct
    ''' non-empty WorkbookIDs of the task's lines in the current progress statement and shows the
    ''' picker, which CreateTheName then requires.
    ''' </summary>
    Private Sub LoadWorkbookIds()
        If TaskIndex <> "" AndAlso LineNumber = 0 Then
            If estimate IsNot Nothing Then
                Dim tbl As DataTable = New DataTable()
                Using scmd As SQLiteCommand = New SQLiteCommand("Select distinct WorkbookID from Minutes Where ProgressStatementItBelongs = @ProgressStatement AND TaskIndex = @TaskIndex AND Linenumber > 0 AND WorkbookID <> ''", estimate.EstimateConnection)
                    scmd.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                    scmd.Parameters.AddWithValue("@TaskIndex", TaskIndex)
                    Using sda = New SQLiteDataAdapter(scmd)
                        sda.Fill(tbl)
                    End Using
                End Using
                For Each dr As DataRow In tbl.Rows
                    cmbID.Items.Add(dr(0))
                Next
                cmbID.Visible = True
                lblID.Visible = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Each cell gets a color from the prefixes of every workbook name that covers it. Input
    ''' prefixes give light yellow, RET_ gives light green, both give a mix of the two, and none
    ''' gives transparent. The cost grows with cells times names, because every name is checked for
    ''' every cell.
    ''' </summary>
    Public Shared Sub AdaptColorOfCells(wbview As MyWorkbookView, cells As IRange)
        For Each cell As IRange In cells
            Dim FoundInputVariable = False
            Dim FoundOutputVariable = False
            For Each name As IName In wbview.ActiveWorkbook.Names
                If name.RefersToRange IsNot Nothing Then
                    If name.RefersToRange.Intersect(cell) IsNot Nothing Then
                        If name.Name.StartsWith("IN_") Or name.Name.StartsWith("GLV_") Or name.Name.StartsWith("PMP_") Or name.Name.StartsWith("MGT_") Or name.Name.StartsWith("SYS_") Or name.Name.StartsWith("OVH_") Then
                            FoundInputVariable = True
                        ElseIf name.Name.StartsWith("RET_") Then
                            FoundOutputVariable = True
                        End If
                    End If
                End If
            Next
            If Not FoundInputVariable And Not FoundOutputVariable Then
                cell.Interior.Color = Colors.Transparent
            ElseIf FoundInputVariable And Not FoundOutputVariable Then
                cell.Interior.Color = Colors.LightYellow
            ElseIf Not FoundInputVariable And FoundOutputVariable Then
                cell.Interior.Color = Colors.LightGreen
            Else
                ' Cells that are both input and output get the LightYellow/LightGreen blend from
                ' clColorMixer, converted to a SpreadsheetGear color.
                cell.Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(clColorMixer.MixColors(System.Drawing.Color.LightYellow, System.Drawing.Color.LightGreen))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns False only when VarName fails IsValidName2; every other path returns True or throws,
    ''' and CreateTheName catches the exception. The name is created or redirected before the value
    ''' is written, so the write goes into the new cells.
    ''' </summary>
    Private Function CreateNameInWorksheet(VarName As String, cells As IRange) As Boolean
        If Not CommonUtility.IsValidName2(VarName, True) Then
            Return False
        End If
        Dim names As INames = wbView.ActiveWorkbook.Names
        Dim VariableColumnDefiner As ColumnDefiner = Nothing
        Dim name As IName = Nothing
        Dim InputVariables As New List(Of IName)
        Dim RangeOfInput As IRange = Nothing
        ' A single pass over all names records any existing name equal to VarName and its old
        ' range. For input kinds it also collects every input-prefixed name that overlaps the
        ' target cells.
        For Each n As IName In names
            If n.Name = VarName Then
                If n.RefersToRange IsNot Nothing Then
                    RangeOfInput = n.RefersToRange
                End If
                name = n
            End If
            If KindOfField <> EKindOfField.OutputToRow AndAlso n.RefersToRange IsNot Nothing Then
                If n.RefersToRange.Intersect(cells) IsNot Nothing Then
                    If n.Name.StartsWith("IN_") Or n.Name.StartsWith("GLV_") Or n.Name.StartsWith("PMP_") Or n.Name.StartsWith("MGT_") Or n.Name.StartsWith("SYS_") Or n.Name.StartsWith("OVH_") Then
                        InputVariables.Add(n)
                    End If
                End If
            End If
        Next
        ' Overlapping input names other than VarName are deleted, so the target cells hold one
        ' input binding at most. Deletion happens before recoloring, so the removed name no longer
        ' counts toward the color.
        For Each InVar In InputVariables
            Dim RangeOfName As IRange = Nothing
            If InVar.Name.StartsWith("OVH_") AndAlso InVar.RefersToRange IsNot Nothing Then
                RangeOfName = InVar.RefersToRange
            End If
            If InVar.Name <> VarName Then
                InVar.Delete()
            End If
            If RangeOfName IsNot Nothing Then
                AdaptColorOfCells(wbView, RangeOfName)
                ' An OVH_ range is cleared because its cells were filled with INDEX formulas when
                ' it was created.
                RangeOfName.Value = Nothing
            End If
        Next
        ' A new name is added, or an existing one is pointed at the new cells, which moves the
        ' binding rather than duplicating it.
        If name Is Nothing Then
            name = names.Add(VarName, "=" & cells.Address)
        Else
            name.RefersTo = "=" & cells.Address
        End If
        ' The old range is recolored after the redirect, so its cells lose the binding color; an
        ' old OVH_ range also loses its formulas.
        If RangeOfInput IsNot Nothing Then
            AdaptColorOfCells(wbView, RangeOfInput)
            If VarName.StartsWith("OVH_") Then
                RangeOfInput.Value = Nothing
            End If
        End If
        AdaptColorOfCells(wbView, cells)
        Select Case KindOfField
            Case EKindOfField.InputFromGlobals
                ' Depends on the primary key set in Load. The Type column picks the writer, and
                ' PricVar passes True as WriteNameWithValue's third argument where DoubleVar
                ' passes False.
                Dim GlobalVar As DataRow = GlobalVars.Rows.Find(VarName)
                If GlobalVar IsNot Nothing Then
                    Select Case CType(GlobalVar("Type"), Estimate.EGlobalVarType)
                        Case Estimate.EGlobalVarType.StringVar
                            Common.WriteNameWithString(name, GlobalVar("StringValue"))
                        Case Estimate.EGlobalVarType.DoubleVar
                            Common.WriteNameWithValue(name, GlobalVar("DoubleValue"), False)
                        Case Estimate.EGlobalVarType.PricVar
                            Common.WriteNameWithValue(name, GlobalVar("DoubleValue"), True)
                    End Select
                End If
            Case EKindOfField.InputFromOverhead
                Dim RangeOfName = name.RefersToRange
                If RangeOfName IsNot Nothing Then
                    ' Each cell of the block gets an INDEX into the overhead name, with 1-based
                    ' offsets from the active cell. For example, with the active cell at row 4,
                    ' column 2 and a 2x2 name, cell (5,3) gets INDEX(Overhead!X;2;2), using
                    ' Common.ListSeparator between arguments. The loops use the active cell
                    ' because CreateTheName anchored the block there.
                    For r = wbView.ActiveCell.Row To wbView.ActiveCell.Row + RangeOfName.RowCount - 1
                        For c = wbView.ActiveCell.Column To wbView.ActiveCell.Column + RangeOfName.ColumnCount - 1
                            RangeOfName.Worksheet.Cells(r, c).Formula = "=INDEX(Overhead!" & name.Name.Substring("OVH_".Length) & Common.ListSeparator & (r + 1 - wbView.ActiveCell.Row) & Common.ListSeparator & (c + 1 - wbView.ActiveCell.Column) & ")"
                        Next
                    Next
                End If
            Case EKindOfField.InputFromRow
                If ForWBS Then
                    ' The suffix after IN_ is the WBS column index stored in row 1, located by the
                    ' same column scan as in Load.
                    Dim WBSColumnIndex = VarName.Substring("IN_".Length)
                    Dim ws As IWorksheet = estimate.GetWBSWorkbook().Worksheets(1)
                    For Col As Integer = 26 To 255
                        If ws.Cells(0, Col).Text = "" Then Exit For
                        If CInt(ws.Cells(1, Col).Value).ToString = WBSColumnIndex Then
                            ' When BranchRow and TotalRow are both set and differ, item and
                            ' description columns (row-7 kind) are read from the branch row and
                            ' all others from the total row. Otherwise the WBS sheet's active row
                            ' is used.
                            If BranchRow > 0 AndAlso TotalRow > 0 AndAlso BranchRow <> TotalRow Then
                                Dim RowKind As String = ws.Cells(7, Col).Text
                                If Not (RowKind = "WBS_Item" OrElse RowKind = "WBS_Description" OrElse RowKind.StartsWith("DESCRIPTION_")) Then
                                    Common.WriteName(name, ws.Cells(TotalRow, Col).Value, Ixdaza.CommonApi.FieldFormat.String)
                                Else
                                    Common.WriteName(name, ws.Cells(BranchRow, Col).Value, Ixdaza.CommonApi.FieldFormat.String)
                                End If
                            Else
                                Common.WriteName(name, ws.Cells(ws.WindowInfo.ActiveCell.Row, Col).Value, Ixdaza.CommonApi.FieldFormat.String)
                            End If
                            name.Comment = ws.Cells(10, Col).MergeArea.Cells(0, 0).Text
                            If ws.Cells(11, Col).Text <> "" Then
                                name.Comment = name.Comment & " / " & ws.Cells(11, Col).Text
                            End If
                            Exit For
                        End If
                    Next
                Else
                    ' The suffix is split on "." into a column id and, at task level, a workbook
                    ' id. For example, "IN_Price.WB2" gives column "Price" and workbook id "WB2".
                    Dim VarNameInFields = VarName.Substring("IN_".Length)
                    Dim nameparts() As String = VarNameInFields.Split("."c)
                    VarNameInFields = nameparts(0)
                    If VarCols.ContainsKey(VarNameInFields) Then
                        VariableColumnDefiner = VarCols(VarNameInFields)
                    Else
                        VariableColumnDefiner = VarColsEstimate(VarNameInFields)
                    End If
                    ' At task level, the value of each line whose WorkbookID matches is written.
                    ' If several lines match, each write replaces the previous one, so the last
                    ' match wins.
                    If TaskIndex <> "" AndAlso LineNumber = 0 Then
                        Dim WorkbookID = nameparts(1)
                        If Not FieldsMinutes.ContainsKey(VarNameInFields) OrElse FieldsMinutes(VarNameInFields) Is Nothing Then
                            Common.WriteNameWithNA(name)
                        Else
                            For Each li In FieldsMinutes(VarNameInFields).Keys
                                If FieldsMinutes("WorkbookID")(li).ToString() = WorkbookID Then
                                    Common.WriteName(name, FieldsMinutes(VarNameInFields)(li), VariableColumnDefiner.FieldFormat)
                                End If
                            Next
                        End If
                    Else
                        If Not Fields.ContainsKey(VarNameInFields) OrElse Fields(VarNameInFields) Is Nothing Then
                            Common.WriteNameWithNA(name)
                        Else
                            Common.WriteName(name, Fields(VarNameInFields), VariableColumnDefiner.FieldFormat)
                        End If
                    End If
                    ' The comment carries the field's display name, so the binding is readable in
                    ' the workbook.
                    name.Comment = VariableColumnDefiner.ShownNameCur("")
                End If
            Case EKindOfField.OutputToRow
                ' Outputs get only their display-name comment; no value is written into RET_ cells
                ' here.
                Dim VarNameInFields = VarName.Substring("RET_".Length)
                Dim nameparts() As String = VarNameInFields.Split("."c)
                VarNameInFields = nameparts(0)
                If VarCols.ContainsKey(VarNameInFields) Then
                    VariableColumnDefiner = VarCols(VarNameInFields)
                Else
                    VariableColumnDefiner = VarColsEstimate(VarNameInFields)
                End If
                name.Comment = VariableColumnDefiner.ShownNameCur("")
        End Select
        Return True
    End Function



    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        CreateTheName()
    End Sub
    ''' <summary>
    ''' Shared by OK and double-click. A selection is required, plus a workbook id when the picker
    ''' is visible. The dialog closes with OK only when CreateNameInWorksheet returns True, so an
    ''' invalid name or a caught exception leaves it open.
    ''' </summary>
    Private Sub CreateTheName()
        If ListBox1.SelectedItem Is Nothing Then
            MsgBox(My.Resources.FieldMustBeSelected, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Return
        End If
        If cmbID.Visible Then
            ' With no selection, SelectedItem is Nothing, which this VB string comparison treats
            ' as equal to "".
            If cmbID.SelectedItem = "" Then
                MsgBox(String.Format(My.Resources.WorkbookIDRequired, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                Return
            End If
        End If
        Dim ws As IWorksheet = wbView.ActiveCell.Worksheet
        Dim ret As Boolean = False
        Try
            Select Case KindOfField
                Case EKindOfField.InputFromOverhead
                    Dim name As IName = estimate.GetOverheadWorkbook().Names(ListBox1.SelectedItem.ToString())
                    If name IsNot Nothing AndAlso name.RefersToRange IsNot Nothing Then
                        If Not ForWBS Then
                            ' The information message is shown for estimate workbooks but not for
                            ' WBS.
                            MsgBox(My.Resources.UsingReferencesToTheOverhead & vbCrLf & vbCrLf & String.Format(My.Resources.UsingReferencesToTheOverhead2, My.Resources.AlwaysCalculateEmbeddedWorkbooks, vbCrLf), MsgBoxStyle.Information, My.Resources.General_Information)
                        End If
                        Dim rng As IRange = name.RefersToRange
                        If rng Is Nothing Then Return
                        ' The range is clipped to columns 0 to 255. A name spanning columns 0 to
                        ' 299, for example, keeps only 0 to 255. Above 5000 cells the user must
                        ' confirm, with Yes as the default button.
                        rng = rng.Intersect(rng.Worksheet.Cells(0, 0, 0, 255).EntireColumn)
                        If rng.CellCount > 5000 Then
                            If MsgBox(String.Format(My.Resources.TheNameContainsXCells, rng.CellCount), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                                Return
                            End If
                        End If
                        ' The target block has the overhead range's size and starts at the active
                        ' cell. A 3x2 range with the active cell at (10,4) gives cells (10,4) to
                        ' (12,5).
                        ret = CreateNameInWorksheet("OVH_" & name.Name, ws.Cells(wbView.ActiveCell.Row, wbView.ActiveCell.Column, wbView.ActiveCell.Row + rng.RowCount - 1, wbView.ActiveCell.Column + rng.ColumnCount - 1))
                    End If
                Case EKindOfField.InputFromGlobals
                    ' Global variables are bound under their own name, without any prefix.
                    ret = CreateNameInWorksheet(ListBox1.SelectedItem, wbView.ActiveCell)
                Case EKindOfField.InputFromRow
                    ' At task level the workbook id is appended after ".", giving each workbook id
                    ' its own name. CreateNameInWorksheet splits it off again.
                    If TaskIndex <> "" AndAlso LineNumber = 0 AndAlso Not ForWBS Then
                        ret = CreateNameInWorksheet("IN_" & ListByName(ListBox1.SelectedItem) & "." & cmbID.Text, wbView.ActiveCell)
                        Exit Select
                    End If
                    ret = CreateNameInWorksheet("IN_" & ListByName(ListBox1.SelectedItem), wbView.ActiveCell)
                Case EKindOfField.OutputToRow
                    If TaskIndex <> "" AndAlso LineNumber = 0 AndAlso Not ForWBS Then
                        ret = CreateNameInWorksheet("RET_" & ListByName(ListBox1.SelectedItem) & "." & cmbID.Text, wbView.ActiveCell)
                        Exit Select
                    End If
                    ret = CreateNameInWorksheet("RET_" & ListByName(ListBox1.SelectedItem), wbView.ActiveCell)
            End Select
            If ret Then
                DialogResult = DialogResult.OK
                Close()
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Closes without creating or changing any name.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Button texts and the caption follow the current resources; the caption depends on
    ''' KindOfField.
    ''' </summary>
    Private Sub Localize()
        btnCancel.Text = My.Resources.General_Cancel
        btnOK.Text = My.Resources.General_OK
        Select Case KindOfField
            Case EKindOfField.InputFromGlobals
                Me.Text = My.Resources.SelectFields_CaptionGlobals
            Case EKindOfField.InputFromOverhead
                Me.Text = My.Resources.SelectFields_CaptionOverhead
            Case EKindOfField.InputFromRow
                Me.Text = My.Resources.SelectFields_CaptionInput
            Case EKindOfField.OutputToRow
                Me.Text = My.Resources.SelectFields_CaptionOutput
        End Select
    End Sub
    ''' <summary>
    ''' A double-click is the same as pressing OK, including the selection checks.
    ''' </summary>
    Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
        CreateTheName()
    End Sub
End Class
