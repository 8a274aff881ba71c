' Shows a dialog listing named values from a dictionary, lets the user pick one and writes a
' reference to it into a spreadsheet cell. The constructor stores the cell, the values and the
' command launcher, optionally turns on the progress and version controls, and restores the saved
' window size. Load fills the list and sorts it, then starts a timer that selects the first row.
' OK, or a double-click, may first add a workbook name for the key, then writes the formula
' through the launcher inside one undo transaction and keeps the same formula in SelectedValue.
' Closing stores the size for the next opening.
Imports System.Windows.Forms
Imports System.Drawing
Imports SpreadsheetGear
Imports QDAPI
Public Class frmPasteName
    ''' <summary>
    ''' The keys are the names shown in the first column. The value type sets the name's content:
    ''' Double, Integer and Date become numbers, "!fmt!" and "$fmt$" strings carry a number format
    ''' and an empty-string name, and anything else becomes quoted text.
    ''' </summary>
    Dim values As Dictionary(Of String, Object)
    Dim cell As IRange
    Dim commandlauncher As clCommandLauncher
    ''' <summary>
    ''' Holds the formula chosen on OK, for example "=GLV_X". It stays "" when the dialog is
    ''' cancelled.
    ''' </summary>
    Public SelectedValue As String = ""
    ''' <summary>
    ''' Column index used for sorting. It starts at 0, so Load sorts by the key column, and each
    ''' header click replaces it.
    ''' </summary>
    Dim SortColumn As Integer = 0
    Friend Settings As QDVSettingsMain
    Public Sub New(ByVal Cell As IRange, values As Dictionary(Of String, Object), commandlauncher As clCommandLauncher, Optional ByVal AllowProgressStatement As Boolean = False)
        InitializeComponent() 

        ' When the option is off, both extra controls are hidden. The later Visible checks then
        ' keep them out of the formula.
        If AllowProgressStatement = False Then
            lblProgress.Visible = False
            cmbProgress.Visible = False

            lblVersion.Visible = False
            txtVersion.Visible = False
        Else

            ' Builds 22 entries: a blank entry meaning none, "Estimate", then -1 down to -20.
            Dim list As New List(Of String)
            list.Add("")
            list.Add("Estimate")
            For i As Integer = -1 To -20 Step -1
                list.Add(i.ToString)

            Next
            cmbProgress.Items.AddRange(list.ToArray())

            ' Starting on the blank entry makes a plain "=name" reference the default.
            cmbProgress.SelectedItem = ""

        End If
        Me.values = values
        Me.cell = Cell
        Me.commandlauncher = commandlauncher
        Settings = QDAPI.Common.SingleAPI.QDVModuleSettings
        ' A stored -1 means no saved size, so the designer size is kept.
        Width = If(Settings.PasteNameWidth = -1, Width, Settings.PasteNameWidth)
        Height = If(Settings.PasteNameHeight = -1, Height, Settings.PasteNameHeight)
        'define after initialize
        Bounds = LorsaTro.Common.CommonUtility.ConstrainToScreen(Bounds)
    End Sub

    Private Sub frmPasteName_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' These values are read back by the constructor the next time the dialog opens.
        Settings.PasteNameWidth = Width
        Settings.PasteNameHeight = Height
    End Sub

    Private Sub frmPasteName_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim cnt As Integer = values.Count
        Dim i As Integer = 0
        ListView1.Items.Clear()
        For i = 0 To values.Count - 1

            With ListView1.Items.Add(values.Keys(i))
                Dim d As String = values.Keys(i)
                ' Mid is 1-based, so pos + 2 starts just after the first underscore. For example,
                ' "GLV_Total" has pos 3, and Mid(d, 5) gives "Total". With no underscore, pos is
                ' -1, so the whole key is shown.
                Dim pos As Integer = d.IndexOf("_")
                Dim libelle As String = Mid(d, pos + 2, d.Length)
                .SubItems.Add(libelle.Trim)

                If Not values.Values(i) Is Nothing Then
                    If TypeOf values.Values(i) Is Double Then
                        .SubItems.Add(CDbl(values.Values(i)).ToString)
                    ElseIf TypeOf values.Values(i) Is Date Then
                        .SubItems.Add(CDate(values.Values(i)).ToString)
                    Else
                        ' Strings starting with "!" are format markers, so the value column stays
                        ' blank.
                        If values.Values(i).ToString.StartsWith("!") Then
                            .SubItems.Add("")
                        Else
                            .SubItems.Add(values.Values(i).ToString)
                        End If
                    End If
                Else
                    .SubItems.Add("")
                End If
            End With
        Next
        ' Selection is deferred to Timer1_Tick so that it happens after the form is shown.
        Me.Timer1.Start()
        ListView1.Size = New Size(Panel1.Width - 10, Panel1.Height - 27)
        ' Clearing the tracked header makes ColumnClick treat the column as new, so it sorts
        ' ascending and adds the ">>" marker.
        m_SortingColumn = Nothing
        ColumnClick(Me.ListView1, SortColumn)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            If Not ListView1.FocusedItem Is Nothing Then
                Dim Numberformat As String = "General"
                Dim fmt As FieldFormat = FieldFormat.Text
                Dim pastedName As String = Me.ListView1.FocusedItem.Text
                ' For a key such as "GLV_X [unit]" that has a bracket and a space, only "GLV_X" is
                ' kept. That shorter key is used for the lookups below, for the workbook name and
                ' for the formula.
                Dim spacePos As Integer = pastedName.IndexOf(" ")
                If Not values(pastedName) Is Nothing Then
                    If pastedName.Contains("[") And spacePos > 0 Then
                        pastedName = pastedName.Substring(0, spacePos)
                    End If
                    Dim RefersTo As String = ""
                    If TypeOf Me.values(pastedName) Is Double OrElse TypeOf Me.values(pastedName) Is Integer Then
                        RefersTo = "=" & Me.values(pastedName)
                    ElseIf TypeOf Me.values(pastedName) Is Date Then
                        ' Dates are stored as an OLE Automation serial number and given the
                        ' default date-time format.
                        RefersTo = "=" & CDate(values(pastedName)).ToOADate
                        Numberformat = CommonFunctions.GetDefaultDateTimeFormat
                    ElseIf values(pastedName).startswith("!") AndAlso values(pastedName).endswith("!") Then
                        Numberformat = values(pastedName).trim("!")

                        RefersTo = "="""""
                    ElseIf values(pastedName).startswith("$") AndAlso values(pastedName).endswith("$") Then
                        Numberformat = values(pastedName).trim("$")
                        fmt = FieldFormat.Formula
                        RefersTo = "="""""
                    Else
                        RefersTo = "=""" & Me.values(pastedName) & """"
                    End If
                    ' A workbook name is only created for a plain reference. Progress and version
                    ' formulas look the variable up through their own functions instead.
                    If Me.cmbProgress.SelectedItem = "" AndAlso Me.txtVersion.Text = "" Then
                        ' An existing name with a non-empty RefersTo is left as it is, so a value
                        ' already in the workbook wins over the dictionary value.
                        If Me.cell.WorkSheet.Workbook.Names(pastedName) Is Nothing OrElse Me.cell.WorkSheet.Workbook.Names(pastedName).RefersTo = "" Then

                            Me.cell.WorkSheet.Workbook.Names.Add(pastedName, RefersTo)
                        End If
                        Me.cell.WorkSheet.Workbook.Names(pastedName).Name = pastedName

                    End If
                End If

                ' Without a launcher the cell is not written, and only SelectedValue carries the
                ' result.
                If Not Me.commandlauncher Is Nothing Then
                    If pastedName.Contains("[") And spacePos > 0 Then
                        pastedName = pastedName.Substring(0, spacePos)
                    End If
                    ' The cell edit and the formatting are wrapped in one undo transaction, so a
                    ' single undo reverts both.
                    If Not Me.commandlauncher.clundo Is Nothing Then Me.commandlauncher.clundo.BeginTransaction(My.Resources.PasteName, Nothing, False)
                    ' A progress choice takes precedence over a version. With key "GLV_X", item
                    ' "-3" and a "," separator, this writes
                    ' =GetVariableFromProgress("GLV_X","-3").
                    If Me.cmbProgress.Visible AndAlso Me.cmbProgress.SelectedItem <> "" Then

                        Me.commandlauncher.ExcelEditCell(Me.cell, "=GetVariableFromProgress(""" & pastedName & """" & QDAPI.Common.ListSeparator & """" & Me.cmbProgress.SelectedItem & """)", False)
                    ElseIf Me.txtVersion.Visible AndAlso Me.txtVersion.Text <> "" Then
                        Me.commandlauncher.ExcelEditCell(Me.cell, "=GetVariableFromVersion(""" & pastedName & """" & QDAPI.Common.ListSeparator & """" & Me.txtVersion.Text & """)", False)
                    Else
                        Me.commandlauncher.ExcelEditCell(Me.cell, "=" & pastedName, False)
                    End If
                    Dim fcd As New FormatCellsData
                    fcd.WrapText = TriStateEx.Tri_Yes
                    ' Numberformat starts as "General", so it is only empty when a marker such as
                    ' "!!" trims to nothing. In that case no number format is set.
                    If Not Numberformat = "" Then

                        fcd.Numberformat = clGlobalization.FormatNumberToGlobal(fmt, Numberformat)

                    End If
                    Me.commandlauncher.ExcelFormatCells(Me.cell, fcd)

                    If Not Me.commandlauncher.clundo Is Nothing Then Me.commandlauncher.clundo.CommitTransaction(Nothing)
                End If
                ' Builds the same formula as the cell edit above, so callers get it even when no
                ' launcher was given.
                If Me.cmbProgress.Visible AndAlso Me.cmbProgress.SelectedItem <> "" Then
                    Me.SelectedValue = "=GetVariableFromProgress(""" & pastedName & """" & QDAPI.Common.ListSeparator & """" & Me.cmbProgress.SelectedItem & """)"
                ElseIf Me.txtVersion.Visible AndAlso Me.txtVersion.Text <> "" Then
                    Me.SelectedValue = "=GetVariableFromVersion(""" & pastedName & """" & QDAPI.Common.ListSeparator & """" & Me.txtVersion.Text & """)"
                Else
                    Me.SelectedValue = "=" & pastedName
                End If
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            ' On any failure a warning is shown, and the dialog stays open because DialogResult is
            ' not set.
            MsgBox(My.Resources.Cannot_paste_the_name, MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        ' A double-click acts exactly like OK.
        btnOK_Click(sender, e)
    End Sub

    Private Sub ListView1_ColumnClick(sender As Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView1.ColumnClick

        Me.SortColumn = e.Column
        ColumnClick(Me.ListView1, SortColumn)
    End Sub
    Dim m_SortingColumn As ColumnHeader
    ''' <summary>
    ''' The sort state lives in the header text: "&gt;&gt;" marks ascending and "&lt;&lt;"
    ''' descending. Clicking the same column again flips the order, and clicking another column
    ''' starts ascending. The old marker is cut off with Substring(2) before the new one is added.
    ''' </summary>
    Private Sub ColumnClick(ByRef Lv As ListView, ByVal column As Integer)
        Dim new_sorting_column As ColumnHeader = Lv.Columns(column)

        ' Figure out the new sorting order.
        Dim sort_order As System.Windows.Forms.SortOrder
        If m_SortingColumn Is Nothing Then
            ' New column. Sort ascending.
            sort_order = System.Windows.Forms.SortOrder.Ascending
        Else
            ' See if this is the same column.
            If new_sorting_column.Equals(m_SortingColumn) Then
                ' Same column. Switch the sort order.
                If m_SortingColumn.Text.StartsWith(">>") Then
                    sort_order = System.Windows.Forms.SortOrder.Descending
                Else
                    sort_order = System.Windows.Forms.SortOrder.Ascending
                End If
            Else
                ' New column. Sort ascending.
                sort_order = System.Windows.Forms.SortOrder.Ascending
            End If

            ' Remove the old sort indicator.
            m_SortingColumn.Text = _
                m_SortingColumn.Text.Substring(2)
        End If

        ' Display the new sort order.
        m_SortingColumn = new_sorting_column
        ' The StartsWith checks stop a marker from being added twice to a header that already
        ' carries one.
        If sort_order = System.Windows.Forms.SortOrder.Ascending And Not m_SortingColumn.Text.StartsWith(">") Then
            m_SortingColumn.Text = ">>" & m_SortingColumn.Text
        ElseIf sort_order = System.Windows.Forms.SortOrder.Descending And Not m_SortingColumn.Text.StartsWith("<") Then
            m_SortingColumn.Text = "<<" & m_SortingColumn.Text
        End If


        ' Create a comparer.
        Lv.ListViewItemSorter = _
            New ListViewComparer(column, sort_order)

        ' Sort.
        Lv.Sort()

        ' Color the rows appropriately.
        Dim bg_color As Boolean = False
        Dim i As Integer
        ' Banding is recomputed after every sort, because rows change position. Rows alternate
        ' between the window colour and AliceBlue, starting with the window colour.
        For i = 0 To Lv.Items.Count - 1
            If bg_color Then
                Lv.Items(i).BackColor = _
                    System.Drawing.Color.AliceBlue
            Else
                Lv.Items(i).BackColor = _
                    System.Drawing.SystemColors.Window
            End If
            bg_color = Not bg_color
        Next i
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Runs once, 250 ms after loading; an empty list leaves nothing to select.
        Me.Timer1.Stop()
        If Me.ListView1.Items.Count = 0 Then Exit Sub
        Me.ListView1.Items(0).Selected = True
        Me.ListView1.Items(0).Focused = True
        Me.ListView1.Focus()
        Me.ListView1.Focus()
        Me.Timer1.Stop()
    End Sub

    Private Sub frmPasteName_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        ' F1 opens a fixed help topic, and the event is marked handled so it does not bubble up.
        clHelp.GetHelp(Me, "Adding_columns", "")
        hlpevent.Handled = True
    End Sub

    Private Sub cmbProgress_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbProgress.SelectedIndexChanged
        ' Progress and version are mutually exclusive: choosing a progress entry clears the
        ' version.
        If cmbProgress.SelectedItem <> "" Then
            txtVersion.Text = ""
        End If
        ListView1.Select()
    End Sub

    Private Sub txtVersion_TextChanged(sender As Object, e As EventArgs) Handles txtVersion.TextChanged
        If txtVersion.Text <> "" Then
            cmbProgress.SelectedItem = ""
        End If
        ' Setting Text moves the caret, so its position is restored after uppercasing. The nested
        ' TextChanged call finds the text already uppercase and stops there.
        Dim caret As Integer = txtVersion.SelectionStart
        If txtVersion.Text <> txtVersion.Text.ToUpper Then
            txtVersion.Text = txtVersion.Text.ToUpper
            txtVersion.SelectionStart = caret
        End If
        ListView1.Select()
    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        If ListView1.FocusedItem Is Nothing Then
            Exit Sub
        End If

        Dim txt As String = ListView1.FocusedItem.Text.ToUpper

        ' Only keys with these four prefixes can use a progress or version. Any other key resets
        ' and disables both controls.
        If txt.StartsWith("GLV_") OrElse txt.StartsWith("SYS_") OrElse txt.StartsWith("PMP_") OrElse txt.StartsWith("MGT_") Then
            cmbProgress.Enabled = True
            txtVersion.Enabled = True
        Else
            cmbProgress.SelectedItem = ""
            cmbProgress.Enabled = False
            txtVersion.Text = ""
            txtVersion.Enabled = False
        End If
    End Sub
End Class
