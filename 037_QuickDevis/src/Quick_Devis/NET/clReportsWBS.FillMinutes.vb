' Adds one task's bill of quantities rows to the expanded worksheet as minute rows, with an
' optional per-task total. FillMinutes reads the task's rows into the shared Fields dictionary
' through GetRowInfo and writes each one with AddRow. For call-off contracts it can drop rows that
' have no quantity, and it can sort the rows it kept. It grows the sheet before running out of
' rows. It moves RowInExpanded and LastPointOfInsertion by reference so the caller can continue
' from where it stopped.
Imports System.Drawing
Imports System.Globalization
Imports System.Math
Imports LorsaTroAPI
Imports SpreadsheetGear
Imports MelneRia

Namespace Quick_Devis.NET
Partial Class clReportsWBS
    Inherits clReports
    Implements MelneRia.IEditColumns

    ' Here are all fields stored in a structure like Fields(FieldName)(LineNumber) where LineNumber is the line number in the current BoQ
    Private Function FillMinutes(ByRef RowInExpanded As Integer, ByVal taskindex As String, ByRef LastPointOfInsertion As Integer, ByVal Level As Integer, ByVal IsOption As Integer, ByVal CorrectionFactors As Dictionary(Of Integer, Double), ByVal BoQProgressPosOnScreen As Double, ByVal StoredVariables As PushOnBoQ) As Boolean
        ' FirstMinuteRow is set only once, so it keeps the row of the first call that wrote
        ' minutes.
        If FirstMinuteRow = 0 Then FirstMinuteRow = RowInExpanded

        ' Call GetRowInfo() to get all visible fields in the Fields Dictionary.
        ' The first parameter is the Task Index, the second and third the start and end rows.
        Dim AllSubFoldersExpanded As Boolean = If(ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes, ReportSettings.ReportExpandAllSets, True)
        Dim Ni As Integer = estimate.GetRowInfo(taskindex, -1, -1, Fields, Not ReportSettings.ReportGroupsContents, False, AllSubFoldersExpanded, True, QDAPI.Estimate.KindAndNames.Kind, AllSubFoldersExpanded, BoQProgressPosOnScreen, True, False, False)
        Dim NewRowInExpanded As Integer

        ' This becomes True once any row is kept; it is the function's return value and gates the
        ' total block.
        Dim goodValue As Boolean = False

        ' Add rows in Expanded worksheet
        NewRowInExpanded = RowInExpanded ' This is remembered because if there is no match the row might be dropped!

        For NewLine = 1 To Ni - 1
            AddRow(NewLine, Fields, RowInExpanded, False, If(ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes, 0, Level), IsOption, CorrectionFactors, Not ReportSettings.ReportGroupsContents, False)

            Dim hasQuantity As Boolean = True

            ' The sheet is recalculated before reading the total columns, so formula results
            ' reflect the row just added.
            If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso Not ReportSettings.TakeAllRowsRegardlessTheirQuantities Then
                hasQuantity = False
                Dim SpreadsheetGearWorkBook = ExpandedWorksheet.WorkbookSet
                SpreadsheetGearWorkBook.Calculate()

                For Each ColumnDesc In VisibleTotalFields.Keys
                    ' A single numeric, non-zero value in any visible total column is enough to
                    ' keep the row.
                    If IsNumeric(ExpandedWorksheet.Cells(RowInExpanded, ColumnDesc).Value) AndAlso ExpandedWorksheet.Cells(RowInExpanded, ColumnDesc).Value <> 0 Then
                        hasQuantity = True
                    End If
                Next
            End If

            If hasQuantity = False Then
                ' Deleting the row shifts the rows below it up. RowInExpanded therefore already
                ' points at the free slot, and the insertion limit moves up by one.
                ExpandedWorksheet.Cells(RowInExpanded, 0).EntireRow.Delete()
                LastPointOfInsertion -= 1
            Else
                goodValue = True
                If ReportSettings.ReportType <> clReportSettings.ReportTypes.CallOffContract AndAlso ReportSettings.ReportGroupsContents AndAlso ReportSettings.ReportHideGroupDetailPrices AndAlso
                        Fields("IsGroupHeader")(NewLine) = 1 Then
                    ' Add total
                    Dim LineNumberInBoQ As Integer = Fields("LineNumber")(NewLine)
                    ' Only the outer dictionary is copied, so keys added by GetRowInfo stay out of
                    ' Fields; the per-line inner dictionaries are still shared.
                    Dim TempAllFields As New Dictionary(Of String, Dictionary(Of Integer, Object))(Fields)
                    If estimate.GetRowInfo(taskindex, LineNumberInBoQ, LineNumberInBoQ, TempAllFields, True, False, AllSubFoldersExpanded, True, QDAPI.Estimate.KindAndNames.Kind, AllSubFoldersExpanded, BoQProgressPosOnScreen, True, False, False) = 1 Then
                        ' The group total is written only when GetRowInfo returns exactly 1 for
                        ' the header's own line.
                        AddRow(0, TempAllFields, RowInExpanded, False, If(ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes, 0, Level), IsOption, CorrectionFactors, True, False)
                    End If
                End If

                FormatAsAMinute(RowInExpanded)
                RowInExpanded += 1 ' Get a new row in the expanded

                ' Rows are added in blocks of 10000 once writing comes within 100 rows of the
                ' limit. For example, with a limit of 500, reaching row 401 triggers the insert.
                If RowInExpanded > LastPointOfInsertion - 100 Then
                    LastPointOfInsertion = InsertMoreRowsInExpanded(LastPointOfInsertion, 10000)
                End If
            End If
        Next

        ' RowInExpanded now points past the last kept row.
        Dim LastRowFromThisTask As Integer = RowInExpanded - 1

        If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract Then
            ' Sorting is only worth doing when at least two rows were kept, unless the
            ' subcontractor-with-list mode forces it.
            If (ReportSettings.ReportSortAndGroupRows AndAlso LastRowFromThisTask > NewRowInExpanded) OrElse estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.IDIQ_Subcontractor_WithList Then
                If Not ReportSettings.ReportIgnoreBOQStructure Then
                    SortRows(NewRowInExpanded, LastRowFromThisTask, RowInExpanded, LastPointOfInsertion, Level)
                End If
            End If
        End If

        If goodValue AndAlso ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes AndAlso taskindex <> "YYYYYYYYYYYYYYYYYYYYYYYY" AndAlso ReportSettings.ReportShowTotals Then ' This is not the last one (TOTAL)
            ' The row at RowInExpanded acts as a spacer, and its height scales with Spacing. For
            ' example, Spacing 8 gives 13.
            DetailedValues.SetNumber(RowInExpanded, 15, 7)
            ExpandedWorksheet.Cells(RowInExpanded, 0).EntireRow.RowHeight = CDbl(ReportSettings.Spacing * 13) / 8

            ' The total row goes one below the spacer.
            AddRow(0, Fields, RowInExpanded + 1, False, Level, IsOption, CorrectionFactors, False, True)

            For Each ColumnDesc In ColumnDescs.Values
                DetailedValues.SetText(RowInExpanded + 1, ColumnDesc, My.Resources.Resources.ResourceManager.GetString("Minutes_TotalForTask", ReportSettings.ReportCulture))
            Next

            For Each ColumnDesc In ColumnDescLanguagesProgress.Keys
                For Each OtherColumnDesc In ColumnDescLanguagesProgress(ColumnDesc).Keys
                    Dim culture As CultureInfo
                    Try
                        culture = New CultureInfo(ColumnDescLanguagesProgress(ColumnDesc)(OtherColumnDesc))
                    Catch ex As Exception
                        ' If a column's stored culture name is invalid, en-US is used for the
                        ' label.
                        culture = New CultureInfo("en-US")
                    End Try
                    DetailedValues.SetText(RowInExpanded + 1, OtherColumnDesc, My.Resources.Resources.ResourceManager.GetString("Minutes_TotalForTask", culture))
                Next
            Next

            FormatRow(RowInExpanded + 1, 12, StoredVariables, True, False, False)

            ' Moves past both the spacer and the total row.
            RowInExpanded += 2
        End If

        If taskindex = "ZZZZZZZZZZZZZZZZZZZZZZZZ" OrElse taskindex = "YYYYYYYYYYYYYYYYYYYYYYYY" OrElse Not ReportSettings.ReportShowTotals Then
            ' Draws a bottom border under the last written row, from column 26 to MaxCol.
            With ExpandedWorksheet.Cells(RowInExpanded - 1, 26, RowInExpanded - 1, MaxCol)
                .Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Continuous
                .Borders(BordersIndex.EdgeBottom).Color = Colors.Black
            End With

        End If


        ' False means no row from this task was kept.
        Return goodValue
    End Function

End Class
End Namespace
