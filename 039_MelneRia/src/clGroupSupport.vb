' Builds and adapts the spreadsheet workbook that lists articles or groups, starting from the
' Articles.xlsx template in the application folder. CreateDefaultWbook opens the template, writes
' localized column headers and fills one row per article from an ArticlesImage. It can also record
' a field count in a workbook name, and it returns the result as bytes. AdaptDefaultWbook instead
' brings the template's Data sheet, header row and formats into a sheet of an existing workbook.
' The field count is kept in the defined name QDV_System_NrFields as a formula such as =5, written
' by SetNrOfFields and read back by GetNrOfFields.
Imports QDAPI
Imports LorsaTro.Common
Imports SpreadsheetGear
Public Class clGroupSupport

    Public Shared Function CreateDefaultWbook(Optional ArticlesImage As ArticleDatabase.ArticlesImage = Nothing, Optional NrOfFields As Integer = 0, Optional KeepDepths As Boolean = False,
                                              Optional SkipVirtualArticles As Boolean = False, Optional isForCofOrConverter As Boolean = False) As Byte()
        Dim wbook As IWorkbook = OpenDefaultArticlesWorkbook()
        LocalizeArticlesWorksheet(wbook.Worksheets("Articles"))
        If ArticlesImage IsNot Nothing Then
            AddArticlesOrGroupsToWbook(wbook, ArticlesImage, 0, KeepDepths, SkipVirtualArticles, isForCofOrConverter)
        End If
        If NrOfFields > 0 Then
            SetNrOfFields(wbook, NrOfFields)
        End If
        ' Excel8 is the binary Excel 97-2003 format, so the bytes form an .xls file even though
        ' the template is .xlsx. The workbook is closed afterwards, so only the returned bytes
        ' survive.
        CreateDefaultWbook = wbook.SaveToMemory(FileFormat.Excel8)
        wbook.Close()
    End Function
    ''' <summary>
    ''' Moves articlesSheet to the front of wbook and gives it the template's layout: a copy of the
    ''' template's Data sheet right after it, the template's first-row values and row height, and
    ''' the template's first-sheet formats. Headers are localized last so they overwrite the row
    ''' copied from the template. The template workbook is opened and closed here, and wbook is not
    ''' reassigned.
    ''' </summary>
    Public Shared Sub AdaptDefaultWbook(ByRef wbook As IWorkbook, articlesSheet As IWorksheet)
        Dim wb As IWorkbook = OpenDefaultArticlesWorkbook()
        articlesSheet.MoveBefore(wbook.Worksheets(0))
        CType(wb.Worksheets("Data").CopyAfter(articlesSheet), IWorksheet).Name = "Data"
        articlesSheet.Range("A1").EntireRow.Value = wb.Worksheets(0).Range("A1").EntireRow.Value
        articlesSheet.Range("A1").RowHeight = wb.Worksheets(0).Range("A1").RowHeight
        ' Only formats are pasted, so the data already on articlesSheet is kept.
        wb.Worksheets(0).Range.Copy(articlesSheet.Range, PasteType.Formats)
        wb.Close()
        LocalizeArticlesWorksheet(articlesSheet)
    End Sub
    Public Shared Sub SetNrOfFields(wbook As IWorkbook, NrOfFields As Integer)
        wbook.Names("QDV_System_NrFields").RefersTo = "=" & NrOfFields
    End Sub
    Public Shared Function GetNrOfFields(wbook As IWorkbook) As Integer

        Try
            ' RefersTo holds text such as "=12", and dropping the leading equals sign leaves the
            ' number. A missing name or a non-integer formula falls to the Catch and yields 0.
            Return CInt(wbook.Names("QDV_System_NrFields").RefersTo.Substring(1))
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Writes one row per article into the first sheet, using zero-based rows and columns through
    ''' IValues. Writing starts at RowToInsert after that many blank rows are inserted there, or at
    ''' row index 2 when RowToInsert is 0, which is what CreateDefaultWbook passes.
    ''' </summary>
    Private Shared Sub AddArticlesOrGroupsToWbook(wbook As IWorkbook, ArticlesImage As ArticleDatabase.ArticlesImage,
                                    RowToInsert As Integer, KeepDepths As Boolean, SKipVirtualArticles As Boolean, isForCofOrConverter As Boolean)
        Dim NrOfArticles As Integer = ArticlesImage.Articles.Count
        Dim wsheet As IWorksheet = wbook.Worksheets(0)
        Dim crange As Advanced.Cells.IValues = wsheet
        Dim firstIndex As Integer = 0
        ' When depths are kept outside the COF/converter case, the article at index 0 is not
        ' written, so at least two articles are needed for any output.
        If KeepDepths AndAlso Not isForCofOrConverter Then firstIndex = 1

        If NrOfArticles > firstIndex Then

            Try
                Dim row As Integer
                If RowToInsert > 0 Then
                    ' Inserting into existing rows always writes virtual articles, whatever the
                    ' caller passed.
                    SKipVirtualArticles = False
                    wsheet.Range(RowToInsert, 0, RowToInsert + NrOfArticles - 1, 0).EntireRow.Insert()
                Else
                    RowToInsert = 2
                End If
                row = RowToInsert
                Dim i As Integer

                For i = firstIndex To NrOfArticles - 1
                    With ArticlesImage.Articles(i)
                        ' An article counts as real when its DatabaseName ends in .grp or .qdb,
                        ' compared case-insensitively. Any other source is a virtual article,
                        ' written only when skipping is off.
                        If (.DatabaseName.ToLower.EndsWith(".grp") OrElse .DatabaseName.ToLower.EndsWith(".qdb")) OrElse Not SKipVirtualArticles Then
                            crange.SetText(row, 1, .Description)
                            crange.SetText(row, 2, .Reference)
                            crange.SetText(row, 3, .Family)
                            crange.SetText(row, 4, .Manufacturer)
                            crange.SetText(row, 5, .UserDefinedField)
                            If .DatabaseName.ToLower.EndsWith(".grp") = True Or .DatabaseName.ToLower.EndsWith(".qdb") = True Then
                                ' A zero path leaves column 6 empty instead of showing 0, while
                                ' virtual articles get 0 and the VIRTUALARTICLE marker.
                                If .Path = 0 Then crange.Clear(row, 6) Else crange.SetNumber(row, 6, .Path)
                                crange.SetText(row, 7, .DatabaseName)
                            Else
                                crange.SetNumber(row, 6, 0)
                                crange.SetText(row, 7, "VIRTUALARTICLE")
                            End If

                            ' Column 0 takes the per-unit quantity only when depths are kept
                            ' outside the COF/converter case. Column 8 holds the depth only when
                            ' KeepDepths is set, and 0 otherwise.
                            crange.SetNumber(row, 0, If(KeepDepths AndAlso isForCofOrConverter = False, .QuantityPerUnit, .Quantity))
                            crange.SetNumber(row, 8, If(KeepDepths, .SetDepth, 0))
                            crange.SetText(row, 10, If(.AlwaysImport = 1, "Y", ""))
                            crange.SetText(row, 11, If(.Bold = 1, "Y", ""))
                            crange.SetText(row, 12, If(.Italic = 1, "Y", ""))
                            crange.SetText(row, 13, If(.Underline = 1, "Y", ""))
                            crange.SetNumber(row, 15, .Color)
                            ' Color is stored twice: as a number in column 15 and as text in
                            ' column 14. The text is left blank when the color is 0 or negative.
                            crange.SetText(row, 14, If(.Color > 0, .Color.ToString, ""))
                            If .Fields IsNot Nothing Then
                                Dim nameColumn As Integer = 16
                                ' Each extra field takes a block of three columns starting at 16,
                                ' with the name in the first column and the value two columns
                                ' later. The first key goes to columns 16 and 18, the second to 19
                                ' and 21, and the third to 22 and 24.
                                For Each Key As String In .Fields.Keys
                                    Dim valueColumn As Integer = nameColumn + 2
                                    crange.SetText(row, nameColumn, Key)
                                    If TypeOf .Fields(Key) Is String Then
                                        crange.SetText(row, valueColumn, .Fields(Key).ToString)

                                    ElseIf TypeOf .Fields(Key) Is Date Then
                                        Try
                                            ' Dates are assigned through Cells().Value so the
                                            ' sheet stores them as dates. A failing assignment is
                                            ' ignored and leaves the value cell empty.
                                            wsheet.Cells(row, valueColumn).Value = .Fields(Key)
                                        Catch ex As Exception

                                        End Try
                                    Else

                                        ' A value that is neither text, date nor numeric leaves
                                        ' the value cell empty, while the field name is still
                                        ' written.
                                        If IsNumeric(.Fields(Key)) Then
                                            crange.SetNumber(row, valueColumn, CDbl(.Fields(Key)))
                                        End If
                                    End If
                                    nameColumn = nameColumn + 3
                                Next
                            End If
                            row += 1
                        End If

                    End With

                Next
            Catch ex As Exception
                ' An exception ends the loop, and rows already written stay in the sheet.
                Utility.MyError(ex, True)
            End Try

        End If

    End Sub
    Public Shared Function OpenDefaultArticlesWorkbook() As IWorkbook

        ' Each call creates a new workbook set in the application's culture, with background
        ' calculation turned off. The caller must Close the returned workbook.
        Dim wbookset As IWorkbookSet = Factory.GetWorkbookSet(New Globalization.CultureInfo(My.Application.Culture.Name))
        wbookset.BackgroundCalculation = False
        Return wbookset.Workbooks.Open(CommonUtility.ApplicationStartupPath() & "\Articles.xlsx")

    End Function
    Private Shared Sub LocalizeArticlesWorksheet(wsheet As IWorksheet)
        Dim crange As Advanced.Cells.IValues = wsheet
        ' Overwrites the header cells A1 to H1 with translated captions for the eight fixed
        ' columns. Later columns keep the template's headers.
        crange.SetText(0, 0, My.Resources.Resources.Field_Quantity)
        crange.SetText(0, 1, My.Resources.Resources.Field_Description)
        crange.SetText(0, 2, My.Resources.Resources.Field_Reference)
        crange.SetText(0, 3, My.Resources.Resources.Field_Family)
        crange.SetText(0, 4, My.Resources.Resources.Field_Manufacturer)
        crange.SetText(0, 5, My.Resources.Resources.Field_UserDefinedField)
        crange.SetText(0, 6, My.Resources.Resources.Field_DatabasePath)
        crange.SetText(0, 7, My.Resources.Resources.Field_DatabaseSource)
    End Sub
End Class
