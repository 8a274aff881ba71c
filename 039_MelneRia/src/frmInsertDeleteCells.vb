''' <summary>
''' Asks how cells should be inserted or deleted around a SpreadsheetGear range and returns the
''' choice in ResultMode. The constructor disables the options that cannot apply to the selection's
''' shape. Load then words the dialog for insert or delete, and OK turns the checked radio button
''' into an InsertDeleteType and closes. Callers must check DialogResult before reading ResultMode,
''' because Cancel leaves it at its default of 0, which equals CellsHorizontal.
''' </summary>
Public Class frmInsertDeleteCells
    Dim Insert As Boolean
    Public ResultMode As InsertDeleteType
    Sub New(Insert As Boolean, range As SpreadsheetGear.IRange)
        Me.Insert = Insert
        InitializeComponent()
        ' When whole columns are selected, the row and vertical choices are disabled and the
        ' horizontal shift is preselected, so OK starts with a valid choice.
        If range.IsEntireColumns = True Then
            rbEntireRow.Enabled = False
            rbDownUp.Enabled = False
            rbRightLeft.Checked = True
        End If

        ' This branch does not check any button itself, so for whole rows the choice left over
        ' from the designer or the user applies.
        If range.IsEntireRows = True Then
            rbEntireColumn.Enabled = False
            rbRightLeft.Enabled = False
        End If

        ' A range that is both whole rows and whole columns leaves nothing to shift, so OK is
        ' disabled.
        If range.IsEntireColumns = True AndAlso range.IsEntireRows = True Then
            btnOK.Enabled = False
        End If
    End Sub

    Private Sub frmInsertDeleteCells_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Localize()
    End Sub

    Private Sub Localize()
        ' The Insert flag from the constructor picks the wording, so the horizontal button reads
        ' right for insert and left for delete.
        If Insert Then
            Me.Text = My.Resources.General_Insert
            Me.Label1.Text = My.Resources.General_Insert
            Me.rbRightLeft.Text = My.Resources.InsertCells_ShiftCellsRight
            Me.rbDownUp.Text = My.Resources.InsertCells_ShiftCellsDown
        Else
            Me.Text = My.Resources.General_Delete
            Me.Label1.Text = My.Resources.General_Delete
            Me.rbRightLeft.Text = My.Resources.InsertCells_ShiftCellsLeft
            Me.rbDownUp.Text = My.Resources.InsertCells_ShiftCellsUp
        End If
        Me.Icon = If(Insert, My.Resources.cell_insert_16x16, My.Resources.cell_delete_16x16)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' OK is set first and changed to Cancel only when no radio button is checked.
        Me.DialogResult = DialogResult.OK

        If rbRightLeft.Checked = True Then
            ResultMode = InsertDeleteType.CellsHorizontal
        ElseIf rbDownUp.Checked = True Then
            ResultMode = InsertDeleteType.CellsVertical
        ElseIf rbEntireRow.Checked = True Then
            ResultMode = InsertDeleteType.EntireRow
        ElseIf rbEntireColumn.Checked = True Then
            ResultMode = InsertDeleteType.EntireColumn
        Else
            Me.DialogResult = DialogResult.Cancel
        End If

        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Values 0 to 3 name the four choices, and the extra members are aliases with value 0, so they
    ''' compare equal to CellsHorizontal.
    ''' </summary>
    Public Enum InsertDeleteType
        CellsHorizontal = 0
        CellsVertical = 1
        EntireRow = 2
        EntireColumn = 3
        ' The names the estimate windows (part 037) use: cells shifted sideways.
        SHIFT_RIGHT = CellsHorizontal
        SHIFT_LEFT = CellsHorizontal
    End Enum


End Class
