' Builds and edits GetData-style cell formulas (GetDataFromMinute, GetDataFromWBSExtended,
' GetDataFromWBS, GetDataFromOverhead) in a dialog, then writes the result into the cell it was
' opened for. The constructor binds the dialog to an estimate form, a cell and an optional
' overhead owner, and Load fills the field lists and places the caret. After that, combo, check
' box, list view and drag-drop actions assemble a call and splice it into txtFormula at the
' current selection. Clicking in the text parses the call under the caret back into the controls
' and moves the estimate's views to what it refers to. The busy flag is shared by every handler:
' whichever code is changing controls sets it, so their change events do not rebuild the formula
' in the middle. The quote flags and BoQGuid carry parsed state between parsing and rebuilding.
Imports SpreadsheetGear
Imports LorsaTro.Common
Imports Ixdaza.CommonApi
Imports Ixdaza.EditorConnector
Imports System.Data.SQLite


Namespace Quick_Devis.NET
Public Class frmBoQFormulaEditor
    ''' <summary>
    ''' The cell being edited: its formula seeds the text box on Load, and btnOK writes the finished
    ''' formula back into it.
    ''' </summary>
    Dim editedCell As IRange
    ''' <summary>
    ''' When set, btnOK writes through this overhead object instead of the BoQ path, and ForOverhead
    ''' is raised so parsing skips the jump to the minutes view.
    ''' </summary>
    Dim ownerOverhead As clOverhead
    Dim estimate As QDAPI.Estimate
    ''' <summary>
    ''' Keyed by column id, and used both to pick reference fields and to resolve a reference's
    ''' value list in FillValueCombo.
    ''' </summary>
    Dim Varcols As Dictionary(Of String, QDAPI.ColumnDefiner)
    Dim VarcolsWBS As Dictionary(Of Integer, QDAPI.Common.ColumnsWBS)
    ''' <summary>
    ''' Re-entrancy guard: every handler that rebuilds the formula exits while it is True. Code that
    ''' sets controls from code (Load, parsing, drops) raises it, so those changes do not produce a
    ''' new call in the middle.
    ''' </summary>
    Dim busy As Boolean = False
    ''' <summary>
    ''' BoQ line guid written as the seventh GetDataFromMinute argument, and only when the reference
    ''' is "Guid". DropMinutesCell and the parser in Selection set it; the parser clears it when the
    ''' call has fewer than seven arguments.
    ''' </summary>
    Dim BoQGuid As String = ""

    Public ForOverhead As Boolean = False
    Public WBSFormulas As Boolean
    Dim ListView1 As ListView
    ''' <summary>
    ''' Whether GetReference, GetRefValue and GetSumField wrap their combo text in double quotes.
    ''' Selection clears a flag when the parsed argument did not start with a quote (for example a
    ''' cell address), so rebuilding keeps that argument raw.
    ''' </summary>
    Dim ReferenceWithQuotes As Boolean = True
    Dim RefValueWithQuotes As Boolean = True
    Dim SumFieldWithQuotes As Boolean = True
    ''' <summary>
    ''' Row index where ReturnRow starts searching. F3 moves it past the last match and
    ''' TxbSearch_TextChanged wraps it back to 0.
    ''' </summary>
    Dim NextResearch As Integer = 0
    ''' <summary>
    ''' Column key to shown name. The keys fill the combos and the fourth list view column; the
    ''' names fill the visible list view columns.
    ''' </summary>
    Dim Reffields As New Dictionary(Of String, String)
    Dim SumFields As New Dictionary(Of String, String)

    ''' <summary>
    ''' Returns the list view of the active tab, or Nothing on the value tab; ListView1 follows it
    ''' so the search code works on the visible list.
    ''' </summary>
    Public ReadOnly Property SelectedListView() As ListView
        Get
            If TabControl.SelectedTab Is TabField Then
                Return LwReffields
            ElseIf TabControl.SelectedTab Is TabSum Then
                Return LwSumField
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Keeps the estimate form, its estimate, the cell and the optional overhead owner; a
    ''' non-Nothing overhead owner switches the dialog into overhead mode.
    ''' </summary>
    Public Sub New(ByVal frmestimate As frmEstimate, ByVal Cell As IRange, ByVal clOverhead As clOverhead, ByVal WBSFormulas As Boolean)
        Me.frmestimate = frmestimate
        estimate = frmestimate.MatchingEstimate

        editedCell = Cell
        ownerOverhead = clOverhead
        Me.WBSFormulas = WBSFormulas
        If clOverhead IsNot Nothing Then ForOverhead = True
        ' Handlers are wired as InitializeComponent assigns the WithEvents controls, so designer
        ' property settings can raise CheckedChanged and similar events; busy makes them exit
        ' before Load has built the field lists.
        busy = True
        InitializeComponent()
        busy = False
        ' A stored size of -1 means none was saved, so the designer size is kept; the size is
        ' saved again in FormClosed.
        Me.Width = If(CType(estimate.MyAPI.MainSettings, QDAPI.QDVSettingsModule).BoqFormulaEditorWidth <> -1, CType(estimate.MyAPI.MainSettings, QDAPI.QDVSettingsModule).BoqFormulaEditorWidth, Me.Width)
        Me.Height = If(CType(estimate.MyAPI.MainSettings, QDAPI.QDVSettingsModule).BoqFormulaEditorHeight <> -1, CType(estimate.MyAPI.MainSettings, QDAPI.QDVSettingsModule).BoqFormulaEditorHeight, Me.Height)

        ' Applied after the stored size is restored, so the adjustment sees the final width and
        ' height.
        Bounds = LorsaTro.Common.CommonUtility.ConstrainToScreen(Bounds)

    End Sub

    ''' <summary>
    ''' Saves the current size in the main settings so the next editor opens with it.
    ''' </summary>
    Private Sub BoQfrmFormulaEditor_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        CType(estimate.MyAPI.MainSettings, QDAPI.QDVSettingsModule).BoqFormulaEditorWidth = Me.Width
        CType(estimate.MyAPI.MainSettings, QDAPI.QDVSettingsModule).BoqFormulaEditorHeight = Me.Height
    End Sub

    ''' <summary>
    ''' Runs with busy raised throughout, so filling combos, list views and check boxes does not
    ''' call AdaptWithPreparedFormula.
    ''' </summary>
    Private Sub frmBoQFormulaEditor_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        busy = True
        txtFormula.Text = editedCell.Formula
        ' The existing formula is kept only when it contains "getdata" in any case. Otherwise the
        ' box starts empty, and the first rebuilt call fills it because AdaptWithPreparedFormula
        ' always acts on an empty box.
        If txtFormula.Text.ToLower.Contains("getdata") Then
            txtFormula.Select(0, txtFormula.Text.Length)
        Else
            txtFormula.Text = ""
        End If
        Varcols = frmestimate.MatchingEstimate.GetColumnDefinitionMap()

        Dim sys As QDAPI.Common.ColumnsWBS = Nothing

        Dim counter As Integer
        ' WBS mode shows the five-argument WBSExtended signature and only the name and key columns
        ' of the field list. It hides the grouped and overhead-minutes options, because the
        ' WBSExtended call takes no such arguments.
        If WBSFormulas Then
            Me.Text = Me.Text & " (WBS)"
            Label3.Text = "GetDataFromWBSExtended(""Field"";""Value"";""Sum"";""Quantities WBS"";""Quantities Option"")"
            Label4.Text = "GetDataFromWBSExtended(""Field"";""Value"";""Sum"";""Quantities WBS"";""Quantities Option"")"
            Label5.Text = "GetDataFromWBSExtended(""Field"";""Value"";""Sum"";""Quantities WBS"";""Quantities Option"")"

            LwReffields.Columns(0).Width = 400
            LwReffields.Columns(1).Width = 0
            LwReffields.Columns(2).Width = 0
            LwReffields.Columns(3).Width = 400

            chkGrouped.Visible = False
            chkOverheadMinutes.Visible = False

            VarcolsWBS = frmestimate.MatchingEstimate.GetColumnDefinitionWBS


            ' Both WBS lists get the same columns, keyed by ColumnKey.
            For Each sys In VarcolsWBS.Values
                ' WBS system property columns whose key, taken as SystemProperties_CapSpecific, is
                ' above 8 are left out of both lists.
                If sys.TypeOfColumn = QDAPI.Common.TypeOfBoQColumn.WBSSystemProperty AndAlso CType(sys.ColumnKey, QDAPI.Common.SystemProperties_CapSpecific) > 8 Then Continue For
                Reffields.Add(sys.ColumnKey, sys.ShownName)
                SumFields.Add(sys.ColumnKey, sys.ShownName)

            Next
        Else
            ' Checked by default, which makes AdaptWithPreparedFormula emit the seven-argument
            ' GetDataFromMinute form.
            chkOverheadMinutes.Checked = True
            For Each coldef As QDAPI.ColumnDefiner In Varcols.Values

                ' Reference fields need FieldFormat 3, must not be reserved for the system, must
                ' come from one of the listed tables, and must not be one of the listed hard
                ' column names.
                If coldef.FieldFormat = 3 AndAlso Not coldef.ReservedForSystem Then
                    Select Case coldef.FromWhichTable
                        Case QDAPI.FromWhichTableEnum.BoQColumns, QDAPI.FromWhichTableEnum.ExtendedInputs, QDAPI.FromWhichTableEnum.ExtendedFormulas, QDAPI.FromWhichTableEnum.Custom, QDAPI.FromWhichTableEnum.DataReference, QDAPI.FromWhichTableEnum.TestReport, QDAPI.FromWhichTableEnum.InternalArticle, QDAPI.FromWhichTableEnum.Attributes
                            Select Case coldef.HardColumnName
                                Case "KindAndNameMT", "KindAndNameWF", "FullNameMT", "FullNameWF", "NameAndKindMT", "NameAndKindWF", "InternalArticleName", "ReferenceToInternalArticle", "TaskInGantt"
                                    'Non posso mettere una formula perché riferita al duplicato di bcm
                                Case Else
                                    Reffields.Add(coldef.ColumnId, coldef.ShownName)
                            End Select

                    End Select
                End If

                ' Sum fields accept any non-system column from the same tables. The exclusion list
                ' differs: Guid and the embedded Excel or Word columns are dropped here, while
                ' InternalArticleName, ReferenceToInternalArticle and TaskInGantt are kept.
                If Not coldef.ReservedForSystem Then
                    Select Case coldef.FromWhichTable
                        Case QDAPI.FromWhichTableEnum.BoQColumns, QDAPI.FromWhichTableEnum.ExtendedInputs, QDAPI.FromWhichTableEnum.ExtendedFormulas, QDAPI.FromWhichTableEnum.Custom, QDAPI.FromWhichTableEnum.DataReference, QDAPI.FromWhichTableEnum.TestReport, QDAPI.FromWhichTableEnum.InternalArticle, QDAPI.FromWhichTableEnum.Attributes

                            Select Case coldef.HardColumnName
                                Case "KindAndNameMT", "KindAndNameWF", "FullNameMT", "FullNameWF", "NameAndKindMT", "NameAndKindWF", "EmbeddedExcel", "EmbeddedWord", "Guid"
                                    'Non posso mettere una formula perché riferita al duplicato di bcm
                                Case Else
                                    SumFields.Add(coldef.ColumnId, coldef.ShownName)
                            End Select
                    End Select
                End If
            Next
        End If


        ' The combos list column keys, while the list views show names; double-clicking a list row
        ' copies its key (SubItems(3)) into the combo.
        Me.cmbReference.Items.AddRange(Reffields.Keys.ToArray())

        If Reffields.Count > 0 Then
            LwReffields.Items.Clear()
            ' Each row shows the full name, then the part after the first "/", then the part
            ' before it. For "Materials / Cost", c1 is 10, Mid from position 12 gives " Cost",
            ' trimmed to "Cost", and Mid(1, 10) gives "Materials ", trimmed to "Materials".
            ' Without a "/", c1 is -1, so the second column gets the whole name and the third
            ' stays empty.
            For counter = 0 To Reffields.Count - 1
                Dim RowItem As ListViewItem = LwReffields.Items.Add(Reffields.Values(counter))
                Dim a1 As String = Reffields.Values(counter)
                Dim c1 As Integer = a1.IndexOf("/")
                Dim sub2 As String = Mid(a1, c1 + 2, a1.Length)
                RowItem.SubItems.Add(sub2.Trim)
                Dim sub1 As String = ""
                If c1 > 0 Then
                    sub1 = Mid(a1, 1, c1)
                End If
                RowItem.SubItems.Add(sub1.Trim)
                RowItem.SubItems.Add(Reffields.Keys(counter))
            Next
        End If
        ' Gives the rows alternating backgrounds.
        colorLine(LwReffields)

        Me.cmbSumField.Items.AddRange(SumFields.Keys.ToArray())


        ' Same name split as for the reference fields, applied to the sum field list.
        If SumFields.Count > 0 Then
            LwSumField.Items.Clear()
            For counter = 0 To SumFields.Count - 1
                Dim RowItem As ListViewItem = LwSumField.Items.Add(SumFields.Values(counter))
                Dim a1 As String = SumFields.Values(counter)
                Dim c1 As Integer = a1.IndexOf("/")
                Dim sub2 As String = Mid(a1, c1 + 2, a1.Length)
                RowItem.SubItems.Add(sub2.Trim)
                Dim sub1 As String = ""
                If c1 > 0 Then
                    sub1 = Mid(a1, 1, c1)
                End If
                RowItem.SubItems.Add(sub1.Trim)
                RowItem.SubItems.Add(SumFields.Keys(counter))
            Next
        End If
        colorLine(LwSumField)
        ' With exactly one GetData call, the caret goes two characters into it and Selection(True)
        ' selects the whole call and loads its arguments into the controls. With none or several,
        ' the controls are first disabled and Selection(True) decides: if the caret at index 2 is
        ' inside a call, that call is parsed; otherwise the controls are enabled for building a
        ' new one (as for an empty box).
        Dim idxa As Integer = txtFormula.Text.ToLower.IndexOf("getdata")
        Dim idxb As Integer = txtFormula.Text.ToLower.LastIndexOf("getdata")
        If idxa = idxb And idxa > -1 Then
            txtFormula.Select(idxa + 2, 0)
            Selection(True)
        Else
            txtFormula.Select(0, txtFormula.Text.Length)
            txtFormula.SelectionStart = 2
            EnableDisableSelections(False)
            Selection(True)
        End If
        ' Initialises the list used by search for the tab shown on opening.
        ListView1 = SelectedListView
        busy = False

    End Sub

    ''' <summary>
    ''' With the default argument, it does nothing when there is a bare caret in non-empty text, so
    ''' changing a control never inserts a call in the middle of other text. Normally the selection
    ''' is the whole call chosen by Selection, so the new call replaces it. Passing False (Insert
    ''' button, drops) inserts even at a bare caret.
    ''' </summary>
    Private Sub AdaptWithPreparedFormula(Optional ByVal OnlyWhenReplacePossible As Boolean = True)
        If OnlyWhenReplacePossible And txtFormula.SelectionLength = 0 And txtFormula.Text.Length > 0 Then Exit Sub
        ' Boolean arguments are written as the literal text True or False.
        Dim UseQuantitiesS = If(chkUseQuantities.Checked = True, "True", "False")
        Dim UseOptionsS = If(chkUseOptions.Checked = True, "True", "False")
        Dim GroupedS = If(chkGrouped.Checked = True, "True", "False")
        Dim overheadminutesS = If(chkOverheadMinutes.Checked = True, "True", "False")
        Dim newformula As String = ""

        If WBSFormulas Then
            ' For example, with ";" as the list separator, reference Kind, value Steel, sum Cost,
            ' quantities on and options off, the result is
            ' GetDataFromWBSExtended("Kind";"Steel";"Cost";True;False).
            newformula = String.Format("GetDataFromWBSExtended({0}" & QDAPI.Common.ListSeparator & "{1}" & QDAPI.Common.ListSeparator & "{2}" & QDAPI.Common.ListSeparator & "{3}" & QDAPI.Common.ListSeparator & "{4})", GetReference(), GetRefValue(), GetSumField(), UseQuantitiesS, UseOptionsS)
        Else
            Dim GuidBoq As String = ""
            ' The seventh argument is the BoQ guid only when the reference is exactly "Guid" and a
            ' guid is known; otherwise it is an empty quoted string.
            If BoQGuid <> "" AndAlso cmbReference.Text = "Guid" Then
                GuidBoq = BoQGuid
            End If

            ' Unchecked overhead-minutes adds an eighth argument, which in this branch is always
            ' False. Checked keeps seven arguments, and the parser in Selection then leaves the
            ' check box as it is.
            If Not chkOverheadMinutes.Checked Then
                newformula = String.Format("GetDataFromMinute({0}" & QDAPI.Common.ListSeparator & "{1}" & QDAPI.Common.ListSeparator & "{2}" & QDAPI.Common.ListSeparator & "{3}" & QDAPI.Common.ListSeparator & "{4}" & QDAPI.Common.ListSeparator & "{5}" & QDAPI.Common.ListSeparator & """{6}""" & QDAPI.Common.ListSeparator & "{7})", GetReference(), GetRefValue(), GetSumField(), UseQuantitiesS, UseOptionsS, GroupedS, GuidBoq, overheadminutesS)
            Else
                newformula = String.Format("GetDataFromMinute({0}" & QDAPI.Common.ListSeparator & "{1}" & QDAPI.Common.ListSeparator & "{2}" & QDAPI.Common.ListSeparator & "{3}" & QDAPI.Common.ListSeparator & "{4}" & QDAPI.Common.ListSeparator & "{5}" & QDAPI.Common.ListSeparator & """{6}"")", GetReference(), GetRefValue(), GetSumField(), UseQuantitiesS, UseOptionsS, GroupedS, GuidBoq)
            End If
        End If
        AdaptCurrentFormula(newformula)
    End Sub

    ''' <summary>
    ''' Returns the reference field, quoted unless the parsed call had it unquoted.
    ''' </summary>
    Private Function GetReference() As String
        Dim RetVal As String
        If ReferenceWithQuotes Then
            RetVal = Chr(34) & cmbReference.Text & Chr(34)
        Else
            RetVal = cmbReference.Text
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the reference value. Checking chkRefInCell clears RefValueWithQuotes, so a cell
    ''' address typed here is emitted raw.
    ''' </summary>
    Private Function GetRefValue() As String
        Dim RetVal As String
        If RefValueWithQuotes Then
            RetVal = Chr(34) & cmbRefValue.Text & Chr(34)
        Else
            RetVal = cmbRefValue.Text
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the sum field, quoted unless the parsed call had it unquoted.
    ''' </summary>
    Private Function GetSumField() As String
        Dim RetVal As String
        If SumFieldWithQuotes Then
            RetVal = Chr(34) & cmbSumField.Text & Chr(34)
        Else
            RetVal = cmbSumField.Text
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Rebuilds the value list for the current reference. The list is cleared first, so an unknown
    ''' reference leaves it empty rather than holding values from the previous field.
    ''' </summary>
    Private Sub FillValueCombo()
        cmbRefValue.Items.Clear()

        Dim ReferenceName As String = cmbReference.Text
        ' In WBS mode only columns of type ColumnToFieldsDefinedIntoPrices have values, found
        ' through the BoQ column named by their ColumnID; other WBS columns leave the list empty.
        If WBSFormulas Then
            If VarcolsWBS.ContainsKey(cmbReference.Text) = True Then
                Dim wbsColumn As QDAPI.Common.ColumnsWBS = VarcolsWBS(cmbReference.Text)
                If wbsColumn.TypeOfColumn <> QDAPI.Common.TypeOfBoQColumn.ColumnToFieldsDefinedIntoPrices Then Return
                ReferenceName = wbsColumn.ColumnID
            Else
                Return
            End If
        End If

        ' A reference typed by hand that matches no column gives no values.
        If Varcols.ContainsKey(ReferenceName) = False Then Exit Sub
        Dim coldef As QDAPI.ColumnDefiner = Varcols(ReferenceName)
        Dim DataList As List(Of String)
        Dim ListOfKinds As List(Of String)

        ' Kind columns take their lists from the estimate by SetOfFields. PlannerKindID uses
        ' material kinds when its set of fields is text and workforce kinds otherwise; every list
        ' is sorted before it is shown.
        Select Case coldef.HardColumnName
            Case "MaterialKindID"
                DataList = estimate.GetMaterialKinds(coldef.SetOfFields)
                DataList.Sort()
                cmbRefValue.Items.AddRange(DataList.ToArray)
            Case "TimeKindID"
                ListOfKinds = estimate.GetWorkforceKinds(coldef.SetOfFields)
                ListOfKinds.Sort()
                cmbRefValue.Items.AddRange(ListOfKinds.ToArray())
            Case "PlannerKindID"
                If estimate.GetSetOfFieldInfo(coldef.SetOfFields).DataType = QDAPI.Common.EDataType.eText Then
                    DataList = estimate.GetMaterialKinds(coldef.SetOfFields)
                    DataList.Sort()
                    cmbRefValue.Items.AddRange(DataList.ToArray)
                Else
                    ListOfKinds = estimate.GetWorkforceKinds(coldef.SetOfFields)
                    ListOfKinds.Sort()
                    cmbRefValue.Items.AddRange(ListOfKinds.ToArray())
                End If

            ' Offers the sorted keys of the Gantt task id map.
            Case "TaskInGantt"
                Dim AllTaskIDs As Dictionary(Of String, String) = estimate.GetAllGanttTaskIDs(False)
                Dim AllTaskIDsAsList As New List(Of String)
                Dim totentries() As String = AllTaskIDs.Keys.ToArray
                AllTaskIDsAsList.AddRange(totentries)
                AllTaskIDsAsList.Sort()
                cmbRefValue.Items.AddRange(AllTaskIDsAsList.ToArray)
            Case Else


                ListOfKinds = Nothing
                ' ListBox 1 with inline data holds pipe-separated items. Number fields are
                ' converted to global number formatting and units are adapted. The first
                ' "[FreeInput]" marker is removed, and a blank entry is put at the top if there is
                ' none. For example, "A|B|[FreeInput]" gives "", "A", "B".
                If coldef.ListBox = 1 And coldef.ListBoxData <> "" Then
                    Dim LisBoxData As List(Of String) = coldef.ListBoxData.Split("|").ToList()
                    If coldef.FieldFormat = FieldFormat.Number Then
                        QDAPI.clGlobalization.FormatNumbersFromListToGlobal(LisBoxData)
                    End If

                    QDAPI.Common.AdaptListWithUnits(LisBoxData)

                    If LisBoxData.Contains("[FreeInput]") Then
                        LisBoxData.Remove("[FreeInput]")
                    End If
                    If Not LisBoxData.Contains("") Then
                        LisBoxData.Insert(0, "")
                    End If
                    cmbRefValue.Items.AddRange(LisBoxData.ToArray())
                Else
                    ' ListBox kinds 2 to 5 are loaded from the estimate by column id; any other
                    ' ListBox value leaves the list empty.
                    Select Case coldef.ListBox
                        Case 2, 3, 4, 5

                            ListOfKinds = estimate.GetListBoxKinds(coldef.ColumnId)

                    End Select

                    If ListOfKinds IsNot Nothing Then
                        ListOfKinds.Sort()
                        cmbRefValue.Items.AddRange(ListOfKinds.ToArray())

                    End If
                End If


        End Select

    End Sub

    ''' <summary>
    ''' Adds the leading "=" when it is missing. An overhead owner writes through
    ''' WriteGetDataFormula. Otherwise the formula goes into the BoQ, the cell's merge area turns
    ''' light green when WriteWBSEntry returns True, and the ribbon is refreshed. Any exception
    ''' shows the invalid-formula warning and keeps the dialog open without setting DialogResult.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim formula As String = txtFormula.Text
        If Not formula.StartsWith("=") Then
            formula = "=" & formula
        End If
        Try
            If ownerOverhead IsNot Nothing Then
                ownerOverhead.WriteGetDataFormula(editedCell, formula)
            Else
                estimate.WriteFormulaInBoQ(editedCell, formula)
                If estimate.WriteWBSEntry(editedCell, -1) Then
                    editedCell.MergeArea.Interior.Color = Colors.LightGreen
                End If
                frmestimate.clWBS.AdaptRibbon()
            End If
        Catch ex As Exception
            MdlCommonQDV.MsgBox(My.Resources.Resources.InvalidFormula, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Exit Sub
        End Try
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    ''' <summary>
    ''' Closes with Cancel and writes nothing to the cell.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' A new reference is a column key, so it is quoted again. The value list is refilled before
    ''' the call is rebuilt.
    ''' </summary>
    Private Sub cmbReference_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbReference.SelectedIndexChanged
        If busy = True Then Exit Sub
        busy = True
        ReferenceWithQuotes = True
        FillValueCombo()
        AdaptWithPreparedFormula()
        busy = False
    End Sub

    ''' <summary>
    ''' Copies the row's key into the combo while busy is raised, so the combo's own change handler
    ''' exits, and then does its work directly. The row is selected again and the list gets focus
    ''' back so the user can keep browsing.
    ''' </summary>
    Private Sub LwReffields_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles LwReffields.DoubleClick
        If busy = True Then Exit Sub
        busy = True
        ReferenceWithQuotes = True
        cmbReference.Text = LwReffields.SelectedItems(0).SubItems(3).Text
        FillValueCombo()
        AdaptWithPreparedFormula()
        LwReffields.SelectedItems.Item(0).Selected = True
        LwReffields.Focus()
        busy = False
    End Sub

    ''' <summary>
    ''' Rebuilds the selected call with the chosen value.
    ''' </summary>
    Private Sub cmbRefValue_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbRefValue.SelectedIndexChanged
        If busy = True Then Exit Sub
        busy = True
        AdaptWithPreparedFormula()
        busy = False
    End Sub

    ''' <summary>
    ''' A chosen sum field is a column key, so it is quoted again before the call is rebuilt.
    ''' </summary>
    Private Sub cmbSumField_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbSumField.SelectedIndexChanged
        If busy = True Then Exit Sub
        busy = True
        SumFieldWithQuotes = True
        AdaptWithPreparedFormula()
        busy = False
    End Sub

    ''' <summary>
    ''' Copies the row's key into the sum combo under busy and rebuilds the call.
    ''' </summary>
    Private Sub LwSumField_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles LwSumField.DoubleClick
        If busy = True Then Exit Sub
        busy = True
        SumFieldWithQuotes = True
        cmbSumField.Text = LwSumField.SelectedItems(0).SubItems(3).Text
        AdaptWithPreparedFormula()
        busy = False
    End Sub

    ''' <summary>
    ''' Checked means the value is a cell reference, emitted without quotes.
    ''' </summary>
    Private Sub chkRefInCell_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkRefInCell.CheckedChanged
        If busy = True Then Exit Sub
        busy = True
        RefValueWithQuotes = Not chkRefInCell.Checked
        AdaptWithPreparedFormula()
        busy = False
    End Sub

    ''' <summary>
    ''' Rebuilds the call after the options flag changes.
    ''' </summary>
    Private Sub chkUseOptions_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkUseOptions.CheckedChanged
        If busy = True Then Exit Sub
        busy = True
        AdaptWithPreparedFormula()
        busy = False
    End Sub

    ''' <summary>
    ''' Shared by the grouped and overhead-minutes boxes: either change rebuilds the call.
    ''' </summary>
    Private Sub chkGrouped_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkGrouped.CheckedChanged, chkOverheadMinutes.CheckedChanged
        If busy = True Then Exit Sub
        busy = True
        AdaptWithPreparedFormula()
        busy = False
    End Sub

    ''' <summary>
    ''' The options box is enabled only with quantities, and is cleared on every quantities change.
    ''' This runs before the busy check, so it applies to changes made from code too; this is why
    ''' the parser sets quantities before options.
    ''' </summary>
    Private Sub chkUseQuantities_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkUseQuantities.CheckedChanged
        chkUseOptions.Enabled = chkUseQuantities.Checked
        chkUseOptions.Checked = False
        If busy = True Then Exit Sub
        busy = True
        AdaptWithPreparedFormula()
        busy = False
    End Sub

    ''' <summary>
    ''' Builds a GetDataFromMinute call for a single dropped minutes cell. In a database estimate, a
    ''' locked cell that refers to base data, is not a group header and whose column needs no sum is
    ''' rejected with a warning.
    ''' </summary>
    Friend Sub DropMinutesCell(ByVal Cell As IRange)
        If Cell.CellCount <> 1 Then Exit Sub
        Dim cellInfo As clMinutes.CellInfo = frmestimate.clMinutes.GetCellInfo(Cell)

        If estimate.DatabaseOfEstimate AndAlso cellInfo.ReferenceToBase <> "" AndAlso cellInfo.IsGroupHeader <> 1 AndAlso cellInfo.Locked AndAlso Not cellInfo.coldef.NeedsSum Then
            MdlCommonQDV.MsgBox(My.Resources.Resources.OnlySumFieldsAllowed, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Exit Sub
        End If


        ' A minute line needs a 24-character task index and a positive line number; any other cell
        ' only clears the current selection (see the Else branch).
        If cellInfo.TaskIndex.Length = 24 AndAlso cellInfo.Linenumber > 0 Then
            busy = True

            Dim guidMinute As String = ""
            Dim guidboq As String = ""
            Dim parentTskIndex As String = ""
            Dim InstructionSQL As SQLiteCommand
            ' The query joins the minute to the BoQ line whose BoQLinkedToParent equals its task
            ' index, within the current progress statement. It must return exactly one row,
            ' otherwise the drop is silently ignored. If either guid is empty, guids are generated
            ' and the lookup runs a second and last time.
            For counter = 1 To 2
                'Estrazione linee
                InstructionSQL = New SQLiteCommand("Select Guid, BoQGuid, TaskIndex From Minutes m Inner Join BoQ b On m.TaskIndex = b.BoQLinkedToParent Where m.ProgressStatementItBelongs = @ProgressStatement AND b.ProgressStatementItBelongs = @ProgressStatement AND b.BoQHexindex = @TaskIndex AND m.LineNumber = @LineNumber", estimate.EstimateConnection)
                InstructionSQL.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                InstructionSQL.Parameters.AddWithValue("@TaskIndex", cellInfo.TaskIndex)
                InstructionSQL.Parameters.AddWithValue("@LineNumber", cellInfo.Linenumber)

                Dim MyDataAdapter As New SQLiteDataAdapter(InstructionSQL)
                Dim dt As New DataTable
                MyDataAdapter.Fill(dt)
                If dt.Rows.Count <> 1 Then
                    busy = False
                    Exit Sub
                End If
                guidMinute = dt.Rows(0).Item(0)
                guidboq = dt.Rows(0).Item(1)
                parentTskIndex = dt.Rows(0).Item(2)
                If guidMinute <> "" AndAlso guidboq <> "" Then Exit For
                estimate.EnsureBoQGuids()
                estimate.EnsureMinuteGuids()
            Next

            ' BoQGuid takes the BoQ guid when the returned task index differs from the cell's, or
            ' when CheckIfParent confirms the cell's task; in the remaining case it is not changed
            ' here.
            If parentTskIndex <> cellInfo.TaskIndex Then

                BoQGuid = guidboq

            Else
                If estimate.CheckIfParent(cellInfo.TaskIndex, 0) Then
                    BoQGuid = guidboq
                End If

            End If

            ' SelectedItem selects a matching entry, and Text covers a value that is not in the
            ' list.
            cmbReference.SelectedItem = "Guid"
            cmbReference.Text = "Guid"

            cmbRefValue.Text = guidMinute
            cmbSumField.SelectedItem = cellInfo.coldef.ColumnId
            cmbSumField.Text = cellInfo.coldef.ColumnId
            chkUseQuantities.Checked = False


            ' Grouping follows the MinutesGrouped global option (default True), and is forced on
            ' for base-referenced columns that need no sum.
            chkGrouped.Checked = frmestimate.GetGlobalOptionValue("MinutesGrouped", True) OrElse (cellInfo.ReferenceToBase <> "" AndAlso Not cellInfo.coldef.NeedsSum)
            ReferenceWithQuotes = True
            RefValueWithQuotes = True
            SumFieldWithQuotes = True
            ' All quote flags are reset, and False makes the call go in even at a bare caret.
            AdaptWithPreparedFormula(False)
            busy = False

        Else
            busy = True
            ' Replaces the current selection with nothing; with a bare caret the text is
            ' unchanged.
            AdaptCurrentFormula("")
            busy = False

        End If


    End Sub

    Private Sub cmbRefValue_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbRefValue.TextChanged

    End Sub

    ''' <summary>
    ''' Rebuilds with the typed value when the combo loses focus. The quote flag is re-synced to the
    ''' check box first, because parsing may have set it from the text.
    ''' </summary>
    Private Sub cmbRefValue_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles cmbRefValue.LostFocus
        If busy Then Exit Sub

        busy = True
        RefValueWithQuotes = Not chkRefInCell.Checked
        AdaptWithPreparedFormula()
        busy = False
    End Sub
    ''' <summary>
    ''' Builds a GetDataFromWBS call for a single cell dropped from the worksheet with Index 1. The
    ''' task hex index is read from column 0 of the cell's row, and the screen position from row 1
    ''' of its column. A non-numeric position throws, and the drop handler's Catch reports it.
    ''' </summary>
    Friend Sub DropWBSCell(ByVal CellInWBS As IRange)
        If CellInWBS.Worksheet.Index <> 1 OrElse CellInWBS.CellCount <> 1 Then Exit Sub
        Dim TaskHexIndex As String = CellInWBS.Worksheet.Cells(CellInWBS.Row, 0).Text
        Dim PositionOnScreen As Integer = CInt(CellInWBS.Worksheet.Cells(1, CellInWBS.Column).Value)
        If TaskHexIndex.Length = 24 Then
            Dim InstructionSQL As SQLiteCommand
            Dim linenumber As Long
            Dim guidboq As String = ""
            Dim newformula As String
            ' No BoQ row for the task means nothing is inserted. An empty guid makes the estimate
            ' generate guids, and the lookup runs once more.
            For counter = 1 To 2
                InstructionSQL = New SQLiteCommand("Select RowID, BoQIsAMinute, BoQGuid from BoQ Where BOQHexIndex = @TaskHexIndex AND ProgressStatementItBelongs = @ProgressStatement", estimate.EstimateConnection)
                InstructionSQL.Parameters.AddWithValue("@TaskHexIndex", TaskHexIndex)
                InstructionSQL.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                Dim MyDataAdapter As New SQLiteDataAdapter(InstructionSQL)
                Dim dt As New DataTable
                MyDataAdapter.Fill(dt)
                If dt.Rows.Count = 0 Then Exit Sub
                linenumber = CLng(dt.Rows(0).Item(0))
                guidboq = dt.Rows(0).Item(2)
                If guidboq <> "" Then Exit For
                estimate.EnsureBoQGuids()
            Next

            ' Both arguments are quoted. For example, screen position 5 gives
            ' GetDataFromWBS("<guid>";"5") with ";" as separator.
            newformula = String.Format("GetDataFromWBS(""{0}""" & QDAPI.Common.ListSeparator & """{1}"")", guidboq, PositionOnScreen)

            busy = True
            AdaptCurrentFormula(newformula)
            busy = False

        End If
    End Sub
    ''' <summary>
    ''' Gives the dropped overhead cell a fresh workbook name and inserts GetDataFromOverhead with
    ''' that name. A drawn 12345 becomes "WBS_00012345", and numbers are drawn again until the name
    ''' is unused in the workbook.
    ''' </summary>
    Friend Sub DropOverheadCell(ByVal CellInOverhead As IRange)
        If CellInOverhead.CellCount <> 1 Then Exit Sub
        Dim newformula As String
        Dim a As Integer
        Dim DefVar As String
        Do
            a = estimate.GetRandom(1, 90000000)

            DefVar = "WBS_" & Format(a, "00000000")
        Loop Until CellInOverhead.Worksheet.Workbook.Names.Item(DefVar) Is Nothing
        newformula = String.Format("GetDataFromOverhead(""{0}"")", DefVar)
        ' The name is defined before the call is inserted, so the workbook already resolves it.
        CellInOverhead.Worksheet.Workbook.Names.Add(DefVar, "=" & estimate.GetAddress(CellInOverhead))
        AdaptCurrentFormula(newformula)
    End Sub

    ''' <summary>
    ''' Replaces the selection, or inserts at the caret, with NewFormula. For "=A1+B1" with "B1"
    ''' selected (start 4, length 2) and NewFormula "X", the result is "=A1+X" with "X" selected at
    ''' (4, 1). Inserted text stays selected after a replacement or in an empty box, so the next
    ''' rebuild replaces it again; after a bare-caret insertion the caret moves past it.
    ''' </summary>
    Private Sub AdaptCurrentFormula(ByVal NewFormula As String)
        Dim empty As Boolean = (txtFormula.Text = "")
        Dim currentFormula As String = txtFormula.Text
        Dim startSelection As Integer = txtFormula.SelectionStart
        Dim selLength As Integer = txtFormula.SelectionLength
        currentFormula = currentFormula.Substring(0, startSelection) & NewFormula & currentFormula.Substring(startSelection + selLength)

        txtFormula.Text = currentFormula
        If selLength > 0 Or empty Then
            txtFormula.Select(startSelection, NewFormula.Length)
        Else
            txtFormula.Select(startSelection + NewFormula.Length, 0)
        End If
        ' Selecting the form and then the box puts focus back in the text box after drag-drop or
        ' clicks on other controls.
        Me.Select()
        txtFormula.Select()
    End Sub

    ''' <summary>
    ''' The payload is a workbook view; its drag format decides the kind of call (0 minutes, 1 WBS,
    ''' 2 overhead). Drops are only acted on when the view belongs to this dialog's estimate form,
    ''' and the view's active cell is used, not the drop point. Any exception is passed to MyError.
    ''' </summary>
    Private Sub txtFormula_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtFormula.DragDrop
        Try
            Dim wvb As MelneRia.MyWorkbookView = Nothing
            Dim source As Integer
            If e.Data.GetDataPresent(MelneRia.DragDrop.DragWBVCell) Then
                wvb = e.Data.GetData(MelneRia.DragDrop.DragWBVCell)
                source = 1
            ElseIf e.Data.GetDataPresent(MelneRia.DragDrop.DragOverheadCell) Then
                wvb = e.Data.GetData(MelneRia.DragDrop.DragOverheadCell)
                source = 2
            ElseIf e.Data.GetDataPresent(MelneRia.DragDrop.DragMinutesCell) Then
                wvb = e.Data.GetData(MelneRia.DragDrop.DragMinutesCell)
                source = 0
            Else
                Exit Sub
            End If


            If wvb.FindForm Is Me.frmestimate Then
                Select Case source
                    Case 0
                        DropMinutesCell(wvb.ActiveCell)
                    Case 1
                        DropWBSCell(wvb.ActiveCell)
                    Case 2
                        DropOverheadCell(wvb.ActiveCell)

                End Select
            End If

        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)

        End Try
    End Sub

    ''' <summary>
    ''' Uses the same test as DragDrop, so the cursor shows a drop only for the three cell formats
    ''' coming from this estimate's form.
    ''' </summary>
    Private Sub txtFormula_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtFormula.DragOver
        Dim wvb As MelneRia.MyWorkbookView = Nothing

        Dim effect As DragDropEffects = DragDropEffects.All
        If e.Data.GetDataPresent(MelneRia.DragDrop.DragWBVCell) Then
            wvb = e.Data.GetData(MelneRia.DragDrop.DragWBVCell)
        ElseIf e.Data.GetDataPresent(MelneRia.DragDrop.DragOverheadCell) Then
            wvb = e.Data.GetData(MelneRia.DragDrop.DragOverheadCell)
        ElseIf e.Data.GetDataPresent(MelneRia.DragDrop.DragMinutesCell) Then
            wvb = e.Data.GetData(MelneRia.DragDrop.DragMinutesCell)
        End If

        If wvb IsNot Nothing AndAlso wvb.FindForm Is Me.frmestimate Then
            e.Effect = effect
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    ''' <summary>
    ''' Returns a copy of the same length in which the parentheses of calls nested inside a GetData
    ''' call become "[" and "]" and their list separators become "|". Each swap is one character for
    ''' one, so positions still match the original text, which Selection relies on. For
    ''' "=GetDataFromWBS(A(1;2);3)" with ";", the first ")" is at 21 and the nearest "(" before it
    ''' is at 17, after the call's own "(" at 15. These become "[" and "]", giving
    ''' "=GetDataFromWBS(A[1|2];3)". The next pass finds the call's own ")" and moves on.
    ''' </summary>
    Private Function GetNormalizedFormula(ByVal formula As String) As String
        Dim Indice As Integer = 0
        Do
            Dim aidx As Integer = formula.ToLower.IndexOf("getdata", Indice)
            If aidx < 0 Then Exit Do
            Dim aOpenQuote As Integer = formula.IndexOf("(", aidx)

            ' The search starts from Indice, not from the call, so a ")" before the call is
            ' skipped by the Else branch that moves Indice past it.
            Dim aCloseQuote As Integer = formula.IndexOf(")", Indice)
            If aCloseQuote <= 0 Then Exit Do
            Dim LastOpenQuote As Integer = formula.Substring(0, aCloseQuote).LastIndexOf("(")
            If LastOpenQuote > aOpenQuote Then
                formula = formula.Substring(0, LastOpenQuote) & "[" & formula.Substring(LastOpenQuote + 1)
                formula = formula.Substring(0, aCloseQuote) & "]" & formula.Substring(aCloseQuote + 1)
                For Indexsub = LastOpenQuote To aCloseQuote
                    If formula.Substring(Indexsub, 1) = QDAPI.Common.ListSeparator Then
                        formula = formula.Substring(0, Indexsub) & "|" & formula.Substring(Indexsub + 1)

                    End If
                Next
            Else
                Indice = aCloseQuote + 1
            End If
        Loop
        Return formula
    End Function
    ''' <summary>
    ''' Turns all builder controls on or off together; options stay disabled unless quantities is
    ''' also checked.
    ''' </summary>
    Private Sub EnableDisableSelections(ByVal Enable As Boolean)
        cmbReference.Enabled = Enable
        cmbRefValue.Enabled = Enable
        cmbSumField.Enabled = Enable
        chkUseQuantities.Enabled = Enable
        chkUseOptions.Enabled = Enable AndAlso chkUseQuantities.Checked
        chkGrouped.Enabled = Enable
        chkOverheadMinutes.Enabled = Enable
        btnInsert.Enabled = Enable
        TxbSearch.Enabled = Enable
        btnInfo1.Enabled = Enable
        TabControl.Enabled = Enable


    End Sub

    ''' <summary>
    ''' Returns True when the caret lies inside a GetData call. Opening is then the start of its
    ''' name and Closing its ")", both valid positions in the original text. A GetData that starts
    ''' after the caret but before the next ")" means the caret is outside any call. The caret is
    ''' raised to 2, or to the text length when the text is shorter, so a caret at or right after
    ''' the leading "=" counts as inside a call starting at index 1.
    ''' </summary>
    Private Function CheckIfInGetdataField(ByRef Opening As Integer, ByRef Closing As Integer) As Boolean
        Dim formula As String
        Dim idx As Integer = txtFormula.SelectionStart
        If txtFormula.TextLength > 0 And idx < 2 Then idx = Math.Min(2, txtFormula.TextLength)
        ' Normalizing keeps the ")" of a nested call from being taken as the end of the GetData
        ' call.
        formula = GetNormalizedFormula(txtFormula.Text)

        Closing = formula.IndexOf(")", idx)
        If Closing < 0 Then Return False
        Opening = formula.ToLower.IndexOf("getdata", idx)
        If Opening > 0 And Opening < Closing Then
            Return False
        ElseIf Opening < 0 Or Closing < Opening Then
            ' With no call start between the caret and the ")", the nearest one before it is used.
            ' For "=1+GetDataFromOverhead("N")" with the caret at 12, Closing is 26, no call
            ' starts after 12, and the backward search finds 3, so the caret is inside.
            Dim Sub1OfFormula As String = formula.ToLower.Substring(0, Closing)
            Opening = Sub1OfFormula.LastIndexOf("getdata")
        End If
        If Opening < 0 Then Return False
        If Closing > Opening Then Return True
        Return False

    End Function

    ''' <summary>
    ''' True after Selection has highlighted a whole call; the arrow keys then shrink it to a caret
    ''' instead of running the normal check.
    ''' </summary>
    Dim txtSelected As Boolean = False
    Dim OldSelectionStart As Integer = 0
    Dim OldSelectionLenght As Integer = 0
    ''' <summary>
    ''' With False, only disables the builder controls (keyboard moves, which Timer1 re-checks).
    ''' With True, a caret inside a call selects the whole call and loads its arguments into the
    ''' controls; otherwise the controls are enabled for a new call. Callers raise busy, so the
    ''' control changes do not rebuild the formula.
    ''' </summary>
    Private Sub Selection(ByVal SelectRange As Boolean)
        OldSelectionLenght = txtFormula.SelectionLength
        OldSelectionStart = txtFormula.SelectionStart
        txtSelected = False
        If Not SelectRange Then
            EnableDisableSelections(False)
            Exit Sub
        End If
        ' One command object serves whichever lookup branch runs below.
        Dim InstructionSQL As New SQLiteCommand("", estimate.EstimateConnection)

        Dim formula As String = GetNormalizedFormula(txtFormula.Text)
        Dim aOpenQuote As Integer
        Dim aCloseQuote As Integer
        If CheckIfInGetdataField(aOpenQuote, aCloseQuote) Then
            txtFormula.Select(aOpenQuote, aCloseQuote - aOpenQuote + 1)
            OldSelectionLenght = txtFormula.SelectionLength
            OldSelectionStart = txtFormula.SelectionStart
            txtSelected = True
        Else
            EnableDisableSelections(True)
        End If

        If txtSelected Then
            ' Searched in the normalized text, so these are the call's own parentheses even when
            ' its arguments contain nested calls.
            Dim OpenOriginal As Integer = formula.IndexOf("(", txtFormula.SelectionStart)
            Dim CloseOriginal As Integer = formula.IndexOf(")", txtFormula.SelectionStart)

            If CloseOriginal < OpenOriginal Then Exit Sub


            ' GetDataFromMinute and GetDataFromWBSExtended share the layout of their first five
            ' arguments; later ones only occur in the minute form.
            If txtFormula.SelectedText.ToLower.StartsWith("getdatafromminute") OrElse txtFormula.SelectedText.ToLower.StartsWith("getdatafromwbsextended") Then


                ' Splits the normalized text so separators inside nested calls are ignored, then
                ' cuts the original text by the piece lengths, advancing one extra character per
                ' separator. Normalized pieces "A[1|2]" and "3" (lengths 6 and 1) give back the
                ' original "A(1;2)" and "3".
                Dim parts As String = txtFormula.Text.Substring(OpenOriginal + 1, CloseOriginal - OpenOriginal - 1)
                Dim PartsNormalized() As String = formula.Substring(OpenOriginal + 1, CloseOriginal - OpenOriginal - 1).Split(QDAPI.Common.ListSeparator)
                Dim partsSeparated(PartsNormalized.Length - 1) As String
                Dim totchars As Integer = 0
                For counter = 0 To PartsNormalized.Length - 1
                    partsSeparated(counter) = parts.Substring(totchars, PartsNormalized(counter).Length())
                    totchars = totchars + PartsNormalized(counter).Length + 1
                Next

                Dim reference As String = ""
                Dim RefValue As String = ""
                Dim SumField As String = ""
                Dim UseQuantities As String = ""
                Dim UseOptions As String = ""
                Dim Grouped As String = ""
                Dim NoData As String = ""

                ' A leading quote on each of the first three arguments sets its quote flag, so raw
                ' cell addresses are written back raw. A quoted reference or sum field that is no
                ' longer in its combo triggers a warning; unquoted ones are accepted as they are.
                If partsSeparated.Length >= 3 Then
                    Dim fieldtmp As String = partsSeparated(0).Trim()
                    Dim ValueTmp As String = partsSeparated(1).Trim()
                    Dim SumFieldTmp As String = partsSeparated(2).Trim()

                    ReferenceWithQuotes = fieldtmp.StartsWith(Chr(34))
                    RefValueWithQuotes = ValueTmp.StartsWith(Chr(34))
                    SumFieldWithQuotes = SumFieldTmp.StartsWith(Chr(34))

                    reference = fieldtmp.Trim(Chr(34))
                    RefValue = ValueTmp.Trim(Chr(34))
                    SumField = SumFieldTmp.Trim(Chr(34))

                    cmbReference.Text = reference
                    If cmbReference.Items.Contains(reference) Then
                        cmbReference.SelectedItem = reference
                    ElseIf fieldtmp.StartsWith(Chr(34)) Then
                        MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.ReferenceDoesNotLongerExist, reference), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    End If

                    cmbRefValue.Text = RefValue
                    cmbRefValue.SelectedItem = RefValue
                    cmbSumField.Text = SumField
                    If cmbSumField.Items.Contains(SumField) Then
                        cmbSumField.SelectedItem = SumField
                    ElseIf SumFieldTmp.StartsWith(Chr(34)) Then
                        MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.SumfieldDoesNotLongerExist, SumField), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    End If

                    ' Run after the reference is set, so the value list matches the parsed field.
                    FillValueCombo()
                End If
                ' The seventh argument is the BoQ guid; a shorter call clears it, so the next
                ' rebuild writes an empty guid.
                If partsSeparated.Length >= 7 Then BoQGuid = partsSeparated(6).Trim().Trim(Chr(34)) Else BoQGuid = ""


                ' For a Guid reference, the minute row is looked up by its guid, narrowed by the
                ' BoQ guid when there is one, and with task indexes limited to those starting with
                ' '001'. The first row, when found outside overhead mode, replaces the environment
                ' stack with one new environment for that sum column, task, line and row. The
                ' estimate then switches to the minutes view on that task before focus returns to
                ' this dialog.
                If reference.ToLower = "guid" Then
                    If BoQGuid <> "" Then
                        InstructionSQL.CommandText = "Select b.BoQHexindex, m.LineNumber, m.RowID From Minutes m Inner Join BoQ b ON m.Taskindex = b.BoQLinkedToParent Where m.ProgressStatementItBelongs = @ProgressStatement AND b.ProgressStatementItBelongs = @ProgressStatement AND m.Guid = @RefValue AND b.BoQGuid = @BoQGuid AND taskindex like '001%' "
                        InstructionSQL.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                        InstructionSQL.Parameters.AddWithValue("@RefValue", RefValue)
                        InstructionSQL.Parameters.AddWithValue("@BoQGuid", BoQGuid)
                    Else
                        InstructionSQL.CommandText = "Select m.Taskindex, m.LineNumber, m.RowID From Minutes m Where m.ProgressStatementItBelongs = @ProgressStatement AND m.Guid = @RefValue AND taskindex like '001%' "
                        InstructionSQL.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                        InstructionSQL.Parameters.AddWithValue("@RefValue", RefValue)
                    End If

                    Dim myDataAdapter As New SQLiteDataAdapter(InstructionSQL)
                    Dim dt As New DataTable
                    myDataAdapter.Fill(dt)
                    If dt.Rows.Count > 0 AndAlso Not ForOverhead Then
                        Dim dr As DataRow = dt.Rows(0)
                        frmestimate.CurrentEnvironment = New frmEstimate.MyEnvironment
                        frmestimate.EnvironmentStack.Clear()
                        frmestimate.EnvironmentStack.Push(frmestimate.CurrentEnvironment)
                        frmestimate.CurrentEnvironment.HardColumn = SumField
                        frmestimate.CurrentEnvironment.taskindex = dr.Item(0).ToString
                        frmestimate.CurrentEnvironment.linenumber = CInt(dr.Item(1))
                        frmestimate.CurrentEnvironment.RowID = CLng(dr.Item(2))

                        Dim wai As String = frmestimate.WhereAmI2(False)

                        frmestimate.SwitchToMinutes(False, False)

                        frmestimate.clMinutes.OpenView(frmestimate.CurrentEnvironment.taskindex, True)
                        If frmestimate.MdiParent IsNot Nothing Then frmestimate.MdiParent.Select()
                        Me.frmestimate.Select()
                        frmestimate.wbViewWBS.SelectAndBringToFront()
                    End If
                    Me.Select()
                End If
                ' Mirrors the parsed quote state; its CheckedChanged handler exits because busy is
                ' raised.
                chkRefInCell.Checked = Not RefValueWithQuotes

                ' Arguments four to eight must read true or false (any case, quotes removed).
                ' Anything else, such as a cell address, disables the builder and stops parsing,
                ' leaving the call selected for hand editing. Quantities is set before options
                ' because its handler clears options.
                If partsSeparated.Length >= 4 Then
                    UseQuantities = partsSeparated(3).Trim().Trim(Chr(34))
                    If UseQuantities.ToLower <> "true" AndAlso UseQuantities.ToLower <> "false" Then
                        EnableDisableSelections(False)
                        Exit Sub
                    End If
                    chkUseQuantities.Checked = UseQuantities.ToLower = "true"
                End If
                If partsSeparated.Length >= 5 Then
                    UseOptions = partsSeparated(4).Trim().Trim(Chr(34))
                    If UseOptions.ToLower <> "true" AndAlso UseOptions.ToLower <> "false" Then
                        EnableDisableSelections(False)
                        Exit Sub
                    End If
                    chkUseOptions.Checked = UseOptions.ToLower = "true"

                End If
                If partsSeparated.Length >= 6 Then
                    Grouped = partsSeparated(5).Trim().Trim(Chr(34))
                    If Grouped.ToLower <> "true" AndAlso Grouped.ToLower <> "false" Then
                        EnableDisableSelections(False)
                        Exit Sub
                    End If
                    chkGrouped.Checked = Grouped.ToLower = "true"
                End If

                ' Only an eighth argument changes the overhead-minutes box; a seven-argument call
                ' leaves it as it was.
                If partsSeparated.Length >= 8 Then
                    NoData = partsSeparated(7).Trim().Trim(Chr(34))
                    If NoData.ToLower <> "true" AndAlso NoData.ToLower <> "false" Then
                        EnableDisableSelections(False)
                        Exit Sub
                    End If
                    chkOverheadMinutes.Checked = NoData.ToLower = "true"
                End If
                EnableDisableSelections(True)

            ElseIf txtFormula.SelectedText.ToLower.StartsWith("getdatafromwbs") Then
                EnableDisableSelections(False)

                Dim parts() As String = txtFormula.Text.Substring(OpenOriginal + 1, CloseOriginal - OpenOriginal - 1).Split(QDAPI.Common.ListSeparator)

                ' Only a two-argument call is resolved: the first argument is looked up as a BoQ
                ' guid and the second is the screen position. Exactly one row navigates there, no
                ' row warns that the task is gone, and several rows do nothing.
                If parts.Length = 2 Then
                    Dim referredTaskHex As String = parts(0).Trim(Chr(34))
                    Dim ReferredPosition As String = parts(1).Trim(Chr(34))

                    InstructionSQL.CommandText = "Select BOQHexIndex, BOQPosOnScreen from BoQ Where ProgressStatementItBelongs = @ProgressStatement AND BoQGuid = @BoQGuid"
                    InstructionSQL.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                    InstructionSQL.Parameters.AddWithValue("@BoQGuid", referredTaskHex)
                    Dim myDataAdapter As New SQLiteDataAdapter(InstructionSQL)
                    Dim dt As New DataTable
                    myDataAdapter.Fill(dt)
                    If dt.Rows.Count = 1 Then
                        Dim newGuid As String = dt.Rows(0).Item(0).ToString()
                        ' The stored screen position is raised by one before it is passed to
                        ' navigation.
                        Dim PosOnScreen As Integer = CInt(dt.Rows(0).Item(1) + 1)


                        ' The view code from WhereAmI2 picks the path: for C1B the BoQ view is
                        ' brought forward first, for B navigation happens in place, and otherwise
                        ' the estimate switches to the BoQ. Except for B, focus then goes back to
                        ' the estimate form and its WBS view.
                        Select Case frmestimate.WhereAmI2(False)
                            Case "C1B"
                                frmestimate.wbViewBoQ.SelectAndBringToFront()
                                frmestimate.clBoq.NavigateToTaskAndRow(newGuid, PosOnScreen, ReferredPosition, ReferredPosition > 1, False)
                                If frmestimate.MdiParent IsNot Nothing Then frmestimate.MdiParent.Select()
                                Me.frmestimate.Select()
                                frmestimate.wbViewWBS.SelectAndBringToFront()
                            Case "B"
                                frmestimate.clBoq.NavigateToTaskAndRow(newGuid, PosOnScreen, ReferredPosition, ReferredPosition > 1, False)
                            Case Else
                                frmestimate.SwitchToBoQ(False)
                                frmestimate.clBoq.NavigateToTaskAndRow(newGuid, PosOnScreen, ReferredPosition, ReferredPosition > 1, False)
                                If frmestimate.MdiParent IsNot Nothing Then frmestimate.MdiParent.Select()
                                Me.frmestimate.Select()
                                frmestimate.wbViewWBS.SelectAndBringToFront()

                        End Select
                        ' The tree view and, when shown, the summary window are updated to the
                        ' task, and focus returns to this dialog.
                        frmestimate.TreeViewAdapt(newGuid, "", 0, True, False)
                        If frmestimate.frmSum IsNot Nothing Then frmestimate.frmSum.Adapt(frmSummary.type.Selection)

                        Me.Select()
                        Exit Sub
                    ElseIf dt.Rows.Count = 0 Then
                        MdlCommonQDV.MsgBox(My.Resources.Resources.ReferredTaskDoesNotExist, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Exit Sub
                    End If

                End If

            ElseIf txtFormula.SelectedText.ToLower.StartsWith("getdatafromoverhead") Then
                EnableDisableSelections(False)
                Dim parts As String = txtFormula.Text.Substring(OpenOriginal + 1, CloseOriginal - OpenOriginal - 1)
                parts = parts.Trim(Chr(34))
                Select Case frmestimate.WhereAmI2(False)
                    Case "O", "C1O"
                        frmestimate.wbViewOverhead.SelectAndBringToFront()
                        If frmestimate.wbViewOverhead.ActiveWorkbookSet.Workbooks("Overhead") IsNot Nothing AndAlso frmestimate.wbViewOverhead.ActiveWorkbookSet.Workbooks("Overhead").Names.Item(parts) IsNot Nothing Then
                            Dim newrange As IRange = frmestimate.wbViewOverhead.ActiveWorkbookSet.Workbooks("Overhead").Names.Item(parts).RefersToRange
                            If newrange IsNot Nothing Then

                                frmestimate.clOverhead.ConformToRange(newrange)
                            End If
                        End If

                        frmestimate.wbViewWBS.SelectAndBringToFront()
                        Me.Select()
                        txtFormula.Select(aOpenQuote, aCloseQuote - aOpenQuote + 1)
                        Exit Sub
                    ' Outside the overhead views the estimate switches to the overhead first, then
                    ' focus goes back through the estimate form and its WBS view to this dialog.
                    Case Else
                        frmestimate.SwitchToOverhead()
                        If frmestimate.wbViewOverhead.ActiveWorkbookSet.Workbooks("Overhead") IsNot Nothing AndAlso frmestimate.wbViewOverhead.ActiveWorkbookSet.Workbooks("Overhead").Names.Item(parts) IsNot Nothing Then
                            Dim newrange As IRange = frmestimate.wbViewOverhead.ActiveWorkbookSet.Workbooks("Overhead").Names.Item(parts).RefersToRange
                            If newrange IsNot Nothing Then

                                frmestimate.clOverhead.ConformToRange(newrange)
                            End If
                        End If

                        If frmestimate.MdiParent IsNot Nothing Then frmestimate.MdiParent.Select()
                        Me.frmestimate.Select()
                        frmestimate.wbViewWBS.SelectAndBringToFront()
                        Me.Select()
                        txtFormula.Select(aOpenQuote, aCloseQuote - aOpenQuote + 1)

                End Select

            End If
        End If
    End Sub

    ''' <summary>
    ''' Both branches call Selection(True), so every left click re-checks the caret position and
    ''' re-parses the call under it; busy keeps the control updates from rebuilding the formula.
    ''' </summary>
    Private Sub txtFormula_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtFormula.MouseClick
        busy = True
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            If txtFormula.SelectionLength > 0 Or (txtFormula.SelectionStart > OldSelectionStart And txtFormula.SelectionStart < OldSelectionStart + OldSelectionLenght) Then
                Selection(True)
            Else
                Selection(True)
            End If
        End If
        busy = False
    End Sub

    ''' <summary>
    ''' One-shot check started by the arrow keys, run after the text box has moved the caret. A
    ''' caret inside a call disables the builder (only a click selects and parses a call), a caret
    ''' outside enables it, and then the timer stops itself.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        busy = True
        txtFormula.Focus()
        txtFormula.Select()
        Dim aOpenQuote As Integer
        Dim aCloseQuote As Integer

        If CheckIfInGetdataField(aOpenQuote, aCloseQuote) Then
            EnableDisableSelections(False)
        Else
            EnableDisableSelections(True)
        End If

        Timer1.Stop()
        busy = False

    End Sub

    ''' <summary>
    ''' While a whole call is highlighted, Left or Up puts the caret one character after its start
    ''' and Right or Down one before its end, clamped at 0. For a selection starting at 3 with
    ''' length 24, that is 4 or 26. Otherwise the builder is disabled and Timer1 re-checks once the
    ''' key has moved the caret.
    ''' </summary>
    Private Sub txtFormula_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFormula.KeyDown

        busy = True
        Dim NewSelectionStart As Integer = 0
        Select Case e.KeyCode
            Case Keys.Left, Keys.Up
                If Not txtSelected Then
                    Selection(False)
                    Timer1.Start()
                Else
                    NewSelectionStart = txtFormula.SelectionStart + 1
                    txtFormula.Select(NewSelectionStart, 0)
                    txtSelected = False
                End If

            Case Keys.Right, Keys.Down
                If Not txtSelected Then
                    Selection(False)
                    Timer1.Start()
                Else
                    NewSelectionStart = If(txtFormula.SelectionStart + txtFormula.SelectionLength - 1 < 0, 0, txtFormula.SelectionStart + txtFormula.SelectionLength - 1)
                    txtFormula.Select(NewSelectionStart, 0)
                    txtSelected = False
                End If
        End Select
        busy = False
    End Sub

    ''' <summary>
    ''' The value tab has no list view, so SelectedListView gives Nothing there and the search box
    ''' and search button are disabled while it is shown.
    ''' </summary>
    Private Sub TabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TabControl.SelectedIndexChanged
        If TabControl.SelectedTab Is TabValue Then
            TxbSearch.Enabled = False
            btnInfo1.Enabled = False
        Else
            TxbSearch.Enabled = True
            btnInfo1.Enabled = True
        End If
        ListView1 = SelectedListView

    End Sub

    ''' <summary>
    ''' Takes the selected rows of both list views, whichever tab is shown, refills the values and
    ''' inserts the call even at a bare caret.
    ''' </summary>
    Private Sub btnInsert_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInsert.Click
        busy = True
        If LwReffields.SelectedItems.Count > 0 Then cmbReference.Text = LwReffields.SelectedItems(0).SubItems(3).Text


        If LwSumField.SelectedItems.Count > 0 Then cmbSumField.Text = LwSumField.SelectedItems(0).SubItems(3).Text
        FillValueCombo()
        AdaptWithPreparedFormula(False)
        busy = False

    End Sub

    '###################################################################################
    'Ricerca in liste
    '###################################################################################

    Private Sub TxbSearch_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles TxbSearch.GotFocus

        ' Selects the whole search text so typing replaces it.
        TxbSearch.Select(0, TxbSearch.TextLength)

    End Sub

    ''' <summary>
    ''' F3, from the search box, either list or the search button, moves the start one row past the
    ''' last match and runs the search again. HideSelection is turned off so the found row stays
    ''' highlighted while focus is elsewhere.
    ''' </summary>
    Private Sub TxbSearch_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TxbSearch.KeyDown, LwReffields.KeyDown, LwSumField.KeyDown, btnInfo1.KeyDown
        Select Case e.KeyCode

            Case Keys.F3
                NextResearch = NextResearch + 1
                TxbSearch_TextChanged(sender, e)
                ListView1.HideSelection = False
        End Select

    End Sub

    Private Sub TxbSearch_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TxbSearch.MouseClick
        TxbSearch.Select(0, TxbSearch.TextLength)
    End Sub

    ''' <summary>
    ''' First colours every matching row, then selects and scrolls to the first match at or after
    ''' NextResearch. When nothing matches from a non-zero start, the search starts once more from
    ''' row 0. With matches at rows 2 and 7, F3 after row 7 starts at 8, finds nothing, resets to 0
    ''' and lands on row 2.
    ''' </summary>
    Private Sub TxbSearch_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TxbSearch.TextChanged
        WantedElement()

        If NextResearch >= ListView1.Items.Count Then NextResearch = 0
        Dim wanted As Integer = ReturnRow(ListView1, TxbSearch.Text)
        If wanted <> -1 Then
            ListView1.Items(wanted).Selected = True
            ListView1.Items(wanted).Focused = True
            ListView1.TopItem = ListView1.Items(wanted)
            NextResearch = wanted
        Else
            If NextResearch <> 0 Then
                NextResearch = 0
                TxbSearch_TextChanged(sender, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scans ListView1 from NextResearch, joining every column's text with spaces, and returns the
    ''' first row containing the search text in any case, or -1 after playing the asterisk sound.
    ''' Empty search text matches the first row scanned.
    ''' </summary>
    Public Function ReturnRow(ByVal Lview As ListView, ByVal TxtSearch As String) As Integer
        Dim i As Integer

        For i = NextResearch To ListView1.Items.Count - 1
            Dim IsThis As String = ""
            For g = 0 To ListView1.Items(i).SubItems.Count - 1
                IsThis = IsThis & " " & ListView1.Items(i).SubItems(g).Text     'appendo il testo di ogni colonna all'interno di IsThis
            Next

            If IsThis.ToUpper.Contains(TxtSearch.ToUpper) Then       'Cerca se il testo è contenuto 
                Return i
            End If
        Next
        My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk) 'adesso ti faccio sapere se ci sonoo
        Return -1
    End Function

    ''' <summary>
    ''' Shows the hint label to the left of the button and 16 pixels below its top.
    ''' </summary>
    Private Sub btnInfo_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo.MouseHover
        Dim F As Point
        F.X = btnInfo.Location.X - lblText.Width - 3
        F.Y = btnInfo.Location.Y + 16
        lblText.Location = F
        lblText.Visible = True
    End Sub

    ''' <summary>
    ''' Hides the hint label when the mouse leaves the button.
    ''' </summary>
    Private Sub btnInfo_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo.MouseLeave
        lblText.Visible = False
    End Sub

    ''' <summary>
    ''' Shows this hint label to the left of the button and above it, so it does not cover the list
    ''' below.
    ''' </summary>
    Private Sub btnInfo1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo1.MouseHover
        Dim F As Point
        F.X = btnInfo1.Location.X - lblText1.Width - 3
        F.Y = btnInfo1.Location.Y - lblText1.Height - 3
        lblText1.Location = F
        lblText1.Visible = True
    End Sub

    Private Sub btnInfo1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo1.MouseLeave
        lblText1.Visible = False
    End Sub

    ''' <summary>
    ''' The search starts again from the top and all matches are coloured.
    ''' </summary>
    Private Sub btnInfo1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo1.Click
        NextResearch = 0
        WantedElement()
    End Sub

    ''' <summary>
    ''' Restores the alternating stripes, then paints every row that contains the search text, and
    ''' plays the asterisk sound when no row matches. HideSelection is turned on so only the painted
    ''' colours mark matches.
    ''' </summary>
    Private Sub WantedElement()
        Dim TrovatoOne As Boolean
        ListView1.HideSelection = True
        Dim TrovatoAlternativColor As Boolean

        For i = 0 To ListView1.Items.Count - 1        'metto tutti gli elementi in AliceBlue
            If TrovatoAlternativColor = True Then
                ListView1.Items(i).BackColor = Color.AliceBlue
            Else
                ListView1.Items(i).BackColor = SystemColors.Window
            End If
            TrovatoAlternativColor = Not TrovatoAlternativColor
        Next

        For i = 0 To ListView1.Items.Count - 1

            Dim AllToSearch As String = ""
            For g = 0 To ListView1.Items(i).SubItems.Count - 1 ' unisco in una stringa tutte le celle
                AllToSearch = AllToSearch & " " & ListView1.Items(i).SubItems(g).Text
            Next

            If AllToSearch.ToUpper.Contains(TxbSearch.Text.ToUpper) Then ' di ogni riga,prendo da ogni colonna e le giunto 'InsieIsAnArea per fare una ricerca globale su tutto l'area
                ListView1.Items(i).BackColor = Color.LightSteelBlue
                TrovatoOne = True
            End If
        Next

        If TrovatoOne = False Then
            My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
        End If
    End Sub

    ''' <summary>
    ''' Even rows get the window colour and odd rows AliceBlue, the same striping that WantedElement
    ''' restores.
    ''' </summary>
    Private Sub colorLine(ByRef ListView1 As ListView)
        Dim TrovatoAlternativColor As Boolean
        For i As Integer = 0 To ListView1.Items.Count - 1
            If TrovatoAlternativColor = True Then
                ListView1.Items(i).BackColor = Color.AliceBlue           'se Trovatoalternativocolor=TRUE lavora su blu
            Else
                ListView1.Items(i).BackColor = SystemColors.Window       ' Se Trovato alternativo color = false allora lavora su bianco
            End If
            TrovatoAlternativColor = Not TrovatoAlternativColor               ' cambio True in False e False in True
        Next
    End Sub

    ''' <summary>
    ''' Shows the field hint label left of its button, 16 pixels below the button's top.
    ''' </summary>
    Private Sub btnInfoField_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnInfoField.MouseHover
        Dim F As Point
        F.X = btnInfoField.Location.X - LblInfoField.Width - 3
        F.Y = btnInfoField.Location.Y + 16
        LblInfoField.Location = F
        LblInfoField.Visible = True

    End Sub

    Private Sub btnInfoField_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles btnInfoField.MouseLeave
        LblInfoField.Visible = False

    End Sub

    ''' <summary>
    ''' Shows the value hint label left of its button, 16 pixels below the button's top.
    ''' </summary>
    Private Sub btnInfoValue_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnInfoValue.MouseHover
        Dim F As Point
        F.X = btnInfoValue.Location.X - LblInfoValue.Width - 3
        F.Y = btnInfoValue.Location.Y + 16
        LblInfoValue.Location = F
        LblInfoValue.Visible = True

    End Sub

    Private Sub LblInfoValue_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles btnInfoValue.MouseLeave
        LblInfoValue.Visible = False

    End Sub

    ''' <summary>
    ''' Shows the second value hint label in the same place relative to its own button.
    ''' </summary>
    Private Sub btnInfoValue2_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnInfoValue2.MouseHover
        Dim F As Point
        F.X = btnInfoValue2.Location.X - LblInfoValue2.Width - 3
        F.Y = btnInfoValue2.Location.Y + 16
        LblInfoValue2.Location = F
        LblInfoValue2.Visible = True

    End Sub

    Private Sub LblInfoValue2_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles btnInfoValue2.MouseLeave
        LblInfoValue2.Visible = False

    End Sub

    ''' <summary>
    ''' Shows the sum hint label left of its button, 16 pixels below the button's top.
    ''' </summary>
    Private Sub btnInfoSum_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnInfoSum.MouseHover
        Dim F As Point
        F.X = btnInfoSum.Location.X - LblInfoSum.Width - 3
        F.Y = btnInfoSum.Location.Y + 16
        LblInfoSum.Location = F
        LblInfoSum.Visible = True

    End Sub

    Private Sub btnInfoSum_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles btnInfoSum.MouseLeave
        LblInfoSum.Visible = False

    End Sub
End Class
End Namespace
