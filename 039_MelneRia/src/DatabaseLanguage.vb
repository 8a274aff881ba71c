' Manages which description language a column set and a language combo box show. GetLanguages
' collects codes from columns named with the description prefix. FillLanguageComboBox lists them
' between a native entry at index 0 and an all entry at the last index. GetLangCode maps the
' selection back to "" for native, "@" for all, or the code itself, and AdaptLanguageColumns uses
' that code to position the description columns.
Imports LorsaTro.Common

Public Class DatabaseLanguage

    Private Const DESC_LANG_PREFIX As String = "DESCRIPTION_"

    Public Shared Function GetLanguages(ByVal varCols As Dictionary(Of String, QDAPI.ColumnDefiner)) As List(Of String)
        GetLanguages = New List(Of String)

        ' Recopié depuis MyBase.AdaptLanguageColumns 28/08/2019

        For Each col As QDAPI.ColumnDefiner In From c As QDAPI.ColumnDefiner In varCols.Values Where c.ColumnId.StartsWith(DESC_LANG_PREFIX) Select c
            ' A column "DESCRIPTION_EN" yields "EN"; a bare "DESCRIPTION_" would yield an empty
            ' entry.
            GetLanguages.Add(col.ColumnId.Substring(DESC_LANG_PREFIX.Length))
        Next
        GetLanguages.Sort()

        ' Fin recopie 28/08/2019

    End Function

    Public Shared Sub AdaptLanguageColumns(ByVal varCols As Dictionary(Of String, QDAPI.ColumnDefiner), ByVal langCode As String)

        ' minPos is the first slot used by any visible description column, so the chosen one takes
        ' its place; Description at 3 and DESCRIPTION_EN at 5 give 3. Positions of 0 or below
        ' count as hidden; with none visible the slot falls back to 1.
        Dim positions As IEnumerable(Of Integer) = From c As QDAPI.ColumnDefiner In varCols.Values Where (c.ColumnId.StartsWith(DESC_LANG_PREFIX) OrElse c.ColumnId = "Description") AndAlso c.PositionOfField > 0 Select c.PositionOfField
        Dim minPos As Integer = 0
        If positions.Count > 0 Then minPos = positions.Min
        If minPos < 1 Then minPos = 1

        ' Throws if the set has no "Description" key, so callers must supply one.
        Dim cDesc As QDAPI.ColumnDefiner = varCols("Description")

        ' Keys are copied to a list first because the loop writes back into the dictionary, which
        ' would break enumeration over Values.
        Dim langCols As List(Of String) = (From c As QDAPI.ColumnDefiner In varCols.Values Where c.ColumnId.StartsWith(DESC_LANG_PREFIX) Select c.ColumnId).ToList
        Dim col As QDAPI.ColumnDefiner
        For Each lang As String In langCols
            col = varCols(lang)
            ' With "@" every language column is shown at minPos; any other code hides them all
            ' before the chosen one is placed below.
            col.PositionOfField = If(langCode = "@", minPos, 0)
            varCols(lang) = col
        Next

        ' A known specific language takes minPos in place of Description; native, all, or a code
        ' with no matching column keeps Description at minPos, so with "@" Description and every
        ' language column share that slot.
        If langCode <> "" AndAlso langCode <> "@" AndAlso varCols.ContainsKey(DESC_LANG_PREFIX & langCode) Then
            Dim colLang As QDAPI.ColumnDefiner = varCols(DESC_LANG_PREFIX & langCode)
            colLang.PositionOfField = minPos
            varCols(colLang.ColumnId) = colLang
            cDesc.PositionOfField = 0
        Else
            cDesc.PositionOfField = minPos
        End If
        varCols(cDesc.ColumnId) = cDesc

        Dim i As Integer = 1
        ' Hidden columns sort first and are skipped; visible ones are renumbered 1..n in position
        ' order, ties keeping dictionary order because LINQ ordering is stable. Positions 0, 3, 3,
        ' 7 become 0, 1, 2, 3.
        For Each currName As String In (From c As QDAPI.ColumnDefiner In varCols.Values Order By c.PositionOfField Select c.ColumnId).ToArray
            col = varCols(currName)
            If col.PositionOfField > 0 Then
                col.PositionOfField = i
                varCols(col.ColumnId) = col
                i += 1
            End If
        Next
    End Sub


    Public Shared Sub FillLanguageComboBox(ByVal cmbLanguages As Elegant.Ui.ComboBox, ByVal languages As List(Of String), ByVal langCode As String)
        Dim cmb As Elegant.Ui.ComboBox = cmbLanguages
        cmb.Items.Clear()
        cmb.Items.Add(My.Resources.DatabaseLanguage_native)

        For Each lang As String In languages
            Dim nbItem As Integer = cmb.Items.Add(lang)
            If lang = langCode Then cmb.SelectedIndex = nbItem
        Next

        cmb.Items.Add(My.Resources.DatabaseLanguage_all)

        ' No language matched: "@" selects the all entry, anything else (empty or an unknown code)
        ' selects native.
        If cmb.SelectedIndex = -1 Then
            If langCode = "@" Then
                cmb.SelectedIndex = cmb.Items.Count - 1
            Else
                cmb.SelectedIndex = 0
            End If
        End If

        ' With no languages the box is hidden even though it still holds the native and all
        ' entries.
        cmb.Visible = languages.Count > 0
        cmb = Nothing
    End Sub

    Public Shared Function GetTreeLangCode(ByVal MyAPI As QDAPI.Common, ByVal cmbLanguages As Elegant.Ui.ComboBox) As String
        ' Native, all or no selection fall back to the interface language code.
        If cmbLanguages.SelectedIndex <> 0 AndAlso cmbLanguages.SelectedIndex <> cmbLanguages.Items.Count - 1 Then
            Return cmbLanguages.Text
        End If
        Return MyAPI.CommonSettings.UserInterfaceLanguageCode
    End Function

    Public Shared Function GetLangCode(ByVal cmbLanguages As Elegant.Ui.ComboBox) As String
        ' -1 (nothing selected) is treated like native.
        Select Case cmbLanguages.SelectedIndex
            Case -1, 0
                Return ""
            Case cmbLanguages.Items.Count - 1
                Return "@"
            Case Else
                Return cmbLanguages.Text
        End Select
    End Function

    Public Shared Function IsAllSelected(ByVal cmbLanguages As Elegant.Ui.ComboBox) As Boolean
        Return cmbLanguages.SelectedIndex = cmbLanguages.Items.Count - 1
    End Function

    Public Shared Function GetFixedSettingsLanguageCode(ByVal langCode As String) As String
        Select Case langCode
            ' VB string comparison treats Nothing and "" as equal, so both map to native.
            Case Nothing
                Return ""
            ' English and French literals are accepted as well as the localized labels the combo
            ' box shows.
            Case "native", My.Resources.DatabaseLanguage_native, "natif"
                Return ""
            Case "all", My.Resources.DatabaseLanguage_all, "tout"
                Return "@"
        End Select
        Return langCode
    End Function

End Class
