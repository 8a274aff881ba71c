' Edits the time-frame settings stored on an estimate for one set of fields, and previews the
' column layout they produce in a SpreadsheetGear workbook view. The constructor stores the
' estimate and set name and locks control events. Load fills the choice lists, copies the stored
' SetOfFieldInfo into the controls and draws the preview once. The period combos, data-type and
' header-style combos, spinner, date picker and curves box redraw through DisplayPlanner, which
' rebuilds worksheet 0 from template sheets 1 to 4 and the period table from SetPlannerCols.
' LockEventsFromCombo is the shared guard that stops programmatic control changes from starting
' nested redraws. OK and Apply turn the controls back into a SetOfFieldInfo, ask for confirmation
' when existing data may be affected, and save only values that differ from the OldInfo snapshot.
Imports System.ComponentModel
Imports QDAPI
Imports QDAPI.Common
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

Public Class PlannerSettings
    ''' <summary>
    ''' Re-entrancy guard checked by the change handlers, which return at once while it is True. The
    ''' constructor sets it, Load holds it while filling controls, and DisplayPlanner sets it during
    ''' its own work so the spinner and combos it touches don't redraw again. DisplayPlanner always
    ''' clears it on exit, whatever it was on entry, so a caller that needs it held afterwards must
    ''' set it again.
    ''' </summary>
    Private LockEventsFromCombo As Boolean = False
    ''' <summary>
    ''' Prefix for the preview's title cells. Load replaces it with the stored name when the stored
    ''' info has one.
    ''' </summary>
    Private NameOfTimeFrameFields As String = "My Special Workforce"
    Private estimate As QDAPI.Estimate
    Private SetOfField As String
    ''' <summary>
    ''' Period table from the last DisplayPlanner run, with one row per period column. As this code
    ''' reads it, column 0 holds the main-period label (blank while the same main period continues)
    ''' and column 1 holds the sub-period label.
    ''' </summary>
    Private MyTable(,) As String
    ''' <summary>
    ''' Snapshot of the stored settings. The OK/Apply handler compares against it to decide whether
    ''' to warn and whether to save, and Apply reloads it after saving.
    ''' </summary>
    Private OldInfo As QDAPI.Estimate.SetOfFieldInfo
    ''' <summary>
    ''' Runs with the lock held, so the SelectedIndex and Checked assignments below fill the
    ''' controls without redrawing. The sub-period list depends on the main-period text, so
    ''' FillSubPeriod runs only after the main period has been restored.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LockEventsFromCombo = True
        ComboBoxUseWhat.Items.Clear()
        ComboBoxUseWhat.Items.Add(My.Resources.FUllName)
        ComboBoxUseWhat.Items.Add(My.Resources.ShortName)
        ComboBoxUseWhat.Items.Add(My.Resources.Numbers)
        ComboBoxUseWhat.SelectedIndex = 0
        ComboBoxDataType.Items.Clear()
        ComboBoxDataType.Items.Add(My.Resources.TimeList)
        ComboBoxDataType.Items.Add(My.Resources.CostList)
        ComboBoxDataType.Items.Add(My.Resources.CostAndTime)
        ComboBoxDataType.SelectedIndex = 0
        ComboBoxMainPeriod.Items.Clear()
        ComboBoxMainPeriod.Items.Add(My.Resources.Decade)
        ComboBoxMainPeriod.Items.Add(My.Resources.Year)
        ComboBoxMainPeriod.Items.Add(My.Resources.Quater)
        ComboBoxMainPeriod.Items.Add(My.Resources.Month)
        ComboBoxMainPeriod.Items.Add(My.Resources.Week)
        ComboBoxMainPeriod.Items.Add(My.Resources.Day)
        ComboBoxMainPeriod.SelectedIndex = 1
        ' The curve list always gets a blank entry, which Sort places first. Blank means no
        ' default curve and is the last fallback below.
        Dim Curves = estimate.EsClReadCurves.GetMnemonicsOfCurves(estimate)
        If Not Curves.Contains("") Then
            Curves.Add("")
        End If
        Curves.Sort()
        cmbDefaultCurve.Items.AddRange(Curves.ToArray)

        ' Stored values are applied only when the stored info carries a name. Otherwise the
        ' defaults chosen above stay: the first data type, full header names and Year.
        OldInfo = estimate.GetSetOfFieldInfo(SetOfField)
        If OldInfo.NameOfTimeFrameFields <> "" Then
            NameOfTimeFrameFields = OldInfo.NameOfTimeFrameFields
            Label7.Text = NameOfTimeFrameFields

            DateTimePicker1.Value = OldInfo.StartDate

            ' Stored data types map to list entries as Cost to TimeList, Money to CostList and
            ' Time to CostAndTime. The OK/Apply handler uses the same pairing in reverse, so the
            ' two must be changed together.
            Select Case OldInfo.DataType
                Case QDAPI.Common.EDataType.Cost
                    ComboBoxDataType.SelectedItem = My.Resources.TimeList
                Case QDAPI.Common.EDataType.Money
                    ComboBoxDataType.SelectedItem = My.Resources.CostList
                Case QDAPI.Common.EDataType.Time
                    ComboBoxDataType.SelectedItem = My.Resources.CostAndTime
            End Select
            ' The default-curve combo is enabled only while curves are on.
            ' CheckBoxEnableCurves_CheckedChanged returns early under the lock, so the state is
            ' set here directly.
            CheckBoxEnableCurves.Checked = OldInfo.Curves
            cmbDefaultCurve.Enabled = OldInfo.Curves
            chkPartOfCost.Checked = OldInfo.IsPartOfCost
            ' chkFollowPlanner's handler ignores the lock, so it runs here. It may replace the
            ' restored start date with the planner's minimum date, and it disables the picker
            ' while the box is checked.
            chkFollowPlanner.Checked = OldInfo.StartDateFollowsPlanner
            ' chkFollowPlannerAll's handler also runs here and forces curves on and disabled when
            ' the box is checked.
            chkFollowPlannerAll.Checked = OldInfo.TimeFrameFollowsPlanner
            Select Case OldInfo.UseWhat
                Case QDAPI.Common.EShowInHeader.Full
                    ComboBoxUseWhat.SelectedItem = My.Resources.FUllName
                Case QDAPI.Common.EShowInHeader.Short
                    ComboBoxUseWhat.SelectedItem = My.Resources.ShortName
                Case QDAPI.Common.EShowInHeader.Numbers
                    ComboBoxUseWhat.SelectedItem = My.Resources.Numbers
            End Select
            Select Case OldInfo.MainPeriod
                Case QDAPI.EPeriod.Decade
                    ComboBoxMainPeriod.SelectedItem = My.Resources.Decade
                Case QDAPI.EPeriod.Year
                    ComboBoxMainPeriod.SelectedItem = My.Resources.Year
                Case QDAPI.EPeriod.Quater
                    ComboBoxMainPeriod.SelectedItem = My.Resources.Quater
                Case QDAPI.EPeriod.Month
                    ComboBoxMainPeriod.SelectedItem = My.Resources.Month
                Case QDAPI.EPeriod.Week
                    ComboBoxMainPeriod.SelectedItem = My.Resources.Week
                Case QDAPI.EPeriod.Day
                    ComboBoxMainPeriod.SelectedItem = My.Resources.Day
            End Select
            ' The sub-period list is rebuilt for the restored main period before the stored
            ' sub-period is selected. Without this, the list would still hold the entries of
            ' whatever main period was selected before.
            FillSubPeriod()
            Select Case OldInfo.SubPeriod
                Case QDAPI.EPeriod.Year
                    ComboBoxSubPeriod.SelectedItem = My.Resources.Year
                Case QDAPI.EPeriod.Quater
                    ComboBoxSubPeriod.SelectedItem = My.Resources.Quater
                Case QDAPI.EPeriod.Month
                    ComboBoxSubPeriod.SelectedItem = My.Resources.Month
                Case QDAPI.EPeriod.Week
                    ComboBoxSubPeriod.SelectedItem = My.Resources.Week
                Case QDAPI.EPeriod.Day
                    ComboBoxSubPeriod.SelectedItem = My.Resources.Day
                Case QDAPI.EPeriod.None
                    ComboBoxSubPeriod.SelectedItem = My.Resources.None
            End Select
            ' NumericUpDown.Value throws if the stored count lies outside the spinner's
            ' Minimum–Maximum range.
            NumericUpDown1.Value = OldInfo.Periods
            ' Default-curve fallback: a stored curve that is still in the list is kept. A
            ' non-empty curve that is no longer present falls back to "\LINEAR" if that exists,
            ' and otherwise to the blank entry.
            If cmbDefaultCurve.Items.Contains(OldInfo.DefaultCurve) Then
                cmbDefaultCurve.SelectedItem = OldInfo.DefaultCurve
            ElseIf OldInfo.DefaultCurve <> "" AndAlso cmbDefaultCurve.Items.Contains("\LINEAR") Then
                cmbDefaultCurve.SelectedItem = "\LINEAR"
            Else
                cmbDefaultCurve.SelectedItem = ""
            End If

        End If
        ' With the Gantt feature off, both follow-planner options are cleared and disabled,
        ' overriding any stored value.
        If estimate.GanttFeature = QDAPI.Estimate.EGantt.Off Then
            chkFollowPlanner.Enabled = False
            chkFollowPlanner.Checked = False
            chkFollowPlannerAll.Enabled = False
            chkFollowPlannerAll.Checked = False
        End If
        ' DisplayPlanner clears the lock itself, so the next line only repeats that. Timer1 then
        ' moves focus to the workbook view once, after Load has returned.
        DisplayPlanner()
        LockEventsFromCombo = False
        Timer1.Enabled = True

    End Sub
    ''' <summary>
    ''' Rebuilds the sub-period list allowed for the current main period and keeps the previous
    ''' sub-period when it is still offered, otherwise selecting the first entry. Example: Year with
    ''' Month, switched to Quarter, gives the list Month and None, and Month stays selected.
    ''' Switched to Day, the list is just None, the old value is not found, and index 0 (None) is
    ''' chosen.
    ''' </summary>
    Private Sub FillSubPeriod()
        Dim CurrentValue As String = ComboBoxSubPeriod.Text
        ComboBoxSubPeriod.Items.Clear()

        Select Case ComboBoxMainPeriod.Text
            Case My.Resources.Decade
                ComboBoxSubPeriod.Items.Add(My.Resources.Year)
                ComboBoxSubPeriod.Items.Add(My.Resources.None)
            Case My.Resources.Year
                ComboBoxSubPeriod.Items.Add(My.Resources.Quater)
                ComboBoxSubPeriod.Items.Add(My.Resources.Month)
                ComboBoxSubPeriod.Items.Add(My.Resources.None)
            Case My.Resources.Quater
                ComboBoxSubPeriod.Items.Add(My.Resources.Month)
                ComboBoxSubPeriod.Items.Add(My.Resources.None)
            Case My.Resources.Month
                ComboBoxSubPeriod.Items.Add(My.Resources.Day)
                ComboBoxSubPeriod.Items.Add(My.Resources.None)
            Case My.Resources.Week
                ComboBoxSubPeriod.Items.Add(My.Resources.Day)
                ComboBoxSubPeriod.Items.Add(My.Resources.None)
            Case My.Resources.Day
                ComboBoxSubPeriod.Items.Add(My.Resources.None)
        End Select
        Dim itemFound = False
        For idx = 0 To ComboBoxSubPeriod.Items.Count - 1
            If ComboBoxSubPeriod.Items(idx) = CurrentValue Then
                ComboBoxSubPeriod.SelectedIndex = idx
                itemFound = True
                Exit For
            End If
        Next
        If itemFound <> True Then
            ComboBoxSubPeriod.SelectedIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' Holds the lock while the sub-period list is rebuilt and a default picked, so
    ''' ComboBoxSubPeriod's handler doesn't redraw in between. The preview is then drawn once at the
    ''' end.
    ''' </summary>
    Private Sub ComboBoxMainPeriod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxMainPeriod.SelectedIndexChanged
        If LockEventsFromCombo Then Exit Sub
        LockEventsFromCombo = True
        FillSubPeriod()

        ' A new main period always resets the sub-period to its default: Decade→Year,
        ' Year→Quarter, Quarter→Month, Month and Week→Day, Day→None. This overrides the value
        ' FillSubPeriod kept.
        Select Case ComboBoxMainPeriod.Text
            Case My.Resources.Decade
                SetSelectedIndexInCombo(ComboBoxSubPeriod, My.Resources.Year)
            Case My.Resources.Year
                SetSelectedIndexInCombo(ComboBoxSubPeriod, My.Resources.Quater)
            Case My.Resources.Quater
                SetSelectedIndexInCombo(ComboBoxSubPeriod, My.Resources.Month)
            Case My.Resources.Month
                SetSelectedIndexInCombo(ComboBoxSubPeriod, My.Resources.Day)
            Case My.Resources.Week
                SetSelectedIndexInCombo(ComboBoxSubPeriod, My.Resources.Day)
            Case My.Resources.Day
                SetSelectedIndexInCombo(ComboBoxSubPeriod, My.Resources.None)
        End Select
        ' Cleared before DisplayPlanner, which sets and clears the flag itself.
        LockEventsFromCombo = False
        DisplayPlanner()
    End Sub
    ''' <summary>
    ''' Selects the first item whose ToString equals the text. If no item matches, the selection is
    ''' left as it was.
    ''' </summary>
    Private Sub SetSelectedIndexInCombo(TheComboBox As ComboBox, TheText As String)
        For I = 0 To TheComboBox.Items.Count - 1
            If TheComboBox.Items(I).ToString = TheText Then
                TheComboBox.SelectedIndex = I
                Exit For
            End If
        Next
    End Sub
    Private Sub ComboBoxSubPeriod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxSubPeriod.SelectedIndexChanged
        If LockEventsFromCombo Then Exit Sub
        DisplayPlanner()
    End Sub
    ''' <summary>
    ''' Rebuilds the whole preview on worksheet 0 from the current control values. It maps the
    ''' period texts to SetPlannerCols periods and resets the heading rows from template sheet 1. It
    ''' then asks SetPlannerCols for the period table and lays out the summary columns followed by
    ''' two or four blocks of period columns, each block one column per table row. Finally it fills
    ''' the start-period and duration lists from the same table. Rows 0 and 1 hold the headings, and
    ''' only rows 0 to 2 stay visible.
    ''' </summary>
    Private Sub DisplayPlanner()
        Cursor = Cursors.WaitCursor
        LockEventsFromCombo = True
        Dim MainPeriod As SetPlannerCols.Period
        ' Stays 0 when the sub-period text matches none of the cases for the chosen main period.
        Dim SubPeriod As SetPlannerCols.Period = 0
        Select Case ComboBoxMainPeriod.Text
            Case My.Resources.Decade
                MainPeriod = SetPlannerCols.Period.Decade
                If ComboBoxSubPeriod.Text = My.Resources.Year Then
                    SubPeriod = SetPlannerCols.Period.Year
                End If
            Case My.Resources.Year
                MainPeriod = SetPlannerCols.Period.Year
                Select Case ComboBoxSubPeriod.Text
                    Case My.Resources.Quater
                        SubPeriod = SetPlannerCols.Period.Quater
                    Case My.Resources.Month
                        SubPeriod = SetPlannerCols.Period.Month
                End Select
            Case My.Resources.Quater
                MainPeriod = SetPlannerCols.Period.Quater
                If ComboBoxSubPeriod.Text = My.Resources.Month Then
                    SubPeriod = SetPlannerCols.Period.Month
                End If
            Case My.Resources.Month
                MainPeriod = SetPlannerCols.Period.Month
                If ComboBoxSubPeriod.Text = My.Resources.Day Then
                    SubPeriod = SetPlannerCols.Period.Day
                End If
            Case My.Resources.Week
                MainPeriod = SetPlannerCols.Period.Week
                If ComboBoxSubPeriod.Text = My.Resources.Day Then
                    SubPeriod = SetPlannerCols.Period.Day
                End If
            Case My.Resources.Day
                MainPeriod = SetPlannerCols.Period.Day
                If ComboBoxSubPeriod.Text = My.Resources.None Then
                    SubPeriod = SetPlannerCols.Period.None
                End If
        End Select
        WorkbookView1.BackgroundCalculation = False
        ' The sheet is unprotected for the rebuild and protected again near the end of this
        ' method.
        WorkbookView1.ActiveWorkbook.Worksheets(0).Unprotect("")
        WorkbookView1.ActiveWorkbook.Worksheets(0).Select()

        ' Merges in heading rows 0–1 are undone across the full width before template sheet 1's
        ' rows 0–3 are copied over them. The heading rows are then unhidden, cleared, set to text
        ' format ("@") and locked.
        WorkbookView1.ActiveWorksheet.Range(0, 0, 1, 16383).UnMerge()

        WorkbookView1.ActiveWorkbook.Worksheets(1).Range(0, 0, 3, 16383).Copy(WorkbookView1.ActiveWorkbook.Worksheets(0).Range(0, 0, 3, 16383))
        WorkbookView1.ActiveWorksheet.Range(0, 0, 1, 16383).Locked = False
        WorkbookView1.ActiveWorksheet.Range(0, 0, 1, 16383).EntireColumn.Hidden = False
        WorkbookView1.ActiveWorksheet.Range(0, 0, 1, 16383).UnMerge()
        WorkbookView1.ActiveWorksheet.Range(0, 0, 1, 16383).ClearContents()
        WorkbookView1.ActiveWorksheet.Range(0, 0, 1, 16383).NumberFormat = "@"
        WorkbookView1.ActiveWorksheet.Range(0, 0, 1, 16383).Locked = True
        ' SetPlannerCols may return a different period count and fills LastPeriodIndex. If the
        ' count changes, the spinner is updated, and its ValueChanged returns at once because the
        ' lock is held.
        Dim NumberOfPeriods As Integer = NumericUpDown1.Value
        Dim BeginPeriods As Integer = NumberOfPeriods
        Dim LastPeriodIndex As Integer = 0
        Dim UseWhat As SetPlannerCols.WordShape = 1
        ' Header style follows the list position: 0 gives full names, 1 short names, and any other
        ' index gives numbers.
        Select Case ComboBoxUseWhat.SelectedIndex
            Case 0
                UseWhat = SetPlannerCols.WordShape.Full
            Case 1
                UseWhat = SetPlannerCols.WordShape.Short
            Case Else
                UseWhat = SetPlannerCols.WordShape.Number
        End Select
        MyTable = SetPlannerCols.GetTextValuesForRow(UseWhat, DateTimePicker1.Value, MainPeriod, SubPeriod, NumberOfPeriods, LastPeriodIndex)
        If NumberOfPeriods <> BeginPeriods Then
            NumericUpDown1.Value = NumberOfPeriods
        End If
        ' With no table, all layout steps are skipped and the sheet is only re-protected with rows
        ' below 3 hidden.
        If IsNothing(MyTable) Then
        Else
            Dim PeriodIndex As Integer = 0
            PeriodIndex = 0

            ' Indexes 0 and 2 are the time lists. Index 2 (CostAndTime) also sets IsCostOnly,
            ' which adds one summary column.
            Dim IsTimeOrCost As Boolean = False
            Dim FirstDataColumn As Integer = 0
            Dim IsCostOnly = False
            Select Case ComboBoxDataType.SelectedIndex
                Case 0
                    IsTimeOrCost = True
                Case 1
                    IsTimeOrCost = False
                Case 2
                    IsTimeOrCost = True
                    IsCostOnly = True
            End Select
            ' PeriodIndex is 0, so the products add nothing. The first data column sits right
            ' after the summary columns: with curves it is 5 for the cost list and 6 for time
            ' lists, and without curves 1 or 2. CostAndTime adds 1 to either. Example: curves on
            ' with CostAndTime gives 6 + 1 = 7, matching summary headings in columns 0 to 6 below.
            If CheckBoxEnableCurves.Checked Then
                If IsTimeOrCost = False Then
                    FirstDataColumn = 5 + PeriodIndex * NumericUpDown1.Value
                Else
                    FirstDataColumn = 6 + PeriodIndex * NumericUpDown1.Value
                End If
            Else
                If IsTimeOrCost = False Then
                    FirstDataColumn = 1 + PeriodIndex * NumericUpDown1.Value
                Else
                    FirstDataColumn = 2 + PeriodIndex * NumericUpDown1.Value
                End If
            End If
            If IsCostOnly = True Then
                FirstDataColumn += 1
            End If

            ' Each block is UBound(MyTable)+1 columns wide. Template sheet 2 formats from the
            ' second block onward; for time lists, sheets 3 and 4 are copied from the third and
            ' fourth blocks, each copy overwriting the tail of the one before. Example: 12 periods
            ' from column 7 put the blocks at columns 7, 19, 31 and 43.
            WorkbookView1.ActiveWorkbook.Worksheets(2).Range(0, FirstDataColumn + (UBound(MyTable) + 1), 3, 16383).Copy(WorkbookView1.ActiveWorkbook.Worksheets(0).Range(0, FirstDataColumn + (UBound(MyTable) + 1), 3, 16383))
            WorkbookView1.ActiveWorksheet.Range(0, FirstDataColumn + (UBound(MyTable) + 1), 1, 16383).Locked = False
            WorkbookView1.ActiveWorksheet.Range(0, FirstDataColumn + (UBound(MyTable) + 1), 1, 16383).EntireColumn.Hidden = False
            WorkbookView1.ActiveWorksheet.Range(0, FirstDataColumn + (UBound(MyTable) + 1), 1, 16383).NumberFormat = "@"
            WorkbookView1.ActiveWorksheet.Range(0, FirstDataColumn + (UBound(MyTable) + 1), 1, 16383).Locked = True
            If IsTimeOrCost = True Then
                WorkbookView1.ActiveWorkbook.Worksheets(3).Range(0, FirstDataColumn + (UBound(MyTable) + 1) * 2, 3, 16383).Copy(WorkbookView1.ActiveWorkbook.Worksheets(0).Range(0, FirstDataColumn + (UBound(MyTable) + 1) * 2, 3, 16383))
                WorkbookView1.ActiveWorksheet.Range(0, FirstDataColumn + (UBound(MyTable) + 1) * 2, 1, 16383).Locked = False
                WorkbookView1.ActiveWorksheet.Range(0, FirstDataColumn + (UBound(MyTable) + 1) * 2, 1, 16383).EntireColumn.Hidden = False
                WorkbookView1.ActiveWorksheet.Range(0, FirstDataColumn + (UBound(MyTable) + 1) * 2, 1, 16383).NumberFormat = "@"
                WorkbookView1.ActiveWorksheet.Range(0, FirstDataColumn + (UBound(MyTable) + 1) * 2, 1, 16383).Locked = True

                WorkbookView1.ActiveWorkbook.Worksheets(4).Range(0, FirstDataColumn + (UBound(MyTable) + 1) * 3, 3, 16383).Copy(WorkbookView1.ActiveWorkbook.Worksheets(0).Range(0, FirstDataColumn + (UBound(MyTable) + 1) * 3, 3, 16383))
                WorkbookView1.ActiveWorksheet.Range(0, FirstDataColumn + (UBound(MyTable) + 1) * 3, 1, 16383).Locked = False
                WorkbookView1.ActiveWorksheet.Range(0, FirstDataColumn + (UBound(MyTable) + 1) * 3, 1, 16383).EntireColumn.Hidden = False
                WorkbookView1.ActiveWorksheet.Range(0, FirstDataColumn + (UBound(MyTable) + 1) * 3, 1, 16383).NumberFormat = "@"
                WorkbookView1.ActiveWorksheet.Range(0, FirstDataColumn + (UBound(MyTable) + 1) * 3, 1, 16383).Locked = True
            End If
            If IsTimeOrCost = True Then
                ' Time lists get four blocks (per unit, total time, rate, total cost) and the cost
                ' list gets two. The header texts switch to the combined wording for CostAndTime.
                ' All columns after the last block are hidden, e.g. from column 55 in the example
                ' above.
                PlaceDataInWorksheet(FirstDataColumn, MyTable, NameOfTimeFrameFields + vbCrLf + If(IsCostOnly = False, My.Resources.TimePerUnit, My.Resources.TimeOrCostPerUnit))
                PlaceDataInWorksheet(FirstDataColumn + (UBound(MyTable) + 1), MyTable, NameOfTimeFrameFields + vbCrLf + My.Resources.TotalTime)
                PlaceDataInWorksheet(FirstDataColumn + (UBound(MyTable) + 1) * 2, MyTable, NameOfTimeFrameFields + vbCrLf + If(IsCostOnly = False, My.Resources.TimeRate, My.Resources.RateOrFactor))
                PlaceDataInWorksheet(FirstDataColumn + (UBound(MyTable) + 1) * 3, MyTable, NameOfTimeFrameFields + vbCrLf + My.Resources.TotalCost)
                WorkbookView1.ActiveWorkbook.Worksheets(0).Range(0, FirstDataColumn + (UBound(MyTable) + 1) * 4, 1, 16383).EntireColumn.Hidden = True
            Else
                PlaceDataInWorksheet(FirstDataColumn, MyTable, NameOfTimeFrameFields + vbCrLf + My.Resources.CostPerUnit)
                PlaceDataInWorksheet(FirstDataColumn + (UBound(MyTable) + 1), MyTable, NameOfTimeFrameFields + vbCrLf + My.Resources.TotalCost)
                WorkbookView1.ActiveWorkbook.Worksheets(0).Range(0, FirstDataColumn + (UBound(MyTable) + 1) * 2, 1, 16383).EntireColumn.Hidden = True
            End If

            ' Shows the allowed period range. Its lower bound matches the minimum of 2 enforced
            ' when saving.
            LabelPeriodsRange.Text = "(2 - " & LastPeriodIndex.ToString & ")"
            ' True exactly when curves are on (first data column 5 to 7 against 1 to 3). It
            ' selects the wide summary with instruction, curve, start period and duration columns.
            ' Row 0's title cell is merged across all summary columns in each layout.
            If FirstDataColumn > 3 + (PeriodIndex * NumericUpDown1.Value) Then
                If IsTimeOrCost = True Then
                    WorkbookView1.ActiveWorksheet.Range(1, 4).Value = My.Resources.TotalTime
                    WorkbookView1.ActiveWorksheet.Range(1, 5).Value = My.Resources.TotalCost
                Else
                    WorkbookView1.ActiveWorksheet.Range(1, 4).Value = My.Resources.TotalCost
                End If
                WorkbookView1.ActiveWorksheet.Range(0, 0).Value = NameOfTimeFrameFields + vbCrLf + My.Resources.Summary
                WorkbookView1.ActiveWorksheet.Range(1, 0).Value = My.Resources.Instruction
                WorkbookView1.ActiveWorksheet.Range(1, 1).Value = My.Resources.Curve
                WorkbookView1.ActiveWorksheet.Range(1, 2).Value = My.Resources.StartPeriod
                WorkbookView1.ActiveWorksheet.Range(1, 3).Value = My.Resources.Duration
                If IsTimeOrCost = True Then
                    If IsCostOnly = True Then
                        WorkbookView1.ActiveWorksheet.Range(1, 6).Value = My.Resources.IsCostOnly
                        WorkbookView1.ActiveWorksheet.Range(0, 0, 0, 6).Merge()
                    Else
                        WorkbookView1.ActiveWorksheet.Range(0, 0, 0, 5).Merge()
                    End If
                Else
                    WorkbookView1.ActiveWorksheet.Range(0, 0, 0, 4).Merge()
                End If
            Else
                If IsTimeOrCost = True Then
                    WorkbookView1.ActiveWorksheet.Range(1, 0).Value = My.Resources.TotalTime
                    WorkbookView1.ActiveWorksheet.Range(1, 1).Value = My.Resources.TotalCost
                    WorkbookView1.ActiveWorksheet.Range(0, 0).Value = NameOfTimeFrameFields + vbCrLf + My.Resources.Summary
                    If IsCostOnly = True Then
                        WorkbookView1.ActiveWorksheet.Range(1, 2).Value = My.Resources.IsCostOnly
                        WorkbookView1.ActiveWorksheet.Range(0, 0, 0, 2).Merge()
                    Else
                        WorkbookView1.ActiveWorksheet.Range(0, 0, 0, 1).Merge()
                    End If
                Else
                    WorkbookView1.ActiveWorksheet.Range(1, 0).Value = My.Resources.TotalCost
                    WorkbookView1.ActiveWorksheet.Range(0, 0).Value = NameOfTimeFrameFields
                End If
            End If
            ' Sizes the summary columns only. The block columns are sized inside
            ' PlaceDataInWorksheet.
            WorkbookView1.ActiveWorkbook.Worksheets(0).Range(0, 0, 1, FirstDataColumn - 1).EntireColumn.AutoFit()

            ' Scans row 1 from column 0 for the first blank heading, and columnIndex becomes the
            ' last filled column before it. That is -1 when column 0 is blank, and columnIndex
            ' stays 0 if no blank cell is found through column 16383.
            Dim columnIndex As Integer
            columnIndex = 0
            Dim ColumnNumber As Integer = 0
            Do
                If WorkbookView1.ActiveWorkbook.Worksheets(0).Range(1, ColumnNumber).Value = "" Then
                    columnIndex = ColumnNumber - 1
                    Exit Do
                End If
                ColumnNumber = ColumnNumber + 1
            Loop While ColumnNumber <= 16383

            Label8.Text = My.Resources.Columns & " " & columnIndex.ToString

            ComboStartPeriod.Items.Clear()
            ComboDuration.Items.Clear()

            ' Unit words for the duration list follow the sub-period. SubPeriod None uses the
            ' generic period words.
            Dim PeriodStringSingular As String = ""
            Dim PeriodStringPlural As String = ""
            Select Case SubPeriod
                Case SetPlannerCols.Period.Decade
                    PeriodStringSingular = My.Resources.Decade
                    PeriodStringPlural = My.Resources.PeriodDecades
                Case SetPlannerCols.Period.Year
                    PeriodStringSingular = My.Resources.Year
                    PeriodStringPlural = My.Resources.PeriodYears
                Case SetPlannerCols.Period.Quater
                    PeriodStringSingular = My.Resources.Quater
                    PeriodStringPlural = My.Resources.PeriodQuaters
                Case SetPlannerCols.Period.Month
                    PeriodStringSingular = My.Resources.Month
                    PeriodStringPlural = My.Resources.PeriodMonths
                Case SetPlannerCols.Period.Week
                    PeriodStringSingular = My.Resources.Week
                    PeriodStringPlural = My.Resources.PeriodWeeks
                Case SetPlannerCols.Period.Day
                    PeriodStringSingular = My.Resources.Day
                    PeriodStringPlural = My.Resources.PeriodDays
                Case SetPlannerCols.Period.None
                    PeriodStringSingular = My.Resources.Period
                    PeriodStringPlural = My.Resources.Periods
            End Select
            ' A blank main label means the same main period continues, so the last seen label is
            ' carried forward. Example: rows (A, a) and ("", b) produce "A - a" and "A - b". With
            ' no main label yet, the item is just the sub label.
            Dim LastMainPeriodStr = ""
            For I = 0 To UBound(MyTable)
                If Not MyTable(I, 0) = "" Then
                    LastMainPeriodStr = MyTable(I, 0)
                End If
                ComboStartPeriod.Items.Add(LastMainPeriodStr & If(LastMainPeriodStr = "", "", " - ") & MyTable(I, 1))
                ComboDuration.Items.Add(I + 1.ToString & " " & If(I = 0, PeriodStringSingular, PeriodStringPlural))
            Next
            ComboStartPeriod.SelectedIndex = 0
            ComboDuration.SelectedIndex = 0
        End If


        WorkbookView1.ActiveWorkbook.Worksheets(0).Unprotect("")
        ' Every row from 3 to the last worksheet row (1048575) is hidden, leaving only the heading
        ' rows and row 2 visible. The sheet is then re-protected with A1 active.
        WorkbookView1.ActiveWorkbook.Worksheets(0).Range(3, 0, 1048575, 0).EntireRow.Hidden = True

        WorkbookView1.ActiveWorkbook.Worksheets(0).Cells("A1").Activate()
        WorkbookView1.ActiveWorkbook.Worksheets(0).Protect("")
        Try
            ' Any exception from Focus is ignored.
            WorkbookView1.Focus()
        Catch
        End Try

        ' Always cleared here, even when the caller held the lock on entry.
        LockEventsFromCombo = False
        Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Writes one block: each table row gets a column from FirstColumn, with its sub label in row
    ''' 1. Each non-blank main label starts a title in row 0, and the previous group is merged once
    ''' it spans two or more columns. Example: FirstColumn 7 with main labels on rows 0 and 3 of six
    ''' rows gives titles at 7 and 10 and merges 7–9 in the loop. After the loop, 10–12 is merged.
    ''' </summary>
    Private Sub PlaceDataInWorksheet(FirstColumn As Integer, MyTable(,) As String, TitleString As String)
        Dim PreviousMainPeriod As Integer = FirstColumn
        For I = 0 To UBound(MyTable)
            If Not MyTable(I, 0) = "" Then
                WorkbookView1.ActiveWorkbook.Worksheets(0).Cells(0, I + FirstColumn).Value = TitleString + " " + MyTable(I, 0)
                If I + FirstColumn - 1 > PreviousMainPeriod Then
                    WorkbookView1.ActiveWorkbook.Worksheets(0).Range(0, PreviousMainPeriod, 0, I + FirstColumn - 1).Merge()
                End If
                PreviousMainPeriod = I + FirstColumn
            End If

            WorkbookView1.ActiveWorkbook.Worksheets(0).Cells(1, I + FirstColumn).Value = MyTable(I, 1)
        Next
        ' The last group is merged only if it spans more than one column. If its title cell is
        ' still empty (the table began with a blank main label and none followed), the bare title
        ' is written first.
        If UBound(MyTable) > PreviousMainPeriod - FirstColumn Then
            If WorkbookView1.ActiveWorkbook.Worksheets(0).Cells(0, PreviousMainPeriod).Text = "" Then
                WorkbookView1.ActiveWorkbook.Worksheets(0).Cells(0, PreviousMainPeriod).Value = TitleString
            End If

            WorkbookView1.ActiveWorkbook.Worksheets(0).Range(0, PreviousMainPeriod, 0, UBound(MyTable) + FirstColumn).Merge()
        End If
        ' Auto-fits this block's columns to the headings just written.
        WorkbookView1.ActiveWorkbook.Worksheets(0).Range(0, FirstColumn, 1, UBound(MyTable) + FirstColumn).EntireColumn.AutoFit()
    End Sub
    Private Sub ComboBoxDataType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxDataType.SelectedIndexChanged
        If LockEventsFromCombo Then Exit Sub
        ' Details stays disabled after a data-type change until Apply saves the settings and
        ' re-enables it.
        btnDetails.Enabled = False
        DisplayPlanner()
    End Sub
    Private Sub ComboBoxUseWhat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxUseWhat.SelectedIndexChanged
        If LockEventsFromCombo Then Exit Sub
        DisplayPlanner()
    End Sub
    Private Sub NumericUpDown1_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown1.ValueChanged
        If LockEventsFromCombo Then Exit Sub
        DisplayPlanner()
    End Sub
    ''' <summary>
    ''' Only the calendar drop-down closing triggers a redraw. Value changes made in code, such as
    ''' by chkFollowPlanner, don't.
    ''' </summary>
    Private Sub DateTimePicker1_CloseUp(sender As Object, e As EventArgs) Handles DateTimePicker1.CloseUp
        If LockEventsFromCombo Then Exit Sub
        DisplayPlanner()
    End Sub
    ''' <summary>
    ''' The estimate and set name are stored, and the lock set, before InitializeComponent. Any
    ''' change events raised while the designer code sets up the controls therefore return at once.
    ''' </summary>
    Public Sub New(estimate As QDAPI.Estimate, SetOfField As String)

        Me.estimate = estimate
        Me.SetOfField = SetOfField
        LockEventsFromCombo = True

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' One-shot: disabled on the first tick, so focus moves to the workbook view once after Load.
    ''' Any exception from Focus is ignored.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        Try
            WorkbookView1.Focus()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Disposes the form without saving anything.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Turning curves off also resets the default curve to blank. Details is disabled until Apply
    ''' saves.
    ''' </summary>
    Private Sub CheckBoxEnableCurves_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxEnableCurves.CheckedChanged
        If LockEventsFromCombo Then Exit Sub
        btnDetails.Enabled = False
        If CheckBoxEnableCurves.Checked Then
            cmbDefaultCurve.Enabled = True
        Else
            cmbDefaultCurve.Enabled = False
            cmbDefaultCurve.SelectedItem = ""
        End If
        DisplayPlanner()
    End Sub

    ''' <summary>
    ''' Opens the field manager modally with the current follow-planner-all state, and disposes it
    ''' once it closes.
    ''' </summary>
    Private Sub btnDetails_Click(sender As Object, e As EventArgs) Handles btnDetails.Click
        Dim fld As New frmFieldManager(estimate.MyAPI, estimate, SetOfField, chkFollowPlannerAll.Checked, False)
        fld.ShowDialog()
        fld.Dispose()
    End Sub

    ''' <summary>
    ''' Shared by OK and Apply. The controls are mapped back to a SetOfFieldInfo, keeping the stored
    ''' name, before the checks below decide whether to continue.
    ''' </summary>
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click, btnApply.Click
        Dim NewInfo As New QDAPI.Estimate.SetOfFieldInfo
        NewInfo.NameOfTimeFrameFields = OldInfo.NameOfTimeFrameFields
        NewInfo.StartDate = DateTimePicker1.Value
        Select Case ComboBoxDataType.SelectedItem
            Case My.Resources.TimeList
                NewInfo.DataType = QDAPI.Common.EDataType.Cost
            Case My.Resources.CostList
                NewInfo.DataType = QDAPI.Common.EDataType.Money
            Case My.Resources.CostAndTime
                NewInfo.DataType = QDAPI.Common.EDataType.Time
        End Select

        NewInfo.Curves = CheckBoxEnableCurves.Checked
        NewInfo.IsPartOfCost = chkPartOfCost.Checked
        NewInfo.StartDateFollowsPlanner = chkFollowPlanner.Checked
        NewInfo.TimeFrameFollowsPlanner = chkFollowPlannerAll.Checked
        NewInfo.DefaultCurve = cmbDefaultCurve.SelectedItem
        Select Case ComboBoxUseWhat.SelectedItem
            Case My.Resources.FUllName
                NewInfo.UseWhat = QDAPI.Common.EShowInHeader.Full
            Case My.Resources.ShortName
                NewInfo.UseWhat = QDAPI.Common.EShowInHeader.Short
            Case My.Resources.Numbers
                NewInfo.UseWhat = QDAPI.Common.EShowInHeader.Numbers
        End Select
        Select Case ComboBoxMainPeriod.SelectedItem
            Case My.Resources.Decade
                NewInfo.MainPeriod = QDAPI.EPeriod.Decade
            Case My.Resources.Year
                NewInfo.MainPeriod = QDAPI.EPeriod.Year
            Case My.Resources.Quater
                NewInfo.MainPeriod = QDAPI.EPeriod.Quater
            Case My.Resources.Month
                NewInfo.MainPeriod = QDAPI.EPeriod.Month
            Case My.Resources.Week
                NewInfo.MainPeriod = QDAPI.EPeriod.Week
            Case My.Resources.Day
                NewInfo.MainPeriod = QDAPI.EPeriod.Day
        End Select
        Select Case ComboBoxSubPeriod.SelectedItem
            Case My.Resources.Year
                NewInfo.SubPeriod = QDAPI.EPeriod.Year
            Case My.Resources.Quater
                NewInfo.SubPeriod = QDAPI.EPeriod.Quater
            Case My.Resources.Month
                NewInfo.SubPeriod = QDAPI.EPeriod.Month
            Case My.Resources.Week
                NewInfo.SubPeriod = QDAPI.EPeriod.Week
            Case My.Resources.Day
                NewInfo.SubPeriod = QDAPI.EPeriod.Day
            Case My.Resources.None
                NewInfo.SubPeriod = QDAPI.EPeriod.None
        End Select
        NewInfo.Periods = NumericUpDown1.Value

        ' At least 2 periods are saved. A Money list with no sub-period needs at least 3, e.g. a
        ' spinner value of 1 is saved as 2 and then raised to 3.
        If NewInfo.Periods < 2 Then NewInfo.Periods = 2
        If NewInfo.Periods = 2 And NewInfo.DataType = QDAPI.Common.EDataType.Money And NewInfo.SubPeriod = QDAPI.EPeriod.None Then
            NewInfo.Periods = 3
        End If
        ' Switching to or from Money counts existing workforce lines, material lines and
        ' progress-statement rows for this set. Answering No leaves everything unsaved.
        If NewInfo.DataType <> OldInfo.DataType AndAlso (NewInfo.DataType = QDAPI.Common.EDataType.Money Or OldInfo.DataType = QDAPI.Common.EDataType.Money) Then
            Dim SqliteCommand As New System.Data.SQLite.SQLiteCommand("Select count(*) from Workforce Where SetOfFields = @SetOfField", estimate.EstimateConnection)
            SqliteCommand.Parameters.AddWithValue("@SetOfField", SetOfField)
            Dim NrOfCostLines As Integer = CInt(SqliteCommand.ExecuteScalar)
            SqliteCommand.CommandText = "Select count(*) from Material Where SetOfFields = @SetOfField"
            Dim NrOfMaterial As Integer = CInt(SqliteCommand.ExecuteScalar)
            ' The command is reused: @SetOfField stays bound and @ProgressStatement is added for
            ' the join query.
            SqliteCommand.CommandText = "Select count(*) from Minutes m Inner Join DataMinutesPL d On m.RowID = d.IDInMinutes Where ProgressStatementItBelongs = @ProgressStatement AND SetOfFields = @SetOfField"
            SqliteCommand.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
            Dim NrProgressStatement As Integer = CInt(SqliteCommand.ExecuteScalar)

            ' More than one cost line, more than one material line, or any progress-statement row
            ' triggers the question.
            If NrOfCostLines > 1 Or NrOfMaterial > 1 Or NrProgressStatement > 0 Then
                If MsgBox(My.Resources.SwitchingDataType, MsgBoxStyle.YesNo + MsgBoxStyle.Question, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If
        ElseIf NewInfo.Periods < OldInfo.Periods _
                    OrElse NewInfo.MainPeriod <> OldInfo.MainPeriod OrElse NewInfo.SubPeriod <> OldInfo.SubPeriod Then
            ' Reached when the period count shrinks or a period type changes. Both tables are
            ' built with no header text to compare row counts. If the new table has fewer rows,
            ' any detail rows stored at a Position beyond its last index trigger a confirmation,
            ' and No aborts.
            Dim MyTable(,) As String = QDAPI.SetPlannerCols.GetTextValuesForRow(OldInfo, QDAPI.Common.EShowInHeader.None)
            Dim NewTable(,) As String = QDAPI.SetPlannerCols.GetTextValuesForRow(NewInfo, QDAPI.Common.EShowInHeader.None)
            If NewTable.GetUpperBound(0) < MyTable.GetUpperBound(0) Then
                Dim NrOfValues As Integer
                Dim SqliteCommand As New System.Data.SQLite.SQLiteCommand("Select count(*) from DataMinutesPLDetail where SetOfFields  = @SetOfField AND Position > " & NewTable.GetUpperBound(0), estimate.EstimateConnection)
                SqliteCommand.Parameters.AddWithValue("@SetOfField", SetOfField)
                NrOfValues = CInt(SqliteCommand.ExecuteScalar)
                If NrOfValues > 0 AndAlso MsgBox(My.Resources.DecreasingNrOfPeriods, MsgBoxStyle.YesNo + MsgBoxStyle.Question, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If
        End If
        ' Saves only when at least one edited value differs from the snapshot. The name is copied
        ' from OldInfo, so it never counts as a change.
        If NewInfo.Curves <> OldInfo.Curves Or NewInfo.DataType <> OldInfo.DataType Or
        NewInfo.MainPeriod <> OldInfo.MainPeriod Or NewInfo.SubPeriod <> OldInfo.SubPeriod Or
        NewInfo.Periods <> OldInfo.Periods Or NewInfo.StartDate <> OldInfo.StartDate Or
        NewInfo.UseWhat <> OldInfo.UseWhat Or NewInfo.IsPartOfCost <> OldInfo.IsPartOfCost Or
        NewInfo.StartDateFollowsPlanner <> OldInfo.StartDateFollowsPlanner Or NewInfo.TimeFrameFollowsPlanner <> OldInfo.TimeFrameFollowsPlanner Or
        NewInfo.DefaultCurve <> OldInfo.DefaultCurve Then

            estimate.SetSetOfFieldInfo(SetOfField, NewInfo, True)
        End If
        ' OK closes the form. Apply stays open, re-enables Details and reloads OldInfo, so the
        ' next Apply compares against what was just saved.
        If sender Is ButtonOK Then
            Me.Close()
        Else
            btnDetails.Enabled = True
            OldInfo = estimate.GetSetOfFieldInfo(SetOfField)
        End If
    End Sub

    ''' <summary>
    ''' Redraws unless the lock is held; the seven handlers below do the same. None of these eight
    ''' has a Handles clause.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs)
        If LockEventsFromCombo Then Exit Sub
        DisplayPlanner()
    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs)
        If LockEventsFromCombo Then Exit Sub
        DisplayPlanner()
    End Sub

    Private Sub CheckBox3_CheckedChanged(sender As Object, e As EventArgs)
        If LockEventsFromCombo Then Exit Sub
        DisplayPlanner()
    End Sub

    Private Sub CheckBox4_CheckedChanged(sender As Object, e As EventArgs)
        If LockEventsFromCombo Then Exit Sub
        DisplayPlanner()
    End Sub

    Private Sub CheckBox5_CheckedChanged(sender As Object, e As EventArgs)
        If LockEventsFromCombo Then Exit Sub
        DisplayPlanner()
    End Sub

    Private Sub CheckBox6_CheckedChanged(sender As Object, e As EventArgs)
        If LockEventsFromCombo Then Exit Sub
        DisplayPlanner()
    End Sub

    Private Sub CheckBox7_CheckedChanged(sender As Object, e As EventArgs)
        If LockEventsFromCombo Then Exit Sub
        DisplayPlanner()
    End Sub

    Private Sub CheckBox8_CheckedChanged(sender As Object, e As EventArgs)
        If LockEventsFromCombo Then Exit Sub
        DisplayPlanner()
    End Sub

    ''' <summary>
    ''' Runs even under the lock. When checked with the Gantt feature on and a Gantt present, the
    ''' planner's minimum date is copied into the picker only if it lies within the picker's
    ''' MinDate–MaxDate range, since DateTimePicker.Value throws outside it. The picker is disabled
    ''' for as long as the box stays checked.
    ''' </summary>
    Private Sub chkFollowPlanner_CheckedChanged(sender As Object, e As EventArgs) Handles chkFollowPlanner.CheckedChanged
        If chkFollowPlanner.Checked _
            AndAlso estimate.GanttFeature <> QDAPI.Estimate.EGantt.Off _
            AndAlso Not estimate.Gantt1 Is Nothing _
            AndAlso estimate.Gantt1.MinDate >= DateTimePicker1.MinDate _
            AndAlso estimate.Gantt1.MinDate <= DateTimePicker1.MaxDate Then

            DateTimePicker1.Value = estimate.Gantt1.MinDate
        End If
        DateTimePicker1.Enabled = Not chkFollowPlanner.Checked
    End Sub

    ''' <summary>
    ''' Following the planner for the whole time frame forces curves on and disables the box.
    ''' Unchecking only re-enables the box and leaves curves as they are.
    ''' </summary>
    Private Sub chkFollowPlannerAll_CheckedChanged(sender As Object, e As EventArgs) Handles chkFollowPlannerAll.CheckedChanged
        If chkFollowPlannerAll.Checked Then
            CheckBoxEnableCurves.Enabled = False
            CheckBoxEnableCurves.Checked = True
        Else
            CheckBoxEnableCurves.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the time-frame help topic. The event is marked handled so the default help processing
    ''' doesn't run as well.
    ''' </summary>
    Private Sub PlannerSettings_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        clHelp.GetHelp(Me, "How_to_Create_Time_Frame_Field", "")
        hlpevent.Handled = True
    End Sub

End Class
