' Keeps field and set edits in a workbook of sheets until they are checked and written to the
' estimate, or to the article database when there is no estimate. Adding and removing fields
' changes sheet rows directly. Existing fields that are deleted are also remembered in
' deletedFields under their original mnemonic. Sets have no row of their own, so they are tracked
' in addedSets, deletedSets and setNames. ApplyChanges first validates every row of every sheet
' and stops at the first wrong cell. It then builds definitions from the rows and writes
' deletions, new sets, new fields and changed fields in that order.
Imports SpreadsheetGear
Imports Ixdaza.CommonApi
Imports System.Text.RegularExpressions

''' <summary>
''' Adding and deleting fields and sets of fields, checking the sheets and writing them to the
''' estimate or the article database.
''' </summary>
Partial Public Class frmFieldManager

    ''' <summary>
    ''' Words a mnemonic may not equal, compared after upper-casing, so "mod" or "True" are rejected
    ''' as well.
    ''' </summary>
    Private Shared ReadOnly Keywords As String() = {"AND", "OR", "NOT", "XOR", "IF", "TRUE", "FALSE", "MOD"}

    ''' <summary>
    ''' "" for a mnemonic a new field can take, otherwise the reason. With inSheets the field's row is in the
    ''' sheets already (its mnemonic is found there; the caller checks the doubles).
    ''' </summary>
    Private Function MnemonicError(mnemonic As String, originalMnemonic As String, Optional inSheets As Boolean = False) As String
        ' The checks run in this order and the first failure wins: "2ND_PRICE" fails on its
        ' leading digit before the character check, "PRICE-2" fails the character check, and "Or"
        ' fails as a keyword.
        If mnemonic = "" Then Return My.Resources.Fieldmanager_Msg_MnemonicBlanc
        If mnemonic.Length > 50 Then Return My.Resources.Fieldmanager_Msg_MnemonicLength
        If Char.IsDigit(mnemonic(0)) Then Return My.Resources.Fieldmanager_Msg_MnemonicStartsWithNumber
        If Not Regex.IsMatch(mnemonic, "^[A-Za-z0-9_]+$") Then Return My.Resources.Fieldmanager_Msg_MnemonicNotAlphaNumeric
        If Keywords.Contains(mnemonic.ToUpper) Then Return My.Resources.Fieldmanager_Msg_MnemonicIsKeyword
        ' A non-empty original means the mnemonic belongs to an existing field or is a set name,
        ' so the reserved prefix and the duplicate search are skipped; AddSetOfField passes the
        ' mnemonic itself to get exactly this.
        If String.IsNullOrEmpty(originalMnemonic) Then
            If mnemonic.StartsWith("_") Then Return My.Resources.Fieldmanager_Msg_MnemonicReserved
            Dim sheet As IWorksheet = Nothing
            ' FindRow gives a negative row when no sheet holds the mnemonic. With inSheets the row
            ' being checked would find itself, so the search is left out and ApplyChanges detects
            ' doubles with its own set.
            If Not inSheets AndAlso FindRow(mnemonic, sheet) >= 0 Then Return My.Resources.Fieldmanager_Msg_MnemonicDouble
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Adds a free field; Nothing when the mnemonic is taken or not valid.
    ''' </summary>
    Public Function AddField(mnemonic As String, name As String) As MinutesFieldProperties
        ' The sheets are built on first use, so a field can be added before anything else has
        ' loaded them.
        If fieldsWorkbook Is Nothing Then LoadFields()
        ' Passing Nothing as original applies the full check, including the reserved leading
        ' underscore and a search of all sheets for the mnemonic.
        If MnemonicError(mnemonic, Nothing) <> "" Then Return Nothing
        ' Free fields go to the SheetFree sheet; the row carries no original mnemonic, so
        ' ApplyChanges treats it as a new field.
        Dim sheet As IWorksheet = fieldsWorkbook.Worksheets(SheetFree)
        Dim row As Integer = NewRow(sheet, mnemonic, name, My.Resources.FieldManager_FieldTypeText)
        Return New MinutesFieldProperties(sheet, row, qdvApi)
    End Function

    ''' <summary>
    ''' Removes a field from the sheets; a field reserved for the system stays.
    ''' </summary>
    Public Sub DeleteField(mnemonic As String)
        Dim sheet As IWorksheet = Nothing
        ' FindRow also sets sheet to the sheet that holds the row, which the following lines use.
        Dim row As Integer = FindRow(mnemonic, sheet)
        If row < 0 Then Exit Sub
        ' Only rows of fields already saved have an original mnemonic; a row added in this session
        ' is simply removed and nothing is sent on Apply.
        Dim original As String = sheet.Cells(row, Cols.OriginalMnemonic).Text
        If original <> "" Then
            If definitions.ContainsKey(original) AndAlso definitions(original).ReservedForSystem Then Exit Sub
            ' The original mnemonic is recorded, not the possibly edited one, because that is the
            ' name the estimate or database knows.
            deletedFields.Add(original)
        End If
        ' Deleting the whole row shifts the rows below it up by one.
        sheet.Cells(row, 0).EntireRow.Delete()
    End Sub

    ''' <summary>
    ''' The mnemonic a special field takes; descriptions and units carry their language (fr-FR as
    ''' fr_FR) and, for a progress statement, its number after "$".
    ''' </summary>
    Private Shared Function SpecialFieldMnemonic(fieldKind As SpecialFieldKind, language As String, progress As String) As String
        Dim mnemonic As String
        Select Case fieldKind
            ' For example, language "fr-FR" gives DESCRIPTION_fr_FR; the hyphen is replaced
            ' because MnemonicError allows only letters, digits and underscores.
            Case SpecialFieldKind.DescriptionLanguage : mnemonic = "DESCRIPTION_" & language.Replace("-", "_")
            Case SpecialFieldKind.UnitLanguage : mnemonic = "UNIT_" & language.Replace("-", "_")
            Case SpecialFieldKind.FormulaOnQuantity : mnemonic = "FORMULA_FOR_QUANTITY"
            Case SpecialFieldKind.EvaluatedQuantity : mnemonic = "EVALUATED_QUANTITY"
            Case SpecialFieldKind.VariablesForSets : mnemonic = "VARIABLES_FOR_SETS"
            Case SpecialFieldKind.ThroughputPace : mnemonic = "THROUGHPUT_PACE"
            Case SpecialFieldKind.LocalThroughput : mnemonic = "UNITSOFTHROUGHPUT"
            ' This name keeps its mixed case, unlike the other fixed names.
            Case SpecialFieldKind.IsHeaderOfSet : mnemonic = "IsGroupHeader"
            Case Else
                ' HasReferenceInBoQ gives HAS_REFERENCE_IN_BOQ, QuantityFactor QUANTITY_FACTOR.
                mnemonic = Regex.Replace(fieldKind.ToString, "(?<=[a-z])(?=[A-Z])", "_").ToUpper
        End Select
        ' A progress number such as "2-1" is appended as "$2_1", so UNIT_en_US with that progress
        ' becomes UNIT_en_US$2_1.
        If Not String.IsNullOrEmpty(progress) Then mnemonic &= "$" & progress.Replace("-", "_")
        Return mnemonic
    End Function

    ''' <summary>
    ''' Adds a special field; Nothing when the estimate has it already.
    ''' </summary>
    Public Function AddSpecialField(fieldKind As SpecialFieldKind, Optional language As String = "", Optional progress As String = "") As MinutesFieldProperties
        If fieldsWorkbook Is Nothing Then LoadFields()
        ' Description and unit fields need a language to build their name, so without one nothing
        ' is added.
        If (fieldKind = SpecialFieldKind.DescriptionLanguage OrElse fieldKind = SpecialFieldKind.UnitLanguage) AndAlso String.IsNullOrEmpty(language) Then Return Nothing
        Dim mnemonic As String = SpecialFieldMnemonic(fieldKind, language, progress)
        Dim sheet As IWorksheet = Nothing
        ' If any sheet already holds the name, the field exists and Nothing is returned.
        If FindRow(mnemonic, sheet) >= 0 Then Return Nothing
        Dim fieldType As String
        ' The type text decides the format that ReadRow later sets; kinds not listed, such as
        ' QuantityFactor, become decimal numbers.
        Select Case fieldKind
            Case SpecialFieldKind.DescriptionLanguage, SpecialFieldKind.UnitLanguage, SpecialFieldKind.ImportedReference, SpecialFieldKind.FormulaOnQuantity,
                 SpecialFieldKind.VariablesForSets, SpecialFieldKind.CommentAboutQuantity
                fieldType = My.Resources.FieldManager_FieldTypeText
            Case SpecialFieldKind.HasReferenceInBoQ, SpecialFieldKind.IsHeaderOfSet
                fieldType = My.Resources.FieldManager_FieldTypeInteger
            Case Else
                fieldType = My.Resources.FieldManager_FieldTypeDouble
        End Select
        ' The search above may have left sheet pointing elsewhere, so the native sheet is taken
        ' explicitly; the shown name starts as the mnemonic.
        sheet = fieldsWorkbook.Worksheets(SheetNative)
        Dim row As Integer = NewRow(sheet, mnemonic, mnemonic, fieldType)
        Return New MinutesFieldProperties(sheet, row, qdvApi)
    End Function

    ''' <summary>
    ''' A set added in this session counts first; otherwise a set exists when it is not pending
    ''' deletion and some stored field definition names it.
    ''' </summary>
    Private Function SetExists(mnemonic As String) As Boolean
        If addedSets.Any(Function(s) String.Equals(s.Item1, mnemonic, StringComparison.OrdinalIgnoreCase)) Then Return True
        If deletedSets.Contains(mnemonic) Then Return False
        Return definitions.Values.Any(Function(d) String.Equals(d.SetOfFields, mnemonic, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Adds a set of fields (written by Apply); False when the mnemonic is taken or not valid.
    ''' </summary>
    Public Function AddSetOfField(mnemonic As String, name As String, type As SetOfFieldType) As Boolean
        If fieldsWorkbook Is Nothing Then LoadFields()
        ' The mnemonic is passed as its own original so only the form rules apply; whether the
        ' name is free is decided by SetExists rather than by the sheets.
        If MnemonicError(mnemonic, mnemonic) <> "" OrElse SetExists(mnemonic) Then Return False
        ' Re-adding a name cancels its pending deletion, so Apply does not delete the set it is
        ' about to add.
        deletedSets.Remove(mnemonic)
        addedSets.Add(Tuple.Create(mnemonic, name, type))
        Return True
    End Function

    ''' <summary>
    ''' Renames a set of fields; the settings of a time frame are written by the caller.
    ''' </summary>
    Public Function UpdateSetOfField(mnemonic As String, newSetInfo As SetOfFieldsInformation) As Boolean
        ' Names are kept in setNames under the upper-cased mnemonic and are given to every field
        ' of the set when Apply builds the definitions.
        If Not SetExists(mnemonic) Then Return False
        setNames(mnemonic.ToUpper) = newSetInfo
        Return True
    End Function

    ''' <summary>
    ''' Pending set names, cleared after a successful Apply; the keys are upper case so lookups
    ''' ignore case.
    ''' </summary>
    Private setNames As New Dictionary(Of String, SetOfFieldsInformation)

    ''' <summary>
    ''' Removes a set of fields and its fields from the sheets (from the estimate on Apply).
    ''' </summary>
    Public Sub DeleteSetOfField(mnemonic As String, type As SetOfFieldType)
        If fieldsWorkbook Is Nothing Then LoadFields()
        ' A set added in this session exists only in addedSets, so dropping it there undoes it
        ' completely and no rows are searched.
        Dim added = addedSets.FirstOrDefault(Function(s) String.Equals(s.Item1, mnemonic, StringComparison.OrdinalIgnoreCase))
        If added IsNot Nothing Then
            addedSets.Remove(added)
            Exit Sub
        End If
        If Not SetExists(mnemonic) Then Exit Sub
        deletedSets.Add(mnemonic)
        For Each sheet As IWorksheet In fieldsWorkbook.Worksheets
            ' Rows are walked from the last used one up to row 1, so deleting a row does not move
            ' rows still to be checked; row 0 holds the titles.
            For row As Integer = NextFreeRow(sheet) - 1 To 1 Step -1
                If String.Equals(sheet.Cells(row, Cols.SetOfFields).Text, mnemonic, StringComparison.OrdinalIgnoreCase) Then sheet.Cells(row, 0).EntireRow.Delete()
            Next
        Next
    End Sub

    ''' <summary>
    ''' Records where the first error is, for ShowError and for API callers that read these values
    ''' instead of seeing a message box.
    ''' </summary>
    Private Sub SetError(sheetIndex As Integer, mnemonic As String, column As Cols, message As String)
        ErrorText = message
        ErrorSheet = sheetIndex
        ErrorMnemonic = mnemonic
        ErrorColumn = column
    End Sub

    ''' <summary>
    ''' Checks every row, then writes the changes; True when everything was written. On a wrong entry
    ''' nothing is written and the cell is shown (the API reads ErrorText instead of a message).
    ''' </summary>
    Private Function ApplyChanges() As Boolean
        ' The error state is reset so that a previous failure is not reported again.
        ErrorText = ""
        ErrorSheet = -1
        ErrorMnemonic = ""
        If fieldsWorkbook Is Nothing Then LoadFields()
        ' Mnemonics seen so far on all sheets, ignoring case, to catch two rows with the same name
        ' on different sheets.
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For sheetIndex As Integer = 0 To fieldsWorkbook.Worksheets.Count - 1
            Dim sheet As IWorksheet = fieldsWorkbook.Worksheets(sheetIndex)
            For row As Integer = 1 To NextFreeRow(sheet) - 1
                Dim mnemonic As String = sheet.Cells(row, Cols.Mnemonic).Text.Trim
                Dim original As String = sheet.Cells(row, Cols.OriginalMnemonic).Text
                ' A row of an existing field has a locked mnemonic, so only a blank is rejected. A
                ' new row gets the full check, with inSheets True because its own row would
                ' otherwise count as a double.
                Dim message As String = If(original <> "", If(mnemonic = "", My.Resources.Fieldmanager_Msg_MnemonicBlanc, ""), MnemonicError(mnemonic, original, True))
                ' A new row may take the mnemonic of a stored field only if that field is deleted
                ' in the same Apply; deletions are written before additions.
                If message = "" AndAlso original = "" AndAlso Not mnemonic.StartsWith("_") AndAlso definitions.ContainsKey(mnemonic) AndAlso Not deletedFields.Contains(mnemonic) Then
                    message = My.Resources.Fieldmanager_Msg_MnemonicDouble
                End If
                If message = "" AndAlso Not seen.Add(mnemonic) Then message = My.Resources.Fieldmanager_Msg_MnemonicDouble
                If message <> "" Then
                    SetError(sheetIndex, mnemonic, Cols.Mnemonic, message)
                ElseIf sheet.Cells(row, Cols.ShownName).Text.Trim = "" Then
                    SetError(sheetIndex, mnemonic, Cols.ShownName, My.Resources.Fieldmanager_Msg_FieldNameEmpty)
                End If
                ' The first wrong row stops the whole check, before anything has been written.
                If ErrorText <> "" Then
                    ShowError(sheet, row)
                    Return False
                End If
            Next
        Next

        Try
            Dim changed As New List(Of QDAPI.ColumnDefiner)
            Dim added As New List(Of QDAPI.ColumnDefiner)
            For Each sheet As IWorksheet In fieldsWorkbook.Worksheets
                For row As Integer = 1 To NextFreeRow(sheet) - 1
                    Dim original As String = sheet.Cells(row, Cols.OriginalMnemonic).Text
                    Dim definition As QDAPI.ColumnDefiner
                    ' A stored field starts from a Clone of its stored definition, which the row
                    ' then overwrites column by column. A row without a known original becomes a
                    ' new definition in the extended minutes table.
                    If original <> "" AndAlso definitions.ContainsKey(original) Then
                        definition = definitions(original).Clone()
                        ReadRow(sheet, row, definition)
                        changed.Add(definition)
                    Else
                        definition = New QDAPI.ColumnDefiner With {.MyAPI = qdvApi, .FromWhichTable = QDAPI.FromWhichTableEnum.DataMinutesExtended, .PositionOfField = 0}
                        ReadRow(sheet, row, definition)
                        ' A new field also takes its mnemonic as its hard column name.
                        definition.HardColumnName = definition.ColumnId
                        added.Add(definition)
                    End If
                    ' A renamed set passes its long description to every field that belongs to it.
                    If setNames.ContainsKey(definition.SetOfFields.ToUpper) Then definition.SetOfFieldName = setNames(definition.SetOfFields.ToUpper).DescriptionLong
                Next
            Next

            ' Without an estimate the changes go to the article database, which gets no set calls
            ' here.
            If estimate IsNot Nothing Then
                ' Deleted sets and fields are written first, so a mnemonic freed here can be
                ' reused by an added field. New sets are created before the fields, and
                ' ColumnDefinitionAdapted runs once after all definitions are set.
                For Each setMnemonic In deletedSets
                    estimate.SetOfFieldDelete(setMnemonic)
                Next
                If deletedFields.Count > 0 Then estimate.FieldsDelete(deletedFields)
                For Each newSet In addedSets
                    ' The name is passed as both the short and the long description; SetKind turns
                    ' the set type into the estimate's kind text.
                    estimate.SetOfFieldAdd(newSet.Item1.ToUpper, newSet.Item2, newSet.Item2, SetKind(newSet.Item3))
                Next
                ' New fields are passed keyed by mnemonic; the check pass has already ruled out
                ' two rows with the same mnemonic.
                If added.Count > 0 Then estimate.FieldsAdd(added.ToDictionary(Function(d) d.ColumnId))
                For Each definition In changed
                    estimate.SetColumnDefinition(QDAPI.Estimate.View.AllColumns, definition, False, True)
                Next
                estimate.ColumnDefinitionAdapted()
            Else
                If deletedFields.Count > 0 Then articleDatabase.FieldsDelete(deletedFields)
                For Each definition In added
                    articleDatabase.SetColumnDefinition(definition, True)
                Next
                For Each definition In changed
                    articleDatabase.SetColumnDefinition(definition)
                Next
            End If
        Catch ex As Exception
            ' Any failure while writing is recorded against the first sheet, with no mnemonic.
            SetError(0, "", Cols.Mnemonic, ex.Message)
            If Not forAPI Then MsgBox(ex.Message, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Return False
        End Try

        ' On success, pending names are dropped and the sheets are rebuilt by LoadFields, then
        ' shown again in the form's workbook view.
        setNames.Clear()
        LoadFields()
        If Not forAPI AndAlso wbView IsNot Nothing Then wbView.ActiveWorkbook = fieldsWorkbook
        Return True
    End Function

    ''' <summary>
    ''' The kind of a new set as the estimate names it.
    ''' </summary>
    Private Shared Function SetKind(type As SetOfFieldType) As String
        ' Time frames are called PLANNER by the estimate; any other type falls back to FIELDS.
        Select Case type
            Case SetOfFieldType.Material : Return "MATERIAL"
            Case SetOfFieldType.Workforce : Return "WORKFORCE"
            Case SetOfFieldType.TimeFrame : Return "PLANNER"
        End Select
        Return "FIELDS"
    End Function

    Private Sub ShowError(sheet As IWorksheet, row As Integer)
        ' Through the API the error stays in ErrorText and the related values; no cell is selected
        ' and no message is shown.
        If forAPI Then Exit Sub
        sheet.Select()
        sheet.Cells(row, ErrorColumn).Select()
        MsgBox(ErrorText, MsgBoxStyle.Exclamation, My.Resources.Fieldmanager_Msg_WrongEntry)
    End Sub

End Class
