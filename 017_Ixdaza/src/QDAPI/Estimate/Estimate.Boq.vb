Imports System.Data
Imports System.Globalization
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Estimate

#Region "Workbooks of the BoQ (customer BoQ, original BoQ)"

        ' The customer BoQ (the BoQ as it is sent, with its layout) is kept in Environ as
        ' #WBSBOQ_Formatted#, the BoQ received from the customer as #ORIGINALBOQ#. An estimate
        ' without a customer BoQ gets one made from its WBS: item, description, unit, quantity,
        ' price per unit and total price (selling prices).

        Friend Const CustomerBoQBlobID As String = "#WBSBOQ_Formatted#"
        Friend Const OriginalBoQBlobID As String = "#ORIGINALBOQ#"

        Private Function OpenWorkbookBlob(id As String, version As Integer) As IWorkbook
            Dim data = GetBlobFromEnviron(id, version, False)
            If data Is Nothing OrElse data.Length = 0 Then Return Nothing
            Return Factory.GetWorkbookSet(CultureInfo.CurrentCulture).Workbooks.OpenFromMemory(data)
        End Function

        ''' <summary>The customer BoQ of a version (-1 = current) in a workbook set of its own.</summary>
        Public Function GetCustomerBoQs(Optional StartCalculationThreadIfNeeded As Boolean = False, Optional Version As Integer = -1) As IWorkbookSet
            Dim versionNumber As Integer = If(Version < 0, ProgressStatement, Version)
            Dim workbook = OpenWorkbookBlob(CustomerBoQBlobID, versionNumber)
            If workbook Is Nothing Then workbook = BuildBoQWorkbook(versionNumber)
            workbook.WorkbookSet.CalculateFull()
            Return workbook.WorkbookSet
        End Function

        ''' <summary>The BoQ received from the customer (current version); without one, the BoQ made from the WBS.</summary>
        Public Function GetOriginalBoQWorkbook(Optional StartCalculationThreadIfNeeded As Boolean = False, Optional ForEditing As Boolean = False) As IWorkbook
            Dim workbook = OpenWorkbookBlob(OriginalBoQBlobID, ProgressStatement)
            If workbook Is Nothing Then workbook = BuildBoQWorkbook(ProgressStatement)
            If StartCalculationThreadIfNeeded Then workbook.WorkbookSet.CalculateFull()
            Return workbook
        End Function

        ''' <summary>A workbook of the BoQ of a version made from its WBS (one row per item, in the order of the screen).</summary>
        Friend Function BuildBoQWorkbook(version As Integer) As IWorkbook
            Dim workbook = Factory.GetWorkbookSet(CultureInfo.CurrentCulture).Workbooks.Add()
            Dim sheet As IWorksheet = workbook.Worksheets(0)
            sheet.Name = "BoQ"
            Dim headers = {"Item", "Description", "Unit", "Quantity", "Price per unit", "Total price"}
            For c As Integer = 0 To headers.Length - 1
                sheet.Cells(0, c).Value = headers(c)
            Next
            Dim row As Integer = 1
            For Each item As DataRow In GetDataTable("SELECT BoQHexIndex, BoQLabel, BoQDescription, BoQDataMemo, BoQUnit, BoQQuantity, BoQIsAMinute, BOQSPPerUnitAfterCoeffs, BOQSPTotalAfterCoeffs " &
                                                     "FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0 ORDER BY BoQPosOnScreen, BoQHexIndex", P("@Version", version)).Rows
                Dim description As String = CStr(item("BoQDescription"))
                If description = "" AndAlso TypeOf item("BoQDataMemo") Is Byte() Then
                    Try
                        Dim image = BlobManager.GetBoqTaskImage(DirectCast(item("BoQDataMemo"), Byte()))
                        If image IsNot Nothing AndAlso image.BoQTaskBuffer IsNot Nothing AndAlso image.BoQTaskBuffer.Length > 0 Then description = image.BoQTaskBuffer(0).Description
                    Catch ex As Exception
                    End Try
                End If
                sheet.Cells(row, 0).Value = "'" & CStr(item("BoQLabel"))
                sheet.Cells(row, 1).Value = "'" & description
                sheet.Cells(row, 2).Value = CStr(item("BoQUnit"))
                sheet.Cells(row, 3).Value = CDbl(item("BoQQuantity"))
                sheet.Cells(row, 4).Value = CDbl(item("BOQSPPerUnitAfterCoeffs"))
                sheet.Cells(row, 5).Formula = "=D" & (row + 1) & "*E" & (row + 1)
                sheet.Cells(row, 255).Value = "'" & CStr(item("BoQHexIndex"))
                row += 1
            Next
            sheet.Cells(row, 1).Value = "Total"
            If row > 1 Then
                ' Only the top items count in the total: the others are part of them.
                Dim topRows As New List(Of String)
                For r As Integer = 1 To row - 1
                    If SignificantLevelOf(sheet.Cells(r, 255).Text) <= 2 Then topRows.Add("F" & (r + 1))
                Next
                sheet.Cells(row, 5).Formula = If(topRows.Count = 0, "=0", "=" & String.Join("+", topRows))
            End If
            Return workbook
        End Function

        ''' <summary>The number of rows of a query on the tables of the estimate (Clause = " FROM ... WHERE ...").</summary>
        Public Function GetCount(Clause As String) As Integer
            Return CInt(CLng(Scalar("SELECT COUNT(*) " & Clause)))
        End Function

#End Region

#Region "Free columns of the WBS written from the expanded WBS sheet"

        ' In the expanded sheet of the WBS, an item row has its hex index in column A and a user
        ' column its ColumnID in row 7 (zero-based).

        ''' <summary>Writes a formula into a free column of the WBS (the cell of the expanded sheet and the value kept in the estimate).</summary>
        Public Sub WriteFormulaInBoQ(Cell As IRange, Formula As String)
            Dim wasProtected As Boolean = Cell.Worksheet.ProtectContents
            If wasProtected Then Cell.Worksheet.Unprotect("")
            Cell.Formula = Formula
            If wasProtected Then Cell.Worksheet.Protect("")
            Dim hex As String = Cell.Worksheet.Cells(Cell.Row, 0).Text
            Dim columnID As String = Cell.Worksheet.Cells(7, Cell.Column).Text
            If hex = "" OrElse columnID = "" Then Return
            Dim id = GetRowIDOfTask(hex)
            If id < 0 Then Return
            If ExecSql("UPDATE DataBoQFreeCols SET TextValue = @Formula, UseWhat = 2 WHERE IDInBoQ = @ID AND ColumnID = @Column", P("@Formula", Formula), P("@ID", id), P("@Column", columnID)) = 0 Then
                ExecSql("INSERT INTO DataBoQFreeCols (IDInBoQ, ColumnID, TextValue, UseWhat) VALUES (@ID, @Column, @Formula, 2)", P("@ID", id), P("@Column", columnID), P("@Formula", Formula))
            End If
            mustrecord = True
        End Sub

        ''' <summary>
        ''' Writes the value of a cell of the expanded WBS sheet into the free column of its item
        ''' (a number as NumericValues, a text as TextValue; a formula keeps its text). Returns True
        ''' when written.
        ''' </summary>
        Public Function WriteWBSEntry(Cell As IRange, Optional Version As Integer = -1) As Boolean
            Dim hex As String = Cell.Worksheet.Cells(Cell.Row, 0).Text
            Dim columnID As String = Cell.Worksheet.Cells(7, Cell.Column).Text
            If hex = "" OrElse columnID = "" Then Return False
            Dim id As Long
            Dim previous = ProgressStatement
            Try
                If Version >= 0 Then ProgressStatement = Version
                id = GetRowIDOfTask(hex)
            Finally
                ProgressStatement = previous
            End Try
            If id < 0 Then Return False
            Dim value = Cell.Value
            Dim number As Double = 0
            Dim text As String = ""
            Dim useWhat As Integer = 0
            If Cell.HasFormula Then
                text = Cell.Formula
                useWhat = 2
                If TypeOf value Is Double Then number = CDbl(value)
            ElseIf TypeOf value Is Double Then
                number = CDbl(value)
            Else
                text = Cell.Text
                useWhat = 1
            End If
            If ExecSql("UPDATE DataBoQFreeCols SET TextValue = @Text, NumericValues = @Number, UseWhat = @Use WHERE IDInBoQ = @ID AND ColumnID = @Column",
                       P("@Text", text), P("@Number", number), P("@Use", useWhat), P("@ID", id), P("@Column", columnID)) = 0 Then
                ExecSql("INSERT INTO DataBoQFreeCols (IDInBoQ, ColumnID, TextValue, NumericValues, UseWhat) VALUES (@ID, @Column, @Text, @Number, @Use)",
                        P("@ID", id), P("@Column", columnID), P("@Text", text), P("@Number", number), P("@Use", useWhat))
            End If
            mustrecord = True
            Return True
        End Function

        ''' <summary>
        ''' Writes the values of the free columns of the WBS into the user columns of the expanded
        ''' sheet (rows FirstRow to LastRow; the formulas kept as formulas).
        ''' </summary>
        Public Sub LoadUserColsOfExpandedBoQ(Sheet As IWorksheet, SellingToo As Boolean, FirstRow As Integer, LastRow As Integer)
            If Sheet Is Nothing Then Return
            Dim columns As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            For c As Integer = 26 To Math.Min(Sheet.UsedRange.Column + Sheet.UsedRange.ColumnCount - 1, 254)
                Dim id As String = Sheet.Cells(7, c).Text
                If id <> "" AndAlso Sheet.Cells(0, c).Text = "User" AndAlso Not columns.ContainsKey(id) Then columns.Add(id, c)
            Next
            If columns.Count = 0 Then Return
            Dim values As New Dictionary(Of String, Dictionary(Of String, DataRow))
            For Each row As DataRow In GetDataTable("SELECT b.BoQHexIndex, d.ColumnID, d.TextValue, d.NumericValues, d.UseWhat FROM BoQ b INNER JOIN DataBoQFreeCols d ON b.RowID = d.IDInBoQ WHERE b.ProgressStatementItBelongs = @Version",
                                                    P("@Version", ProgressStatement)).Rows
                Dim hex As String = CStr(row("BoQHexIndex"))
                If Not values.ContainsKey(hex) Then values.Add(hex, New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase))
                values(hex)(CStr(row("ColumnID"))) = row
            Next
            Dim wasProtected As Boolean = Sheet.ProtectContents
            If wasProtected Then Sheet.Unprotect("")
            For r As Integer = FirstRow To LastRow
                Dim hex As String = Sheet.Cells(r, 0).Text
                If hex = "" OrElse Not values.ContainsKey(hex) Then Continue For
                For Each kvp In columns
                    Dim stored As DataRow = Nothing
                    If Not values(hex).TryGetValue(kvp.Key, stored) Then Continue For
                    Select Case CInt(CDbl(stored("UseWhat")))
                        Case 2 : Sheet.Cells(r, kvp.Value).Formula = CStr(stored("TextValue"))
                        Case 1 : Sheet.Cells(r, kvp.Value).Value = "'" & CStr(stored("TextValue"))
                        Case Else : Sheet.Cells(r, kvp.Value).Value = CDbl(stored("NumericValues"))
                    End Select
                Next
            Next
            If wasProtected Then Sheet.Protect("")
        End Sub

        ''' <summary>In the mode of the market coefficients (CoC), a coefficient typed in a column applies to every item: it is written into that coefficient of all items.</summary>
        Public Sub AdaptFactorsForWholeEstimate(Column As Integer, Entry As Object)
            Dim number As Double
            If Not Double.TryParse(CStr(Entry), NumberStyles.Any, CultureInfo.CurrentCulture, number) Then Return
            ' The five coefficients follow each other in the condensed sheet: the column gives which one.
            Dim index As Integer = Math.Max(0, Column) Mod 5
            ExecSql("UPDATE BoQ SET BOQCoCValue0" & index.ToString(CultureInfo.InvariantCulture) & " = @Value, BOQSellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version",
                    P("@Value", number), P("@Version", ProgressStatement))
            SetInformation("CoCFactor" & index.ToString(CultureInfo.InvariantCulture), number, "")
            MustRecalcBoQRows = True
        End Sub

        ''' <summary>The fields of the minutes summed on the rows of the tasks (their ColumnID, value Nothing).</summary>
        Public Sub AddSumFields(SumFields As Dictionary(Of String, Object), Optional AlsoHidden As Boolean = False)
            For Each kvp In LoadMinuteFieldDefinitions()
                If CInt(kvp.Value("WhichTotal")) <> 0 AndAlso Not SumFields.ContainsKey(kvp.Key) Then SumFields.Add(kvp.Key, Nothing)
            Next
            For Each name In {"TotalCost", "LineSellingTotalPrice"}
                If Not SumFields.ContainsKey(name) Then SumFields.Add(name, Nothing)
            Next
        End Sub

        ''' <summary>The choices of the totals shown in the reports: the deepest level of the WBS whose totals are shown (-1 = all).</summary>
        Public ReadOnly Property HideTotalsList As SortedList(Of String, Integer)
            Get
                Dim result As New SortedList(Of String, Integer) From {{"All totals", -1}}
                Dim deepest As Integer = 1
                For Each row As DataRow In GetDataTable("SELECT BoQHexIndex FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0", P("@Version", ProgressStatement)).Rows
                    deepest = Math.Max(deepest, SignificantLevelOf(CStr(row("BoQHexIndex"))))
                Next
                For level As Integer = 1 To deepest
                    result("Totals to level " & level.ToString(CultureInfo.CurrentCulture)) = level
                Next
                Return result
            End Get
        End Property

#End Region

#Region "Target value (compensation)"

        ' A target selling price: the difference between the target and the calculated selling
        ' price of the estimate is put on the compensation row (FreeField character 12 = "X").

        ''' <summary>True when the estimate handles a target value.</summary>
        Public Property TargetHandling As Boolean
            Get
                Return GetInformationValue("TargetHandling") <> 0
            End Get
            Set(value As Boolean)
                SetInformation("TargetHandling", If(value, 1, 0), "")
            End Set
        End Property

        ''' <summary>The difference between the target value and the selling price calculated (after the last compensation).</summary>
        Public Property CompensationValue As Double

        ''' <summary>The root item of the WBS (its selling price is the selling price of the estimate).</summary>
        Private Function RootSellingTotal() As Double
            Return CDbl(If(Scalar("SELECT BOQSPTotalAfterCoeffs FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Root", P("@Version", ProgressStatement), P("@Root", RootTaskIndex)), 0.0))
        End Function

        ''' <summary>Computes the difference to the target value and writes it as the selling price of the compensation row.</summary>
        Public Sub CompensateTargetValueInWBS()
            Dim target As Double = GetInformationValue("TargetValue")
            If Not TargetHandling OrElse target = 0 Then
                CompensationValue = 0
                Return
            End If
            Dim compensation = GetDataTable("SELECT RowID, TaskIndex, Quantity, LineSellingTotalPrice FROM Minutes WHERE ProgressStatementItBelongs = @Version AND SUBSTR(FreeField, 12, 1) = 'X' LIMIT 1",
                                            P("@Version", ProgressStatement))
            Dim current As Double = RootSellingTotal()
            CompensationValue = target - current
            If compensation.Rows.Count = 0 Then Return
            Dim row = compensation.Rows(0)
            Dim quantity As Double = CDbl(row("Quantity"))
            If quantity = 0 Then quantity = 1
            ' The row takes what is missing (for its quantity in the estimate).
            Dim internal As Double = CDbl(If(Scalar("SELECT BoQInternalQuantity FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQLinkedToParent = @Task AND BoQIsAMinute <> 0 LIMIT 1",
                                                     P("@Version", ProgressStatement), P("@Task", row("TaskIndex"))), 1.0))
            If internal = 0 Then internal = 1
            Dim perUnit As Double = (CDbl(row("LineSellingTotalPrice")) + CompensationValue / internal) / quantity
            ExecSql("UPDATE Minutes SET TakeForcedSellingPrice = 1, ForcedSellingPricePerUnit = @Price, SellingDataIsWrong = 1 WHERE RowID = @ID", P("@Price", perUnit), P("@ID", row("RowID")))
            FlagTaskForRecalc(CStr(row("TaskIndex")))
        End Sub

        ''' <summary>Clears the compensation row (its forced selling price), the row mark too with ClearMark.</summary>
        Public Sub ResetTargetRow(Optional ClearMark As Boolean = False)
            For Each row As DataRow In GetDataTable("SELECT RowID, TaskIndex, FreeField FROM Minutes WHERE ProgressStatementItBelongs = @Version AND SUBSTR(FreeField, 12, 1) = 'X'", P("@Version", ProgressStatement)).Rows
                Dim free As String = CStr(row("FreeField"))
                If ClearMark Then free = free.Substring(0, 11) & " " & If(free.Length > 12, free.Substring(12), "")
                ExecSql("UPDATE Minutes SET TakeForcedSellingPrice = 0, ForcedSellingPricePerUnit = 0, FreeField = @Free, SellingDataIsWrong = 1 WHERE RowID = @ID",
                        P("@Free", free), P("@ID", row("RowID")))
                FlagTaskForRecalc(CStr(row("TaskIndex")))
            Next
            CompensationValue = 0
        End Sub

        ''' <summary>What the forced selling prices of the rows of the minutes add to the selling price of the estimate.</summary>
        Public ReadOnly Property DiffInducedByForcedMinutes As Double
            Get
                Return CDbl(If(Scalar("SELECT SUM((m.LineSellingPricePerUnit - m.CalculatedSellingPricePerUnit) * m.Quantity * b.BoQInternalQuantity) FROM Minutes m " &
                                      "INNER JOIN BoQ b ON b.BoQLinkedToParent = m.TaskIndex AND b.ProgressStatementItBelongs = m.ProgressStatementItBelongs " &
                                      "WHERE m.ProgressStatementItBelongs = @Version AND m.LineNumber > 0 AND m.TakeForcedSellingPrice <> 0 AND b.BoQIsAMinute <> 0", P("@Version", ProgressStatement)), 0.0))
            End Get
        End Property

        ''' <summary>What the forced prices and coefficients of the WBS add to the selling price of the estimate.</summary>
        Public ReadOnly Property DiffInducedByForcedWBS As Double
            Get
                Return RootSellingTotal() - CDbl(If(Scalar("SELECT BOQSellingTotalPrice FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Root",
                                                           P("@Version", ProgressStatement), P("@Root", RootTaskIndex)), 0.0))
            End Get
        End Property

#End Region

    End Class

End Namespace
