''' <summary>
''' A dialog that lets the user pick one entry from NamesOfFields and returns that entry's
''' dictionary key in SelectedField. The caller must fill NamesOfFields before the form loads. Each
''' value is split at its first "/" into a path and a field name, so each row shows the full value,
''' the field, the path and the key. Typing in the search box rebuilds the list with only matching
''' entries and selects the first match at or after NextResearch; F3 moves on to the next match. The
''' form's size is restored from Settings when it opens and saved back when it closes.
''' </summary>
Public Class frmGotoField
    Public NamesOfFields As Generic.Dictionary(Of String, String)
    ''' <summary>
    ''' Index of the column the list is sorted by. It starts at 3 (the key column), changes on a
    ''' header click, and Load sorts by it.
    ''' </summary>
    Private SortColumn As Integer = 3
    Friend Settings As QDAPI.QDVSettingsModule
    ''' <summary>
    ''' Row index where ReturnRow starts searching. F3 adds one to it, and it goes back to 0 when it
    ''' passes the last row or nothing more is found.
    ''' </summary>
    Private NextResearch As Integer = 0
    ''' <summary>
    ''' Holds the key from sub-item 3 only when OK is accepted with exactly one row selected;
    ''' otherwise it stays empty.
    ''' </summary>
    Public SelectedField As String = ""

    Public Sub New()
        InitializeComponent()
        Settings = QDAPI.Common.SingleAPI.QDVModuleSettings
        ' A stored value of -1 means no saved size, so the designer size is kept.
        Me.Width = If(Settings.GoToFieldWidth = -1, Me.Width, Settings.GoToFieldWidth)
        Me.Height = If(Settings.GoToFieldHeight = -1, Me.Height, Settings.GoToFieldHeight)
        Bounds = LorsaTro.Common.CommonUtility.ConstrainToScreen(Bounds)
    End Sub

    Private Sub frmGoToField_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Saved here so the next dialog opens at this size.
        Settings.GoToFieldWidth = Me.Width
        Settings.GoToFieldHeight = Me.Height
    End Sub

    Private Sub frmGoToField_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Enter acts like OK; Handled stops the key from being processed further.
        If e.KeyChar = Chr(13) Then
            e.Handled = True
            btnOK_Click(Nothing, Nothing)
        End If
    End Sub
    Private Sub frmGoToField_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If NamesOfFields.Count > 0 Then
            ListView1.Items.Clear()
            Dim Field As String
            Dim paths As String
            Dim Fp As Integer
            Dim fil As String
            Dim m As Integer
            Dim line As ListViewItem
            For m = 0 To NamesOfFields.Count - 1
                line = ListView1.Items.Add(NamesOfFields.Values(m))
                paths = NamesOfFields.Values(m)
                fil = paths
                ' Mid is 1-based and IndexOf is 0-based, so Fp+2 is the first character after the
                ' slash. For "Group/Name", Fp=5, so the field is "Name" and the path is "Group".
                ' With no slash, Fp=-1, so the field is the whole text and the path is empty.
                Fp = fil.IndexOf("/")
                Field = Mid(fil, Fp + 2, fil.Length)
                line.SubItems.Add(Field.Trim)
                paths = If(Fp > 0, Mid(paths, 1, Fp), "")
                line.SubItems.Add(paths.Trim)
                line.SubItems.Add(NamesOfFields.Keys(m))
            Next
            ' Clearing this makes the first sort ascending and stops ColumnClick from cutting two
            ' characters off a header that has no marker.
            m_SortingColumn = Nothing
            ColumnClick(ListView1, SortColumn)
        End If
        TxbSearch.Select()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If ListView1.SelectedItems.Count = 1 Then
            SelectedField = ListView1.SelectedItems(0).SubItems(3).Text
            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            SelectedField = ""
            ' Leaves the dialog open when zero rows or several rows are selected.
            Exit Sub
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ListView1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView1.ColumnClick
        SortColumn = e.Column
        ColumnClick(ListView1, SortColumn)
    End Sub
    Private m_SortingColumn As ColumnHeader
    ''' <summary>
    ''' Clicking the column that is already marked "&gt;&gt;" sorts it descending; any other click
    ''' sorts ascending. The previous header loses its two-character marker first. For example,
    ''' clicking Key twice gives "&gt;&gt;Key" and then "&lt;&lt;Key". Afterwards the row stripes
    ''' are redrawn, because sorting changes the row order: rows at odd indexes get AliceBlue.
    ''' </summary>
    Private Sub ColumnClick(ByRef Lv As ListView, ByVal column As Integer)
        Dim new_sorting_column As ColumnHeader = Lv.Columns(column)
        Dim sort_order As SortOrder
        If m_SortingColumn Is Nothing Then
            sort_order = SortOrder.Ascending
        Else
            If new_sorting_column.Equals(m_SortingColumn) Then
                If m_SortingColumn.Text.StartsWith(">>") Then
                    sort_order = SortOrder.Descending
                Else
                    sort_order = SortOrder.Ascending
                End If
            Else
                sort_order = SortOrder.Ascending
            End If
            m_SortingColumn.Text = m_SortingColumn.Text.Substring(2)
        End If
        m_SortingColumn = new_sorting_column
        If sort_order = SortOrder.Ascending And Not m_SortingColumn.Text.StartsWith(">") Then
            m_SortingColumn.Text = ">>" + m_SortingColumn.Text
        ElseIf sort_order = SortOrder.Descending And Not m_SortingColumn.Text.StartsWith("<") Then
            m_SortingColumn.Text = "<<" + m_SortingColumn.Text
        End If
        Lv.ListViewItemSorter = New ListViewComparer(column, sort_order)
        Lv.Sort()
        Dim BackChange As Boolean
        For a As Integer = 0 To Lv.Items.Count - 1 Step 1
            If BackChange Then
                Lv.Items(a).BackColor = Color.AliceBlue
            Else
                Lv.Items(a).BackColor = SystemColors.Window
            End If
            BackChange = Not BackChange
        Next
    End Sub

    Private Sub TxbSearch_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxbSearch.GotFocus
        TxbSearch.Select(0, TxbSearch.TextLength)
    End Sub

    ''' <summary>
    ''' Shared by the search box, the info button and the list. F3 moves the start row one past the
    ''' last match and runs the search again. HideSelection is turned off so the selection still
    ''' shows while another control has focus.
    ''' </summary>
    Private Sub TxbSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxbSearch.KeyDown, btnInfo1.KeyDown, ListView1.KeyDown
        Select Case e.KeyCode
            Case Keys.F3
                NextResearch += 1
                Call TxbSearch_TextChanged(sender, e)
                ListView1.HideSelection = False
        End Select

    End Sub
    Private Sub TxbSearch_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TxbSearch.MouseClick
        TxbSearch.Select(0, TxbSearch.TextLength)
    End Sub

    ''' <summary>
    ''' First rebuilds the filtered list, which comes out unsorted in dictionary order. If the
    ''' search from NextResearch finds nothing, it resets to 0 and calls itself once to wrap around
    ''' to the top. Because the second call starts at 0, the recursion stops there.
    ''' </summary>
    Private Sub TxbSearch_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxbSearch.TextChanged
        Call WantedElement()
        If NextResearch >= ListView1.Items.Count Then
            NextResearch = 0
        End If
        Dim ret As Integer = ReturnRow(ListView1, TxbSearch.Text)
        If ret <> -1 Then
            ListView1.Items.Item(ret).Selected = True
            ListView1.TopItem = ListView1.Items.Item(ret) 'Autoselect de la barre de défilement !!!!!!!!!!!!!!
            ' F3 will start the next search at ret+1.
            NextResearch = ret
        Else
            If NextResearch <> 0 Then
                NextResearch = 0
                Call TxbSearch_TextChanged(sender, e)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Joins all sub-item texts of a row, each with a leading space, and compares them ignoring
    ''' case, starting at NextResearch. Empty search text matches the first row it checks. The
    ''' search runs over ListView1 rather than the Lview argument.
    ''' </summary>
    Public Function ReturnRow(ByVal Lview As ListView, ByVal TxtSearch As String) As Integer
        Dim RowBack As String
        For i As Integer = NextResearch To ListView1.Items.Count - 1
            RowBack = ""
            For j As Integer = 0 To ListView1.Items(i).SubItems.Count - 1
                RowBack = RowBack & " " & ListView1.Items(i).SubItems(j).Text
            Next
            If RowBack.ToUpper.Contains(TxtSearch.ToUpper) Then
                Return i
            End If
        Next
        ' During a wrap-around this can beep once before the retry from row 0 finds a match.
        My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
        Return -1
    End Function

    Private Sub btnInfo1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo1.MouseHover
        Dim aa As New Point
        ' Puts the hint label above and to the left of the info button, with a 3-pixel gap.
        aa.X = btnInfo1.Location.X - lblText1.Width - 3
        aa.Y = btnInfo1.Location.Y - lblText1.Height - 3
        lblText1.Location = aa
        lblText1.Visible = True
    End Sub

    Private Sub btnInfo1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo1.MouseLeave
        lblText1.Visible = False
    End Sub

    Private Sub btnInfo1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo1.Click
        ' Rebuilds the filtered list from row 0 without selecting any row.
        NextResearch = 0
        WantedElement()
    End Sub

    ''' <summary>
    ''' Keeps only entries whose key or value contains the search text, ignoring case, and splits
    ''' each one into columns the same way Load does. It then redraws the stripes and beeps if
    ''' nothing matched.
    ''' </summary>
    Private Sub WantedElement()
        ListView1.Items.Clear()
        Dim Field As String
        Dim paths As String
        Dim Fp As Integer
        Dim fil As String
        Dim m As Integer
        Dim isOk As Boolean
        Dim line As ListViewItem
        For m = 0 To NamesOfFields.Count - 1
            If NamesOfFields.Keys(m).ToUpper.Contains(TxbSearch.Text.ToUpper) Or NamesOfFields.Values(m).ToUpper.Contains(TxbSearch.Text.ToUpper) Then
                line = ListView1.Items.Add(NamesOfFields.Values(m))
                paths = NamesOfFields.Values(m)
                fil = paths
                Fp = fil.IndexOf("/")
                Field = Mid(fil, Fp + 2, fil.Length)
                line.SubItems.Add(Field.Trim)
                paths = If(Fp > 0, Mid(paths, 1, Fp), "")
                line.SubItems.Add(paths.Trim)
                line.SubItems.Add(NamesOfFields.Keys(m))
                isOk = True
            End If
        Next
        Dim BackChange As Boolean
        For a As Integer = 0 To ListView1.Items.Count - 1 Step 1
            If BackChange Then
                ListView1.Items(a).BackColor = Color.AliceBlue
            Else
                ListView1.Items(a).BackColor = SystemColors.Window
            End If
            BackChange = Not BackChange
        Next
        If isOk = False Then
            My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
        End If
    End Sub

    Private Sub frmGoToField_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        AdjustResize()
    End Sub
    Private Sub AdjustColumn(ByVal lw As ListView, ByVal LgCol() As Integer)
        Dim ListWidth As New Point
        ListWidth = lw.Size
        For a As Integer = 0 To lw.Columns.Count - 1 Step 1
            ' Each width is a percentage of the list width, so 31 on a 600-pixel list gives 186.
            ' LgCol needs at least one entry per column; the values sum to 98, so 2% of the width
            ' is never assigned.
            lw.Columns(a).Width = LgCol(a) / 100 * ListWidth.X
        Next a
    End Sub
    Private Sub AdjustResize()
        AdjustColumn(ListView1, New Integer() {31, 25, 18, 24})
    End Sub

    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        ' A double-click accepts the row under the cursor, just like OK.
        btnOK_Click(Nothing, Nothing)
    End Sub
End Class
