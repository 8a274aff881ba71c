' Builds and maintains parts of the WBS report sheet. It writes localized description text into
' detail rows, both in the report language and in each language column. It maps progress
' statements to their BoQ screen positions from the estimate database and places or repaginates
' the total row when the grand-total or VAT toggles change. It also handles the structure or level
' restriction dialogs and lays out the minutes header frame from the column definitions.
' CreateMinutesFrame relies on FormatColumn for each placed column, and HandleTotalAndVatRows
' always finishes by calling AdaptRibbon.
Imports System.Data.SQLite
Imports System.Globalization
Imports QDAPI
Imports QDAPI.QDVDatabase
Imports MelneRia
Imports SpreadsheetGear
Imports Elegant.Ui

Namespace Quick_Devis.NET
Partial Public Class clReportsWBS
    Inherits clReports
    Implements IEditColumns


    ''' <summary>
    ''' Composes one text and writes it to a detail row. An empty FixedText becomes the
    ''' "Report_Blank" resource. VariableText1, when given, is a resource key whose text is a format
    ''' with FixedText as {0}. VariableText2, when given, is a resource key appended after a space.
    ''' For example, with key texts "Total {0}" and "excl. VAT", FixedText "Lot 2" gives "Total Lot
    ''' 2 excl. VAT". Alignment is applied only when align is nonzero.
    ''' </summary>
    Private Sub WriteInDescriptions(ByVal RowInDetailed As Integer, ByVal FixedText As String, ByVal align As SpreadsheetGear.HAlign, Optional ByVal VariableText1 As String = "", Optional ByVal VariableText2 As String = "")
        If FixedText = "" Then FixedText = My.Resources.Resources.ResourceManager.GetString("Report_Blank", ReportSettings.ReportCulture)
        Dim VarDescr As String = ""
        If VariableText2 <> "" Then VarDescr = " " & My.Resources.Resources.ResourceManager.GetString(VariableText2, ReportSettings.ReportCulture)
        Dim ThisParentText As String = FixedText
        ' Description columns use the report culture; language columns below use their own
        ' culture.
        For Each colindex As Integer In ColumnDescs.Keys
            If VariableText1 <> "" Then ThisParentText = String.Format(My.Resources.Resources.ResourceManager.GetString(VariableText1, ReportSettings.ReportCulture), FixedText)
            DetailedValues.SetText(RowInDetailed, ColumnDescs(colindex), ThisParentText & VarDescr)
            If align <> 0 Then ExpandedWorksheet.Cells(RowInDetailed, ColumnDescs(colindex)).HorizontalAlignment = align
        Next
        ' Inner keys are worksheet column indexes. Row 7 holds each column's id text, which
        ' GetSpecialColumnType parses, returning the culture name through CultureStr. Only
        ' Language-type columns are written.
        For Each colindex As Integer In ColumnDescLanguagesProgress.Keys
            For Each Ccolindex As Integer In ColumnDescLanguagesProgress(colindex).Keys
                Dim CultureStr As String = ""
                If frmSpecialColumn.GetSpecialColumnType(ExpandedWorksheet.Cells(7, Ccolindex).Text, CultureStr) = frmSpecialColumn.SpecialColumnType.Language Then
                    Dim thisCulture As CultureInfo
                    ' An unparsable culture name falls back to en-US, so the column still receives
                    ' text instead of the loop failing.
                    Try
                        thisCulture = New CultureInfo(CultureStr)
                    Catch ex As Exception
                        thisCulture = New CultureInfo("en-US")
                    End Try

                    If VariableText2 <> "" Then VarDescr = " " & My.Resources.Resources.ResourceManager.GetString(VariableText2, thisCulture)

                    ' Reset for each column so a format applied for a previous culture is not
                    ' reused.
                    ThisParentText = FixedText
                    If VariableText1 <> "" Then ThisParentText = String.Format(My.Resources.Resources.ResourceManager.GetString(VariableText1, thisCulture), FixedText)
                    DetailedValues.SetText(RowInDetailed, Ccolindex, ThisParentText & VarDescr)
                    If align <> 0 Then ExpandedWorksheet.Cells(RowInDetailed, Ccolindex).HorizontalAlignment = align
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Fills FillVars.PosOnScreenRefs as a sorted list keyed by BoQProgressPosOnscreen. Each key
    ''' holds a dictionary of progress statement id to the BoQPosOnScreen of that statement's row.
    ''' It is set to Nothing when no progress statements are expanded, so callers must test for
    ''' Nothing.
    ''' </summary>
    Private Sub CreatePosOnScreenRefs()
        If ExpandedProgressStatements.Count > 0 Then
            Dim ProgListString As String = ""
            ' Builds a comma list of ids for the IN clause, e.g. statements 3 and 5 give "3,5".
            For Each progId As Integer In ExpandedProgressStatements.Keys
                If ProgListString = "" Then
                    ProgListString = progId
                Else
                    ProgListString &= "," & progId
                End If
            Next
            Using cmd As New SQLiteCommand("Select Distinct BoQProgressPosOnscreen from BoQ Where ProgressStatementItBelongs IN(" & ProgListString & ")", estimate.EstimateConnection)
            Using DataAdapter As New SQLiteDataAdapter(cmd)
            Dim result As New DataTable
            DataAdapter.Fill(result)

            ' Keys come from the DISTINCT query, so SortedList.Add sees each position once, and
            ' every dictionary exists before the second pass adds to it.
            FillVars.PosOnScreenRefs = New SortedList(Of Double, Dictionary(Of Integer, Integer))
            For Each row As DataRow In result.Rows
                FillVars.PosOnScreenRefs.Add(CDbl(row(0)), New Dictionary(Of Integer, Integer)) 'the pos on screen of Previous or Executed
            Next
            'fill progid, prev or exc position
            For Each prog As Integer In ExpandedProgressStatements.Keys
                ' The adapter was built on cmd, so changing CommandText lets the same adapter run
                ' the per-statement query.
                cmd.CommandText = "Select BoQProgressPosOnScreen, BoQPosOnScreen from BoQ Where ProgressStatementItBelongs = " & prog
                result = New DataTable
                DataAdapter.Fill(result)
                For Each row As DataRow In result.Rows
                    ' Dictionary.Add raises if one statement has two rows with the same progress
                    ' position.
                    FillVars.PosOnScreenRefs(CDbl(row(0))).Add(prog, CInt(row(1)))
                Next
            Next
            End Using
            End Using
        Else
            FillVars.PosOnScreenRefs = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Places calculation options at the total row. When the page-break data already knows the
    ''' total header row, that row is used and the sheet is repaginated from it. Otherwise, outside
    ''' normal filling, the row is searched for.
    ''' </summary>
    Private Sub HandleTotalAndVatRows()
        If clPageBreak.Rows.StartTotalHeader > 0 Then
            SetCalculationOptionsInternal(clPageBreak.Rows.StartTotalHeader)
            Repaginate(False, clPageBreak.Rows.StartTotalHeader)
        ElseIf EngineVars.State <> EFillState.FillingNormal Then
            Dim TotalRow As Integer
            ' Scans upward from the last used row for the first row whose column 15 holds the
            ' number 6.
            For TotalRow = ExpandedWorksheet.UsedRange.RowCount - 1 To 0 Step -1 'note rowcount is one-based index
                If DetailedValues(TotalRow, 15) IsNot Nothing AndAlso CInt(DetailedValues(TotalRow, 15).Number) = 6 Then
                    SetCalculationOptionsInternal(TotalRow)
                    Exit For
                End If
            Next
            ' After a loop that finds nothing, VB leaves TotalRow at -1; row 0 is also treated as
            ' not found. The notice is shown only for call-off contracts or core-estimate reports.
            If TotalRow <= 0 Then
                If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract OrElse ReportSettings.ReportCoreEstimate Then
                    MdlCommonQDV.MsgBox("Development Info: The total row could not be found!", MsgBoxStyle.Exclamation, "", Nothing)
                End If
            End If
        End If
        AdaptRibbon()
    End Sub

    ''' <summary>
    ''' Including and excluding VAT are kept mutually exclusive. Switching one on clears the other,
    ''' and switching one off leaves the other unchanged. The handler is ignored while
    ''' MDIChildHandler.AdaptRibbonBusy is set.
    ''' </summary>
    Protected Overrides Sub ReportValueAddedTaxRows_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
        If Not MDIChildHandler.AdaptRibbonBusy Then
            ReportSettings.ReportTotalIncludingVAT = CBool(e.Command.Data)
            If ReportSettings.ReportTotalIncludingVAT Then ReportSettings.ReportTotalExcludingVAT = False
            HandleTotalAndVatRows()
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the VAT handler for the total excluding VAT.
    ''' </summary>
    Protected Overrides Sub ReportGrandTotalRow_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
        If Not MDIChildHandler.AdaptRibbonBusy Then
            ReportSettings.ReportTotalExcludingVAT = CBool(e.Command.Data)
            If ReportSettings.ReportTotalExcludingVAT Then ReportSettings.ReportTotalIncludingVAT = False
            HandleTotalAndVatRows()
        End If
    End Sub

    ''' <summary>
    ''' Call-off contracts that ignore the BoQ structure get only a level dialog. Other reports get
    ''' the tree selection dialog when an estimate form exists. On OK, both paths save the profile
    ''' and refill the report.
    ''' </summary>
    Protected Overrides Sub ReportStructure_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso ReportSettings.ReportIgnoreBOQStructure Then
            Dim levelDialog As New frmLevelRestriction(ReportSettings.ReportLevel)
            Dim result = levelDialog.ShowDialog()
            If result = DialogResult.OK Then
                ReportSettings.ReportLevel = levelDialog.Level
                SaveProfile("")
                ReFill("", True, False)
            End If
            ' The level dialog is disposed after each use, whereas the tree dialog is kept for
            ' reuse.
            levelDialog.Dispose()
        ElseIf Not frmEstimate Is Nothing Then
            ' The tree dialog is recreated when none exists or when no selection has been stored
            ' yet, so an earlier selection survives between calls.
            If frmTreeview Is Nothing Or AllowedPosOnScreens Is Nothing Then
                frmTreeview = New frmTreeViewReport(frmEstimate, ReportSettings.ReportLevel)
            End If
            Dim result As DialogResult = frmTreeview.ShowDialog
            If result = DialogResult.OK Then
                AllowedPosOnScreens = frmTreeview.GetSelection
                ReportSettings.ReportLevel = frmTreeview.Level
                SaveProfile("")
                ReFill("", True, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lays out the minutes frame. It copies the header block of rows 0–9 and columns 0–25 from the
    ''' WBS template workbook, then places each eligible field at PositionOfField + 25 + subfield.
    ''' For example, position 3 with two subfields gives columns 28 and 29. It returns the last used
    ''' column index after unused columns are removed.
    ''' </summary>
    Private Function CreateMinutesFrame(ByVal wsheet As SpreadsheetGear.IWorksheet) As Integer
        Dim FontSize As Double = frmEstimate.GetGlobalOptionValue("MinutesFontSize", True)
        Dim FontName As String = frmEstimate.GetGlobalOptionText("MinutesFontName", True)
        WbkViewUtility.AdaptMinutesRows(wsheet.Cells(0, 0, 0, 1000), False, FontName, CInt(FontSize))

        estimate.GetWBSWorkbook().Worksheets(1).Cells(0, 0, 9, 25).Copy(wsheet.Cells(0, 0, 9, 25))

        Dim ColumnDefs As Dictionary(Of String, ColumnDefiner) = estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.Normal, True, "")
        Dim LastColumn As Integer = 0

        Dim valsFieldHeaders As Dictionary(Of String, String(,)) = New Dictionary(Of String, String(,))
        With DirectCast(wsheet, SpreadsheetGear.Advanced.Cells.IValues)
            For Each ThisColumn As ColumnDefiner In ColumnDefs.Values
                If ThisColumn.PositionOfField > 0 AndAlso ThisColumn.IsVisibleRelatedToProgress(False) AndAlso clMinutes.FieldAllowedAccordingToFeatures(estimate, ThisColumn, clMinutes.ViewType.Normal) Then
                    If ThisColumn.PositionOfField <= 1000 Then  'otherwise the column is not shown in the ribbon
                        ' Header labels are fetched once per set of planner fields and cached by
                        ' set name, so later columns of the same set reuse them.
                        If ThisColumn.FromWhichTable = FromWhichTableEnum.cSetOfPlannerCols And Not valsFieldHeaders.ContainsKey(ThisColumn.SetOfFields) Then
                            'get all the labels that show different families in different subfields below each other
                            Dim ValsForSet As String(,) = SetPlannerCols.GetTextValuesForRow(estimate.GetSetOfFieldInfo(ThisColumn.SetOfFields), QDAPI.Common.EShowInHeader.Minutes)
                            valsFieldHeaders.Add(ThisColumn.SetOfFields, ValsForSet)
                        End If


                        For FieldNr As Integer = 0 To ThisColumn.NrOfPositions - 1
                            Dim col As Integer = ThisColumn.PositionOfField + 25 + FieldNr
                            If col > LastColumn Then LastColumn = col
                            ' Row 7 stores the column id, which later code reads back to identify
                            ' columns, for example the language check in WriteInDescriptions.
                            .SetText(7, col, ThisColumn.ColumnId) 'ColumnID
                            If ThisColumn.FromWhichTable = FromWhichTableEnum.cSetOfPlannerCols Then .SetNumber(8, col, FieldNr)  'ColumnFieldOrDescr
                            ' Row 0 marks the view a column belongs to. For condensed columns, row
                            ' 1 gives their order: LineNumber 0, Description 1, Unit 2, Quantity
                            ' 3.
                            Select Case ThisColumn.ColumnId
                                Case "Unit"
                                    .SetText(0, col, "Condensed")
                                    .SetNumber(1, col, 2)
                                Case "Description"
                                    .SetText(0, col, "Condensed")
                                    .SetNumber(1, col, 1)
                                Case "Quantity"
                                    .SetText(0, col, "Condensed")
                                    .SetNumber(1, col, 3)
                                Case "LineNumber"
                                    .SetText(0, col, "Condensed")
                                    .SetNumber(1, col, 0)
                                Case Else
                                    .SetText(0, col, "Minutes")
                            End Select
                            If ThisColumn.FromWhichTable = FromWhichTableEnum.cSetOfPlannerCols Then
                                ' The cached array is indexed by subfield. Its element 0 is
                                ' appended to header row 1, and element 1 fills header row 2.
                                .SetText(HeaderRow1, col, ThisColumn.SetOfFieldNameL(ReportSettings.ReportLanguage) & vbCrLf & ThisColumn.ShownFieldNameL(ReportSettings.ReportLanguage) & " " & valsFieldHeaders(ThisColumn.SetOfFields)(FieldNr, 0))
                                .SetText(HeaderRow2, col, valsFieldHeaders(ThisColumn.SetOfFields)(FieldNr, 1))
                            Else
                                .SetText(HeaderRow1, col, ThisColumn.ParentNameL(ReportSettings.ReportLanguage))
                                .SetText(HeaderRow2, col, ThisColumn.ShownFieldNameLCur(ReportSettings.ReportLanguage, True, False))
                            End If

                            FormatColumn(wsheet, col, ThisColumn)
                        Next
                    End If
                End If
            Next

            'remove the ones not required
            For col As Integer = LastColumn To 26 Step -1
                ' A blank id in row 7 means no field was placed there, such as gaps between
                ' positions. The loop runs backward because deleting shifts later columns left,
                ' and it stops at 26 to keep the template columns.
                If wsheet.Cells(7, col).Text = "" Then
                    wsheet.Cells(0, col).EntireColumn.Delete()
                    LastColumn -= 1
                End If
            Next
        End With

        'merge the family desc of the imported or plan fields, in case they belong to the same family (==> same name) and are adjacent
        WbkViewUtility.MergeHeaderFields(wbView, wsheet, HeaderRow1, 26, LastColumn, Nothing, Nothing, True)
        ' Merging runs before AdaptMinutesHeader and uses the final LastColumn, so deleted columns
        ' are no longer counted.
        WbkViewUtility.AdaptMinutesHeader(wsheet, HeaderRow1, HeaderRow2, LastColumn)

        Return LastColumn
    End Function

    ''' <summary>
    ''' Applies a column definition to an entire sheet column. The two FullName columns and ListBox
    ''' 5 columns are forced to no wrap and alignment 1. Vertical alignment is set only for Minutes
    ''' reports. The text format "@" becomes "general", and other formats are converted by
    ''' FormatNumberToGlobal.
    ''' </summary>
    Private Sub FormatColumn(ByVal wsheet As SpreadsheetGear.IWorksheet, ByVal column As Integer, ByVal coldef As ColumnDefiner)
        wsheet.Cells(0, column).ColumnWidth = coldef.Width
        With wsheet.Cells(0, column).EntireColumn
            If coldef.HardColumnName = "FullNameMT" OrElse coldef.HardColumnName = "FullNameWF" OrElse coldef.ListBox = 5 Then
                .WrapText = False
                .HorizontalAlignment = 1
            Else
                .WrapText = Not coldef.DoNotWordWrap
                .HorizontalAlignment = coldef.HAlign
            End If

            If ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes Then .VerticalAlignment = coldef.VAlign

            'numberformat
            If coldef.NumberFormat = "@" Then
                .NumberFormat = "general"
            Else
                .NumberFormat = clGlobalization.FormatNumberToGlobal(coldef.FieldFormat, coldef.NumberFormat)
            End If

            .Interior.Color = SpreadsheetGear.Colors.Transparent
            .Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(coldef.ForeColor)
        End With
    End Sub

    ''' <summary>
    ''' Returns the column id for the field the tree structure is bound to; any unlisted value falls
    ''' back to "Family".
    ''' </summary>
    Private Function GetColumnIDAccordingToTreeStructureBound(ByVal TreeStructureBound As QDAPI.QDVDatabase.IndexFields) As String
        Select Case TreeStructureBound
            Case QDAPI.QDVDatabase.IndexFields.Description
                Return "Description"
            Case QDAPI.QDVDatabase.IndexFields.Family
                Return "Family"
            Case QDAPI.QDVDatabase.IndexFields.Manufacturer
                Return "Manufacturer"
            Case QDAPI.QDVDatabase.IndexFields.Reference
                Return "Reference"
            Case QDAPI.QDVDatabase.IndexFields.UserDefinedField
                Return "UserDefinedField"
            Case Else
                Return "Family"
        End Select
    End Function


    ''' <summary>
    ''' Hidden columns are left out of sorting.
    ''' </summary>
    Private Sub AddSortingColumnIfVisible(ByVal col As Integer)
        If Not ExpandedWorksheet.Cells(0, col).EntireColumn.Hidden Then SortingColumns.Add(col)
    End Sub
    ''' <summary>
    ''' TotalFields receives every column, while VisibleTotalFields receives only the columns that
    ''' are not hidden.
    ''' </summary>
    Private Sub AddTotalFieldIfVisible(ByVal col As Integer, ByVal field As String)
        TotalFields.Add(col, field)
        If Not ExpandedWorksheet.Cells(0, col).EntireColumn.Hidden Then VisibleTotalFields.Add(col, field)
    End Sub
End Class
End Namespace
