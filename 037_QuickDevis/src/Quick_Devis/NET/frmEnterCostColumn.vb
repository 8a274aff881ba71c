' Shows a dialog that lets the user bind the active worksheet column to one of the estimate's
' editable numeric or amount columns. On load it filters the estimate's column definitions into a
' sorted list of shown names and preselects the column already written in the sheet. Selecting an
' entry updates ColumnID and the OK and cost checkbox states. OK then calls WriteValues, which
' writes the header rows, sets the column kind and resets the column's number format and values.
Namespace Quick_Devis.NET
Public Class frmEnterCostColumn
    ''' <summary>
    ''' Active cell whose column is being assigned; when Nothing, loading skips column detection and
    ''' WriteValues writes nothing.
    ''' </summary>
    Private Cell As SpreadsheetGear.IRange
    Private estimate As QDAPI.Estimate
    Private varcols As Dictionary(Of String, QDAPI.ColumnDefiner)
    ''' <summary>
    ''' Maps shown name to column id; the SortedList keeps the combo box items in name order.
    ''' </summary>
    Private userfields As SortedList(Of String, String) = New SortedList(Of String, String)

    ''' <summary>
    ''' Set by the combo selection or OK and read by WriteValues, so a selection must come before
    ''' writing.
    ''' </summary>
    Private ColumnID As String = ""
    Private ColumnName As String = ""

#Region "Constructeur"
    Public Sub New(estimate As QDAPI.Estimate, ActiveCell As SpreadsheetGear.IRange)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.estimate = estimate
        Me.Cell = ActiveCell
    End Sub

#End Region

    Private Sub frmEnterCostField_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Localize()

        varcols = estimate.GetColumnDefinitionMap()
        Dim currColumnId As String = ""

        For Each coldef As QDAPI.ColumnDefiner In varcols.Values
            ' Keeps only PPU_Decomposition columns in Montant or Numeric format that have
            ' ForNomsInsteadOfMins at zero, no formula, ListBox below 2, the ReadOnly bit clear
            ' and no ProgressField.
            If (coldef.FromWhichTable = QDAPI.FromWhichTableEnum.PPU_Decomposition) And (coldef.FieldFormat = Ixdaza.CommonApi.FieldFormat.Montant Or coldef.FieldFormat = Ixdaza.CommonApi.FieldFormat.Numeric) And (coldef.ForNomsInsteadOfMins = 0) And (coldef.Formula = "") And (coldef.ListBox < 2) And ((coldef.AllowEntryDef And Ixdaza.CommonApi.AllowEntry.ReadOnly) = 0) And (coldef.ProgressField = "") Then
                Dim shownName As String = coldef.ShownName()
                ' When two columns share a shown name, the first one found keeps the entry.
                If Not userfields.ContainsKey(shownName) Then
                    userfields.Add(shownName, coldef.ColumnId)
                End If
            End If
        Next

        ' OK stays disabled until a known column id is detected or selected.
        btnOK.Enabled = False

        ' Dans quelle colonne est on ?
        If Not (Cell Is Nothing) Then
            ' Row 7 holds each column's id, the same cell WriteValues fills.
            currColumnId = Cell.Worksheet.Cells(7, Cell.Column).Text

            ' The current column is added even if the filter rejected it, so its existing binding
            ' can be kept.
            If varcols.ContainsKey(currColumnId) Then
                Dim coldef As QDAPI.ColumnDefiner = varcols.Item(currColumnId)
                Dim shownName As String = coldef.ShownName()
                If Not userfields.ContainsKey(shownName) Then
                    userfields.Add(shownName, coldef.ColumnId)
                End If
                btnOK.Enabled = True
            End If

            ' Si c'est un champ calculé
            Dim ColKind As QDAPI.Estimate.SortOfColumn = estimate.GetColumnKind(Cell.Worksheet, Cell.Column)
            ' A listed cost field overrides the kind read from the sheet and locks the checkbox.
            If estimate.CostFields.Contains(currColumnId) Then
                ' colonne coûts 
                ColKind = QDAPI.Estimate.SortOfColumn.COST
                chkCosts.Enabled = False
            End If

            ' Colonne de type coûts ou autre ?
            Select Case ColKind
                Case QDAPI.Estimate.SortOfColumn.COST
                    chkCosts.Checked = True
                Case QDAPI.Estimate.SortOfColumn.OTHER
                    chkCosts.Checked = False
                ' Other kinds leave the checkbox as the designer set it.
                Case Else
                    ' rien
            End Select


        End If
        ' On complète la liste des champs personnalisables
        cmbCostField.Items.AddRange(userfields.Keys.ToArray)
        ' Setting SelectedItem raises SelectedIndexChanged, which copies the matching id into
        ' ColumnID.
        If varcols.ContainsKey(currColumnId) Then
            Dim coldef As QDAPI.ColumnDefiner = varcols.Item(currColumnId)
            Dim name As String = coldef.ShownName()
            cmbCostField.SelectedItem = name
        End If

    End Sub

#Region "Private Methods"
    Private Sub Localize()
        Me.btnOK.Text = My.Resources.Resources.General_OK
        Me.btnCancel.Text = My.Resources.Resources.General_Cancel

        Me.Text = My.Resources.Resources.EnterCostColumn_Caption2
        Me.Label1.Text = My.Resources.Resources.EnterCostColumn_Group2
    End Sub
#End Region

#Region "Events"

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim SelectedUserField As String = CStr(cmbCostField.SelectedItem)
        If SelectedUserField IsNot Nothing Then
            If Me.userfields.ContainsKey(SelectedUserField) Then
                Me.ColumnID = userfields.Item(SelectedUserField)

                ' NewColumn False means the values are reset only when the column's current format
                ' does not match the field's format.
                WriteValues(Cell, False)

                ' DialogResult is OK only when the chosen id is a known column definition;
                ' otherwise the caller sees Cancel.
                If (varcols.ContainsKey(ColumnID)) Then
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                Else
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                End If
                Me.Close()
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        Me.Close()
    End Sub

    ''' <summary>
    ''' Public so callers can pass NewColumn True and always reset format and values; uses the
    ''' ColumnID and chkCosts state left by the dialog.
    ''' </summary>
    Public Sub WriteValues(Cell As SpreadsheetGear.IRange, NewColumn As Boolean)
        If (Cell IsNot Nothing) Then
            Dim sheet As SpreadsheetGear.IWorksheet = Cell.Worksheet
            Dim Column As Integer = Cell.Column

            If (varcols.ContainsKey(ColumnID)) Then
                Dim coldef As QDAPI.ColumnDefiner = varcols.Item(ColumnID)

                sheet.Unprotect("")

                ' Deals with the owner DECNames
                sheet.Cells(7, Column).Value = ColumnID
                ' Row 5 receives the shown field name and row 4 the parent name, beside the id in
                ' row 7.
                sheet.Cells(5, Column).Value = coldef.ShownFieldNameL()
                sheet.Cells(4, Column).Value = coldef.ParentNameL()

                ' GENERIC - It's a specific field of Decomposition
                estimate.SetColumnKind(sheet, Column, If(chkCosts.Checked, QDAPI.Estimate.SortOfColumn.COST, QDAPI.Estimate.SortOfColumn.OTHER))

                If (coldef.FieldFormat = Ixdaza.CommonApi.FieldFormat.Montant) Then
                    ' Amount columns get the General format and empty values; with nbRows 20, rows
                    ' 11 through 31 inclusive are cleared.
                    If (NewColumn) OrElse (sheet.Cells(11, Column).EntireColumn.NumberFormat <> "General") Then
                        Dim nbRows As Integer = estimate.GetNbOfRows(sheet)
                        sheet.Cells(0, Column).EntireColumn.NumberFormat = "General"
                        sheet.Cells(11, Column, 11 + nbRows, Column).Value = ""
                    End If
                Else
                    ' The reverse check treats a column still in General format as one that held
                    ' amounts, so it is switched to six decimals and every row gets "1".
                    If (NewColumn) OrElse (sheet.Cells(11, Column).EntireColumn.NumberFormat = "General") Then
                        Dim nbRows As Integer = estimate.GetNbOfRows(sheet)
                        sheet.Cells(0, Column).EntireColumn.NumberFormat = QDAPI.clGlobalization.FormatNumberToGlobalByReplacing("0.000000")
                        sheet.Cells(11, Column, 11 + nbRows, Column).Value = "1"
                    End If
                End If

                sheet.Protect("")
            End If
        End If
    End Sub

    ''' <summary>
    ''' An empty selection, or one not in the list, falls through to disable OK.
    ''' </summary>
    Private Sub cmbCostField_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCostField.SelectedIndexChanged
        Dim SelectedUserField As String = CStr(cmbCostField.SelectedItem)
        If SelectedUserField IsNot Nothing AndAlso userfields.ContainsKey(SelectedUserField) Then
            Me.ColumnID = userfields.Item(SelectedUserField)
            If varcols.ContainsKey(ColumnID) Then
                btnOK.Enabled = True
                ' Cost fields force the checkbox on and lock it; other fields unlock it but keep
                ' its current state.
                If estimate.CostFields.Contains(ColumnID) Then
                    chkCosts.Enabled = False
                    chkCosts.Checked = True
                Else
                    chkCosts.Enabled = True
                End If
                Exit Sub
            End If
        End If
        btnOK.Enabled = False
    End Sub

#End Region

End Class
End Namespace
