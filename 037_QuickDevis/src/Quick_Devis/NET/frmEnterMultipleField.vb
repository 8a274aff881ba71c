' Lets the user choose how a spreadsheet column (or an extra-dimension sheet) is broken down: a
' breakdown field, an optional filter field with a set of checked filter values, and a few option
' flags. The constructor stores the caller's options and runs MyLoad while LoadingBusy is True.
' MyLoad builds two sorted lookups from the estimate's column definitions, fills the combo boxes
' and, when a cell is given, preselects everything from that column's header rows. Selecting a
' combo entry raises handlers that refill the value list and show or hide the option boxes.
' btnOK_Click validates the choices, copies them into the public fields the caller reads, and
' closes with OK.
Namespace Quick_Devis.NET
Public Class frmEnterMultipleField
    ''' <summary>
    ''' BreakdownField and the five Boolean options are first read from the active column's header
    ''' in MyLoad. btnOK_Click then overwrites them from the controls, so the caller should read
    ''' them only after an OK result.
    ''' </summary>
    Public BreakdownField As String = ""
    Public UseUnitFieldInstead As Boolean = True
    Public TakeWBSQuantityIntoAccount As Boolean = False
    Public CumulateInCoCReports As Boolean = False
    Public HideInEstimate As Boolean = False
    Public HideInProgress As Boolean = False

    ''' <summary>
    ''' Field is the filter column id chosen in cmbField. A trailing "#" marks the native-currency
    ''' variant, and btnOK_Click may append "$" plus a progress level. fieldItems holds the checked
    ''' filter values, sorted, without the select-all entry.
    ''' </summary>
    Public Field As String = ""
    Public fieldItems As New List(Of String)
    Public MultipleCols As Boolean = False
    Public ShownFieldName As String = ""
    ''' <summary>
    ''' Letter string for the edit options. It is seeded from header row 9 in MyLoad and set to
    ''' "BMT" or "bmt" by the breakdown handler outside loading. btnOK_Click rebuilds it from the
    ''' check boxes, in upper case when EditAllowed is True.
    ''' </summary>
    Public Flags As String = ""

    Private Cell As SpreadsheetGear.IRange
    Private AllowShownFieldNames As Boolean
    Private AllowAllFields As Boolean
    Private AllowTimeFrameDetailFields As Boolean
    Private AllowWBSFields As Boolean
    Private AllowNegotiationFields As Boolean
    Private DisplayOnly As Boolean
    Private For3thDimension As Boolean
    Private ForReports As Boolean
    Private AllowedColumnIDs As List(Of String)
    Private estimate As QDAPI.Estimate
    Private Varcols As Dictionary(Of String, QDAPI.ColumnDefiner)
    Private Currencies As List(Of String)

    ''' <summary>
    ''' Both lists map a shown name to a column id, and their keys fill the combo boxes in sorted
    ''' key order. Because keys are shown names, when two columns share a shown name only the first
    ''' one met is kept.
    ''' </summary>
    Private BreakdownFields As New SortedList(Of String, String)
    Private Fields As New SortedList(Of String, String)
    ''' <summary>
    ''' True only while MyLoad runs from the constructor. The change handlers test it so that
    ''' controls set from the sheet keep the sheet's values instead of defaults.
    ''' </summary>
    Private LoadingBusy As Boolean = False
    ''' <summary>
    ''' Set by EnableFlags. btnOK_Click reads it to choose upper-case or lower-case flag letters.
    ''' </summary>
    Private EditAllowed As Boolean = False  'Not yet...

    ''' <summary>
    ''' ActiveCell may be Nothing, in which case combo boxes are filled but nothing is read from a
    ''' sheet. AllowedColumnIDs is consulted only when ForReports is True and the list is not
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal estimate As QDAPI.Estimate, ByVal ActiveCell As SpreadsheetGear.IRange, ByVal AllowShownFieldNames As Boolean, ByVal AllowAllFields As Boolean, ByVal AllowTimeFrameDetailFields As Boolean, ByVal For3thDimension As Boolean, ByVal AllowWBSFields As Boolean, ByVal AllowNegotiationFields As Boolean, ByVal DisplayOnly As Boolean, ByVal ForReports As Boolean, Optional ByVal AllowedColumnIDs As List(Of String) = Nothing)
        InitializeComponent()
        Me.estimate = estimate
        Me.Cell = ActiveCell
        Me.AllowShownFieldNames = AllowShownFieldNames
        Me.AllowAllFields = AllowAllFields
        Me.AllowTimeFrameDetailFields = AllowTimeFrameDetailFields
        Me.For3thDimension = For3thDimension
        Me.AllowWBSFields = AllowWBSFields
        Me.AllowNegotiationFields = AllowNegotiationFields
        Me.DisplayOnly = DisplayOnly
        Me.ForReports = ForReports
        Me.AllowedColumnIDs = AllowedColumnIDs
        Flags = Me.Flags
        ' MyLoad sets combo selections, which raise the SelectedIndexChanged handlers. This flag
        ' keeps those handlers from replacing the Flags and shown name read from the sheet.
        LoadingBusy = True
        MyLoad()
        LoadingBusy = False

    End Sub

    ' Do we need to mark the listbox control as InvariantCulture? Do French and English sorts give the same results?
    Private Sub CreateCurrencyList(ByVal OverheadWorkbook As SpreadsheetGear.IWorkbook)
        ' Rebuilt on each call. A currency list is any overhead worksheet whose IV2 cell reads
        ' "CURRENCIES"; with none, the list stays empty, and with several, their codes accumulate.
        Currencies = New List(Of String)
        For Each ws As SpreadsheetGear.IWorksheet In OverheadWorkbook.Worksheets
            Dim tableName As String = ws.Cells("IV2").Text
            If tableName = "CURRENCIES" Then
                Dim NbOfRows As Integer = estimate.GetNbOfRows(ws)
                ' Data starts at zero-based row 11. With GetNbOfRows returning 3, rows 11, 12 and
                ' 13 are read, and a count of 0 reads none.
                For row As Integer = 11 To 11 + NbOfRows - 1
                    Dim SKU As String = ws.Cells(row, 0).Text
                    If SKU <> "" Then
                        Currencies.Add(SKU)
                    End If
                Next
                ' A single blank entry is added before sorting, so the blank sorts first and lets
                ' the user pick an empty currency.
                If Not Currencies.Contains("") Then Currencies.Add("")
                Currencies.Sort()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills both combos from the column definitions. When a cell is given, it reads the column's
    ''' header rows to preselect the breakdown field, filter field, checked values and option flags.
    ''' It locks the controls last when DisplayOnly is set.
    ''' </summary>
    Private Sub MyLoad()
        Dim val, f2 As QDAPI.ColumnDefiner
        Dim IncludeIt As Boolean

        ' The edit-rights group stays hidden until a breakdown selection calls EnableFlags.
        DisableFlags()

        ' The naming controls are hidden for the extra dimension too, and the form shrinks by 195
        ' pixels to close the gap they leave.
        If AllowShownFieldNames = False OrElse For3thDimension Then
            txtShownFieldName.Visible = False
            TexMnemonic.Visible = False
            txtNumberID.Visible = False
            chkShared.Visible = False
            Me.Height -= 195
        End If
        If For3thDimension Then
            Label1.Visible = False
            LineShape1.Visible = False
            cmbBreakdownField.Visible = False
            Label2.Text = My.Resources.Resources.BreakdownExtraDimension
            rbSingleColumn.Text = My.Resources.Resources.InThisSheet
            rbMultipleColumns.Text = My.Resources.Resources.InMultipleSheets
        End If
        Varcols = estimate.GetColumnDefinitionMap
        ' Each definition f is judged through f2. When f names a progress field present in the
        ' map, the tests use that field's settings, but the entries added still take f's own shown
        ' name and id.
        For Each f As QDAPI.ColumnDefiner In Varcols.Values

            'Only retrieve values about the progress field (in case it's a period column)
            f2 = f
            If f.ProgressField <> "" AndAlso Varcols.ContainsKey(f.ProgressField) Then f2 = Varcols(f.ProgressField)
            ' Time-frame detail columns are skipped unless the caller allows them.
            If f2.FromWhichTable <> QDAPI.FromWhichTableEnum.TimeFramesDetails Or AllowTimeFrameDetailFields Then
                ' IncludeIt decides membership in the breakdown list. The tests below only ever
                ' set it to True, so no later test can undo an earlier match.
                IncludeIt = False

                'Special processing for Co C Report fields
                If ForReports AndAlso AllowedColumnIDs IsNot Nothing AndAlso AllowedColumnIDs.Contains(f2.ColumnId) Then

                    Select Case f2.ColumnId
                        Case "WBS_Description", "WBS_Quantity", "WBS_Item"
                            'Ignore these fields, they are required anyway
                        Case Else
                            IncludeIt = True
                            ' Selling total price also gets a second entry: its shown name plus
                            ' the localized "Grouped" word, mapped to GroupSellingTotalPrice.
                            ' MyLoad later rebuilds the same text to reselect it.
                            If f2.ColumnId = "LineSellingTotalPrice" AndAlso AllowWBSFields Then ' Adds a new group of values : the Quantity Group Totals
                                Dim KeyName As String = f.ShownNameCur & " " & My.Resources.Resources.Grouped
                                If Not BreakdownFields.ContainsKey(KeyName) Then BreakdownFields.Add(KeyName, "GroupSellingTotalPrice")
                            End If
                    End Select

                Else
                    ' Summable visible columns qualify when they are not reserved, are allowed
                    ' (Allowed = 1, or AllowedDef = 4 in reports) and are not themselves progress
                    ' variants.
                    If Not f2.ReservedForSystem AndAlso (f2.Allowed = 1 OrElse (ForReports AndAlso f2.AllowedDef = 4)) Then
                        If f2.Visible = 1 AndAlso f2.NeedsSum Then
                            If f.ProgressField = "" Then
                                IncludeIt = True
                                If f2.ColumnId = "LineSellingTotalPrice" AndAlso AllowWBSFields Then ' Adds a new group of values : the Quantity Group Totals
                                    Dim KeyName As String = f.ShownNameCur & " " & My.Resources.Resources.Grouped
                                    If Not BreakdownFields.ContainsKey(KeyName) Then BreakdownFields.Add(KeyName, "GroupSellingTotalPrice")
                                End If
                            End If
                        End If
                    End If
                    ' With AllowAllFields, any allowed visible column qualifies, summable or not.
                    If Not f2.ReservedForSystem AndAlso (f2.Allowed = 1 OrElse (ForReports AndAlso f2.AllowedDef = 4)) Then
                        If f2.Visible = 1 AndAlso AllowAllFields Then
                            IncludeIt = True
                        End If
                    End If

                    If Not ForReports Then
                        ' The ImportedColumn bit of AllowEntryDef is tested with a bitwise And, so
                        ' other bits set alongside it don't matter.
                        If (f2.AllowEntryDef And QDAPI.clColumnDefinition.AllowEntryEnum.ImportedColumn) <> 0 OrElse f2.ColumnId = "HAS_REFERENCE_IN_BOQ" Then
                            'Imported field attached to furniture pieces
                            If AllowWBSFields AndAlso f2.ColumnId <> "WBS_MergingDate" AndAlso f.ProgressField = "" Then
                                IncludeIt = True
                            End If
                        End If
                    End If
                    ' This is an ElseIf chain, so at most one branch applies. Each negotiation
                    ' pair is split by a display option, so only the amount or only the percentage
                    ' coefficient is offered, never both.
                    If (Not ForReports) AndAlso (Not f2.ReservedForSystem) AndAlso f2.AllowedInHeadersAndWBS AndAlso AllowWBSFields AndAlso f.ProgressField = "" Then
                        IncludeIt = True
                    ElseIf (Not ForReports) AndAlso f2.WBSOrientedReturnField AndAlso AllowWBSFields AndAlso f.ProgressField = "" Then ' CoCs default settings
                        IncludeIt = True
                    ElseIf AllowNegotiationFields AndAlso f2.HardColumnName = "CoefficientMT" AndAlso estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.MargintRateInPercentage) = False Then
                        IncludeIt = True
                    ElseIf AllowNegotiationFields AndAlso f2.HardColumnName = "CoefficientMTPct" AndAlso estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.MargintRateInPercentage) = True Then
                        IncludeIt = True
                    ElseIf AllowNegotiationFields AndAlso f2.HardColumnName = "CoefficientWF" AndAlso estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.WorkforceRateInPercentage) = False Then
                        IncludeIt = True
                    ElseIf AllowNegotiationFields AndAlso f2.HardColumnName = "CoefficientWFPct" AndAlso estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.WorkforceRateInPercentage) = True Then
                        IncludeIt = True
                    ElseIf AllowNegotiationFields AndAlso f2.HardColumnName = "Rebate" Then
                        IncludeIt = True
                    ElseIf (Not ForReports) AndAlso f.ProgressField = "" AndAlso AllowWBSFields Then
                        Select Case f2.ColumnId
                            Case "WBS_Level", "WBS_IsAMinute", "WBS_ByTotal", "WBS_InternalQuantity", "WBS_InternalQuantityOptions", "WBS_IsOption", "WBS_HexIndex"
                                IncludeIt = True
                        End Select
                    End If
                End If

                ' QuantityInMinutes and QuantityInOptions are never added, even when a rule above
                ' included them.
                If IncludeIt Then
                    Select Case f2.ColumnId
                        Case "QuantityInMinutes", "QuantityInOptions"
                            'Do nothing
                        Case Else
                            Dim shownName As String = f.ShownNameCur
                            If Not BreakdownFields.ContainsKey(shownName) Then BreakdownFields.Add(shownName, f.ColumnId)
                    End Select
                End If
                ' The filter list takes only base columns (no progress field, level 0): kind id
                ' columns, currency columns, and integer list-box or level-2 tree columns.
                ' cmbField_SelectedIndexChanged builds the value list along the same categories.
                If (f.ProgressField.Equals(String.Empty) And f.ProgressLevel = 0) Then
                    If (f2.HardColumnName = "MaterialKindID" Or f2.HardColumnName = "TimeKindID" Or f2.HardColumnName = "PlannerKindID") Then
                        Dim tagname As String = f.ShownNameCur
                        If Not Fields.ContainsKey(tagname) Then Fields.Add(tagname, f.ColumnId)
                    ElseIf (f2.HardColumnName = "CurrencyMT" Or f2.HardColumnName = "CurrencyOfForcedPrice" Or
                            f2.HardColumnName = "CurrencyOfForcedPriceMT" Or f2.HardColumnName = "CurrencyOfForcedPriceWF" Or
                            f2.HardColumnName = "CurrencyWF" Or f2.HardColumnName = "CurrencyPL") Then
                        Dim tagname As String = f.ShownNameCur
                        If Not Fields.ContainsKey(tagname) Then Fields.Add(tagname, f.ColumnId)
                        ' Currency columns also get a "Native" entry whose id is the column id
                        ' plus "#", for example "X" becomes "X#". That suffix later forces
                        ' multiple columns and triggers the native-currency check in btnOK_Click.
                        ' The entry is not offered for the extra dimension.
                        If Not For3thDimension Then
                            tagname &= " " & My.Resources.Resources.Native
                            If Not Fields.ContainsKey(tagname) Then Fields.Add(tagname, f.ColumnId & "#")
                        End If
                    ElseIf ((f2.ListBox >= 1) And (f2.FieldFormat = Ixdaza.CommonApi.FieldFormat.Integer) And (f2.Allowed = 1 OrElse (ForReports AndAlso f2.AllowedDef = 4)) AndAlso f2.IsVisibleRelatedToProgress = True) _
                            OrElse (f2.TreeStructure = 2 AndAlso f2.Comment = String.Empty) Then
                        Dim tagname As String = f.ShownNameCur
                        If Not Fields.ContainsKey(tagname) Then Fields.Add(tagname, f.ColumnId)

                    End If

                End If
            End If
        Next
        Dim UserColumn As Boolean = False

        cmbBreakdownField.Items.AddRange(BreakdownFields.Keys.ToArray)
        ' Index 0 of cmbField is this blank entry, meaning no filter. The breakdown handler
        ' selects index 0 to clear the filter.
        cmbField.Items.Add("")
        cmbField.Items.AddRange(Fields.Keys.ToArray)
        ' Header rows of the cell's column, zero-based: row 0 reads "User" for user columns, 1
        ' holds the number id, 6 the option letters, 7 the breakdown id, 8 the filter id, 9 flags
        ' and comma-separated filter values, and 10 the shown name.
        If Not Cell Is Nothing Then
            If Cell.Worksheet.Cells(0, Cell.Column).Text = "User" Then UserColumn = True
            Dim ColId As String = Cell.Worksheet.Cells(7, Cell.Column).Text
            ' Each letter in row 6 turns one option on, case-sensitively. For example "UE" sets
            ' the unit field and hide-in-estimate options and leaves the other three False.
            UseUnitFieldInstead = Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("U")
            TakeWBSQuantityIntoAccount = Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("W")
            CumulateInCoCReports = Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("C")
            HideInEstimate = Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("E")
            HideInProgress = Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("P")
            Flags = Cell.Worksheet.Cells(9, Cell.Column).Text
            ' An id found nowhere leaves val as a fresh ColumnDefiner. The test below treats a
            ' blank ColumnId as a missing column.
            val = New QDAPI.ColumnDefiner
            If Varcols.ContainsKey(ColId) Then
                val = Varcols(ColId)
            ElseIf ColId.StartsWith("_") Then
                ColId = "WBS" & ColId
                If Varcols.ContainsKey(ColId) Then val = Varcols(ColId)
            End If

            If val.ColumnId <> "" Then
                Dim txt As String = val.ShownNameCur
                ' The grouped total has no shown name of its own, so the combo text is rebuilt
                ' from the selling total price's name the same way the list entry was built.
                If val.ColumnId = "GroupSellingTotalPrice" Then
                    txt = Me.Varcols("LineSellingTotalPrice").ShownNameCur & " " & My.Resources.Resources.Grouped
                End If
                ' Setting SelectedItem raises cmbBreakdownField_SelectedValueChanged, which sets
                ' BreakdownField, arranges the option boxes and clears txtShownFieldName. That is
                ' why the shown name is written after this line, not before.
                Me.cmbBreakdownField.SelectedItem = txt
                Me.BreakdownField = val.ColumnId
                If AllowShownFieldNames Then
                    If For3thDimension Then
                        txtShownFieldName.Text = Cell.Worksheet.Cells("B3").Text
                    Else
                        ' Reads the Formula of the merged area, so a name defined by a formula
                        ' shows the formula rather than its result.
                        txtShownFieldName.Text = Cell.Worksheet.Cells(10, Cell.Column).MergeArea.Formula
                    End If
                    Me.ShownFieldName = txtShownFieldName.Text
                    ' The mnemonic joins rows 7, 8 and 9 with "+", skipping blanks, while user
                    ' columns show row 7 only. For example "A", "B" and "C" give "A+B+C".
                    Dim Tag As String = Cell.Worksheet.Cells(7, Cell.Column).MergeArea.Text.Trim
                    If UserColumn = False Then
                        If Cell.Worksheet.Cells(8, Cell.Column).MergeArea.Text.Trim <> "" Then Tag &= "+" & Cell.Worksheet.Cells(8, Cell.Column).MergeArea.Text.Trim
                        If Cell.Worksheet.Cells(9, Cell.Column).MergeArea.Text.Trim <> "" Then Tag &= "+" & Cell.Worksheet.Cells(9, Cell.Column).MergeArea.Text.Trim
                    End If

                    txtNumberID.Text = Cell.Worksheet.Cells(1, Cell.Column).Value
                    Me.TexMnemonic.Text = Tag
                End If
            Else

                ' A missing breakdown id is kept in BreakdownField and shown as a formatted
                ' message entry. btnOK_Click refuses that entry because it is not a key of
                ' BreakdownFields.
                Dim txt As String = String.Format(My.Resources.Resources.ColumnIdDoesNotLongerExist, ColId)

                If Not Me.cmbBreakdownField.Items.Contains(txt) Then Me.cmbBreakdownField.Items.Add(txt)
                Me.cmbBreakdownField.SelectedItem = txt
                Me.BreakdownField = ColId
                If AllowShownFieldNames Then
                    If For3thDimension Then
                        txtShownFieldName.Text = Cell.Worksheet.Cells("B3").Text
                    Else
                        txtShownFieldName.Text = Cell.Worksheet.Cells(10, Cell.Column).MergeArea.Formula
                    End If
                    Me.ShownFieldName = txtShownFieldName.Text
                    ' Unlike the found case, this tag also joins rows 8 and 9 for user columns.
                    Dim Tag As String = Cell.Worksheet.Cells(7, Cell.Column).MergeArea.Text.Trim
                    If Cell.Worksheet.Cells(8, Cell.Column).MergeArea.Text.Trim <> "" Then Tag &= "+" & Cell.Worksheet.Cells(8, Cell.Column).MergeArea.Text.Trim
                    If Cell.Worksheet.Cells(9, Cell.Column).MergeArea.Text.Trim <> "" Then Tag &= "+" & Cell.Worksheet.Cells(9, Cell.Column).MergeArea.Text.Trim
                    Me.TexMnemonic.Text = Tag
                End If
            End If

            '---
            ColId = Cell.Worksheet.Cells(8, Cell.Column).Text
            ' ColIdShort drops a trailing "#" so the native variant finds its base column, while
            ' Field keeps the "#".
            Dim ColIdShort As String = ColId.TrimEnd("#"c)
            ' Blank or numeric text in row 8, and any user column, are not treated as a filter id.
            If ColId <> "" And Not IsNumeric(ColId) AndAlso UserColumn = False Then
                If Varcols.ContainsKey(ColIdShort) Then
                    val = Varcols(ColIdShort)
                    Dim txt As String = val.ShownNameCur
                    If ColId.EndsWith("#") Then txt &= " " & My.Resources.Resources.Native
                    ' Setting SelectedItem raises cmbField_SelectedIndexChanged, which refills
                    ' lbFieldItems. The lookups below depend on that list being filled first.
                    Me.cmbField.SelectedItem = txt
                    Me.Field = ColId
                    Dim c1 As Integer = Cell.Column
                    ' A selection wider than one column spreads the breakdown over columns. For
                    ' example, a cell covering columns 5 to 8 gives c1 = 5 and c2 = 8, and row 9
                    ' of each of those columns is read.
                    Dim c2 As Integer = Cell.Column + (Cell.ColumnCount - 1)
                    fieldItems.Clear()
                    If c2 > c1 Then
                        rbMultipleColumns.Checked = True
                        MultipleCols = True
                        For col = c1 To c2
                            ' Row 9 holds comma-separated value texts. FindStringExact returns -1
                            ' when a text has no exact match, and the >= 0 test skips those.
                            For Each fielditem In Cell.Worksheet.Cells(9, col).Text.Split(",")
                                Dim item As String = lbFieldItems.FindStringExact(fielditem)
                                If CDbl(item) >= 0 Then
                                    ' Each check raises lbFieldItems_ItemCheck, which marks the
                                    ' select-all entry indeterminate.
                                    lbFieldItems.SetItemChecked(CInt(item), True)
                                    fieldItems.Add(lbFieldItems.Items(item))
                                End If
                            Next
                        Next
                    Else
                        ' For the extra dimension, the single-or-multiple choice comes from cell
                        ' A10 instead of the selection width.
                        If For3thDimension Then
                            If Cell.Worksheet.Cells("A10").Value = True Then
                                rbMultipleColumns.Checked = True
                                MultipleCols = True
                            Else
                                rbSingleColumn.Checked = True
                                MultipleCols = False
                            End If
                        End If

                        For Each fielditem In Cell.Worksheet.Cells(9, c1).Text.Split(",")
                            Dim item As String = lbFieldItems.FindStringExact(fielditem)
                            If CDbl(item) >= 0 Then
                                lbFieldItems.SetItemChecked(CInt(item), True)
                                fieldItems.Add(lbFieldItems.Items(item))
                            End If
                        Next
                    End If
                    ' Sorted so it compares with the list that btnOK_Click builds.
                    fieldItems.Sort()
                Else
                    ' A missing filter id is kept in Field and shown as a message entry, the same
                    ' way as a missing breakdown id.
                    Dim txt As String = String.Format(My.Resources.Resources.ColumnIdDoesNotLongerExist, ColIdShort)
                    If Not Me.cmbField.Items.Contains(txt) Then Me.cmbField.Items.Add(txt)
                    Me.cmbField.SelectedItem = txt
                    Me.Field = ColId
                End If
            End If

        End If
        ' Only the check boxes depend on AllowShownFieldNames. HideInEstimate and HideInProgress
        ' were already set from row 6 above.
        If AllowShownFieldNames AndAlso Not Cell Is Nothing Then
            If Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("E") Then chkHideInEstimate.Checked = True
            If Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("P") Then chkHideInProgress.Checked = True
        End If
        ' In display-only mode every choice is locked but the form still opens. OK still runs
        ' btnOK_Click on the preselected values.
        If DisplayOnly Then
            Me.cmbBreakdownField.Enabled = False
            Me.cmbField.Enabled = False
            Me.lbFieldItems.Enabled = False
            Me.rbSingleColumn.Enabled = False
            Me.rbMultipleColumns.Enabled = False
            Me.txtShownFieldName.Enabled = False
            Me.chkUnitOrTotal.Enabled = False
            Me.chkUseWBSQuantity.Enabled = False
            Me.chkCumulate.Enabled = False
            Me.grpShowEditValues.Enabled = False
            Me.chkHideInEstimate.Enabled = False
            Me.chkHideInProgress.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Validates in order: the breakdown field (skipped for the extra dimension), the filter field,
    ''' at least one checked value when a filter is set, then the native-currency rule. Any failure
    ''' shows a message and returns with the dialog still open. Only when all checks pass are the
    ''' options copied and the dialog closed with OK.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If Not For3thDimension Then
            If cmbBreakdownField.SelectedItem <> "" Then
                Dim txt As String = cmbBreakdownField.SelectedItem
                ' Only names from the built list are accepted, so the "no longer exists" entry
                ' added by MyLoad is refused here.
                If BreakdownFields.ContainsKey(txt) Then
                    Me.BreakdownField = BreakdownFields(txt)
                Else
                    MdlCommonQDV.MsgBox(My.Resources.Resources.CannotCloseDialogWithInvalidReferences, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    Exit Sub
                End If
            Else
                MdlCommonQDV.MsgBox(My.Resources.Resources.Overhead_Msg_BreakdownFieldMustBeSelected, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                Exit Sub
            End If
        End If
        If cmbField.SelectedItem <> "" Then
            Dim txt As String = cmbField.SelectedItem
            If Fields.ContainsKey(txt) Then
                Me.Field = Fields(txt)
                ' When the breakdown field is a progress variant, its level is appended after "$"
                ' with minus signs turned into underscores. For example, level -2 turns "X" into
                ' "X$_2", and level 3 gives "X$3".
                If Varcols.ContainsKey(Me.BreakdownField) AndAlso Varcols(Me.BreakdownField).ProgressLevel <> 0 Then
                    Dim int As Integer = Varcols(Me.BreakdownField).ProgressLevel
                    Me.Field &= "$" & int.ToString.Replace("-", "_")
                End If
            Else
                MdlCommonQDV.MsgBox(My.Resources.Resources.CannotCloseDialogWithInvalidReferences, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                Exit Sub
            End If
        Else
            Me.Field = ""
        End If
        ' Rebuilt from the checked entries, leaving out the select-all text, and sorted. With a
        ' filter field chosen, an empty result blocks closing.
        fieldItems = New List(Of String)
        For Each fieldItem In lbFieldItems.CheckedItems
            If fieldItem <> My.Resources.Resources.General_SelectAll Then fieldItems.Add(fieldItem)
        Next
        fieldItems.Sort()
        If fieldItems.Count = 0 AndAlso cmbField.SelectedItem <> "" Then
            MdlCommonQDV.MsgBox(My.Resources.Resources.Overhead_Msg_FieldMustBeSelected, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
            Exit Sub
        End If
        Me.MultipleCols = rbMultipleColumns.Checked


        If AllowShownFieldNames Then
            Me.ShownFieldName = txtShownFieldName.Text

            ' For the extra dimension, a blank name defaults to the filter-active or
            ' multiple-sheets text, and no filter field clears the name.
            If For3thDimension Then
                If cmbField.Text <> "" Then
                    If ShownFieldName = "" Then
                        If rbSingleColumn.Checked Then
                            ShownFieldName = My.Resources.Resources.FilterActive
                        Else
                            ShownFieldName = My.Resources.Resources.MultipleSheets
                        End If
                    End If
                Else
                    ShownFieldName = ""
                End If

            End If
        End If

        'Check whether we are breaking down a native currency value => display a warning
        If Me.Field.Contains("#") _
                AndAlso Varcols.ContainsKey(BreakdownField) AndAlso Not Varcols(BreakdownField).IsCurrencyField Then
            ' Breakdowns from planner, pricing-line or WBS tables only ask for confirmation, and
            ' answering No keeps the dialog open. Any other table refuses the native-currency
            ' filter outright.
            Select Case Varcols(BreakdownField).FromWhichTable
                Case QDAPI.FromWhichTableEnum.Planners, QDAPI.FromWhichTableEnum.PricingLine, QDAPI.FromWhichTableEnum.WBSTable
                    If MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.BreakdownWithNativeCurrency1, BreakdownField), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then Exit Sub
                Case Else
                    MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.BreakdownWithNativeCurrency2, BreakdownField), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    Exit Sub
            End Select
        End If

        ' Each option is True only when its box is visible, enabled and checked. Options the
        ' breakdown handler has hidden therefore come back False, whatever was read from the
        ' sheet.
        If chkUnitOrTotal.Visible AndAlso chkUnitOrTotal.Enabled AndAlso chkUnitOrTotal.Checked Then
            Me.UseUnitFieldInstead = True
        Else
            Me.UseUnitFieldInstead = False
        End If
        If chkUseWBSQuantity.Visible AndAlso chkUseWBSQuantity.Enabled AndAlso chkUseWBSQuantity.Checked Then
            Me.TakeWBSQuantityIntoAccount = True
        Else
            Me.TakeWBSQuantityIntoAccount = False
        End If
        If chkCumulate.Visible AndAlso chkCumulate.Enabled AndAlso chkCumulate.Checked Then
            Me.CumulateInCoCReports = True
        Else
            Me.CumulateInCoCReports = False
        End If
        ' The hide boxes are copied whether or not they are visible.
        Me.HideInEstimate = chkHideInEstimate.Checked
        Me.HideInProgress = chkHideInProgress.Checked
        ' Flags is rebuilt only when the edit group is shown; otherwise the value read from the
        ' sheet or set by the breakdown handler is returned unchanged. Shared is stored inverted,
        ' so an unchecked box adds S. For example, with branches and totals checked, shared
        ' unchecked and EditAllowed False, the result is "bts".
        If grpShowEditValues.Visible AndAlso grpShowEditValues.Enabled Then
            Me.Flags = String.Empty
            If EditAllowed Then 'Will allow identification of big letters
                If chkBranches.Checked = True Then Me.Flags &= "B"
                If chkMinutes.Checked = True Then Me.Flags &= "M"
                If chkTotals.Checked = True Then Me.Flags &= "T"
                If chkShared.Checked = False Then Me.Flags &= "S"
            Else
                If chkBranches.Checked = True Then Me.Flags &= "b"
                If chkMinutes.Checked = True Then Me.Flags &= "m"
                If chkTotals.Checked = True Then Me.Flags &= "t"
                If chkShared.Checked = False Then Me.Flags &= "s"
            End If
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' The public fields keep whatever MyLoad and the handlers last set, so only DialogResult tells
    ''' the caller whether to use them.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Refills lbFieldItems for the chosen filter column. Kind id columns read column A of overhead
    ''' sheets whose IV4 matches SetOfFields, list-box 1 columns split ListBoxData on "|", list-box
    ''' 2+ columns use sheets whose IV4 is the column id, and currency columns come from
    ''' CreateCurrencyList.
    ''' </summary>
    Private Sub cmbField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbField.SelectedIndexChanged
        Dim OverheadWorkbook As SpreadsheetGear.IWorkbook = estimate.GetOverheadWorkbook()
        Dim txt As String = cmbField.SelectedItem
        ' A blank choice empties the value list. After loading, for the extra dimension, it also
        ' clears the shown name.
        If txt = "" Then
            Me.lbFieldItems.Items.Clear()
            If For3thDimension And (Not LoadingBusy) Then
                Me.txtShownFieldName.Text = ""
            End If
            Exit Sub
        End If
        If Fields.ContainsKey(txt) Then
            Dim ColId As String = Fields(txt)
            ' The native variant uses its base column's definition, which is in Varcols because
            ' Fields was built from it.
            Dim ColId2 As String = ColId.TrimEnd("#")
            Dim fieldItems As New List(Of String)
            Dim valC As QDAPI.ColumnDefiner = Varcols(ColId2)
            If valC.HardColumnName = "MaterialKindID" Or valC.HardColumnName = "TimeKindID" Or valC.HardColumnName = "PlannerKindID" Then
                For Each ws As SpreadsheetGear.IWorksheet In OverheadWorkbook.Worksheets

                    ' Template sheets (IV3 = "TEMPLATE") and header rows are skipped, and repeated
                    ' texts are added once.
                    If ws.Cells("IV3").Text <> "TEMPLATE" And ws.Cells("IV4").Text = valC.SetOfFields Then
                        Dim NbOfRows As Integer = estimate.GetNbOfRows(ws)
                        For row As Integer = 11 To 11 + NbOfRows - 1
                            If estimate.RowIsAHeaderRow(ws, row) = False Then
                                If Not fieldItems.Contains(ws.Cells(row, 0).Text) Then fieldItems.Add(ws.Cells(row, 0).Text)
                            End If
                        Next
                    End If
                Next
            ElseIf valC.ListBox = 1 Then
                Dim myList As List(Of String) = valC.ListBoxData.Split("|").ToList
                QDAPI.Common.AdaptListWithUnits(myList)
                For Each txt1 As String In myList
                    ' The free-input marker is not a real value, so it is kept out of the list.
                    If txt1 <> "[FreeInput]" Then
                        If Not fieldItems.Contains(txt1) Then fieldItems.Add(txt1)
                    End If
                Next
            ElseIf valC.ListBox >= 2 Then
                For Each ws As SpreadsheetGear.IWorksheet In OverheadWorkbook.Worksheets

                    If ws.Cells("IV3").Text <> "TEMPLATE" And ws.Cells("IV4").Text = valC.ColumnId Then
                        Dim NbOfRows As Integer = estimate.GetNbOfRows(ws)
                        For row As Integer = 11 To 11 + NbOfRows - 1
                            If estimate.RowIsAHeaderRow(ws, row) = False Then
                                If Not fieldItems.Contains(ws.Cells(row, 0).Text) Then fieldItems.Add(ws.Cells(row, 0).Text)
                            End If
                        Next
                    End If
                Next
            ElseIf valC.TreeStructure = 2 Then 'Code presently not reachable, because hierarchical structures in an estimate are not listboxes
                ' The level is the last character of the column id, converted to Integer. Rows
                ' whose outline level equals it are listed after a leading blank entry.
                Dim Level As Integer = valC.ColumnId.Substring(valC.ColumnId.Length - 1, 1)
                For Each ws As SpreadsheetGear.IWorksheet In OverheadWorkbook.Worksheets
                    If ws.Cells("IV3").Text <> "TEMPLATE" And ws.Cells("IV4").Text = valC.HardColumnName Then
                        Dim NbOfRows As Integer = estimate.GetNbOfRows(ws)
                        fieldItems.Add("")
                        For row As Integer = 11 To 11 + NbOfRows - 1
                            If ws.Cells(row, 0).EntireRow.OutlineLevel = Level Then
                                If Not fieldItems.Contains(ws.Cells(row, 0).Text) Then fieldItems.Add(ws.Cells(row, 0).Text)
                            End If
                        Next
                    End If
                Next
            ElseIf (valC.HardColumnName = "CurrencyMT" Or valC.HardColumnName = "CurrencyWF" Or
                    valC.HardColumnName = "CurrencyOfForcedPrice" Or valC.HardColumnName = "CurrencyOfForcedPriceMT" Or
                    valC.HardColumnName = "CurrencyOfForcedPriceWF" Or valC.HardColumnName = "CurrencyPL") Then
                CreateCurrencyList(OverheadWorkbook)
                ' fieldItems now refers to the Currencies list itself, not a copy of it.
                fieldItems = Currencies
            End If
            ' The native variant forces multiple columns and locks that choice. Any other field
            ' unlocks both buttons but keeps the current one.
            If ColId.EndsWith("#") Then
                Me.rbSingleColumn.Enabled = False
                Me.rbMultipleColumns.Enabled = False
                Me.rbMultipleColumns.Checked = True
            Else
                Me.rbSingleColumn.Enabled = True
                Me.rbMultipleColumns.Enabled = True
            End If
            Me.lbFieldItems.Items.Clear()
            ' The select-all entry always sits at index 0, which lbFieldItems_ItemCheck and
            ' btnOK_Click rely on.
            Me.lbFieldItems.Items.Add(My.Resources.Resources.General_SelectAll)
            Me.lbFieldItems.Items.AddRange(fieldItems.ToArray)
            ' After loading, for the extra dimension, the shown name is reset to the text matching
            ' the current radio button.
            If For3thDimension And (Not LoadingBusy) Then
                If rbSingleColumn.Checked Then
                    Me.txtShownFieldName.Text = My.Resources.Resources.FilterActive
                Else
                    Me.txtShownFieldName.Text = My.Resources.Resources.MultipleSheets
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Index 0 is the select-all entry. Checking or unchecking it gives every other entry the same
    ''' state, and changing any other entry marks it indeterminate. Setting index 0 to Indeterminate
    ''' re-enters this handler with that value, which the first test passes over.
    ''' </summary>
    Private Sub lbFieldItems_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lbFieldItems.ItemCheck
        If e.Index = 0 And e.NewValue <> CheckState.Indeterminate Then
            Dim i As Integer
            For i = 1 To Me.lbFieldItems.Items.Count - 1
                Me.lbFieldItems.SetItemChecked(i, (e.NewValue = CheckState.Checked))
            Next
        ElseIf e.Index <> 0 Then
            Me.lbFieldItems.SetItemCheckState(0, CheckState.Indeterminate)
        End If
    End Sub

    ''' <summary>
    ''' Applies a new breakdown choice, using the definition's progress field when one exists, and
    ''' resets the edit group. Summable non-time-frame fields allow a filter and the unit and
    ''' WBS-quantity options. Other fields disable the filter and, in reports, may show the cumulate
    ''' box. Imported, header-allowed and WBS-oriented columns show the edit-rights group.
    ''' </summary>
    Private Sub cmbBreakdownField_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbBreakdownField.SelectedIndexChanged
        Dim txt As String = cmbBreakdownField.SelectedItem
        If BreakdownFields.ContainsKey(txt) Then
            Me.BreakdownField = BreakdownFields(txt)
            If Varcols.ContainsKey(Me.BreakdownField) Then
                Dim valC As QDAPI.ColumnDefiner = Varcols(Me.BreakdownField)
                Dim valC2 As QDAPI.ColumnDefiner = valC
                ' The progress field is tested on valC2, which still equals valC here, so this
                ' looks up valC's own progress field.
                If valC.ProgressField <> "" AndAlso Varcols.ContainsKey(valC.ProgressField) Then valC2 = Varcols(valC2.ProgressField)
                DisableFlags()
                If valC2.NeedsSum AndAlso valC2.FromWhichTable <> QDAPI.FromWhichTableEnum.TimeFramesDetails Then
                    ' The grouped selling total cannot be filtered, so both filter controls are
                    ' disabled for it.
                    Me.cmbField.Enabled = valC2.ColumnId <> "GroupSellingTotalPrice"
                    Me.lbFieldItems.Enabled = valC2.ColumnId <> "GroupSellingTotalPrice"

                    ' The unit-field option appears only when a matching unit column exists in the
                    ' map and WBS fields are allowed. It is ticked from the current
                    ' UseUnitFieldInstead.
                    Dim ColId As String = Me.estimate.GetUnitFieldFromTotalField(BreakdownField)
                    If AllowWBSFields AndAlso ColId <> "" AndAlso Me.Varcols.ContainsKey(ColId) Then
                        Me.chkUnitOrTotal.Text = String.Format(My.Resources.Resources.UseUnitFieldInReports, Me.Varcols(ColId).ShownNameNoSlash("", False, False))
                        Me.chkUnitOrTotal.Enabled = True
                        Me.chkUnitOrTotal.Visible = True
                        Me.chkUnitOrTotal.Checked = Me.UseUnitFieldInstead
                    Else
                        Me.chkUnitOrTotal.Visible = False
                    End If
                    If AllowWBSFields Then
                        Me.chkUseWBSQuantity.Enabled = True
                        Me.chkUseWBSQuantity.Visible = True
                        Me.chkUseWBSQuantity.Checked = Me.TakeWBSQuantityIntoAccount
                    Else
                        Me.chkUseWBSQuantity.Visible = False
                    End If
                    Me.chkCumulate.Visible = False
                Else
                    Me.cmbField.Enabled = False
                    Me.lbFieldItems.Enabled = False
                    ' Selecting index 0, the blank entry, clears any filter and empties
                    ' lbFieldItems through cmbField_SelectedIndexChanged.
                    Me.cmbField.SelectedIndex = 0
                    Me.chkUnitOrTotal.Visible = False
                    Me.chkUseWBSQuantity.Visible = False
                    If ForReports Then
                        ' chkCumulate takes the place of the hidden WBS-quantity box. Quantity
                        ' always cumulates (shown checked and locked), amount fields let the user
                        ' choose, and other fields hide the box.
                        Me.chkCumulate.Location = Me.chkUseWBSQuantity.Location
                        If valC2.ColumnId = "Quantity" Then
                            Me.chkCumulate.Visible = True
                            Me.chkCumulate.Enabled = False
                            Me.chkCumulate.Checked = True
                        ElseIf valC2.FieldFormat = Ixdaza.CommonApi.FieldFormat.Amount Then
                            Me.chkCumulate.Visible = True
                            Me.chkCumulate.Enabled = True
                            Me.chkCumulate.Checked = Me.CumulateInCoCReports
                        Else
                            Me.chkCumulate.Visible = False
                            Me.chkCumulate.Enabled = False
                            Me.chkCumulate.Checked = False
                        End If
                    End If
                    ' Imported columns get upper-case default flags and edit rights, then jump
                    ' past the tests below. During loading, the flags read from the sheet are
                    ' kept.
                    If (valC2.AllowEntryDef And QDAPI.clColumnDefinition.AllowEntryEnum.ImportedColumn) <> 0 OrElse valC2.ColumnId = "HAS_REFERENCE_IN_BOQ" Then
                        If AllowWBSFields AndAlso valC2.ColumnId <> "WBS_MergingDate" AndAlso valC.ProgressField = "" Then
                            If Not LoadingBusy Then Flags = "BMT"
                            EnableFlags(True)
                            GoTo FinishBreakdown
                        End If
                    End If
                    ' Header-allowed and WBS-oriented columns get lower-case defaults and
                    ' EnableFlags(False).
                    If (Not valC2.ReservedForSystem) AndAlso valC2.AllowedInHeadersAndWBS AndAlso AllowWBSFields AndAlso valC.ProgressField = "" Then
                        If Not LoadingBusy Then Flags = "bmt"
                        EnableFlags(False)
                    ElseIf valC2.WBSOrientedReturnField AndAlso AllowWBSFields AndAlso valC.ProgressField = "" Then ' CoCs default settings
                        If Not LoadingBusy Then Flags = "bmt"
                        EnableFlags(False)
                    End If
                End If
            Else
                MdlCommonQDV.MsgBox(My.Resources.Resources.CannotCloseDialogWithInvalidReferences, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                Exit Sub
            End If
        End If

FinishBreakdown:
        ' Reached by every path except the invalid-reference message. During loading MyLoad writes
        ' the real name after this.
        Me.txtShownFieldName.Text = ""
    End Sub

    ''' <summary>
    ''' Shows the edit-rights group and ticks its boxes from Flags ignoring case, so "BMT" and "bmt"
    ''' tick the same boxes. The shared box is ticked when no S is present.
    ''' </summary>
    Private Sub EnableFlags(ByVal EditAllowed As Boolean)
        Me.EditAllowed = EditAllowed
        grpShowEditValues.Visible = True
        lblAllowEditing.Visible = True
        LineShapeAllowEditing.Visible = True

        chkBranches.Checked = Flags.ToUpper.Contains("B")
        chkMinutes.Checked = Flags.ToUpper.Contains("M")
        chkTotals.Checked = Flags.ToUpper.Contains("T")
        chkShared.Checked = Not Flags.ToUpper.Contains("S")
    End Sub

    ''' <summary>
    ''' Hides the group and clears its boxes, so a later breakdown choice starts unticked.
    ''' btnOK_Click keeps Flags unchanged while the group is hidden.
    ''' </summary>
    Private Sub DisableFlags()
        grpShowEditValues.Visible = False
        lblAllowEditing.Visible = False
        LineShapeAllowEditing.Visible = False

        chkBranches.Checked = False
        chkMinutes.Checked = False
        chkTotals.Checked = False
        chkShared.Checked = False
    End Sub

    ''' <summary>
    ''' Handles both radio buttons. Outside loading, for the extra dimension, it swaps the shown
    ''' name between the filter-active and multiple-sheets texts.
    ''' </summary>
    Private Sub rbMultipleColumns_CheckedChanged(sender As Object, e As EventArgs) Handles rbMultipleColumns.CheckedChanged, rbSingleColumn.CheckedChanged
        If Not LoadingBusy AndAlso For3thDimension Then
            If rbSingleColumn.Checked Then
                Me.txtShownFieldName.Text = My.Resources.Resources.FilterActive
            Else
                Me.txtShownFieldName.Text = My.Resources.Resources.MultipleSheets
            End If
        End If

    End Sub

    Private Sub btnInfo_MouseHover(sender As Object, e As EventArgs) Handles btnInfo.MouseHover
        Dim pt As New Point()
        ' Places lblText to the left of and above the info button. For example, a button at (400,
        ' 300) with height 20 and a label 150 wide gives (247, 250).
        pt.X = btnInfo.Location.X - Me.lblText.Width - 3
        pt.Y = btnInfo.Location.Y - btnInfo.Height - 30
        Me.lblText.Location = pt
        Me.lblText.Visible = True
    End Sub

    Private Sub btnInfo_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo.MouseLeave
        Me.lblText.Visible = False
    End Sub

    Private Sub chkUseWBSQuantity_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseWBSQuantity.CheckedChanged
        ' The unit-field and WBS-quantity options exclude each other: ticking one unticks the
        ' other. The resulting change event acts only on a tick, so there is no loop.
        If Me.chkUseWBSQuantity.Checked Then Me.chkUnitOrTotal.Checked = False
    End Sub

    Private Sub chkUnitOrTotal_CheckedChanged(sender As Object, e As EventArgs) Handles chkUnitOrTotal.CheckedChanged
        If Me.chkUnitOrTotal.Checked Then Me.chkUseWBSQuantity.Checked = False
    End Sub
End Class
End Namespace
