' Builds a bill of quantities for an estimate and writes it to a worksheet. GetNomenclatures reads
' the visible tasks of the current progress statement with their quantities. It fetches the minute
' rows of each top-level branch, or of the chosen branch, plus the overhead minute when asked. It
' then folds those rows into one line per grouping value, with summed quantities and amounts.
' WriteNomenclatures is reached through GetNomenclaturesWbook or WriteNomenclaturesWbook. It turns
' the lines into a header row, one sheet row per line and an optional row of SUM formulas, then
' applies the font and gridline settings.
Imports System.Data
Imports SpreadsheetGear

Namespace QDAPI

    ''' <summary>
    ''' The nomenclatures of an estimate: the rows of the minutes of the tasks (of a branch, or of
    ''' the whole WBS) grouped by a field (the reference by default), their quantities multiplied
    ''' by the quantities of their tasks and summed, with the amounts of the costs (and the selling
    ''' prices) summed the same way.
    ''' </summary>
    Public Class clNomenAPI

        Public Enum ModeIds
            OnlyRows = 0
            RowsAndTasks = 1
            Tasks = 2
        End Enum

        Public Enum Filter1IDs
            [None] = 0
            Departement = 1
            Materials = 2
            Workforce = 3
        End Enum

        Public Class NomenSettings
            Public NomenclaturesColor As Integer
            Public NomenclaturesFilter1 As Filter1IDs = Filter1IDs.None
            Public NomenclaturesFontName As String = "Calibri"
            Public NomenclaturesFontSize As Integer = 10
            Public NomenclaturesGridlines As Boolean = True
            ''' <summary>The field the rows are grouped by (Reference by default).</summary>
            Public NomenclaturesGroupBy As String = "Reference"
            Public NomenclaturesIncludeHat As Boolean
            ''' <summary>
            ''' Of the modes, only OnlyRows is tested in GetNomenclatures: it drops rows that have
            ''' neither a grouping value nor a description.
            ''' </summary>
            Public NomenclaturesMode As ModeIds = ModeIds.OnlyRows
            ''' <summary>The field the groups are sorted by ("" = the grouping field).</summary>
            Public NomenclaturesSortBy As String = ""
            ''' <summary>The branch or task ("" = the whole WBS).</summary>
            Public NomenclaturesTask As String = ""
            Public NomenclaturesTaskColor As Integer
            Public NomenclaturesShowColorMarkers As Boolean
            Public NomenclaturesLanguage As String = ""
            ''' <summary>
            ''' GetNomenclaturesWbook builds its workbook set with this culture, falling back to the
            ''' current culture when it is Nothing.
            ''' </summary>
            Public NomenclaturesCulture As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
            Public ViewType As Estimate.ViewType
        End Class

        ''' <summary>
        ''' These texts are copied from the first row of each group and written right after the
        ''' grouping column; they are never summed.
        ''' </summary>
        Private Shared ReadOnly TextFields As String() = {"Description", "Unit"}

        ''' <summary>The lines of the nomenclatures: the grouping value, the first texts met, and the sums.</summary>
        Public Function GetNomenclatures(ByVal Estimate As Estimate, ByVal Settings As NomenSettings, ByVal SumFields As List(Of String)) As List(Of Dictionary(Of String, Object))
            Dim groupBy = If(String.IsNullOrEmpty(Settings.NomenclaturesGroupBy), "Reference", Settings.NomenclaturesGroupBy)
            ' The field list asked of GetRowInfoWithRawData holds no duplicates, so a sum field
            ' that is also the grouping field, Quantity or a text field is requested once.
            Dim fields As New List(Of String) From {groupBy, "Quantity"}
            fields.AddRange(TextFields.Where(Function(f) Not fields.Contains(f)))
            fields.AddRange(SumFields.Where(Function(f) Not fields.Contains(f)))
            If Settings.NomenclaturesSortBy <> "" AndAlso Not fields.Contains(Settings.NomenclaturesSortBy) Then fields.Add(Settings.NomenclaturesSortBy)
            ' The quantity of each task in the estimate (its internal quantity), and the tasks of the scope.
            Dim scope As String = ""
            ' Only a 24-character task index narrows the scope; any other value keeps the whole
            ' WBS.
            If Settings.NomenclaturesTask <> "" AndAlso Settings.NomenclaturesTask.Length = 24 Then scope = Common.SignificantPart(Settings.NomenclaturesTask)
            Dim quantities As New Dictionary(Of String, Double)
            Dim roots As New List(Of String)
            For Each r As DataRow In Estimate.GetDataTable("SELECT BoQHexIndex, BoQInternalQuantity FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0 AND LENGTH(BoQHexIndex) = 24",
                                                          Estimate.P("@Version", Estimate.ProgressStatement)).Rows
                Dim hex = CStr(r(0))
                If scope <> "" AndAlso Not hex.StartsWith(scope) Then Continue For
                ' A null internal quantity counts as 1. A task missing from this dictionary
                ' (outside the scope, hidden, or with an index not 24 long) has its rows skipped
                ' later, because its factor lookup fails.
                quantities(hex) = CDbl(If(IsDBNull(r(1)), 1, r(1)))
                ' With a scope, every task shares one root, the scope padded with zeros. Otherwise
                ' each distinct three-character prefix gives one root, so each top-level branch is
                ' read once.
                Dim root = If(scope <> "", scope.PadRight(24, "0"c), hex.Substring(0, 3).PadRight(24, "0"c))
                If Not roots.Contains(root) Then roots.Add(root)
            Next
            Dim parts As New List(Of Dictionary(Of String, Dictionary(Of Integer, Dictionary(Of String, Object))))
            For Each root In roots
                parts.Add(Estimate.GetRowInfoWithRawData(root, fields, False))
            Next
            If Settings.NomenclaturesIncludeHat Then
                parts.Add(Estimate.GetRowInfoWithRawData(Common.OverheadMinuteIndex, fields, False))
                ' A factor of 1 lets the overhead rows pass the factor lookup below, counted once.
                quantities(Common.OverheadMinuteIndex) = 1
            End If
            ' Grouping values that differ only in case share one line, under the spelling met
            ' first.
            Dim groups As New Dictionary(Of String, Dictionary(Of String, Object))(StringComparer.CurrentCultureIgnoreCase)
            For Each part In parts
                For Each task In part
                    Dim factor As Double = 1
                    If Not quantities.TryGetValue(task.Key, factor) Then Continue For
                    For Each row In task.Value.Values
                        Dim key = If(row(groupBy) Is Nothing OrElse IsDBNull(row(groupBy)), "", CStr(row(groupBy)))
                        If key = "" AndAlso Settings.NomenclaturesMode = ModeIds.OnlyRows AndAlso If(row("Description"), "").ToString() = "" Then Continue For
                        Dim line As Dictionary(Of String, Object) = Nothing
                        If Not groups.TryGetValue(key, line) Then
                            line = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{groupBy, key}, {"Quantity", 0.0}}
                            ' The texts and the sort value come from the first row of the group;
                            ' later rows of the same group never change them.
                            For Each f In TextFields.Concat(If(Settings.NomenclaturesSortBy <> "", {Settings.NomenclaturesSortBy}, New String() {}))
                                line(f) = row(f)
                            Next
                            For Each f In SumFields
                                line(f) = 0.0
                            Next
                            groups(key) = line
                        End If
                        ' For example, a row of quantity 2 in a task of quantity 5 adds 10 to the
                        ' line; a non-numeric quantity adds 0.
                        Dim quantity = If(IsNumeric(row("Quantity")), CDbl(row("Quantity")), 0) * factor
                        line("Quantity") = CDbl(line("Quantity")) + quantity
                        For Each f In SumFields
                            ' Quantity was already added above; summing it here would count it
                            ' twice.
                            If f = "Quantity" Then Continue For
                            Dim v = row(f)
                            If v IsNot Nothing AndAlso IsNumeric(v) Then
                                ' Amounts per unit follow the quantity; totals of the row follow the quantity of the task.
                                Dim perUnit = f.IndexOf("PerUnit", StringComparison.OrdinalIgnoreCase) >= 0
                                ' Continuing the example, a PerUnit field of 3 adds 3 × 10 = 30,
                                ' while another numeric field of 20 adds 20 × 5 = 100.
                                line(f) = CDbl(line(f)) + CDbl(v) * If(perUnit, quantity, factor)
                            End If
                        Next
                    Next
                Next
            Next
            Dim sortBy = If(Settings.NomenclaturesSortBy = "", groupBy, Settings.NomenclaturesSortBy)
            ' The comparison is on text, so a numeric sort field puts 10 before 9, and lines
            ' without the field come first.
            Return groups.Values.OrderBy(Function(l) If(l.ContainsKey(sortBy) AndAlso l(sortBy) IsNot Nothing, l(sortBy).ToString(), "")).ToList()
        End Function

        ''' <summary>A workbook with the nomenclatures (sheet "Nomenclatures"; Columns = the fields summed, all the cost fields when Nothing).</summary>
        Public Function GetNomenclaturesWbook(ByVal Estimate As Estimate, ByVal Settings As NomenSettings, Optional ByVal Columns As List(Of String) = Nothing, Optional ByVal WithFormulas As Boolean = False) As IWorkbook
            Dim wb = Factory.GetWorkbookSet(If(Settings.NomenclaturesCulture, Globalization.CultureInfo.CurrentCulture)).Workbooks.Add()
            Dim ws = wb.Worksheets(0)
            ws.Name = "Nomenclatures"
            ' The sheet is renamed before writing; the content itself comes only from
            ' WriteNomenclatures.
            WriteNomenclatures(Estimate, Settings, ws, Columns, WithFormulas)
            Return wb
        End Function

        ''' <summary>Writes the nomenclatures into a sheet (the hidden sheet of the report is not used).</summary>
        Public Sub WriteNomenclaturesWbook(ByVal Estimate As Estimate, ByVal Settings As NomenSettings, ByVal HiddenSheet As IWorksheet, ByVal NomenSheet As IWorksheet)
            WriteNomenclatures(Estimate, Settings, NomenSheet, Nothing, False)
        End Sub

        Private Sub WriteNomenclatures(es As Estimate, settings As NomenSettings, ws As IWorksheet, columns As List(Of String), withFormulas As Boolean)
            ' Quantity is removed because it gets its own column after the texts. When columns is
            ' Nothing, the estimate's nomenclature fields are summed.
            Dim sums = If(columns, es.GetFieldsForNomenCalc(True)).Where(Function(c) c <> "Quantity").ToList()
            Dim groupBy = If(String.IsNullOrEmpty(settings.NomenclaturesGroupBy), "Reference", settings.NomenclaturesGroupBy)
            Dim lines = GetNomenclatures(es, settings, sums)
            Dim map = es.GetColumnDefinitionMap(Estimate.View.AllColumns, False, "")
            Dim heads As New List(Of String) From {groupBy}
            ' The grouping column comes first, so a text field used for grouping is not written
            ' twice.
            heads.AddRange(TextFields.Where(Function(f) f <> groupBy))
            heads.Add("Quantity")
            heads.AddRange(sums)
            ' Earlier values and formulas are cleared so the sheet can be rewritten in place.
            ws.Cells.ClearContents()
            For c = 0 To heads.Count - 1
                Dim cd As ColumnDefiner = Nothing
                ' A defined field shows its name in the chosen language; an unknown one shows its
                ' mnemonic.
                ws.Cells(0, c).Value = If(map.TryGetValue(heads(c), cd), cd.ShownNameCur(settings.NomenclaturesLanguage), heads(c))
            Next
            Dim r = 1
            For Each line In lines
                For c = 0 To heads.Count - 1
                    Dim v As Object = Nothing
                    ' Missing or null values leave the cell empty rather than writing zero.
                    If line.TryGetValue(heads(c), v) AndAlso v IsNot Nothing AndAlso Not IsDBNull(v) Then ws.Cells(r, c).Value = v
                Next
                r += 1
            Next
            ' With 3 lines, the data fills sheet rows 2 to 4 and r ends at 4 (sheet row 5). Each
            ' column after Quantity then gets a SUM over rows 2 to 4; Quantity itself gets no
            ' total.
            If withFormulas AndAlso lines.Count > 0 Then
                For c = heads.IndexOf("Quantity") + 1 To heads.Count - 1
                    ws.Cells(r, c).Formula = "=SUM(" & Common.GetColumnAsLetters(c) & "2:" & Common.GetColumnAsLetters(c) & r & ")"
                Next
            End If
            ' The range runs to row r, one past the last line, so it covers the totals row
            ' whenever one is written.
            Dim all = ws.Range(0, 0, Math.Max(0, r), heads.Count - 1)
            all.Font.Name = settings.NomenclaturesFontName
            ' A size of zero or less keeps the workbook's default size.
            If settings.NomenclaturesFontSize > 0 Then all.Font.Size = settings.NomenclaturesFontSize
            ws.Range(0, 0, 0, heads.Count - 1).Font.Bold = True
            ws.WindowInfo.DisplayGridlines = settings.NomenclaturesGridlines
        End Sub

    End Class

End Namespace
