' Fills rows of a GemBox Word table from the active BoQ worksheet in SpreadsheetGear, and prepares
' data for the minutes and mail-merge steps. PopulateWBSRow reads one spreadsheet row and maps
' each field of the chosen WBS pattern to a table cell by column position. It copies formats from
' the sheet, registers any appendix paths found on the row, and turns them into hyperlinks
' appended to the description cell. AddAppendixFieldsIfNeeded adds the configured appendix columns
' to the minutes field set and warns once through the shared MessageMissingAppendixPosted flag.
' DoWeHaveMergedFields and CreateMergedDataTable detect merge fields in the document and build a
' one-row table of the estimate's global variables.
Imports GemBox.Document
Imports GemBox.Document.Tables
Imports LorsaTro.Data
Imports SpreadsheetGear


Namespace Quick_Devis.NET
Partial Class GemBoxProcess

#Region "Variables"

#Region "Used"



    'column variable for placing minutes fields during WBS printing


    'column variable for placing appendices title and path formulas to be stored and then use in hyperlink fields
#End Region

#End Region

#Region "WBS"



    ''' <summary>
    ''' Writes one WBS table row: for each pattern field j, TheRow.Cells(j) gets text from
    ''' spreadsheet row RowInSpreadsheet at column FieldsPosition(j), so the pattern's Fields and
    ''' FieldsPosition arrays must line up and the row needs that many cells. Explicit description
    ''' or unit arguments override the sheet. StayInPlaceDoc is assigned only when the appendix
    ''' branch runs; otherwise it keeps the caller's value.
    ''' </summary>
    Private Sub PopulateWBSRow(ByVal TheRow As TableRow, ByVal RowInSpreadsheet As Integer, ByVal WhichWBS As Integer,
                              ByVal PositionOfTotals As Integer, ByVal TheAbsoluteTotalRow As Integer, ByVal ThisIsTheFirstRowOfATask As Boolean,
                              ByVal ThisIsTheMainTotalRow As Boolean, ByVal description As String, ByVal unit As String,
                              Optional ByRef StayInPlaceDoc As String() = Nothing)

        ' Set reference to already in memory opened Worksheet
        Dim sheet As IWorksheet = frmEstimate.wbViewBoQ.ActiveWorkbook.Worksheets(1)

        ' get the Appendix path if it exists
        Dim PathToAppendixPath As String = ""
        Dim TextCodeAppendix As String = ""
        Dim HyperlinkAPPath As String = ""

        ' Appendix handling needs appendixes enabled, a configured path field and a resolved
        ' column; the title is optional here, but the hyperlink at the end of the loop needs it
        ' nonempty.
        If ds.AddAppendixes > 0 AndAlso ds.AppendixPathFieldWBS <> "" And PositionOfAppendixPathFieldWBSColumn > 0 Then
            PathToAppendixPath = sheet.Range(RowInSpreadsheet, PositionOfAppendixPathFieldWBSColumn).Text
            If ds.AppendixTitleFieldWBS <> "" And PositionOfAppendixTitleFieldWBSColumn > 0 Then
                TextCodeAppendix = sheet.Range(RowInSpreadsheet, PositionOfAppendixTitleFieldWBSColumn).Text
            End If

            ' verify path and code in front of appendix
            Dim TextComponentAddInPlace() As String = Nothing
            Dim WhatRemainInPath As String = ""

            ' Separates the components to keep in place, handed back through StayInPlaceDoc, from
            ' the remaining path; only that remainder becomes a hyperlinked appendix.
            SplitAppendixesAndKeepInPlace(PathToAppendixPath, TextComponentAddInPlace, WhatRemainInPath)
            PathToAppendixPath = WhatRemainInPath

            If PathToAppendixPath <> "" Then
                ' Registers the appendix with its title code and returns the hyperlink target; it
                ' stays empty when no path remains, which disables the hyperlink below.
                HyperlinkAPPath = PushToAppendixArray(TextCodeAppendix, PathToAppendixPath, "")
            End If

            StayInPlaceDoc = TextComponentAddInPlace

        End If

        For j As Integer = 0 To ds.PatternWBS(WhichWBS).FieldsPosition.Length - 1
            Dim LProcessedText As Paragraph = Nothing
            Dim Thecell As TableCell = Nothing
            Dim NumbersProcessed As Boolean = False

            ' A position of -1 marks a pattern field with no matching column; such cells get the
            ' "not found!" hint in the Else branch.
            If ds.PatternWBS(WhichWBS).FieldsPosition(j) > -1 Then
                'The cell defined in pattern maps to a column in the subquery
                'If this is a Num2Words Formula we define it and then the 3 answers in an array, or return a simple #ERROR
                Dim ItHasRowFormats = False
                Dim TheText As String = ""

                ' Explicit description and unit arguments win over the sheet; with no description,
                ' the column ColLocDescr is used when known, else the field's mapped column.
                If UCase(ds.PatternWBS(WhichWBS).Fields(j)) = "WBS_DESCRIPTION" And Not description Is Nothing Then
                    TheText = description
                ElseIf UCase(ds.PatternWBS(WhichWBS).Fields(j)) = "WBS_UNIT" And Not unit Is Nothing Then
                    TheText = unit
                ElseIf UCase(ds.PatternWBS(WhichWBS).Fields(j)) = "WBS_DESCRIPTION" And description Is Nothing Then
                    If ColLocDescr > 0 Then
                        TheText = sheet.Range(RowInSpreadsheet, ColLocDescr).Text
                    Else
                        TheText = sheet.Range(RowInSpreadsheet, ds.PatternWBS(WhichWBS).FieldsPosition(j)).Text
                    End If
                ElseIf ds.PatternWBS(WhichWBS).FieldsPosition(j) = 0 Then
                    TheText = "ERROR: Wrong field name!"
                Else
                    TheText = sheet.Range(RowInSpreadsheet, ds.PatternWBS(WhichWBS).FieldsPosition(j)).Text

                    Dim TheFormula As String = ""

                    'Adding check for formula contained i.e. Num2Words(WBS_TOTALSELLING,ENG)
                    If Left(Trim(UCase(ds.PatternWBS(WhichWBS).Fields(j))) & Space(20), 10) = "NUM2WORDS(" Then
                        ' Manage formula with negative  numbers
                        TheFormula = Trim(ds.PatternWBS(WhichWBS).Fields(j))
                        ' Only numeric text is converted; if CDbl still fails, the raw cell text
                        ' is kept.
                        If IsNumeric(TheText) Then
                            Dim ConversionError As Boolean
                            Dim Thenum As Double = 0
                            ConversionError = False
                            Try
                                Thenum = CDbl(TheText)
                            Catch ex As Exception
                                ConversionError = True
                            End Try
                            If Not ConversionError Then
                                ' NumbersProcessed blocks the later format inheritance from the
                                ' sheet, so the words keep the template's formatting.
                                TheText = GetTextFromFormulaNum2Words(Thenum, TheFormula)
                                ' Remember that this is a number
                                NumbersProcessed = True
                            End If
                        End If
                    End If

                    ' For these three fields, a positive number in column 9 of the same row makes
                    ' formatting come from the row above (RowInSpreadsheet - 1) instead of this
                    ' row.
                    Select Case UCase(ds.PatternWBS(WhichWBS).Fields(j))
                        Case "WBS_INCIDENCE", "WBS_SELLINGPRICEBEFORECOEFFPERUNIT", "WBS_SELLINGPRICEBEFORECOEFFTOTAL"
                            If Not IsNothing(sheet.Range(RowInSpreadsheet, 9).Value) Then
                                If IsNumeric(sheet.Range(RowInSpreadsheet, 9).Value) Then
                                    If sheet.Range(RowInSpreadsheet, 9).Value > 0 Then
                                        ItHasRowFormats = True
                                    End If
                                End If
                            End If
                    End Select
                End If

                Thecell = TheRow.Cells(j)

                If Not ThisIsTheMainTotalRow Then
                    LProcessedText = ClGemBoxInAPI.PlaceTextInCell(Thecell, TheText, document)
                Else
                    ' On the main total row the template cell decides: a placeholder such as
                    ' [Total] becomes Total, an empty cell stays empty, and any other text is
                    ' replaced by the sheet value.
                    Dim ExistingText As String = Trim(GetWholeTextInCell(Thecell))
                    Dim ExistingName As String = ""
                    If Left(ExistingText & " ", 1) = "[" And Right(" " & ExistingText, 1) = "]" Then ExistingName = Mid(ExistingText, 2, Len(ExistingText) - 2)
                    If ExistingName = "" Then
                        If ExistingText = "" Then LProcessedText = ClGemBoxInAPI.PlaceTextInCell(Thecell, "", document) Else LProcessedText = ClGemBoxInAPI.PlaceTextInCell(Thecell, TheText, document)
                    Else
                        LProcessedText = ClGemBoxInAPI.PlaceTextInCell(Thecell, ExistingName, document)
                    End If
                End If

                If Not ThisIsTheMainTotalRow Then
                    ' Formats are copied only outside the main total row, when the pattern
                    ' inherits formats and the text is not Num2Words output;
                    ' InheritFormatsButAlignment skips the alignment copy but keeps the other
                    ' formats.
                    If (ds.PatternWBS(WhichWBS).InheritFormats Or ds.PatternWBS(WhichWBS).InheritFormatsButAlignment) And Not NumbersProcessed Then
                        If ItHasRowFormats Then
                            'Format the above row and do nothing else
                            If Not ds.PatternWBS(WhichWBS).InheritFormatsButAlignment Then ClGemBoxInAPI.FormatParagraphAlignment(LProcessedText, Thecell, sheet.Range(RowInSpreadsheet - 1, ds.PatternWBS(WhichWBS).FieldsPosition(j)))
                            ClGemBoxInAPI.FormatParagraphButAlignment(LProcessedText, Thecell, sheet.Range(RowInSpreadsheet - 1, ds.PatternWBS(WhichWBS).FieldsPosition(j)))
                        Else
                            If Not ds.PatternWBS(WhichWBS).InheritFormatsButAlignment Then ClGemBoxInAPI.FormatParagraphAlignment(LProcessedText, Thecell, sheet.Range(RowInSpreadsheet, ds.PatternWBS(WhichWBS).FieldsPosition(j)))
                            ClGemBoxInAPI.FormatParagraphButAlignment(LProcessedText, Thecell, sheet.Range(RowInSpreadsheet, ds.PatternWBS(WhichWBS).FieldsPosition(j)))
                        End If
                    End If
                End If


                'Since we are behind the TheAbsoluteTotalRow line means we are done
                If ThisIsTheFirstRowOfATask AndAlso PositionOfTotals > 0 And TheAbsoluteTotalRow > 0 Then

                    Dim LocString As String = sheet.Range(TheAbsoluteTotalRow, ds.PatternWBS(WhichWBS).FieldsPosition(j)).Formula

                    If LocString <> "" AndAlso Left(LocString, 1) = "=" Then
                        'If it got here it means the actual total line was replaced to a
                        'a pre-caclulated position
                        TheText = sheet.Range(PositionOfTotals, ds.PatternWBS(WhichWBS).FieldsPosition(j)).Text
                        LProcessedText = ClGemBoxInAPI.PlaceTextInCell(TheRow.Cells(j), TheText, document)

                        'If we ever change format of total row we need to change below code
                        If Not ThisIsTheMainTotalRow Then
                            ' Formats here always come from the current row, even when
                            ' ItHasRowFormats chose the row above earlier.
                            If (ds.PatternWBS(WhichWBS).InheritFormats Or ds.PatternWBS(WhichWBS).InheritFormatsButAlignment) And Not NumbersProcessed Then
                                If Not ds.PatternWBS(WhichWBS).InheritFormatsButAlignment Then ClGemBoxInAPI.FormatParagraphAlignment(LProcessedText, Thecell, sheet.Range(RowInSpreadsheet, ds.PatternWBS(WhichWBS).FieldsPosition(j)))
                                ClGemBoxInAPI.FormatParagraphButAlignment(LProcessedText, Thecell, sheet.Range(RowInSpreadsheet, ds.PatternWBS(WhichWBS).FieldsPosition(j)))
                            End If
                        End If
                    End If
                End If
            Else
                ' if the field is wrongly related we populate it just with data found! as a quick hint fix the settings
                If ds.PatternWBS(WhichWBS).Fields(j).Trim() <> "" Then
                    LProcessedText = ClGemBoxInAPI.PlaceTextInCell(TheRow.Cells(j), "not found!", document)
                Else
                    LProcessedText = ClGemBoxInAPI.PlaceTextInCell(TheRow.Cells(j), "", document)
                End If

            End If
            ' Insert paragraph
            TheRow.Cells(j).Blocks.Insert(0, LProcessedText)

            ' remove paragraph duplicated inserted by  GemBox during row duplication
            Do While TheRow.Cells(j).Blocks.Count > 1
                ' Everything after index 0 is dropped, so the cell holds only the paragraph just
                ' inserted before any hyperlink is appended.
                TheRow.Cells(j).Blocks.RemoveAt(1)
            Loop
            ' The hyperlink goes only into the description cell, only when the caller passed a
            ' description, and only when appendix text, title code and both paths are nonempty; #
            ' in AppendixText is replaced by the code, e.g. "See #" with code A1 gives "See A1".
            If ds.AppendixText <> "" And
                            PathToAppendixPath <> "" And
                            TextCodeAppendix <> "" And
                            HyperlinkAPPath <> "" AndAlso
                            (UCase(ds.PatternWBS(WhichWBS).Fields(j)) = "WBS_DESCRIPTION" And
                            Not description Is Nothing) Then
                Dim LProcessedParagraph As Paragraph = PlaceHyperlinkInCell(TheRow.Cells(j), HyperlinkAPPath, ds.AppendixText.Replace("#", TextCodeAppendix))
                TheRow.Cells(j).Blocks.Insert(TheRow.Cells(j).Blocks.Count, LProcessedParagraph)

            End If
        Next j

    End Sub
#End Region

#Region "Minutes"

    ''' <summary>
    ''' Adds the minutes appendix title and path fields as keys with Nothing values when
    ''' VarcolsMinutes has them, skipping keys already present. Both checks share
    ''' MessageMissingAppendixPosted and nothing here resets it, so once one warning is shown, a
    ''' later missing field is not reported.
    ''' </summary>
    Private Sub AddAppendixFieldsIfNeeded(ByRef Fields As Dictionary(Of String, Dictionary(Of Integer, Object)))
        If ds.AppendixTitleFieldMinutes <> "" Then
            If VarcolsMinutes.ContainsKey(ds.AppendixTitleFieldMinutes) Then
                If Not Fields.ContainsKey(ds.AppendixTitleFieldMinutes) Then
                    Fields.Add(ds.AppendixTitleFieldMinutes, Nothing)
                End If
            ElseIf Not MessageMissingAppendixPosted Then
                MdlCommonQDV.MsgBox(My.Resources.MissingRowsFromMinutes & " " & ds.AppendixTitleFieldMinutes & vbCrLf & My.Resources.SomeAppendixesMayMissing, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                MessageMissingAppendixPosted = True
            End If
        End If

        If ds.AppendixPathFieldMinutes <> "" Then
            If VarcolsMinutes.ContainsKey(ds.AppendixPathFieldMinutes) Then
                If Not Fields.ContainsKey(ds.AppendixPathFieldMinutes) Then
                    Fields.Add(ds.AppendixPathFieldMinutes, Nothing)
                End If
            ElseIf Not MessageMissingAppendixPosted Then
                MdlCommonQDV.MsgBox(My.Resources.MissingRowsFromMinutes & " " & ds.AppendixPathFieldMinutes & vbCrLf & My.Resources.SomeAppendixesMayMissing, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                MessageMissingAppendixPosted = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scans every descendant of the document, since the True argument makes the search deep, and
    ''' stops at the first merge field; returns False when there is none.
    ''' </summary>
    Private Function DoWeHaveMergedFields() As Boolean
        For Each fld As Field In _
                document.GetChildElements(True, ElementType.Field)
            Select Case fld.FieldType
                Case FieldType.MergeField
                    Return True
            End Select
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds a one-row table with a column per estimate global variable, typed from its Text, Num
    ''' or Dat kind and named with dots turned into underscores, e.g. Client.Name becomes
    ''' Client_Name. Values come from GetValueFromGlobalVariableRow in row order.
    ''' </summary>
    Private Function CreateMergedDataTable() As DataTable
        Dim dt As New DataTable
        Dim found As Boolean = False

        Dim LArrColumn() As Object = Nothing
        With estimate.GlobalVars
            For I As Integer = 0 To .Rows.Count - 1
                Dim row As DataRow = .Rows(I)
                Dim VarName As String = Trim(row.Item("VarName").ToString)
                VarName = VarName.Replace(".", "_")
                Select Case row.Item("Type")
                    Case QDAPI.Estimate.EGlobalVarType.Text
                        dt.Columns.Add(VarName, GetType(String))
                    Case QDAPI.Estimate.EGlobalVarType.Num
                        dt.Columns.Add(VarName, GetType(Double))
                    Case QDAPI.Estimate.EGlobalVarType.Dat
                        dt.Columns.Add(VarName, GetType(Date))
                End Select
                ' The value array grows by one per variable, so each value's index matches its
                ' variable's row index.
                ReDim Preserve LArrColumn(I)
                LArrColumn(I) = GetValueFromGlobalVariableRow(row)
                found = True
            Next
        End With

        dt.Rows.Add(LArrColumn)
        ' found is set only inside the loop, so an estimate without global variables yields
        ' Nothing even though a row was already added to dt.
        If found Then
            Return dt
        Else
            Return Nothing
        End If

    End Function

#End Region

End Class
End Namespace
