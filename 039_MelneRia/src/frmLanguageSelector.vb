' Shows a dialog that lets the user pick a language code from
' LocaliseUserSettings.GetAvailaibleLanguagesList, optionally filtered to the interface languages
' or to the languages found in an estimate's column IDs. The constructor positions the form and
' builds the estimate language list. The Load handler fills and sorts the ListView, and runs again
' whenever a filter radio button becomes checked. OK, or a double-click, writes the chosen code
' and name into the public Language and Country fields and closes with DialogResult.OK.
Imports System.ComponentModel
Imports QDAPI


Public Class frmLanguageSelector

    ''' <summary>
    ''' Read by the Load handler to preselect a row, and overwritten with the uppercased chosen code
    ''' on OK; an empty value selects the no-language row.
    ''' </summary>
    Public Language As String = ""
    Public Country As String = ""

    Dim estimate As Estimate

    ''' <summary>
    ''' Compared against uppercased language IDs when the user-interface filter is checked.
    ''' </summary>
    Private UiLanguages As String() = {"EN", "NL", "FR", "ES", "DE"}
    ''' <summary>
    ''' Stays Nothing when no estimate is given; the Load filter reads it only while rbEstimate is
    ''' checked.
    ''' </summary>
    Private EstimateLanguages As List(Of String)

    Public Sub New(ByVal CtrlForLocation As Control, Optional ByVal estimate As QDAPI.Estimate = Nothing)

        Me.estimate = estimate

        InitializeComponent()
        If CtrlForLocation IsNot Nothing Then

            ' Puts the form's top-left corner 20 pixels right of and 5 pixels below the control's
            ' top-left on screen; Manual start position is needed for Location to be used.
            Me.Location = CtrlForLocation.PointToScreen(New Point(20, 5))
            Me.StartPosition = FormStartPosition.Manual
            ' Add any initialization after the InitializeComponent() call.

        End If
        LanguageLoading()
    End Sub

    Public Sub New(ByVal Location As Point, Optional ByVal estimate As QDAPI.Estimate = Nothing)

        Me.estimate = estimate

        InitializeComponent()

        Me.Location = Location
        Me.StartPosition = FormStartPosition.Manual
        ' Add any initialization after the InitializeComponent() call.

        LanguageLoading()
    End Sub


    Private Sub LanguageLoading()

        ' If this changes the value, CheckedChanged fires and the list is rebuilt already; that is
        ' harmless because the estimate filter is not active yet.
        rbUserInterface.Checked = True

        If estimate IsNot Nothing Then

            EstimateLanguages = New List(Of String)

            ' on parcourt toutes les fields disponibles sur l'estimé
            Dim colListFromView = estimate.GetColumnDefinitionMap(CType(-1, Estimate.View), False, "")

            For Each fieldDescdef As ColumnDefiner In colListFromView.Values
                ' Column IDs such as DESCRIPTION_FR_BE yield FR_BE, which is stored as FR-BE;
                ' UNIT_ columns below are handled the same way.
                If fieldDescdef.ColumnId.StartsWith("Description".ToUpper & "_") Then
                    Dim Language As String = fieldDescdef.ColumnId.Replace("Description".ToUpper & "_", "")
                    If Not EstimateLanguages.Contains(Language) Then
                        EstimateLanguages.Add(Language.Replace("_", "-"))
                    End If

                End If
                If fieldDescdef.ColumnId.StartsWith("Unit".ToUpper & "_") Then
                    Dim Language As String = fieldDescdef.ColumnId.Replace("Unit".ToUpper & "_", "")
                    If Not EstimateLanguages.Contains(Language) Then
                        EstimateLanguages.Add(Language.Replace("_", "-"))
                    End If
                End If
            Next

            ' Le cas des fields virtuelles
            ' on parcourt toutes les fields disponibles sur l'estimé
            Dim colListFromWBS = estimate.GetColumnDefinitionWBS()

            ' Repeats the same DESCRIPTION_ and UNIT_ scan over the WBS column definitions, so
            ' languages from both sources are collected into one list.
            For Each fieldDescdef As Common.ColumnsWBS In colListFromWBS.Values
                If fieldDescdef.ColumnID.StartsWith("Description".ToUpper & "_") Then
                    Dim Language As String = fieldDescdef.ColumnID.Replace("Description".ToUpper & "_", "")
                    If Not EstimateLanguages.Contains(Language) Then
                        EstimateLanguages.Add(Language.Replace("_", "-"))
                    End If

                End If
                If fieldDescdef.ColumnID.StartsWith("Unit".ToUpper & "_") Then
                    Dim Language As String = fieldDescdef.ColumnID.Replace("Unit".ToUpper & "_", "")
                    If Not EstimateLanguages.Contains(Language) Then
                        EstimateLanguages.Add(Language.Replace("_", "-"))
                    End If
                End If
            Next

            ' Checking rbEstimate raises CheckedChanged, which reloads the list filtered to these
            ' languages.
            If EstimateLanguages.Count > 0 Then
                rbEstimate.Checked = True
            End If

        Else
            ' Without an estimate there is no language list, so the estimate filter cannot be
            ' chosen.
            rbEstimate.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Rebuilds the columns and items from scratch; it is also called directly from the radio
    ''' button handler.
    ''' </summary>
    Private Sub frmLanguageSelector_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim arrayOfLanguages = LocaliseUserSettings.GetAvailaibleLanguagesList()

        ListView2.Columns.Clear()
        ListView2.View = View.Details
        ListView2.FullRowSelect = True
        ListView2.HideSelection = False
        ListView2.MultiSelect = False

        ListView2.Columns.Add(My.Resources.Resources.Code, 55)
        ListView2.Columns.Add(My.Resources.Resources.Language, ListView2.Width - 78)

        ListView2.HeaderStyle = ColumnHeaderStyle.Clickable


        ListView2.Items.Clear()

        Dim itemtomark As ListViewItem = Nothing

        For i = 0 To arrayOfLanguages.Length - 1
            Dim ID As String = arrayOfLanguages(i).LanguageID.ToUpper

            ' The current Language always passes both filters. With rbAll checked, both other
            ' radio buttons are unchecked, so every language is listed.
            If ID = Language OrElse rbEstimate.Checked = False OrElse EstimateLanguages.Contains(ID) Then

                ' si on a trouvé le langage et qu'on vet voir seulement les langues de l'UI
                If ID = Language OrElse rbUserInterface.Checked = False OrElse UiLanguages.Contains(ID) Then

                    Dim toadd As New ListViewItem

                    toadd.Text = arrayOfLanguages(i).LanguageID
                    toadd.SubItems.Add(arrayOfLanguages(i).LanguageName)

                    If Language = toadd.Text.ToUpper Then
                        itemtomark = toadd
                    End If

                    ListView2.Items.Add(toadd)

                End If

            End If
        Next

        ' Blank-code row meaning no language; on OK it sets Language to an empty string.
        Dim toaddWithout As New ListViewItem

        toaddWithout.Text = ""
        toaddWithout.SubItems.Add(My.Resources.Resources.NoLanguage)

        ListView2.Items.Add(toaddWithout)

        If Language = "" Then
            itemtomark = toaddWithout
        End If

        ' The headers were just recreated without a sort prefix, so the old header reference is
        ' dropped. ColumnClick then treats the column as new and sorts ascending by the last
        ' clicked column.
        m_SortingColumn = Nothing
        ColumnClick(ListView2, SortColumn)

        If itemtomark IsNot Nothing Then
            itemtomark.Selected = True
            itemtomark.EnsureVisible()

        End If

    End Sub

    Private Sub ListView2_DoubleClick(sender As Object, e As EventArgs) Handles ListView2.DoubleClick

        ' Does nothing unless exactly one row is selected, as checked in btnOK_Click.
        btnOK_Click(Nothing, Nothing)


    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If ListView2.SelectedItems.Count = 1 Then

            Dim SelectedItem As System.Windows.Forms.ListViewItem = ListView2.SelectedItems.Item(0)
            Language = SelectedItem.Text.ToUpper
            ' Receives the language name shown in the second column, or the no-language text for
            ' the blank row.
            Country = SelectedItem.SubItems(1).Text.ToString()
            Me.DialogResult = DialogResult.OK
            Me.Close()

        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub

    Dim SortColumn As Integer = 0
    ''' <summary>
    ''' SortColumn is remembered so that a reload re-sorts by the same column.
    ''' </summary>
    Private Sub lvwBooks_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView2.ColumnClick
        SortColumn = e.Column

        Call ColumnClick(ListView2, SortColumn)
    End Sub

    Private m_SortingColumn As ColumnHeader
    ''' <summary>
    ''' Header text carries the sort state. For example, "&gt;&gt;Code" clicked again becomes
    ''' "&lt;&lt;Code" (descending); clicking Language then strips Code back and shows
    ''' "&gt;&gt;Language" (ascending).
    ''' </summary>
    Private Sub ColumnClick(ByRef Lv As ListView, ByVal column As Integer)
        ' Get the new sorting column.
        Dim new_sorting_column As System.Windows.Forms.ColumnHeader =
            Lv.Columns(column)

        ' Figure out the new sorting order.
        Dim sort_order As System.Windows.Forms.SortOrder
        If m_SortingColumn Is Nothing Then
            ' New column. Sort ascending.
            sort_order = SortOrder.Ascending
        Else

            ' See if this is the same column.
            If new_sorting_column.Equals(m_SortingColumn) Then

                ' Same column. Switch the sort order.

                If m_SortingColumn.Text.StartsWith(">>") Then
                    ' The ">>" prefix means the column is currently ascending, so a second click
                    ' reverses it.
                    sort_order = SortOrder.Descending
                Else
                    sort_order = SortOrder.Ascending
                End If
            Else
                ' New column. Sort ascending.

                sort_order = SortOrder.Ascending
            End If

            ' Remove the old sort indicator.

            m_SortingColumn.Text = m_SortingColumn.Text.Substring(2)
        End If

        ' Display the new sort order.
        m_SortingColumn = new_sorting_column
        ' The StartsWith checks keep a prefix from being added twice to the same header.
        If sort_order = SortOrder.Ascending _
        And Not m_SortingColumn.Text.StartsWith(">") Then
            m_SortingColumn.Text = ">>" & m_SortingColumn.Text

        ElseIf sort_order = SortOrder.Descending _
        And Not m_SortingColumn.Text.StartsWith("<") Then
            m_SortingColumn.Text = "<<" & m_SortingColumn.Text
        End If

        ' Create a comparer.
        Lv.ListViewItemSorter = New ListViewComparer(column,
            sort_order)

        ' Sort.
        Lv.Sort()

        ' Starts False, so row 0 gets SystemColors.Window and odd rows get AliceBlue; striping is
        ' redone after every sort because rows change position.
        Dim white_background As Boolean

        For i As Integer = 0 To Lv.Items.Count - 1


            ' Give the row a white or colored background.
            If white_background Then
                Lv.Items(i).BackColor = Color.AliceBlue
            Else
                Lv.Items(i).BackColor = SystemColors.Window
            End If

            ' Toggle white_background.
            white_background = Not white_background
        Next i
    End Sub

    ''' <summary>
    ''' Shared by all three radio buttons. Only the button becoming checked triggers a reload, so
    ''' one switch rebuilds the list once rather than twice.
    ''' </summary>
    Private Sub rbAll_CheckedChanged(sender As Object, e As EventArgs) Handles rbUserInterface.CheckedChanged, rbEstimate.CheckedChanged, rbAll.CheckedChanged

        If DirectCast(sender, RadioButton).Checked Then
            frmLanguageSelector_Load(Nothing, Nothing)
        End If


    End Sub
End Class
