' A dialog for editing one column's header cells on the worksheet of the active cell. The
' constructor picks the name row from the active cell's row. Load copies the header cells into the
' controls: the shown-name formula, the identifier from row index 7, the number from row index 1
' and the "E"/"P" hide flags from row index 6. OK checks the identifier, then writes the formula,
' the identifier and the flags back to the sheet before closing.
Imports System.Windows.Forms
Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Public Class frmBoQCondensedCol

    ''' <summary>
    ''' Active cell whose column the dialog edits; every read and write goes to its worksheet.
    ''' </summary>
    Private Cell As IRange
    Private estimate As QDAPI.Estimate ' Estimate
    Private DisplayOnly As Boolean = False

    Friend wbView As MelneRia.MyWorkbookView
    ''' <summary>
    ''' Set by the constructor to 11 when the active cell sits on row index 11, otherwise 10.
    ''' </summary>
    Dim RowForName As Integer = 0
    ''' <summary>
    ''' Identifier text as shown after Load, including any "+" suffixes; OK compares against it to
    ''' detect an edit.
    ''' </summary>
    Dim ShownColumnID As String = ""

    ''' <summary>
    ''' Decides whether BtnDefaultName is enabled. For example, "=BoQXLS_Total" gives False, while
    ''' "Qty" gives True.
    ''' </summary>
    Public ReadOnly Property YesName As Boolean
        Get
            If Not (Strings.Left(txtShownName.Text, 8) = "=BoQXLS_") Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Sub New(ByVal frmestimate As frmEstimate, ByVal ActiveCell As IRange, ByVal DisplayOnly As Boolean)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        Me.frmestimate = frmestimate
        estimate = frmestimate.MatchingEstimate

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.Cell = ActiveCell

        Me.DisplayOnly = DisplayOnly

        If Not Cell.Row = 11 Then
            RowForName = 10
        ElseIf Cell.Row = 11 Then
            RowForName = 11
        End If

    End Sub

    Private Sub frmBoQCondensedCol_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim ws As IWorksheet = Cell.Worksheet

        txtShownName.Text = ws.Cells(RowForName, Cell.Column).Formula
        txtColumnID.Text = ws.Cells(7, Cell.Column).Text

        ' For "ExpandedField" columns the identifier shown joins rows 7, 8 and 9 with "+", so "A",
        ' "B" and "" display as "A+B".
        If ws.Cells(0, Cell.Column).Text = "ExpandedField" Then
            If ws.Cells(8, Cell.Column).Text <> "" Then
                txtColumnID.Text += "+" + ws.Cells(8, Cell.Column).Text
            End If
            If ws.Cells(9, Cell.Column).Text <> "" Then
                txtColumnID.Text += "+" + ws.Cells(9, Cell.Column).Text
            End If
        End If

        ShownColumnID = txtColumnID.Text

        txtNumberID.Text = CType(ws.Cells(1, Cell.Column).Value, Integer).ToString

        ' The prefix checks are case-sensitive against "DESCRIPTION_", "UNIT_" and "WBS_".
        ' Matching columns become read-only but enabled, so the checks in OK still run for them.
        If ws.Cells(8, Cell.Column).Text.Contains("C") OrElse txtColumnID.Enabled = False OrElse txtColumnID.Text.StartsWith("_") OrElse txtColumnID.Text.StartsWith("Description".ToUpper & "_") OrElse txtColumnID.Text.StartsWith("Unit".ToUpper & "_") OrElse txtColumnID.Text.StartsWith("WBS_") Then
            txtColumnID.ReadOnly = True
            txtColumnID.Enabled = True
            txtNumberID.ReadOnly = True
            txtNumberID.Enabled = True
        End If

        If ws.Cells(6, Cell.Column).Text.Contains("E") Then
            chkHideInEstimate.Checked = True
        End If
        If ws.Cells(6, Cell.Column).Text.Contains("P") Then
            chkHideInProgress.Checked = True
        End If

        ' Display-only mode locks the checkboxes and text boxes after the flags have been loaded.
        If DisplayOnly Then
            chkHideInEstimate.Enabled = False
            chkHideInProgress.Enabled = False
            txtColumnID.ReadOnly = True
            txtNumberID.ReadOnly = True
            txtShownName.ReadOnly = True
        End If

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        ' Validation runs only while the identifier box is enabled and visible.
        If txtColumnID.Enabled AndAlso txtColumnID.Visible Then

            If txtColumnID.Text = "" Then
                MdlCommonQDV.MsgBox(My.Resources.Resources.ColumnIdentifierCannotBeEmpty, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                Exit Sub
            End If

            Dim ListIdsInWS As New List(Of String)
            ' Scans from column index 26 and collects the lowercased identifiers of the other
            ' "User" columns. The column whose row 0 is empty is still examined before the loop
            ' stops. Matching ignores case, so "Qty" clashes with "qty".
            For iCol As Integer = 26 To 255
                If (iCol <> Cell.Column) AndAlso Cell.Worksheet.Cells(0, iCol).Text = "User" Then
                    ListIdsInWS.Add(Cell.Worksheet.Cells(7, iCol).Text.ToLower)
                End If
                If Cell.Worksheet.Cells(0, iCol).Text = "" Then
                    Exit For
                End If
            Next

            If ListIdsInWS.Contains(Me.txtColumnID.Text.ToLower) Then
                MdlCommonQDV.MsgBox(My.Resources.Resources.ColumnIdentifierMustBeUnique, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                Exit Sub
            End If

        End If

        ' A rejected formula only shows a warning; the later writes still happen and the dialog
        ' still closes with OK.
        Try
            Cell.Worksheet.Cells(RowForName, Cell.Column).Formula = Me.txtShownName.Text
        Catch ex As Exception
            MdlCommonQDV.MsgBox(My.Resources.Resources.FormulaInShownFieldNotAdapted, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
        End Try

        ' The rename happens only if the text differs from both the loaded text and the cell. The
        ' estimate receives the old identifier read from row index 7 before that cell is
        ' overwritten, which is why the order matters.
        If txtColumnID.Enabled AndAlso txtColumnID.Visible AndAlso txtColumnID.Text <> ShownColumnID AndAlso Cell.Worksheet.Cells(7, Cell.Column).Value <> txtColumnID.Text Then
            estimate.ChangeFreeWbsColumnID(Cell.Worksheet.Cells(7, Cell.Column).Value, txtColumnID.Text)
            Cell.Worksheet.Cells(7, Cell.Column).Value = txtColumnID.Text
        End If
        ' Row index 6 holds the hide letters. A checked box appends its letter if missing, and an
        ' unchecked box removes every occurrence of it, so "EP" with Estimate cleared becomes "P".
        If chkHideInEstimate.Checked AndAlso Not (Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("E")) Then
            Cell.Worksheet.Cells(6, Cell.Column).Value = Cell.Worksheet.Cells(6, Cell.Column).Text + "E"
        End If
        If Not chkHideInEstimate.Checked AndAlso (Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("E")) Then
            Cell.Worksheet.Cells(6, Cell.Column).Value = Cell.Worksheet.Cells(6, Cell.Column).Text.Replace("E", "")
        End If
        If chkHideInProgress.Checked AndAlso Not (Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("P")) Then
            Cell.Worksheet.Cells(6, Cell.Column).Value = Cell.Worksheet.Cells(6, Cell.Column).Text + "P"
        End If
        If Not chkHideInProgress.Checked AndAlso (Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("P")) Then
            Cell.Worksheet.Cells(6, Cell.Column).Value = Cell.Worksheet.Cells(6, Cell.Column).Text.Replace("P", "")
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub txtShownName_TextChanged(sender As Object, e As EventArgs) Handles txtShownName.TextChanged
        BtnDefaultName.Enabled = YesName
    End Sub
    Private Sub BtnDefaultName_Click(sender As Object, e As EventArgs) Handles BtnDefaultName.Click
        ' The names offered are the "BOQXLS_" names from GetNames; a confirmed pick replaces the
        ' shown-name text.
        Dim frm As New MelneRia.frmPasteName(Me.Cell, GetNames(), Nothing, False)
        If frm.ShowDialog() = DialogResult.OK Then
            Me.txtShownName.Text = frm.SelectedValue
            btnOK.Focus()
        End If
        frm.Dispose()
    End Sub

    Private Function GetNames() As Dictionary(Of String, Object)

        Dim MyListStr As New Dictionary(Of String, Object)

        ' Only the first workbook of the set is searched, and the prefix test ignores case. Each
        ' value is an empty string.
        For Each nm As IName In Cell.WorkbookSet.Workbooks(0).Names
            If Strings.Left(nm.ToString.ToUpper, 7) = "BOQXLS_" Then
                MyListStr.Add(nm.ToString, "")
            End If
        Next

        Return MyListStr

    End Function

    Private Sub BtnInfo_MouseHover(sender As Object, e As EventArgs) Handles btnInfo.MouseHover
        Dim p As New Point
        ' Places the label to the left of the button with a 3-pixel gap, and 30 pixels above the
        ' button's height offset.
        p.X = btnInfo.Location.X - lblText.Width - 3
        p.Y = btnInfo.Location.Y - btnInfo.Height - 30

        lblText.Location = p
        lblText.Visible = True
    End Sub

    Private Sub BtnInfo_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo.MouseLeave
        lblText.Visible = False
    End Sub

End Class
End Namespace
