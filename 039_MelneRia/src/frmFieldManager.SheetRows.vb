' Converts between field definitions and sheet rows, one row per field below a title row, with
' every choice column holding a localized text. WriteRow turns a definition into cell texts and
' colors the cells that may not change. NewRow fills a row with defaults for a new field, and
' ReadRow turns a row back into a definition. Choice columns are mapped through lookup tables and
' small helpers in both directions, so each text WriteRow writes is one ReadRow recognizes, though
' several formats share one text. The lock color is read back as well: ReadRow leaves the type
' alone when its cell carries that color.
Imports SpreadsheetGear
Imports Ixdaza.CommonApi

''' <summary>
''' One row of a sheet per field: a definition is written into the cells as the texts the field
''' manager shows (the same texts MinutesFieldProperties reads), and read back from them.
''' </summary>
Partial Public Class frmFieldManager

    ''' <summary>
    ''' Row 0 holds the titles, which is why every row loop starts at 1; each name column and its
    ''' full variant share one title.
    ''' </summary>
    Private Sub WriteTitles(sheet As IWorksheet)
        Dim titles As New Dictionary(Of Cols, String) From {
            {Cols.Mnemonic, My.Resources.Fieldmanager_TitlesMnemonic}, {Cols.ShownName, My.Resources.Fieldmanager_TitlesShownFieldName},
            {Cols.ParentName, My.Resources.Fieldmanager_TitlesParentName}, {Cols.Comment, My.Resources.Fieldmanager_TitlesComment},
            {Cols.FieldType, My.Resources.Fieldmanager_TitlesFieldType}, {Cols.ListboxData, My.Resources.Fieldmanager_TitlesListboxData},
            {Cols.Formula, My.Resources.Fieldmanager_TitlesFormula}, {Cols.ConditionalFormula, My.Resources.Fieldmanager_TitlesConditionalFormula},
            {Cols.Replacement, My.Resources.Fieldmanager_TitlesReplacement}, {Cols.ShowInTotal, My.Resources.Fieldmanager_TitlesShowInTotalRows},
            {Cols.DefaultValue, My.Resources.Fieldmanager_TitlesDefaultValue}, {Cols.ShowDefaultValue, My.Resources.Fieldmanager_TitlesShowDefaultValue},
            {Cols.IsPartOf, My.Resources.Fieldmanager_TitlesIsPartOf}, {Cols.TakeHostingRow, My.Resources.Fieldmanager_TitlesTakeHostingRow},
            {Cols.ReplaceWhenUpdating, My.Resources.Fieldmanager_TitlesReplaceWhenUpdating}, {Cols.UniqueField, My.Resources.Fieldmanager_TitlesUniqueField},
            {Cols.ProgressField, My.Resources.Fieldmanager_TitlesProgressField}, {Cols.ProgressLevel, My.Resources.Fieldmanager_TitlesProgressLevel},
            {Cols.ShowInGroup, My.Resources.Fieldmanager_TitlesShowInGroupRows}, {Cols.FormulaOnGroup, My.Resources.Fieldmanager_TitlesFormulaWhenGrouped},
            {Cols.CopyAccrossGroup, My.Resources.Fieldmanager_TitlesCopyAccrossGroup}, {Cols.CopyAccrossSet, My.Resources.Fieldmanager_TitlesCopyAccrossSet},
            {Cols.VisibleInEstimate, My.Resources.Fieldmanager_TitlesVisibleInEstimate}, {Cols.VisibleInProgress, My.Resources.Fieldmanager_TitlesVisibleInProgress},
            {Cols.Allowed, My.Resources.Fieldmanager_TitlesAllowed}, {Cols.AllowEntry, My.Resources.Fieldmanager_TitlesAllowEntry},
            {Cols.Visible, My.Resources.Fieldmanager_TitlesVisible}, {Cols.SetOfFields, My.Resources.FieldManager_TypeSetOfFieldMT},
            {Cols.ForNomenOnly, My.Resources.Fieldmanager_TitlesForNomenOnly}, {Cols.DifferentiatorForArticles, My.Resources.Fieldmanager_TitlesDifferentiatorForArticles},
            {Cols.SharedField, My.Resources.Fieldmanager_TitlesSharedField}, {Cols.ShownNameFull, My.Resources.Fieldmanager_TitlesShownFieldName},
            {Cols.ParentNameFull, My.Resources.Fieldmanager_TitlesParentName}}
        For Each title In titles
            sheet.Cells(0, title.Key).Value = title.Value
        Next
    End Sub

    ''' <summary>
    ''' Cells hold the localized Yes and No texts for boolean columns.
    ''' </summary>
    Private Shared Function YesNo(value As Boolean) As String
        Return If(value, My.Resources.General_Yes, My.Resources.General_No)
    End Function

    ''' <summary>
    ''' Only an exact match with the localized Yes counts, so any other text, including an empty
    ''' cell, reads as No.
    ''' </summary>
    Private Shared Function IsYes(text As String) As Boolean
        Return text = My.Resources.General_Yes
    End Function

    ''' <summary>
    ''' A tree flag wins over the list kind, and a list kind from 1 to 4 wins over the format, so a
    ''' tree field with a numeric format still shows as a tree list.
    ''' </summary>
    Private Function FieldTypeText(definition As QDAPI.ColumnDefiner) As String
        If definition.TreeStructure <> 0 Then Return My.Resources.FieldManager_FieldTypeList_TreeStructure
        Select Case definition.ListBox
            Case 1 : Return My.Resources.FieldManager_FieldTypeList
            Case 2 : Return My.Resources.FieldManager_FieldTypeList_KindName
            Case 3 : Return My.Resources.FieldManager_FieldTypeList_NameKind
            Case 4 : Return My.Resources.FieldManager_FieldTypeList_NameOnly
        End Select
        ' Several formats share one text, and ReadFieldType picks one format per text: a Currency
        ' field shows as decimal and would be read back as FieldFormat.Double unless its type cell
        ' is locked.
        Select Case definition.FieldFormat
            Case FieldFormat.Date, FieldFormat.DateTime, FieldFormat.FieldFormatDate, FieldFormat.TypeDate, FieldFormat.yDate, FieldFormat.CustomDate
                Return My.Resources.FieldManager_FieldTypeDate
            Case FieldFormat.Integer, FieldFormat.FieldFormatInteger, FieldFormat.yInteger, FieldFormat.Int
                Return My.Resources.FieldManager_FieldTypeInteger
            Case FieldFormat.Double, FieldFormat.Decimal, FieldFormat.Numeric, FieldFormat.Numerical, FieldFormat.Number, FieldFormat.Currency,
                 FieldFormat.FieldFormatDecimal, FieldFormat.TypeNumeric, FieldFormat.Amount, FieldFormat.yValue
                Return My.Resources.FieldManager_FieldTypeDouble
            Case FieldFormat.EmbeddedWord
                Return My.Resources.FieldManager_FieldTypeWord
            Case FieldFormat.Blob
                Return My.Resources.FieldManager_FieldTypeExcel
            Case FieldFormat.Document, FieldFormat.Attachments
                Return My.Resources.FieldManager_FieldTypeOther
        End Select
        ' Any format not listed, plain text included, shows as text.
        Return My.Resources.FieldManager_FieldTypeText
    End Function

    ''' <summary>
    ''' The field type of the sheet as format, list kind and tree flag of a definition.
    ''' </summary>
    Private Sub ReadFieldType(text As String, definition As QDAPI.ColumnDefiner)
        ' List kind and tree flag are cleared first, so switching a list field to a number leaves
        ' no list behind.
        definition.ListBox = 0
        definition.TreeStructure = 0
        Select Case text
            Case My.Resources.FieldManager_FieldTypeDate : definition.FieldFormat = FieldFormat.Date
            Case My.Resources.FieldManager_FieldTypeInteger : definition.FieldFormat = FieldFormat.Integer
            Case My.Resources.FieldManager_FieldTypeDouble : definition.FieldFormat = FieldFormat.Double
            Case My.Resources.FieldManager_FieldTypeWord : definition.FieldFormat = FieldFormat.EmbeddedWord
            Case My.Resources.FieldManager_FieldTypeExcel : definition.FieldFormat = FieldFormat.Blob
            Case My.Resources.FieldManager_FieldTypeOther : definition.FieldFormat = FieldFormat.Document
            Case My.Resources.FieldManager_FieldTypeList : definition.FieldFormat = FieldFormat.Text : definition.ListBox = 1
            Case My.Resources.FieldManager_FieldTypeList_KindName : definition.FieldFormat = FieldFormat.Text : definition.ListBox = 2
            Case My.Resources.FieldManager_FieldTypeList_NameKind : definition.FieldFormat = FieldFormat.Text : definition.ListBox = 3
            Case My.Resources.FieldManager_FieldTypeList_NameOnly : definition.FieldFormat = FieldFormat.Text : definition.ListBox = 4
            Case My.Resources.FieldManager_FieldTypeList_TreeStructure : definition.FieldFormat = FieldFormat.Text : definition.TreeStructure = 1
            ' Any unmatched text, including an empty cell, gives a text field.
            Case Else : definition.FieldFormat = FieldFormat.Text
        End Select
    End Sub

    ''' <summary>
    ''' Sum types missing from this table are written as no total, and ReadRow maps an unmatched
    ''' text back to NotDefined.
    ''' </summary>
    Private Shared ReadOnly TotalTexts As New Dictionary(Of QDAPI.ColumnDefiner.ESumType, String) From {
        {QDAPI.ColumnDefiner.ESumType.NotDefined, My.Resources.FieldManager_TotalNothing}, {QDAPI.ColumnDefiner.ESumType.Sum, My.Resources.FieldManager_TotalSum},
        {QDAPI.ColumnDefiner.ESumType.Min, My.Resources.FieldManager_TotalMin}, {QDAPI.ColumnDefiner.ESumType.Max, My.Resources.FieldManager_TotalMax},
        {QDAPI.ColumnDefiner.ESumType.Custom_with_subtotals, My.Resources.FieldManager_TotalFormula}}

    ''' <summary>
    ''' The kinds of group rows in the order of SumGroupsKind.
    ''' </summary>
    Private Shared ReadOnly GroupTexts As String() = {My.Resources.FieldManager_GroupNothing, My.Resources.FieldManager_GroupSum, My.Resources.FieldManager_GroupFormula,
        My.Resources.FieldManager_GroupSpecialFormula, My.Resources.FieldManager_GroupShowValue, My.Resources.FieldManager_GroupShowAndEditValue,
        My.Resources.FieldManager_TotalMin, My.Resources.FieldManager_TotalMax}

    ''' <summary>
    ''' The views a field is allowed in, in the order of the Allowed and AllowEntry values.
    ''' </summary>
    Private Shared ReadOnly AllowedTexts As String() = {My.Resources.FieldManager_AllowedNone, My.Resources.FieldManager_AllowedBoth, My.Resources.FieldManager_AllowedMinutes,
        My.Resources.FieldManager_AllowedNomenclatures, My.Resources.FieldManager_AllowedReports}

    ''' <summary>
    ''' A Yes or No text overrides the lookup with index 1 or 0, and an unknown text gives
    ''' defaultIndex; for example, an empty Allowed cell reads as 1, the entry for both views.
    ''' </summary>
    Private Shared Function IndexOfText(texts As String(), text As String, defaultIndex As Integer) As Integer
        Dim i As Integer = Array.IndexOf(texts, text)
        If text = My.Resources.General_Yes Then i = 1
        If text = My.Resources.General_No Then i = 0
        Return If(i < 0, defaultIndex, i)
    End Function

    Private Sub WriteRow(sheet As IWorksheet, row As Integer, definition As QDAPI.ColumnDefiner)
        ' Names are shown in the interface language only; the full multilingual text goes to the
        ' Full columns at the end of the row, so ReadRow can keep the other languages.
        Dim language As String = qdvApi.CommonSettings.UserInterfaceLanguageCode
        With definition
            ' Free-text columns get a leading apostrophe, the spreadsheet convention for entering
            ' a value as text; choice columns are written without it. Writing the same mnemonic
            ' into the original column marks the row as a stored field.
            sheet.Cells(row, Cols.OriginalMnemonic).Value = "'" & .ColumnId
            sheet.Cells(row, Cols.Mnemonic).Value = "'" & .ColumnId
            sheet.Cells(row, Cols.ShownName).Value = "'" & .ShownFieldNameL(language)
            sheet.Cells(row, Cols.ParentName).Value = "'" & .ParentNameL(language)
            sheet.Cells(row, Cols.Comment).Value = "'" & .Comment
            sheet.Cells(row, Cols.FieldType).Value = FieldTypeText(definition)
            sheet.Cells(row, Cols.ListboxData).Value = "'" & .ListBoxData
            sheet.Cells(row, Cols.Formula).Value = "'" & .Formula
            sheet.Cells(row, Cols.ConditionalFormula).Value = "'" & .ConditionalFormat
            sheet.Cells(row, Cols.Replacement).Value = "'" & .ReplacementColumnId
            sheet.Cells(row, Cols.ShowInTotal).Value = If(TotalTexts.ContainsKey(.SumType), TotalTexts(.SumType), My.Resources.FieldManager_TotalNothing)
            sheet.Cells(row, Cols.DefaultValue).Value = "'" & .DefaultValueTextField
            sheet.Cells(row, Cols.ShowDefaultValue).Value = YesNo(.ShowDefaultValue <> 0)
            ' Cost wins when both flags are set, since the column holds only one choice.
            sheet.Cells(row, Cols.IsPartOf).Value = If(.IsPartOfCostPerUnit <> 0, My.Resources.FieldManager_IsPartOfCost,
                                                       If(.IsPartOfSellingPricePerUnit <> 0, My.Resources.FieldManager_IsPartOfSelling, My.Resources.FieldManager_IsPartOfNothing))
            sheet.Cells(row, Cols.TakeHostingRow).Value = YesNo(.IsHostingOriented)
            ' Replace and WhenBlank get their own texts; every other kind is written as No and
            ' read back as NoReplace.
            Select Case .ReplaceWhenUpdating
                Case FieldReplaceWhenUpdatingKind.Replace : sheet.Cells(row, Cols.ReplaceWhenUpdating).Value = My.Resources.General_Yes
                Case FieldReplaceWhenUpdatingKind.WhenBlank : sheet.Cells(row, Cols.ReplaceWhenUpdating).Value = My.Resources.WhenBlank
                Case Else : sheet.Cells(row, Cols.ReplaceWhenUpdating).Value = My.Resources.General_No
            End Select
            sheet.Cells(row, Cols.UniqueField).Value = YesNo(.IsUniqueField)
            sheet.Cells(row, Cols.ProgressField).Value = "'" & .ProgressField
            sheet.Cells(row, Cols.ProgressLevel).Value = .ProgressLevel
            ' SumGroupsKind is clamped to the table, so a value of 9 shows the last entry, the
            ' maximum, and -1 shows the first.
            sheet.Cells(row, Cols.ShowInGroup).Value = GroupTexts(Math.Max(0, Math.Min(GroupTexts.Length - 1, .SumGroupsKind)))
            sheet.Cells(row, Cols.FormulaOnGroup).Value = "'" & .FormulaOnGroups
            sheet.Cells(row, Cols.CopyAccrossGroup).Value = YesNo(.CopyInsideGroup)
            sheet.Cells(row, Cols.CopyAccrossSet).Value = YesNo(.CopyInsideSet)
            ' The sheet shows visibility while the definition stores hiding, so the flag is
            ' inverted here and again in ReadRow.
            sheet.Cells(row, Cols.VisibleInEstimate).Value = YesNo(.HideInEstimate = 0)
            sheet.Cells(row, Cols.VisibleInProgress).Value = YesNo(.HideInProgress = 0)
            ' Allowed and AllowEntry values outside 0 to 4 are clamped to the nearest entry, as
            ' for the group kind.
            sheet.Cells(row, Cols.Allowed).Value = AllowedTexts(Math.Max(0, Math.Min(AllowedTexts.Length - 1, .Allowed)))
            sheet.Cells(row, Cols.AllowEntry).Value = AllowedTexts(Math.Max(0, Math.Min(AllowedTexts.Length - 1, .AllowEntry)))
            sheet.Cells(row, Cols.Visible).Value = YesNo(.Visible <> 0)
            sheet.Cells(row, Cols.SetOfFields).Value = "'" & .SetOfFields
            sheet.Cells(row, Cols.ForNomenOnly).Value = YesNo(.ForNomsInsteadOfMins <> 0)
            sheet.Cells(row, Cols.DifferentiatorForArticles).Value = YesNo(.DifferentiatorForArticles)
            sheet.Cells(row, Cols.SharedField).Value = YesNo(.SharedField <> 0)
            sheet.Cells(row, Cols.ShownNameFull).Value = "'" & .ShownFieldName
            sheet.Cells(row, Cols.ParentNameFull).Value = "'" & .ParentName
        End With
        MarkLockedCells(sheet, row, definition)
    End Sub

    ''' <summary>
    ''' The mnemonic of a field already in the estimate cannot change; a field reserved for the system
    ''' keeps its definition and only its names, comment and views can change; the fields of a set
    ''' keep the type of the set, and a time frame following the planner gets its values from it.
    ''' </summary>
    Private Sub MarkLockedCells(sheet As IWorksheet, row As Integer, definition As QDAPI.ColumnDefiner)
        ' A locked cell is marked only by its fill color, the same color that ReadRow tests on the
        ' type cell.
        Dim locked As New List(Of Cols)
        ' Nothing stands for a new row from NewRow, whose mnemonic and type stay editable.
        If definition IsNot Nothing Then
            locked.Add(Cols.Mnemonic)
            ' A reserved field locks every column except the ones listed in the first Case.
            If definition.ReservedForSystem Then
                For Each c As Cols In [Enum].GetValues(GetType(Cols))
                    Select Case c
                        Case Cols.OriginalMnemonic, Cols.ShownName, Cols.ParentName, Cols.Comment, Cols.VisibleInEstimate, Cols.VisibleInProgress, Cols.Visible,
                             Cols.Allowed, Cols.AllowEntry, Cols.ShownNameFull, Cols.ParentNameFull
                        Case Else
                            locked.Add(c)
                    End Select
                Next
            End If
            ' A field of a set keeps the type of the set, so its type cell is locked and ReadRow
            ' keeps the stored format.
            If definition.SetOfFields <> "" Then locked.Add(Cols.FieldType)
            ' When followPlanner is set and this field belongs to the form's setOfFields, its
            ' formula and default value are locked.
            If followPlanner AndAlso String.Equals(definition.SetOfFields, setOfFields, StringComparison.OrdinalIgnoreCase) Then
                locked.Add(Cols.Formula)
                locked.Add(Cols.DefaultValue)
            End If
        End If
        ' The set column is locked on every row, new rows included.
        locked.Add(Cols.SetOfFields)
        ' Distinct drops repeats, such as FieldType added both for a reserved field and for a set
        ' member.
        For Each c In locked.Distinct()
            sheet.Cells(row, c).Interior.Color = HideColor
        Next
    End Sub

    ''' <summary>
    ''' Copies a row into a definition. The full multilingual names are kept unless the shown names
    ''' were changed in the sheet.
    ''' </summary>
    Private Sub ReadRow(sheet As IWorksheet, row As Integer, definition As QDAPI.ColumnDefiner)
        Dim language As String = qdvApi.CommonSettings.UserInterfaceLanguageCode
        With definition
            ' The mnemonic is trimmed, matching the trimmed text ApplyChanges validated.
            .ColumnId = sheet.Cells(row, Cols.Mnemonic).Text.Trim
            Dim shown As String = sheet.Cells(row, Cols.ShownName).Text
            .ShownFieldName = sheet.Cells(row, Cols.ShownNameFull).Text
            ' The full name survives only while its interface-language part still equals the shown
            ' cell. If the shown name was edited, or the row has no full name, the shown text
            ' becomes the whole name.
            If .ShownFieldName = "" OrElse .ShownFieldNameL(language) <> shown Then .ShownFieldName = shown
            Dim parent As String = sheet.Cells(row, Cols.ParentName).Text
            .ParentName = sheet.Cells(row, Cols.ParentNameFull).Text
            If .ParentName = "" OrElse .ParentNameL(language) <> parent Then .ParentName = parent
            .Comment = sheet.Cells(row, Cols.Comment).Text
            ' A locked type cell is skipped, so reserved fields and fields of a set keep their
            ' stored format, list kind and tree flag.
            If sheet.Cells(row, Cols.FieldType).Interior.Color.ToArgb <> HideColor.ToArgb Then ReadFieldType(sheet.Cells(row, Cols.FieldType).Text, definition)
            .ListBoxData = sheet.Cells(row, Cols.ListboxData).Text
            .Formula = sheet.Cells(row, Cols.Formula).Text
            .ConditionalFormat = sheet.Cells(row, Cols.ConditionalFormula).Text
            .ReplacementColumnId = sheet.Cells(row, Cols.Replacement).Text
            ' Reset first; the loop then picks the entry whose text equals the cell, leaving
            ' NotDefined when none does.
            .SumType = QDAPI.ColumnDefiner.ESumType.NotDefined
            For Each total In TotalTexts
                If total.Value = sheet.Cells(row, Cols.ShowInTotal).Text Then .SumType = total.Key
            Next
            .DefaultValueTextField = sheet.Cells(row, Cols.DefaultValue).Text
            Dim number As Double
            ' The numeric default follows the text default under the current culture; text that
            ' does not parse, an empty cell included, gives 0.
            .DefaultValueNumericField = If(Double.TryParse(.DefaultValueTextField, number), number, 0)
            .ShowDefaultValue = If(IsYes(sheet.Cells(row, Cols.ShowDefaultValue).Text), 1, 0)
            Dim partOf As String = sheet.Cells(row, Cols.IsPartOf).Text
            .IsPartOfCostPerUnit = If(partOf = My.Resources.FieldManager_IsPartOfCost, 1, 0)
            .IsPartOfSellingPricePerUnit = If(partOf = My.Resources.FieldManager_IsPartOfSelling, 1, 0)
            .IsHostingOriented = IsYes(sheet.Cells(row, Cols.TakeHostingRow).Text)
            Select Case sheet.Cells(row, Cols.ReplaceWhenUpdating).Text
                Case My.Resources.General_Yes : .ReplaceWhenUpdating = FieldReplaceWhenUpdatingKind.Replace
                Case My.Resources.WhenBlank : .ReplaceWhenUpdating = FieldReplaceWhenUpdatingKind.WhenBlank
                Case Else : .ReplaceWhenUpdating = FieldReplaceWhenUpdatingKind.NoReplace
            End Select
            .IsUniqueField = IsYes(sheet.Cells(row, Cols.UniqueField).Text)
            .ProgressField = sheet.Cells(row, Cols.ProgressField).Text
            Dim level As Integer
            ' An empty or non-numeric level reads as 0.
            .ProgressLevel = If(Integer.TryParse(sheet.Cells(row, Cols.ProgressLevel).Text, level), level, 0)
            ' The group kind defaults to 0, the first entry, while Allowed and AllowEntry below
            ' default to 1.
            .SumGroupsKind = IndexOfText(GroupTexts, sheet.Cells(row, Cols.ShowInGroup).Text, 0)
            .FormulaOnGroups = sheet.Cells(row, Cols.FormulaOnGroup).Text
            .CopyInsideGroup = IsYes(sheet.Cells(row, Cols.CopyAccrossGroup).Text)
            .CopyInsideSet = IsYes(sheet.Cells(row, Cols.CopyAccrossSet).Text)
            .HideInEstimate = If(IsYes(sheet.Cells(row, Cols.VisibleInEstimate).Text), 0, 1)
            .HideInProgress = If(IsYes(sheet.Cells(row, Cols.VisibleInProgress).Text), 0, 1)
            .Allowed = IndexOfText(AllowedTexts, sheet.Cells(row, Cols.Allowed).Text, 1)
            .AllowEntry = IndexOfText(AllowedTexts, sheet.Cells(row, Cols.AllowEntry).Text, 1)
            .Visible = If(IsYes(sheet.Cells(row, Cols.Visible).Text), 1, 0)
            ' IsVisible mirrors Visible so both forms of the flag agree.
            .IsVisible = .Visible <> 0
            .ForNomsInsteadOfMins = If(IsYes(sheet.Cells(row, Cols.ForNomenOnly).Text), 1, 0)
            .DifferentiatorForArticles = IsYes(sheet.Cells(row, Cols.DifferentiatorForArticles).Text)
            .SharedField = If(IsYes(sheet.Cells(row, Cols.SharedField).Text), 1, 0)
        End With
    End Sub

    ''' <summary>
    ''' A new field: a text field shown and editable in the minutes and the nomenclatures.
    ''' </summary>
    Private Function NewRow(sheet As IWorksheet, mnemonic As String, name As String, fieldType As String) As Integer
        ' The new row goes after the last used row; its empty original mnemonic is what makes
        ' ApplyChanges treat it as new.
        Dim row As Integer = NextFreeRow(sheet)
        sheet.Cells(row, Cols.OriginalMnemonic).Value = ""
        sheet.Cells(row, Cols.Mnemonic).Value = "'" & mnemonic
        sheet.Cells(row, Cols.ShownName).Value = "'" & name
        sheet.Cells(row, Cols.FieldType).Value = fieldType
        ' Every choice column gets a text that ReadRow recognizes; columns left unset, such as
        ' comment and formula, read back as empty text.
        sheet.Cells(row, Cols.ShowInTotal).Value = My.Resources.FieldManager_TotalNothing
        sheet.Cells(row, Cols.ShowDefaultValue).Value = My.Resources.General_No
        sheet.Cells(row, Cols.IsPartOf).Value = My.Resources.FieldManager_IsPartOfNothing
        sheet.Cells(row, Cols.TakeHostingRow).Value = My.Resources.General_No
        sheet.Cells(row, Cols.ReplaceWhenUpdating).Value = My.Resources.General_No
        sheet.Cells(row, Cols.UniqueField).Value = My.Resources.General_No
        sheet.Cells(row, Cols.ProgressLevel).Value = 0
        sheet.Cells(row, Cols.ShowInGroup).Value = My.Resources.FieldManager_GroupNothing
        sheet.Cells(row, Cols.CopyAccrossGroup).Value = My.Resources.General_No
        sheet.Cells(row, Cols.CopyAccrossSet).Value = My.Resources.General_No
        sheet.Cells(row, Cols.VisibleInEstimate).Value = My.Resources.General_Yes
        sheet.Cells(row, Cols.VisibleInProgress).Value = My.Resources.General_Yes
        sheet.Cells(row, Cols.Allowed).Value = My.Resources.FieldManager_AllowedBoth
        sheet.Cells(row, Cols.AllowEntry).Value = My.Resources.FieldManager_AllowedBoth
        sheet.Cells(row, Cols.Visible).Value = My.Resources.General_Yes
        sheet.Cells(row, Cols.SetOfFields).Value = ""
        sheet.Cells(row, Cols.ForNomenOnly).Value = My.Resources.General_No
        sheet.Cells(row, Cols.DifferentiatorForArticles).Value = My.Resources.General_No
        sheet.Cells(row, Cols.SharedField).Value = My.Resources.General_No
        ' Without a definition only the set column is locked, so the mnemonic stays editable until
        ' the field is saved.
        MarkLockedCells(sheet, row, Nothing)
        Return row
    End Function

End Class
