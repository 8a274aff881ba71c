Imports System.Data
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Estimate

#Region "Values of the columns of the expanded BoQ for the reports (037 clReportsWBS)"

        ' The expanded BoQ sheet tells in row 0 what a column (from column 26) holds: "User" a free
        ' column of the WBS (DataBoQFreeCols), "Field"/"Minutes"/"ExpandedField" a field of the WBS
        ' or of the minutes summed on the item; row 7 holds the ID of the field. The reports read
        ' the values of the items from tables keyed by BoQPosOnScreen, one column "Col<n>" per
        ' sheet column, with BOQQuantity and BOQByTotal (to turn totals into values per unit).

        Private Const FirstFieldColumnOfExpandedBoQ As Integer = 26

        ''' <summary>A table of the items of the version keyed by their position on screen, with their quantity and total mode.</summary>
        Private Function NewExpandedBoQTable(name As String) As DataTable
            Dim table As New DataTable(name)
            table.Columns.Add("BOQPosOnScreen", GetType(Integer))
            table.Columns.Add("BOQHexIndex", GetType(String))
            table.Columns.Add("BOQQuantity", GetType(Double))
            table.Columns.Add("BOQByTotal", GetType(Boolean))
            table.PrimaryKey = {table.Columns("BOQPosOnScreen")}
            Return table
        End Function

        Private Shared Function LastColumnOfExpandedBoQ(sheet As IWorksheet) As Integer
            Return Math.Min(sheet.UsedRange.Column + sheet.UsedRange.ColumnCount - 1, 254)
        End Function

        ''' <summary>
        ''' The values of the free columns of the WBS shown in the expanded BoQ: UserFields receives
        ''' the sheet columns marked "User" in row 0 with the ID of their field (row 7),
        ''' UserFieldsView the table each column is read from (always 0: one table), and the
        ''' table (keyed by BoQPosOnScreen) holds "Col<n>" per column with the value of each item
        ''' (numbers as Double, texts as String, nothing when the item has no value). The other
        ''' parameters (callers pass empty values) are not used.
        ''' </summary>
        Public Function GetDataTableToLoadUserColsOfExpandedBoQ(Sheet As IWorksheet, SellingToo As Boolean, UserFields As SortedList(Of Integer, String),
                                                                UserFieldsView As Dictionary(Of Integer, Integer), Optional Filter1 As String = "", Optional Filter2 As String = "",
                                                                Optional Option1 As Boolean = False, Optional Filter3 As String = "", Optional Filter4 As String = "",
                                                                Optional Filter5 As String = "", Optional Extra As Object = Nothing) As DataTable()
            If UserFields Is Nothing Then UserFields = New SortedList(Of Integer, String)
            If UserFieldsView Is Nothing Then UserFieldsView = New Dictionary(Of Integer, Integer)
            UserFields.Clear()
            UserFieldsView.Clear()
            Dim table = NewExpandedBoQTable("UserColsOfExpandedBoQ")
            If Sheet Is Nothing Then Return {table}
            For c As Integer = FirstFieldColumnOfExpandedBoQ To LastColumnOfExpandedBoQ(Sheet)
                Dim id As String = Sheet.Cells(7, c).Text.Trim()
                If Sheet.Cells(0, c).Text = "User" AndAlso id <> "" Then
                    UserFields.Add(c, id)
                    UserFieldsView.Add(c, 0)
                    table.Columns.Add("Col" & c, GetType(Object))
                End If
            Next
            Dim free As New Dictionary(Of Long, Dictionary(Of String, Object))
            If UserFields.Count > 0 Then
                For Each row As DataRow In GetDataTable("SELECT d.IDInBoQ, d.ColumnID, d.TextValue, d.NumericValues, d.UseWhat FROM DataBoQFreeCols d INNER JOIN BoQ b ON b.RowID = d.IDInBoQ WHERE b.ProgressStatementItBelongs = @Version",
                                                        P("@Version", ProgressStatement)).Rows
                    Dim id As Long = CLng(row("IDInBoQ"))
                    If Not free.ContainsKey(id) Then free.Add(id, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase))
                    free(id)(CStr(row("ColumnID"))) = If(CInt(CDbl(row("UseWhat"))) = 1, CObj(CStr(row("TextValue"))), CObj(CDbl(row("NumericValues"))))
                Next
            End If
            For Each item As DataRow In GetDataTable("SELECT RowID, BoQPosOnScreen, BoQHexIndex, BoQQuantity, BoQByTotal FROM BoQ WHERE ProgressStatementItBelongs = @Version ORDER BY BoQPosOnScreen",
                                                     P("@Version", ProgressStatement)).Rows
                Dim position As Integer = CInt(item("BoQPosOnScreen"))
                If table.Rows.Find(position) IsNot Nothing Then Continue For
                Dim row = table.NewRow()
                row("BOQPosOnScreen") = position
                row("BOQHexIndex") = item("BoQHexIndex")
                row("BOQQuantity") = CDbl(item("BoQQuantity"))
                row("BOQByTotal") = CLng(item("BoQByTotal")) <> 0
                Dim values As Dictionary(Of String, Object) = Nothing
                free.TryGetValue(CLng(item("RowID")), values)
                For Each kvp In UserFields
                    Dim value As Object = Nothing
                    If values IsNot Nothing AndAlso values.TryGetValue(kvp.Value, value) Then row("Col" & kvp.Key) = value
                Next
                table.Rows.Add(row)
            Next
            Return {table}
        End Function

        ''' <summary>
        ''' The values of the fields of the WBS and of the minutes shown in the expanded BoQ:
        ''' WBSFields receives the sheet columns marked "Field", "Minutes" or "ExpandedField" in
        ''' row 0 with the ID of their field (row 7); the table (keyed by BoQPosOnScreen) holds
        ''' "Col<n>" per column: a column of the item (BoQ&lt;ID&gt;, BOQ&lt;ID&gt; or the ID),
        ''' a free column of the WBS, or for a field of the minutes its value on the header row of
        ''' the item's minute (the sums of the minute); BOQSellingDataFromMinute and
        ''' GroupSellingTotalPrice give the selling price of the minute. Fields the estimate does
        ''' not know are left empty.
        ''' </summary>
        Public Function GetDataTableToLoadWBSColsOfExpandedBoQ(Sheet As IWorksheet, WBSFields As SortedList(Of Integer, String)) As DataTable
            If WBSFields Is Nothing Then WBSFields = New SortedList(Of Integer, String)
            WBSFields.Clear()
            Dim table = NewExpandedBoQTable("WBSColsOfExpandedBoQ")
            If Sheet Is Nothing Then Return table
            For c As Integer = FirstFieldColumnOfExpandedBoQ To LastColumnOfExpandedBoQ(Sheet)
                Dim kind As String = Sheet.Cells(0, c).Text
                Dim id As String = Sheet.Cells(7, c).Text.Trim()
                If (kind = "Field" OrElse kind = "Minutes" OrElse kind = "ExpandedField") AndAlso id <> "" Then
                    WBSFields.Add(c, id)
                    table.Columns.Add("Col" & c, GetType(Object))
                End If
            Next
            Dim boqColumns = TableColumnTypes("BoQ")
            Dim items = GetDataTable("SELECT * FROM BoQ WHERE ProgressStatementItBelongs = @Version ORDER BY BoQPosOnScreen", P("@Version", ProgressStatement))
            ' The free columns of the items, and the header rows of the minutes.
            Dim free As New Dictionary(Of Long, Dictionary(Of String, Object))
            For Each row As DataRow In GetDataTable("SELECT d.IDInBoQ, d.ColumnID, d.TextValue, d.NumericValues, d.UseWhat FROM DataBoQFreeCols d INNER JOIN BoQ b ON b.RowID = d.IDInBoQ WHERE b.ProgressStatementItBelongs = @Version",
                                                    P("@Version", ProgressStatement)).Rows
                Dim id As Long = CLng(row("IDInBoQ"))
                If Not free.ContainsKey(id) Then free.Add(id, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase))
                free(id)(CStr(row("ColumnID"))) = If(CInt(CDbl(row("UseWhat"))) = 1, CObj(CStr(row("TextValue"))), CObj(CDbl(row("NumericValues"))))
            Next
            Dim headers As New Dictionary(Of String, MinuteRowImage)(StringComparer.Ordinal)
            If WBSFields.Count > 0 Then
                For Each image In LoadMinuteRowsWhere("ProgressStatementItBelongs = @Version AND LineNumber = 0", P("@Version", ProgressStatement))
                    headers(CStr(image.Row("TaskIndex"))) = image
                Next
            End If
            Dim definitions = LoadMinuteFieldDefinitions()
            Dim places As New Dictionary(Of String, MinuteFieldPlace)(StringComparer.OrdinalIgnoreCase)
            For Each item As DataRow In items.Rows
                Dim position As Integer = CInt(item("BoQPosOnScreen"))
                If table.Rows.Find(position) IsNot Nothing Then Continue For
                Dim row = table.NewRow()
                row("BOQPosOnScreen") = position
                row("BOQHexIndex") = item("BoQHexIndex")
                row("BOQQuantity") = CDbl(item("BoQQuantity"))
                row("BOQByTotal") = CLng(item("BoQByTotal")) <> 0
                Dim owner As String = CStr(item("BoQLinkedToParent"))
                Dim header As MinuteRowImage = Nothing
                If CLng(item("BoQIsAMinute")) <> 0 Then headers.TryGetValue(If(owner = "", CStr(item("BoQHexIndex")), owner), header)
                Dim values As Dictionary(Of String, Object) = Nothing
                free.TryGetValue(CLng(item("RowID")), values)
                For Each kvp In WBSFields
                    Dim id As String = kvp.Value
                    Dim value As Object = Nothing
                    If id.Equals("BOQSellingDataFromMinute", StringComparison.OrdinalIgnoreCase) OrElse id.Equals("GroupSellingTotalPrice", StringComparison.OrdinalIgnoreCase) Then
                        value = If(header IsNot Nothing, header.Row("LineSellingTotalPrice"), item("BOQSellingTotalPrice"))
                    ElseIf boqColumns.ContainsKey(id) Then
                        value = item(id)
                    ElseIf boqColumns.ContainsKey("BoQ" & id) Then
                        value = item("BoQ" & id)
                    ElseIf values IsNot Nothing AndAlso values.ContainsKey(id) Then
                        value = values(id)
                    ElseIf header IsNot Nothing AndAlso Not id.StartsWith("_") Then
                        Try
                            value = MinuteRowValue(header, id, definitions, places)
                        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is InvalidCastException
                            value = Nothing
                        End Try
                    End If
                    If value IsNot Nothing AndAlso value IsNot DBNull.Value Then row("Col" & kvp.Key) = value
                Next
                table.Rows.Add(row)
            Next
            Return table
        End Function

#End Region

    End Class

End Namespace
