' Fills the rows of a Word minutes table from per-task field values, and prepares the column
' mappings those rows rely on. GetDataFromFirstSection reads the top-left cell of each table in
' the document's first section and validates the minutes and WBS patterns held in the shared ds
' settings. It then maps pattern fields to columns through GetColumnPositionInMinute and
' GetColumnPositionInAllWBS. PopulateMyMinuteRow reads the ColumnID entries that this mapping
' fills, so the mapping must run first. Dates and numbers are formatted by writing them into row 0
' of a spreadsheet and reading back the displayed text. FindInSpreadsheet locates a field's column
' in a spreadsheet header for a WBS pattern, and GetLevel derives a level from a 24-character hex
' mark.
Imports GemBox.Document
Imports GemBox.Document.Tables

Namespace Quick_Devis.NET
Partial Friend Class GemBoxProcess
	
    'Get the whole text in a table cell
    Private Function GetWholeTextInCell(ByVal TheCell As TableCell) As String
        GetWholeTextInCell = ""
        ' Walks every Run nested anywhere in the cell, since the True argument searches
        ' descendants and not only direct children, and concatenates their text in document order;
        ' a cell with no runs yields an empty string.
        For Each TheRun As Run In TheCell.GetChildElements(True, ElementType.Run)
            GetWholeTextInCell &= TheRun.Text
        Next TheRun
    End Function
	
    ''' <summary>
    ''' Returns True only when, in the WBS pattern, the number of empty cells counted in this row
    ''' equals the number of columns flagged in NeedATotalByFamily. fields maps a field name to
    ''' values keyed by row index, and RowInFields selects the row. TheRowForFormats supplies the
    ''' cell formats for new paragraphs. ToPopulateAWBS with IndexOfWBSInPattern chooses between the
    ''' minutes pattern and one WBS pattern, and StayInPlaceDoc receives the paths split off the
    ''' appendix text.
    ''' </summary>
    Private Function PopulateMyMinuteRow(ByVal TheRow As TableRow, ByVal fields As Generic.Dictionary(Of String, Generic.Dictionary(Of Integer, Object)), ByVal RowInFields As Integer, ByVal TheRowForFormats As TableRow, ByVal ToPopulateAWBS As Boolean, ByVal IndexOfWBSInPattern As Integer, Optional ByRef StayInPlaceDoc() As String = Nothing) As Boolean
        'fields contains the fields of the Task
        Dim Recreate As Object = False
        ' LastColToCheck becomes the last index of the chosen pattern's field list, so the loop
        ' visits one table column per pattern field; both rows need at least that many cells.
        Dim LastColToCheck As Integer = 0
        Dim emptyRowsCount As Integer = 0
        If Not ToPopulateAWBS Then
            LastColToCheck = ds.PatternMinutes.Fields.Length - 1
        Else
            LastColToCheck = ds.PatternWBS(IndexOfWBSInPattern).FieldsOfMinutesOfWBS.Length - 1
        End If
        Dim AppendixTitle As String = ""                'Title of the Appendix to which we redirect
        Dim AppendixText As String = ""                 'Content of the Appendix to which we redirect
        Dim AppendixDocument As String = ""             'Document of the Appendix to which we redirect
        ' The appendix is resolved only when appendixes are enabled, a path field is configured
        ' and present in fields, its value for this row is not Nothing, and the column is Text;
        ' otherwise all three appendix strings stay empty, which later suppresses the hyperlink.
        If ds.AddAppendixes > 0 Then
            If ds.AppendixPathFieldMinutes <> "" Then
                'Defining Appendix
                If fields.ContainsKey(ds.AppendixPathFieldMinutes) Then
                    Dim ColDef As QDAPI.ColumnDefiner = Nothing
                    ColDef = VarcolsMinutes.Item(ds.AppendixPathFieldMinutes)
                    If fields(ds.AppendixPathFieldMinutes)(RowInFields) IsNot Nothing Then
                        Select Case ColDef.FieldFormat
                            Case Ixdaza.CommonApi.FieldFormat.Text
                                AppendixText = fields(ds.AppendixPathFieldMinutes)(RowInFields).ToString
                                If AppendixText <> "" Then
                                    Dim LocalPath() As String = Nothing
                                    Dim Response As String = ""
                                    ' SplitAppendixesAndKeepInPlace returns the rewritten text
                                    ' through Response and the paths to keep in place through
                                    ' LocalPath, which is handed out through StayInPlaceDoc.
                                    Call SplitAppendixesAndKeepInPlace(AppendixText, LocalPath, Response)
                                    AppendixText = Response
                                    StayInPlaceDoc = LocalPath
                                End If
                                If ds.AppendixTitleFieldMinutes <> "" Then
                                    If fields.ContainsKey(ds.AppendixTitleFieldMinutes) Then
                                        ColDef = VarcolsMinutes.Item(ds.AppendixTitleFieldMinutes)
                                        If fields(ds.AppendixTitleFieldMinutes)(RowInFields) IsNot Nothing Then
                                            Select Case ColDef.FieldFormat
                                                Case Ixdaza.CommonApi.FieldFormat.Text
                                                    AppendixTitle = fields(ds.AppendixTitleFieldMinutes)(RowInFields).ToString
                                            End Select
                                        End If
                                    End If
                                End If
                                If AppendixText <> "" Then
                                    ' Registers the appendix under the row's WBS_HexIndex value
                                    ' and keeps the returned document reference for the hyperlink,
                                    ' so fields must contain WBS_HexIndex with a non-null value
                                    ' for this row.
                                    AppendixDocument = Me.PushToAppendixArray(AppendixTitle, AppendixText, fields("WBS_HexIndex")(RowInFields).ToString)
                                End If
                        End Select
                    End If
                End If
            End If
        End If
        ' Each column index serves at once as the cell index in TheRow and TheRowForFormats and as
        ' the column in row 0 of the formatting sheet.
        For currentCol As Integer = 0 To LastColToCheck
            Dim ContinueThisCol As Boolean = False
            If Not ToPopulateAWBS Then
                If ds.PatternMinutes.ColumnID(currentCol) <> "" Then
                    ContinueThisCol = True
                End If
            Else
                If ds.PatternWBS(IndexOfWBSInPattern).ColumnIDForMinutesOfWBS(currentCol) <> "" Then
                    ContinueThisCol = True
                End If
            End If
            ' Columns with no mapped field, such as those GetColumnPositionInMinute left empty,
            ' have all their blocks removed rather than keeping template text.
            If Not ContinueThisCol Then
                Do While TheRow.Cells(currentCol).Blocks.Count > 0
                    TheRow.Cells(currentCol).Blocks.RemoveAt(0)
                Loop
                Continue For
            End If
            Dim Fieldv As String = ""
            Dim FieldForIntelliContent As String = ""
            If Not ToPopulateAWBS Then
                Fieldv = ds.PatternMinutes.ColumnID(currentCol)
                ' Case-insensitive test on the first ten characters of the trimmed pattern entry.
                ' For example, "num2words(Price)" matches, and the trimmed original entry is kept
                ' for GetTextFromFormulaNum2Words.
                If Microsoft.VisualBasic.Left((Trim(UCase(ds.PatternMinutes.Fields(currentCol))) & Space(20)), 10) = "NUM2WORDS(" Then
                    FieldForIntelliContent = Trim(ds.PatternMinutes.Fields(currentCol))
                End If
            Else
                Fieldv = ds.PatternWBS(IndexOfWBSInPattern).ColumnIDForMinutesOfWBS(currentCol)
                If Microsoft.VisualBasic.Left((Trim(UCase(ds.PatternWBS(IndexOfWBSInPattern).FieldsOfMinutesOfWBS(currentCol))) & Space(20)), 10) = "NUM2WORDS(" Then
                    FieldForIntelliContent = Trim(ds.PatternWBS(IndexOfWBSInPattern).FieldsOfMinutesOfWBS(currentCol))
                End If
            End If
            If Fieldv = "Description" Then
                ' For the first row of fields the Description column is skipped entirely, so its
                ' cell keeps whatever it already holds.
                If RowInFields = 0 Then
                    'there is no point of piping description, except idf it is a part of the localized columns
                    Continue For
                End If
            End If
            Dim TextCell As String = ""
            Dim Colpos As QDAPI.ColumnDefiner = Nothing
            ' A field absent from VarcolsMinutes leaves the cell untouched, because the loop moves
            ' on before anything is placed.
            If VarcolsMinutes.ContainsKey(Fieldv) Then
                Colpos = VarcolsMinutes.Item(Fieldv)
            Else
                'Could occur when using a pattern of estimate for slightly different layout of the estimate, in particular as regarding localized columns
                TextCell = My.Resources.General_SymbolNA
                Continue For
            End If
            Dim IsText As Boolean = False
            Dim IsForcedZero As Boolean = False
            ' A missing value shows as blank in date columns and as the not-available symbol in
            ' every other format.
            If fields(Fieldv)(RowInFields) Is Nothing Then
                If Colpos.FieldFormat = Ixdaza.CommonApi.FieldFormat.Date Then
                    TextCell = ""
                Else
                    TextCell = My.Resources.General_SymbolNA
                End If
            Else
                Select Case Colpos.FieldFormat
                    Case Ixdaza.CommonApi.FieldFormat.Hyperlink
                        TextCell = fields(Fieldv)(RowInFields).ToString
                    Case Ixdaza.CommonApi.FieldFormat.Date
                        Dim DatePart As Date = fields(Fieldv)(RowInFields)
                        ' A date in year 1900 shows blank and one in year 1901 shows "#Error";
                        ' only other dates are formatted.
                        If DatePart.Year = 1900 Then
                            TextCell = ""
                            Exit Select
                        End If
                        If DatePart.Year = 1901 Then
                            TextCell = "#Error"
                            Exit Select
                        End If
                        ' The date is written as an OLE Automation serial number into row 0 at
                        ' this column of the values grid, and the text is read back from the
                        ' matching sheet cell, so that cell's number format decides how the date
                        ' appears in Word.
                        Dim dateAsDb As Double = DatePart.ToOADate
                        If ToPopulateAWBS Then
                            MinutesofWBSValues.SetNumber(0, currentCol, dateAsDb)
                            TextCell = MinutesOfWBSSheet.Cells(0, currentCol).Text
                        Else
                            MinutesValues.SetNumber(0, currentCol, dateAsDb)
                            TextCell = MinutesSheet.Cells(0, currentCol).Text
                        End If
                    Case Ixdaza.CommonApi.FieldFormat.Money, Ixdaza.CommonApi.FieldFormat.Number
                        ' GetTakeForcedField names a companion flag field, or returns "" when
                        ' there is none. With no flag field, or with a non-zero value, the normal
                        ' path runs; only a zero value combined with a flag field takes the Else
                        ' branch.
                        Dim FieldToCheck As String = estimate.GetTakeForcedField(Colpos)
                        If FieldToCheck = "" OrElse fields(Fieldv)(RowInFields) <> 0 Then
                            'The column can be replaced by a text column
                            If Colpos.DefaultValueNumericField <> 0 AndAlso Colpos.DefaultValueNumericField = fields(Fieldv)(RowInFields) Then
                                TextCell = ""
                            Else
                                ' Magnitudes of 1E40 or more show the error symbol instead of
                                ' being formatted.
                                If fields(Fieldv)(RowInFields) >= 10 ^ 40 OrElse fields(Fieldv)(RowInFields) <= -10 ^ 40 Then
                                    TextCell = My.Resources.General_SymbolError
                                Else
                                    ' A zero with no flag field leaves TextCell empty.
                                    If fields(Fieldv)(RowInFields) = 0 Then
                                        'Do nothing - producing the value in the spreadsheet makes Word to display "0"
                                    Else
                                        If ToPopulateAWBS Then
                                            MinutesofWBSValues.SetNumber(0, currentCol, CDbl(fields(Fieldv)(RowInFields)))
                                            TextCell = MinutesOfWBSSheet.Cells(0, currentCol).Text
                                        Else
                                            MinutesValues.SetNumber(0, currentCol, CDbl(fields(Fieldv)(RowInFields)))
                                            TextCell = MinutesSheet.Cells(0, currentCol).Text
                                        End If
                                        ' For a NUM2WORDS column, the spreadsheet text is replaced
                                        ' by the words built from the value and the pattern entry.
                                        If FieldForIntelliContent <> "" Then
                                            TextCell = GetTextFromFormulaNum2Words(CDbl(fields(Fieldv)(RowInFields)), FieldForIntelliContent)
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' A flag value of 1 forces a literal "0" and sets IsForcedZero, so the
                            ' zero-blanking step below keeps it; otherwise zero is formatted
                            ' through the sheet like any number.
                            If fields(FieldToCheck)(RowInFields) = 1 Then
                                TextCell = "0"
                                IsForcedZero = True
                            Else
                                If ToPopulateAWBS Then
                                    MinutesofWBSValues.SetNumber(0, currentCol, 0)
                                    TextCell = MinutesOfWBSSheet.Cells(0, currentCol).Text
                                Else
                                    MinutesValues.SetNumber(0, currentCol, 0)
                                    TextCell = MinutesSheet.Cells(0, currentCol).Text
                                End If
                            End If
                            If FieldForIntelliContent <> "" Then
                                TextCell = GetTextFromFormulaNum2Words(0, FieldForIntelliContent)
                            End If
                        End If
                        ' Counts empty numeric cells in columns flagged for a total by family, but
                        ' only when the WBS pattern at IndexOfWBSInPattern ignores empty rows; the
                        ' count is checked after the loop.
                        If Trim(ClGemBoxInAPI.RemoveChar13and10and9(TextCell)) = "" Then
                            If ds.PatternWBS(IndexOfWBSInPattern).IgnoreEmptyRows AndAlso ds.PatternWBS(IndexOfWBSInPattern).NeedATotalByFamily(currentCol) Then
                                emptyRowsCount += 1
                            End If
                        End If
                    Case Ixdaza.CommonApi.FieldFormat.Text, Ixdaza.CommonApi.FieldFormat.ListOfTextShowingCode
                        ' A TaskInGantt value of "<Multi>" becomes a localized label. Description
                        ' and Unit take their text from the field named by DescriptionField or
                        ' UnitField when that name is set and its value for this row is non-empty;
                        ' otherwise they use the column's own field.
                        If Fieldv = "TaskInGantt" AndAlso fields(Fieldv)(RowInFields).ToString = "<Multi>" Then
                            TextCell = My.Resources.Gantt_Multiple
                        ElseIf Fieldv = "Description" AndAlso DescriptionField <> "" AndAlso fields(DescriptionField)(RowInFields).ToString <> "" Then
                            TextCell = fields(DescriptionField)(RowInFields).ToString
                        ElseIf Fieldv = "Unit" AndAlso UnitField <> "" AndAlso fields(UnitField)(RowInFields).ToString <> "" Then
                            TextCell = fields(UnitField)(RowInFields).ToString
                        Else
                            TextCell = fields(Fieldv)(RowInFields).ToString
                        End If
                        IsText = True
                End Select
            End If
            ' Text values keep their line breaks and tabs; only the other formats pass through
            ' RemoveChar13and10and9.
            If IsText = False Then
                TextCell = ClGemBoxInAPI.RemoveChar13and10and9(TextCell)
            End If
            TextCell = Trim(TextCell)
            ' Any text that parses as zero is blanked, except a forced zero. For example, "0"
            ' or "0.00" becomes "".
            If IsNumeric(TextCell) AndAlso Not IsForcedZero Then
                If CDbl(TextCell) = 0 Then
                    TextCell = ""
                End If
            End If
            ' PlaceTextInCell builds the paragraph using the matching cell of the format row; the
            ' paragraph is inserted into TheRow further down.
            Dim NewPar As GemBox.Document.Paragraph = ClGemBoxInAPI.PlaceTextInCell(TheRowForFormats.Cells(currentCol), TextCell, document)
            ' Description columns, including keys starting with uppercase DESCRIPTION_, take run
            ' styling from FreeField. Its characters at indexes 4 to 7 are X flags for
            ' strikethrough, italic, bold and underline, read only when the string has at least 10
            ' characters. For example, "0000X0X000" gives strikethrough and bold. FreeField must
            ' be present and non-null for this row.
            If Fieldv = "Description" Or Fieldv.StartsWith("Description".ToUpper & "_") Then
                'get info from character 5 to 8 of field FreeField
                Dim Char5to8() As Char = CType(fields("FreeField")(RowInFields).ToCharArray, Char())
                Dim DoBorders As Boolean = False
                Dim DoBold As Boolean = False
                Dim DoItalic As Boolean = False
                Dim DoUnderline As Boolean = False
                If Char5to8.Length >= 10 Then
                    If Char5to8(4) = "X" Then   'Borders
                        DoBorders = True
                    End If
                    If Char5to8(5) = "X" Then   'Italic
                        DoItalic = True
                    End If
                    If Char5to8(6) = "X" Then   'Bold
                        DoBold = True
                    End If
                    If Char5to8(7) = "X" Then   'Underline
                        DoUnderline = True
                    End If
                End If
                Dim UnboldHeadOfGroups As Boolean = False
                If Not ToPopulateAWBS Then UnboldHeadOfGroups = ds.PatternMinutes.UnboldHeadOfGroups Else UnboldHeadOfGroups = ds.PatternWBS(IndexOfWBSInPattern).UnboldHeadOfGroups
                ' Bold is withheld from group header rows (IsGroupHeader = 1) when the pattern
                ' asks to unbold them; italic, underline and strikethrough still apply.
                If Not CBool(fields("IsGroupHeader")(RowInFields) = 1 And UnboldHeadOfGroups) Then
                    If DoBold Then
                        For Each run4 As Run In NewPar.GetChildElements(True, ElementType.Run)
                            run4.CharacterFormat.Bold = True
                        Next run4
                    End If
                End If
                If DoItalic Then
                    For Each run3 As Run In NewPar.GetChildElements(True, ElementType.Run)
                        run3.CharacterFormat.Italic = True
                    Next run3
                End If
                If DoUnderline Then
                    For Each run2 As Run In NewPar.GetChildElements(True, ElementType.Run)
                        run2.CharacterFormat.UnderlineStyle = UnderlineType.Single
                    Next run2
                End If
                If DoBorders Then
                    For Each run As Run In NewPar.GetChildElements(True, ElementType.Run)
                        run.CharacterFormat.Strikethrough = True
                    Next run
                End If
            End If
            ' The new paragraph goes first and every later block is removed, so the cell ends with
            ' exactly one paragraph before any hyperlink is appended.
            TheRow.Cells(currentCol).Blocks.Insert(0, NewPar)
            Do While TheRow.Cells(currentCol).Blocks.Count > 1      'Require for Header which repeats on each page
                TheRow.Cells(currentCol).Blocks.RemoveAt(1)
            Loop
            ' A hyperlink is added only when the configured appendix text and this row's appendix
            ' text, title and document are all non-empty.
            If ds.AppendixText = "" Or AppendixText = "" Or AppendixTitle = "" Or AppendixDocument = "" Then Continue For
            If Fieldv = "Description" Or Fieldv.StartsWith("Description".ToUpper & "_") Then
                ' Each "#" in the configured link text becomes the appendix title; for example,
                ' "See #" with title "Annex 2" gives "See Annex 2". The link paragraph is appended
                ' after the value paragraph.
                Dim NewBrowsingPar As GemBox.Document.Paragraph = Me.PlaceHyperlinkInCell(TheRowForFormats.Cells(currentCol), AppendixDocument, ds.AppendixText.Replace("#", AppendixTitle))
                TheRow.Cells(currentCol).Blocks.Insert(TheRow.Cells(currentCol).Blocks.Count, NewBrowsingPar)
            End If
        Next currentCol
        ' Example: with three columns flagged in NeedATotalByFamily and all three counted empty,
        ' Recreate becomes True; with only two counted empty it stays False.
        If emptyRowsCount > 0 Then
            'Detect presence of total by comparing the number of rows of the table titled "Minutes of WBS..." with number of rows set to true
            Dim RowsWithTotals As Integer = 0
            If ds.PatternWBS(IndexOfWBSInPattern).IgnoreEmptyRows Then
                For currentCol As Integer = 0 To ds.PatternWBS(IndexOfWBSInPattern).NeedATotalByFamily.Count - 1
                    If ds.PatternWBS(IndexOfWBSInPattern).NeedATotalByFamily(currentCol) Then RowsWithTotals += 1
                Next currentCol
                If RowsWithTotals = emptyRowsCount Then
                    Recreate = True
                End If
            End If
        End If
        Return Recreate
    End Function
	
    ''' <summary>Copy a source document onto a target document</summary>
    ''' <remarks></remarks>
    Private Function DuplicateDocuments(ByVal SourceFile As String, ByVal TargetFile As String) As String
        'Return "" if doc with default settings does exist or message stating it misses
        DuplicateDocuments = ""
        ' Returns "" on success, and an existing target is overwritten. A missing source returns a
        ' localized message; a failed copy returns a message followed by a blank line and the
        ' exception text.
        If System.IO.File.Exists(SourceFile) Then
            Try
                'Replace by target
                System.IO.File.Copy(SourceFile, TargetFile, True)
            Catch ex As Exception
                Return String.Format(My.Resources.CannotDuplicateFile, SourceFile, TargetFile) & vbCrLf & vbCrLf & ex.Message
            End Try
        Else
            Return String.Format(My.Resources.FileDoesntExist, SourceFile)
        End If
    End Function

    ''' <summary>Extract Data from first section of a Word document having an estimate table</summary>
    ''' <remarks></remarks>
    Private Function GetDataFromFirstSection() As String
        Dim ReadOnlyStatus As Boolean
        'Searching path of model file
        For Each tbl As Table In document.Sections(0).GetChildElements(True, ElementType.Table)
            ' Every table in the first section, nested ones included, is tried in order. The text
            ' of its top-left cell goes to ProceedWithRun, and the first non-empty result is
            ' returned at once, skipping all later checks.
            Dim Cell As TableCell = tbl.Rows(0).Cells(0)
            Dim TextCell As String = ProceedWithRun(Me.GetWholeTextInCell(Cell), tbl, ReadOnlyStatus)
            If TextCell <> "" Then
                Return TextCell
            End If
        Next tbl
        ' When PatternWBS is Nothing it gets one reset entry so later code can index
        ' PatternWBS(0); SomeWBSs records whether real WBS patterns exist.
        If ds.PatternWBS Is Nothing Then
            'At least the pattern is empy one object is mandatory to avoid a crash
            ds.RedimPatternWBS(1)
            ds.PatternWBS(0).ResetAll()
            SomeWBSs = False
        Else
            SomeWBSs = True
        End If
        If ds.IncludeMinutes <> 0 Then
            Try
                ' When minutes are requested, an empty field list, or any exception while reading
                ' it (for instance Fields being Nothing), reports that the minutes table is
                ' missing.
                If ds.PatternMinutes.Fields.Count = 0 Then
                    Return My.Resources.NoMinutesTable
                End If
            Catch
                Return My.Resources.NoMinutesTable
            End Try
        End If
        ' Without SettingsFound the document counts as having no table. Otherwise minutes columns
        ' are mapped only for the All and Groups modes, WBS columns are mapped when real patterns
        ' exist, and "" signals success.
        If Not SettingsFound Then
            Return My.Resources.DocumentHasNoTable
        Else
            'Map Column position into Minutes
            If ds.IncludeMinutes = IncludeMinutesValues.All Or ds.IncludeMinutes = IncludeMinutesValues.Groups Then
                Call GetColumnPositionInMinute(ds)
            End If
            'Map Column position into minutes of WBS
            If Not IsNothing(ds.PatternWBS) And SomeWBSs Then
                Call Me.GetColumnPositionInAllWBS(ds)
            End If
            Return ""
        End If
    End Function

    Private Function GetLevel(ByVal Chars24HexCode As String) As Integer
        'Returns the WBS level in the WBS
        'It is based the way the WBS mark in the task object is created
        If Len(Chars24HexCode) <> 24 Then
            GetLevel = 1
            Exit Function
        End If
        ' The 24 characters are read as eight 3-character groups, scanned from the last group
        ' (position 22, level 8) back to the first (position 1, level 1). The level of the first
        ' group that is not "000" is returned. For example, "001002" followed by eighteen zeros
        ' returns 2. Any other length, or all zeros, gives 1.
        Dim Level As Integer = 8
        Dim Pos As Integer = 22
        Do
            If Mid(Chars24HexCode, Pos, 3) <> "000" Then
                Return Level
            End If
            Level -= 1
            Pos += -3
        Loop Until Pos < 1
        GetLevel = 1
	End Function

    ''' <summary>Get the location of the columns based on the defined fields of the gemboxDocSettings' object</summary>
    ''' <remarks></remarks>
    Friend Sub GetColumnPositionInMinute(ByRef ds As DocumentSettings)
        'Associating the fields on the minutes table with columns
        For Field As Integer = 0 To ds.PatternMinutes.Fields.Length - 1
            Dim Fieldv As Object
            ' Each pattern entry is uppercased and reduced to a field name by GetFieldFromFormula;
            ' an empty result leaves the column unmapped.
            Fieldv = Microsoft.VisualBasic.UCase(ds.PatternMinutes.Fields(Field))
            Fieldv = GetFieldFromFormula(CStr(Fieldv))
            If Fieldv <> "" Then
                Dim FieldFound As Boolean = False
                'Check in the Minutes list if the Fieldv does exist and store index of column into the location whose column number was passed as an argument
                For Each Key As String In VarcolsMinutes.Keys
                    ' Keys are compared case-insensitively, but ColumnID stores the key in its
                    ' original case because PopulateMyMinuteRow indexes fields and VarcolsMinutes
                    ' with it. The language flags are set only for keys whose own text starts with
                    ' uppercase DESCRIPTION_ or UNIT_.
                    If UCase(Key) = Fieldv Then
                        ds.PatternMinutes.ColumnID(Field) = Key
                        If Key.StartsWith("Description".ToUpper & "_") Then
                            ds.PatternMinutes.HasLanguageDescriptionCols = True
                        End If
                        If Key.StartsWith("Unit".ToUpper & "_") Then
                            ds.PatternMinutes.HasLanguageUnitCols = True
                        End If
                        FieldFound = True
                        Exit For
                    End If
                Next Key
                ' An unknown mnemonic warns the user and leaves the column unmapped, so
                ' PopulateMyMinuteRow empties that column.
                If Not FieldFound Then
                    'Msg forgotten field
                    MdlCommonQDV.MsgBox(String.Format(My.Resources.MnemonicIsNotValid, Fieldv), MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0)
                    ds.PatternMinutes.ColumnID(Field) = ""
                End If
            Else
                ds.PatternMinutes.ColumnID(Field) = ""
            End If
        Next Field
    End Sub

    ''' <summary>
    ''' Scans columns 0 to 255 of Values. Row 7 holds a field name, and where row 0 reads FIELD,
    ''' non-empty rows 8 and 9 are appended with "+"; for example, "QTY", "PRICE" and "" give
    ''' "QTY+PRICE". The first column whose full name equals FieldName (trimmed, case-insensitive)
    ''' is stored in FieldsPosition(i) of WBS pattern WBSMark, and True is returned.
    ''' </summary>
    Private Function FindInSpreadsheet(ByRef Values As SpreadsheetGear.Advanced.Cells.IValues, ByVal FieldName As String, ByVal WBSMark As Integer, ByVal i As Integer) As Boolean
        'Part 1: Try to find if the pattern does exists based on the composite field
        Dim Found As Boolean = False
        Dim IndexByNumAlone As Integer = -1
        For j As Integer = 0 To 255
            If IsNothing(Values.Item(7, j)) Then Continue For
            Dim TriedField As String = UCase(Trim(Values.Item(7, j).Text))
            If TriedField.Trim = "" Then Continue For
            If Not IsNothing(Values.Item(0, j)) Then
                If UCase(Trim(Values.Item(0, j).Text)) = "FIELD" Then
                    ' IndexByNumAlone keeps the first FIELD column whose row 7 name alone matches
                    ' FieldName, for use in the fallback below.
                    If IndexByNumAlone = -1 Then
                        'Check if pattern equals Numeric alone
                        If TriedField.ToUpper.Trim = FieldName.ToUpper.Trim Then
                            IndexByNumAlone = j
                        End If
                    End If
                    'Defining Field name possibly composed
                    TriedField = UCase(Trim(Values.Item(7, j).Text))                        'Field
                    If Not IsNothing(Values.Item(8, j)) Then
                        If UCase(Trim(Values.Item(8, j).Text)) <> "" Then                   'Then FieldName 1
                            TriedField &= "+" & UCase(Trim(Values.Item(8, j).Text))         'Else no change 
                        End If
                    End If
                    If Not IsNothing(Values.Item(9, j)) Then
                        If UCase(Trim(Values.Item(9, j).Text)) <> "" Then
                            TriedField &= "+" & UCase(Trim(Values.Item(9, j).Text))         'Then FieldName 1 FieldName 2
                        End If
                    End If
                End If
            End If
            If TriedField.ToUpper.Trim = FieldName.ToUpper.Trim Then
                'Fields WBS, Level and Code and not numeric
                ds.PatternWBS(WBSMark).FieldsPosition(i) = j
                If TriedField.StartsWith("Description".ToUpper & "_") Then
                    ds.PatternWBS(WBSMark).HasLanguageDescriptionCols = True
                End If
                If TriedField.StartsWith("Unit".ToUpper & "_") Then
                    ds.PatternWBS(WBSMark).HasLanguageUnitCols = True
                End If
                Found = True
                Exit For
            End If
        Next j
        'Part 2: If the pattern is not found and the composite mnemonic is "numerical alone", try to find if a composite pattern is using it
        If Not Found And IndexByNumAlone <> -1 Then ds.PatternWBS(WBSMark).FieldsPosition(i) = IndexByNumAlone
        ' If no full name matched but some FIELD column's row 7 name did, for example FieldName
        ' "QTY" against "QTY+PRICE", that column is still recorded while the function returns
        ' False; the language flags are not set on this path.
        Return Found
    End Function

End Class
End Namespace
