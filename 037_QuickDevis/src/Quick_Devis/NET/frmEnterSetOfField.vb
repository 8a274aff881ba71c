' A dialog lets the user pick a named set of fields from the estimate's column definitions and
' applies it to a merged worksheet cell whose columns carry field codes in row 7. Load fills the
' combo box, preselects the cell's current text and ticks option boxes from the suffixes found in
' row 7. Changing the selection shows either the material options or the group-of-works options,
' but only when extra fields are allowed. OK resolves the chosen name to its key and calls
' WriteValues, which rewrites the row-7 codes with the new key while the sheet is unprotected.
' SetOfField holds the chosen key after OK and is reset to empty on Cancel.
Namespace Quick_Devis.NET
Public Class frmEnterSetOfField

    Private Cell As SpreadsheetGear.IRange
    Private estimate As QDAPI.Estimate
    Private AllowExtraFields As Boolean
    ''' <summary>
    ''' Maps display name (SetOfFieldNameL) to set-of-field key, sorted by name; when several column
    ''' definitions share a name, the first one seen is kept and later ones are skipped.
    ''' </summary>
    Private SetOfFields As New SortedList(Of String, String)
    Friend SetOfField As String = ""
    Private SetOfFieldName As String = ""
    Dim varcols As Dictionary(Of String, QDAPI.ColumnDefiner)
    ''' <summary>
    ''' Changed only by the selection handler; Load reads it to decide whether a coefficient column
    ''' ticks Negotiation or Efficiency.
    ''' </summary>
    Friend IsMaterialSetOfField As Boolean = False

    Public Sub New(estimate As QDAPI.Estimate, ActiveCell As SpreadsheetGear.IRange, AllowExtraFields As Boolean)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.estimate = estimate
        Cell = ActiveCell
        Me.AllowExtraFields = AllowExtraFields
    End Sub

    Private Sub frmEnterSetOfField_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Kept in a field because the selection handler looks up the key & "_KindID" definition in
        ' it.
        varcols = estimate.GetColumnDefinitionMap()
        For Each coldef In varcols.Values
            If coldef.SetOfFields <> "" Then
                Dim FullNameList As String = coldef.SetOfFieldNameL
                If Not SetOfFields.ContainsKey(FullNameList) Then
                    SetOfFields.Add(FullNameList, coldef.SetOfFields)
                End If
            End If
        Next
        cmbSetOfFields.Items.AddRange(SetOfFields.Keys.ToArray)

        ' Every option box starts hidden; the selection handler reveals one group according to
        ' where the chosen set comes from.
        chkCostAfterRebate.Visible = False
        chkEfficiency.Visible = False
        chkGrossTime.Visible = False
        chkNegotiation.Visible = False
        chkPublicCost.Visible = False
        chkRebate.Visible = False
        chkTotalTime.Visible = False

        If Not Cell Is Nothing Then
            Dim _SetOfFields As String = Cell.Text
            ' If the cell text matches a name, this raises SelectedIndexChanged, which sets
            ' visibility and IsMaterialSetOfField before the loop below reads them.
            cmbSetOfFields.SelectedItem = _SetOfFields
            With Cell.Worksheet
                ' Walks every column under the merged cell; for a merge starting at column 5 and
                ' spanning 5 columns, i runs from 5 to 9.
                For i As Integer = Cell.MergeArea.Column To Cell.MergeArea.Column + Cell.MergeArea.ColumnCount - 1
                    ' Both coefficient suffixes map to the same box, Negotiation for material sets
                    ' and Efficiency otherwise.
                    If .Cells(7, i).Text.EndsWith("_Coefficient") Or _
                       .Cells(7, i).Text.EndsWith("_CoefficientPct") Then
                        If IsMaterialSetOfField Then
                            chkNegotiation.Checked = True
                        Else
                            chkEfficiency.Checked = True
                        End If
                    ElseIf .Cells(7, i).Text.EndsWith("_Rebate") Then
                        chkRebate.Checked = True
                    ElseIf .Cells(7, i).Text.EndsWith("_PublicCost") Then
                        chkPublicCost.Checked = True
                    ElseIf .Cells(7, i).Text.EndsWith("_CostAfterRebate") Then
                        chkCostAfterRebate.Checked = True
                    ElseIf .Cells(7, i).Text.EndsWith("_GrossTime") Then
                        chkGrossTime.Checked = True
                    ElseIf .Cells(7, i).Text.EndsWith("_TotalTime") Then
                        chkTotalTime.Checked = True
                    End If
                Next
            End With
        End If
        ' The two groups are never visible together, so each group-of-works box takes the place of
        ' a material box.
        chkGrossTime.Location = chkPublicCost.Location
        chkEfficiency.Location = chkRebate.Location
        chkTotalTime.Location = chkCostAfterRebate.Location
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        'Set the _SetOfFields strin  from the set of fields name selected in the comboBox
        SetOfFieldName = CStr(cmbSetOfFields.SelectedItem)
        ' CStr of an empty selection gives Nothing, so the guard runs before the dictionary
        ' lookup.
        If SetOfFieldName Is Nothing OrElse Not SetOfFields.ContainsKey(SetOfFieldName) Then
            MdlCommonQDV.MsgBox(My.Resources.Resources.NoSelection, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Return
        End If
        SetOfField = SetOfFields.Item(SetOfFieldName)
        ' False means only the existing row-7 codes inside the merge area are renamed; no new
        ' columns are written.
        WriteValues(Cell, False)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        SetOfField = ""
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' With InitialCreation True, writes two codes and two labels; for a cell in column 10, row 7
    ''' gets key_TotalCost in column 10 and key_TotalSellingPrice in column 13, and nine rows below
    ''' the last row "Costs" covers columns 10–11 and "Selling" covers 12–14. Otherwise, it rewrites
    ''' codes in the merge area.
    ''' </summary>
    Public Sub WriteValues(cell As SpreadsheetGear.IRange, Optional ByVal InitialCreation As Boolean = False)
        If cell IsNot Nothing Then

            With cell.Worksheet
                ' The sheet is unprotected with an empty password only for these writes and is
                ' protected again at the end.
                .Unprotect("")
                'we write the setoffield values 

                If InitialCreation Then
                    Dim SetOfFieldsColumn As Integer = cell.Column

                    .Cells(7, SetOfFieldsColumn).Value = SetOfField & "_TotalCost"
                    .Cells(7, SetOfFieldsColumn + 3).Value = SetOfField & "_TotalSellingPrice"

                    Dim LastRow As Integer = QDAPI.Estimate.GetLastRow(cell.Worksheet)
                    .Cells(LastRow + 9, SetOfFieldsColumn, LastRow + 9, SetOfFieldsColumn + 1).Value = "Costs"
                    .Cells(LastRow + 9, SetOfFieldsColumn + 2, LastRow + 9, SetOfFieldsColumn + 4).Value = "Selling"
                Else
                    ' Each recognised code keeps its suffix and gets the new key as prefix, so
                    ' "OLD_Rebate" becomes SetOfField & "_Rebate" whatever the old prefix was;
                    ' columns with other suffixes are left alone.
                    For i As Integer = cell.MergeArea.Column To cell.MergeArea.Column + cell.MergeArea.ColumnCount - 1
                        If .Cells(7, i).Text.EndsWith("_TotalCost") Then
                            .Cells(7, i).Value = SetOfField & "_TotalCost"
                        ElseIf .Cells(7, i).Text.EndsWith("_TotalSellingPrice") Then
                            .Cells(7, i).Value = SetOfField & "_TotalSellingPrice"
                        ElseIf .Cells(7, i).Text.EndsWith("_Coefficient") Then
                            .Cells(7, i).Value = SetOfField & "_Coefficient"
                        ' "_CoefficientPct" does not end with "_Coefficient", so the order of
                        ' these two tests does not matter.
                        ElseIf .Cells(7, i).Text.EndsWith("_CoefficientPct") Then
                            .Cells(7, i).Value = SetOfField & "_CoefficientPct"
                        ElseIf .Cells(7, i).Text.EndsWith("_Rebate") Then
                            .Cells(7, i).Value = SetOfField & "_Rebate"
                        ElseIf .Cells(7, i).Text.EndsWith("_PublicCost") Then
                            .Cells(7, i).Value = SetOfField & "_PublicCost"
                        ElseIf .Cells(7, i).Text.EndsWith("_CostAfterRebate") Then
                            .Cells(7, i).Value = SetOfField & "_CostAfterRebate"
                        ElseIf .Cells(7, i).Text.EndsWith("_GrossTime") Then
                            .Cells(7, i).Value = SetOfField & "_GrossTime"
                        ElseIf .Cells(7, i).Text.EndsWith("_TotalTime") Then
                            .Cells(7, i).Value = SetOfField & "_TotalTime"
                        End If
                    Next
                End If

                'we mak the name of the set of field visible in the cell
                cell.Value = SetOfFieldName
                ' Protection is restored after the cell is given the display name.
                .Protect("")
            End With
        End If

    End Sub

    ''' <summary>
    ''' When the chosen key has no _KindID definition, or its table is neither kind, the option
    ''' boxes stay as they were. When it has one, the boxes of the other kind are hidden and
    ''' unchecked so they cannot leak into the new choice.
    ''' </summary>
    Private Sub cmbSetOfFields_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSetOfFields.SelectedIndexChanged
        If AllowExtraFields Then
            Dim SetOfFieldsName As String = CStr(cmbSetOfFields.SelectedItem)
            Dim setOffieldsKey As String = SetOfFields.Item(SetOfFieldsName)

            If varcols.ContainsKey(setOffieldsKey & "_KindID") Then

                Select Case varcols.Item(setOffieldsKey & "_KindID").FromWhichTable
                    Case QDAPI.FromWhichTableEnum.IsFromMaterialArticles
                        chkPublicCost.Visible = True
                        chkRebate.Visible = True
                        chkCostAfterRebate.Visible = True
                        chkNegotiation.Visible = True

                        chkGrossTime.Visible = False
                        chkEfficiency.Visible = False
                        chkTotalTime.Visible = False

                        IsMaterialSetOfField = True

                        chkGrossTime.Checked = False
                        chkEfficiency.Checked = False
                        chkTotalTime.Checked = False

                    Case QDAPI.FromWhichTableEnum.IsFromGroupOfWorks

                        chkPublicCost.Visible = False
                        chkRebate.Visible = False
                        chkCostAfterRebate.Visible = False
                        chkNegotiation.Visible = False

                        chkGrossTime.Visible = True
                        chkEfficiency.Visible = True
                        chkTotalTime.Visible = True

                        IsMaterialSetOfField = False

                        chkPublicCost.Checked = False
                        chkRebate.Checked = False
                        chkCostAfterRebate.Checked = False
                        chkNegotiation.Checked = False
                End Select
            End If

        End If
    End Sub

    ''' <summary>
    ''' Rebate forces Public Cost and Cost After Rebate on and locks them. On uncheck, Cost After
    ''' Rebate stays locked while Negotiation still requires it.
    ''' </summary>
    Private Sub chkRebate_CheckedChanged(sender As Object, e As EventArgs) Handles chkRebate.CheckedChanged
        If chkRebate.Checked Then
            chkPublicCost.Checked = True
            chkPublicCost.Enabled = False

            chkCostAfterRebate.Checked = True
            chkCostAfterRebate.Enabled = False
        Else
            chkPublicCost.Enabled = True
            chkCostAfterRebate.Enabled = Not chkNegotiation.Checked
        End If
    End Sub

    ''' <summary>
    ''' Negotiation also forces Cost After Rebate, so it is unlocked only when neither Negotiation
    ''' nor Rebate is checked.
    ''' </summary>
    Private Sub chkNegotiation_CheckedChanged(sender As Object, e As EventArgs) Handles chkNegotiation.CheckedChanged
        If chkNegotiation.Checked Then
            chkCostAfterRebate.Checked = True
            chkCostAfterRebate.Enabled = False
        Else
            chkCostAfterRebate.Enabled = Not chkRebate.Checked
        End If
    End Sub

    ''' <summary>
    ''' Efficiency forces Gross Time and Total Time on and locks them; unchecking unlocks both but
    ''' leaves them checked.
    ''' </summary>
    Private Sub chkEfficiency_CheckedChanged(sender As Object, e As EventArgs) Handles chkEfficiency.CheckedChanged
        If chkEfficiency.Checked Then
            chkGrossTime.Checked = True
            chkGrossTime.Enabled = False

            chkTotalTime.Checked = True
            chkTotalTime.Enabled = False
        Else
            chkGrossTime.Enabled = True
            chkTotalTime.Enabled = True
        End If
    End Sub
End Class
End Namespace
