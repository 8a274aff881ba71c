' Builds the total row under each task in the minutes worksheet and reads a task's WBS header
' values from the estimate database. FillTaskHeaderTotalRow lifts sheet protection and, unless
' only values are refreshed, styles and locks the row. It then writes a "total" or "end of sheet"
' label into each description column in that column's language. Outside the end-of-sheet case it
' asks the estimate for summed field values into the shared SumFields dictionary and writes each
' one according to its column definition. GetWBSValues queries the BoQViewHeaders view for the
' current progress statement and returns the configured WBS columns by name.
Imports MelneRia
Imports SpreadsheetGear
Imports System.Data.SQLite
Imports SpreadsheetGear.Advanced.Cells
Imports Ixdaza.CommonApi
Imports System.Globalization
Imports System.Threading

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements IEditColumns

    ''' <summary>
    ''' Put task description and task total on the task total row.
    ''' </summary>
    ''' <param name="row">The row to be filled.</param>
    ''' <param name="IsParent">Does this row represent a parent node (display group total)?</param>
    ''' <param name="IsChild">Does this row represent a child node (display task total)?</param>
    ''' <param name="UpdateValuesOnly">Update only the values, without formatting the row.</param>
    ''' <param name="EndOfSheet">Is this the end of sheet row?</param>
    ''' <param name="IsFromOtherUser">Is this a group from another user?</param>
    Private Sub FillTaskHeaderTotalRow(
        ByVal row As Integer,
        ByVal IsParent As Boolean,
        ByVal IsChild As Boolean,
        ByVal UpdateValuesOnly As Boolean,
        ByVal EndOfSheet As Boolean,
        ByVal IsFromOtherUser As Boolean)

        ' The fill comes from MinutesTaskColor, and the text color is derived from it so the label
        ' stays readable on that background.
        Dim myColBox As System.Drawing.Color
        Dim myColText As System.Drawing.Color
        Dim theKey As String = ""
        Dim varCol As QDAPI.ColumnDefiner
        myColBox = System.Drawing.Color.FromArgb(MinutesTaskColor)
        myColText = Utility.GetMatchingForeColor(myColBox)

        ' Protection is lifted before any write and restored in Finally, so the sheet is protected
        ' again even when a step below throws.
        Try
            ' Unlock the BoQ 
            frmEstimate.UnprotectBOQ()


            ' Refresh calls pass UpdateValuesOnly so existing formatting, locking and the task id
            ' cell are kept and only labels and totals are rewritten.
            If UpdateValuesOnly = False Then

                ' Set highlight colors
                wsheet.Cells(row, 0, row, Maxcol).Font.Bold = True
                wsheet.Cells(row, 0, row, Maxcol).Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Double
                wsheet.Cells(row, 0, row, Maxcol).Borders(BordersIndex.EdgeBottom).Color = SpreadsheetGear.Colors.Black

                ' Column 0 is left out of the task color because the block below gives it its own
                ' marker color.
                wsheet.Cells(row, 1, row, Maxcol).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(myColBox)
                wsheet.Cells(row, 1, row, Maxcol).Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(myColText)
                wsheet.Cells(row, 1, row, Maxcol).FormatConditions.Delete()


                ' Lock the entire row
                wsheet.Cells(row, 0, row, Maxcol).Locked = True
                ' Locking the row and removing validation keeps the total row uneditable once
                ' ProtectBOQ runs again.
                wsheet.Cells(row, 0, row, Maxcol).Validation.Delete()


                ' Color the cell if this is a parent or a child node
                If IsFromOtherUser Then
                    wsheet.Cells(row, 0).Interior.Color = SpreadsheetGear.Colors.Orange
                ElseIf IsParent = True Then
                    wsheet.Cells(row, 0).Interior.Color = SpreadsheetGear.Colors.Salmon
                ElseIf IsChild = True Then
                    wsheet.Cells(row, 0).Interior.Color = SpreadsheetGear.Colors.Pink
                End If


            End If

            Dim txt As String
            ' Each key of Coldescs is a column index and its value a culture name; an empty name
            ' keeps the default resource text, and a name that CultureInfo rejects falls back to
            ' en-US, so Coldescs(3) = "fr-FR" puts the French label in column 3.
            For Each i As Integer In Coldescs.Keys
                ' Translation of the keyword TOTAL in the column language

                txt = My.Resources.Resources.Minutes_TotalForTask
                If EndOfSheet = True Then txt = My.Resources.Resources.Minutes_EndOfSheet
                If Coldescs(i) <> "" Then
                    Dim thecult As CultureInfo
                    Try
                        thecult = New CultureInfo(Coldescs(i))
                    Catch ex As Exception
                        thecult = New CultureInfo("en-US")
                    End Try
                    If EndOfSheet = True Then
                        txt = My.Resources.Resources.ResourceManager.GetString("Minutes_EndOfSheet", thecult)
                    Else
                        txt = My.Resources.Resources.ResourceManager.GetString("Minutes_TotalForTask", thecult)
                    End If
                End If
                Cells.SetText(row, i, txt)
                ' The end-of-sheet label is centered, while task totals are right-aligned against
                ' the value columns.
                If EndOfSheet Then
                    wsheet.Cells(row, i).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                Else
                    wsheet.Cells(row, i).HorizontalAlignment = SpreadsheetGear.HAlign.Right
                End If
            Next
            ' The task id is copied from the row above, and the summing below reads it back from
            ' this row with GetTaskId(row).
            If UpdateValuesOnly = False Then Cells.SetText(row, ColTaskId, GetTaskId(row - 1))

            ' If we're at the end of the sheet we won't be summing the amounts etc.
            If EndOfSheet = False Then

                ' And we add the minutes columns
                SumFields = New Dictionary(Of String, Object)
                ' SumFields is replaced on every call and filled by GetRowInfo keyed by field
                ' name, so other members see the totals of the last row built.
                estimate.GetRowInfo(GetTaskId(row), 0, QDAPI.Estimate.GetRowInfoMode.FirstNonNullValPlusSum, SumFields, MinutesGrouped)

                For Each theKey In SumFields.Keys
                    varCol = VarColsMinutes(theKey)
                    ' Fields whose PositionOfField is 0 or less have no sheet column and are
                    ' skipped.
                    If varCol.PositionOfField > 0 Then
                        If SumFields(theKey) Is Nothing = True Then
                            Cells.SetText(row, varCol.PositionOfField, My.Resources.Resources.General_SymbolNA)
                        Else

                            If varCol.FromWhichTable = QDAPI.FromWhichTableEnum.BoQHeaders Then
                                ' A BoQHeaders field spans NrOfPositions consecutive columns;
                                ' indices missing from the dictionary write 0, so with 3 positions
                                ' and values {0: 5, 2: 7} the cells get 5, 0, 7, and a
                                ' non-dictionary value writes nothing.
                                If TypeOf (SumFields(theKey)) Is Dictionary(Of Integer, Object) Then
                                    Dim scales As Dictionary(Of Integer, Object) = SumFields(theKey)
                                    For j As Integer = 0 To varCol.NrOfPositions - 1
                                        Dim theVal As Double = 0.0
                                        If scales.ContainsKey(j) Then theVal = CDbl(scales(j))
                                        ' Any magnitude of 1E+40 or more is shown as the error
                                        ' symbol instead of a number.
                                        If theVal >= 1.0E+40 OrElse
                                        theVal <= -1.0E+40 Then
                                            Cells.SetText(row, varCol.PositionOfField + j, My.Resources.Resources.General_SymbolError)
                                        Else
                                            Cells.SetNumber(row, varCol.PositionOfField + j, theVal)
                                        End If
                                    Next
                                End If
                            Else
                                Select Case varCol.FieldFormat

                                    Case FieldFormat.Numeric, FieldFormat.Currency1
                                        If SumFields(theKey) >= 1.0E+40 OrElse
                                     SumFields(theKey) <= -1.0E+40 Then
                                            Cells.SetText(row, varCol.PositionOfField, My.Resources.Resources.General_SymbolError)
                                        Else
                                            Cells.SetNumber(row, varCol.PositionOfField, SumFields(theKey))
                                        End If
                                    Case FieldFormat.Text
                                        Cells.SetText(row, varCol.PositionOfField, SumFields(theKey).ToString)
                                    Case FieldFormat.Date1
                                        ' Values that are not Date write nothing; year 1900 clears
                                        ' the cell and year 1901 writes "#Error".
                                        If TypeOf (SumFields(theKey)) Is Date Then
                                            Dim dateVal As Date = CDate(SumFields(theKey))
                                            If dateVal.Year = 1900 Then
                                                Cells.SetText(row, varCol.PositionOfField, "")
                                            ElseIf dateVal.Year = 1901 Then
                                                Cells.SetText(row, varCol.PositionOfField, "#Error")
                                            Else
                                                ' Other dates are stored as OLE Automation serial
                                                ' numbers, so 1 January 2000 becomes 36526 and the
                                                ' cell's number format controls how it looks.
                                                Dim dblDateVal As Double = dateVal.ToOADate
                                                Cells.SetNumber(row, varCol.PositionOfField, dblDateVal)
                                            End If
                                        End If

                                End Select
                            End If
                        End If
                    End If
                Next

            End If

        Catch ex As Exception
            ' Any failure above, including one partway through the fields, is passed to MyError
            ' and the remaining fields of this row are not written.
            MyError(ex, True)
        Finally

            ' Relock the BoQ 
            frmEstimate.ProtectBOQ()
        End Try

    End Sub

    ''' <summary>
    ''' The result is empty when no WBS columns are configured or when the query does not find
    ''' exactly one row; keys are the column names held in ColWBSFields.
    ''' </summary>
    Private Function GetWBSValues(ByVal TaskIndex As String) As Dictionary(Of String, Object)

        Dim theColNr As Integer
        GetWBSValues = New Dictionary(Of String, Object)
        If ColWBSFields.Count > 0 Then

            Using SQLcmd As New SQLiteCommand("Select * from BoQViewHeaders Where ProgressStatementItBelongs = @ProgressStatement AND BoQHexIndex = @TaskIndex", estimate.EstimateConnection)
            SQLcmd.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
            SQLcmd.Parameters.AddWithValue("@TaskIndex", TaskIndex)
            Using sqladap As New SQLiteDataAdapter(SQLcmd)
            Dim TaskVals As New DataTable
            Try
                ' A failed fill triggers CreateBoQView with the WBS column list and one retry; an
                ' exception from the retry is not caught here and reaches the caller.
                sqladap.Fill(TaskVals)
            Catch ex As Exception
                Dim cols = ColWBSFields.Values.ToList
                estimate.CreateBoQView("BoQViewHeaders", , cols)
                sqladap.Fill(TaskVals)
            End Try

            ' Zero matches or duplicate rows for the same task index both leave the dictionary
            ' empty.
            If TaskVals.Rows.Count = 1 Then
                Dim TaskVal As DataRow
                TaskVal = TaskVals.Rows(0)
                For Each theColNr In ColWBSFields.Keys

                    Dim thetest As Object = TaskVal(ColWBSFields(theColNr))
                    ' Database nulls come back as DBNull.Value and are stored as they are, and Add
                    ' throws if two ColWBSFields entries name the same column.
                    GetWBSValues.Add(ColWBSFields(theColNr), thetest)
                Next
            End If
            End Using
            End Using
        End If
    End Function


End Class
End Namespace
