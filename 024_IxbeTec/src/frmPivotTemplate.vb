' Lets the user choose which fields of a pivot template are used and which aggregates (sum, min,
' max, average, count) each one gets, shown as a locked SpreadsheetGear grid with checkbox form
' controls linked to boolean cells. One constructor works on a template file plus a master
' estimate, and the other works on a live estimate, where Save As becomes Apply. LoadWorksheet
' fills rows from ThisTemplate.SelectedFields, Sort reorders them and rebuilds the checkboxes, and
' SaveWorksheet writes the cell values back into the FieldInfo objects, matched by mnemonic. The
' SortEnabled flag stops header sorting and the RangeChanged cascade from running while the grid
' is being rebuilt or written by code.
Imports DevExpress.XtraPivotGrid
Imports DevExpress.PivotGrid
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports DevExpress.Utils.Frames
Imports SpreadsheetGear.Advanced.Cells
Imports System.IO
Public Class frmPivotTemplate
    Private wsheet As IWorksheet

    Private ThisTemplate As New QDAPI.PivotTemplate
    Private estimate As QDAPI.Estimate
    Public template As String
    ''' <summary>
    ''' Values 0 to 7 are the grid's column indices. Their order matters: sum to cnt is written as
    ''' one contiguous range, and every column from selected onward holds a checkbox.
    ''' </summary>
    Private Enum Cols
        designation
        mnemonic
        selected
        sum
        min
        max
        avg
        cnt
        FieldFormat = 20
        NumberFormat
        ShownName
        IsSum
        IsTime
        IsCurrencyField
        Currency
        TimeUnit
    End Enum ' Cols
    Private SortColumn As Integer = 0
    Private SortAscending As Boolean = True
    ''' <summary>
    ''' Stays False until LoadWorksheet has finished, and is cleared again inside RangeChanged so
    ''' that writes made by code do not set off further cascades.
    ''' </summary>
    Private SortEnabled As Boolean = False
    Private MyAPI As QDAPI.Common
    Private Settings As QDAPI.QDVSettingsMain
    ''' <summary>
    ''' Template-file mode: an empty path leaves a new empty PivotTemplate and a grid with only the
    ''' header row.
    ''' </summary>
    Public Sub New(MyAPI As QDAPI.Common, Settings As QDAPI.QDVSettingsMain, template As String)
        Me.MyAPI = MyAPI
        Me.Settings = Settings
        Me.template = template
        InitializeComponent()
        Init()
        If template <> "" Then
            ' Init must run before loading, because it writes the header row and sets wsheet,
            ' which LoadWorksheet uses.
            ThisTemplate = QDAPI.PivotTemplate.Load_template(template)
            txtMasterEstimate.Text = ThisTemplate.MasterEstimate

            LoadWorksheet()
        End If
    End Sub

    ''' <summary>
    ''' Estimate mode: the master-estimate controls are hidden, and the Save As button becomes
    ''' Apply, which only writes the grid back into ThisTemplate and writes no file.
    ''' </summary>
    Public Sub New(estimate As QDAPI.Estimate, Optional ByVal PivotTemplate As QDAPI.PivotTemplate = Nothing)
        Me.estimate = estimate
        Me.MyAPI = estimate.MyAPI
        If PivotTemplate IsNot Nothing Then
            ThisTemplate = PivotTemplate
        End If

        InitializeComponent()
        LineShape1.Visible = False
        Label1.Visible = False
        btnInfo.Visible = False
        txtMasterEstimate.Visible = False
        btnAddMaster.Visible = False
        btnSynchronize.Text = "Synchronize with estimate"
        btnSave.Visible = False
        btnSaveAs.Text = "Apply"
        Init()

        ' A template with no fields is not loaded, so the grid shows only its header until the
        ' user synchronizes.
        If ThisTemplate.SelectedFields.Count > 0 Then
            LoadWorksheet()
        End If
    End Sub


    ''' <summary>
    ''' Builds the header row in row 0 and styles it. Data rows always start at row 1, which every
    ''' loop in this form relies on.
    ''' </summary>
    Private Sub Init()
        Me.DialogResult = DialogResult.None
        wbView.BackgroundCalculation = False
        wbView.ActiveWorkbook.WindowInfo.DisplayWorkbookTabs = False
        Dim behave As MelneRia.MyWorkbookView.ViewBehavior = wbView.GetBehavior()
        behave.OwnEdit = True
        wbView.SetBehavior(behave)
        wsheet = wbView.ActiveWorksheet
        wsheet.Cells(0, Cols.designation).Value = My.Resources.TemplateHeader_Designation
        wsheet.Cells(0, Cols.mnemonic).Value = My.Resources.TemplateHeader_Mnemonic

        wsheet.Cells(0, Cols.selected).Value = My.Resources.TemplateHeader_Select
        wsheet.Cells(0, Cols.sum).Value = My.Resources.TemplateHeader_Sum
        wsheet.Cells(0, Cols.min).Value = My.Resources.TemplateHeader_Min
        wsheet.Cells(0, Cols.max).Value = My.Resources.TemplateHeader_Max
        wsheet.Cells(0, Cols.avg).Value = My.Resources.TemplateHeader_Avg
        wsheet.Cells(0, Cols.cnt).Value = My.Resources.TemplateHeader_Count
        ' Every cell is locked, so cell values change only through the linked checkboxes or
        ' through code.
        wsheet.Cells.Locked = True
        wsheet.UsedRange.EntireColumn.AutoFit()
        wsheet.Cells(0, 1).EntireRow.HorizontalAlignment = HAlign.Right
        wsheet.Cells(0, 1).EntireRow.Interior.Color = SpreadsheetGear.Colors.LightGray
        wsheet.UsedRange.Cells.Borders.LineStyle = LineStyle.Continuous
        wsheet.UsedRange.Cells.Borders.Color = SpreadsheetGear.Colors.Black
        wsheet.WindowInfo.DisplayHeadings = False
        ' Columns 2 through 7 (selected to cnt) get the same narrow width, which sets the space
        ' each centred checkbox sits in.
        wsheet.Cells(0, Cols.selected, 0, Cols.cnt).EntireColumn.ColumnWidth = 8

        ' Limits what the view shows to the used range, the header plus the field rows.
        wbView.DisplayReference = wsheet.UsedRange.Address

    End Sub

    Private Sub btnInfo_MouseHover(sender As Object, e As EventArgs) Handles btnInfo.MouseHover
        Dim Point As System.Drawing.Point
        ' Places the help label 3 points to the left of the button, level with its top edge.
        Point.X = btnInfo.Location.X - lblText.Width - 3
        Point.Y = btnInfo.Location.Y
        lblText.Location = Point
        lblText.Visible = True
    End Sub

    Private Sub btnInfo_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo.MouseLeave
        lblText.Visible = False
    End Sub

    Private Sub btnInfo2_MouseHover(sender As Object, e As EventArgs) Handles btnInfo2.MouseHover
        Dim Point As System.Drawing.Point
        Point.X = btnInfo2.Location.X - lblText2.Width - 3
        Point.Y = btnInfo2.Location.Y
        lblText2.Location = Point
        lblText2.Visible = True
    End Sub

    Private Sub btnInfo2_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo2.MouseLeave
        lblText2.Visible = False
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' A template that has never been saved has no path, so the user is sent to Save As to pick
        ' a file.
        If template = "" Then
            btnSaveAs_Click(sender, e)
            Exit Sub
        End If

        SaveWorksheet()
        ThisTemplate.Save(template)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnSaveAs_Click(sender As Object, e As EventArgs) Handles btnSaveAs.Click
        ' In estimate mode the edits go only into the FieldInfo objects held by ThisTemplate, and
        ' the form closes with OK.
        If (estimate IsNot Nothing) Then
            SaveWorksheet()
            Me.DialogResult = DialogResult.OK
            Me.Close()
            Exit Sub
        End If

        Dim saveDialog As SaveFileDialog = New SaveFileDialog()
        Dim extFilter As String
        saveDialog.Title = My.Resources.SavePivotTemplate

        extFilter = My.Resources.PivotTemplates
        saveDialog.Filter = extFilter

        saveDialog.CheckPathExists = True
        If Settings.DirPivotTemplates <> "" Then
            saveDialog.InitialDirectory = Settings.DirPivotTemplates
        End If

        saveDialog.ShowDialog()
        Dim Gensavepath As String = saveDialog.FileName

        saveDialog.Dispose()
        ' An empty file name means the dialog was cancelled: nothing is saved and the form stays
        ' open.
        If saveDialog.FileName <> "" Then
            If Path.GetDirectoryName(saveDialog.FileName) <> "" Then
                ' The chosen folder is remembered in Settings and becomes the starting folder of
                ' the next save dialog.
                Settings.DirPivotTemplates = Path.GetDirectoryName(saveDialog.FileName)
            End If
            template = saveDialog.FileName
            SaveWorksheet()
            ThisTemplate.Save(template)
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds every data row from the template. Sorting is switched off first so that the cell
    ''' writes below neither sort the grid nor trigger the RangeChanged cascade.
    ''' </summary>
    Private Sub LoadWorksheet()
        SortEnabled = False
        wsheet.WindowInfo.FreezePanes = False
        ' Deletes all rows below the header and keeps row 0.
        wsheet.Cells(1, 0, wsheet.UsedRange.RowCount, 0).EntireRow.Delete()
        Dim i As Integer = 1
        For Each fieldName As QDAPI.PivotTemplate.FieldInfo In ThisTemplate.SelectedFields.Values
            wsheet.Cells(i, Cols.designation).Value = fieldName.get_ShownNameCurNoSlash(MyAPI)
            wsheet.Cells(i, Cols.mnemonic).Value = fieldName.FieldName
            ' Setting the font colour to the cell's fill colour hides the TRUE/FALSE text behind
            ' the checkboxes.
            wsheet.Cells(i, Cols.selected, i, Cols.cnt).Font.Color = wsheet.Cells(i, Cols.selected).Interior.Color
            wsheet.Cells(i, Cols.selected).Value = fieldName.Selected
            wsheet.Cells(i, Cols.sum).Value = fieldName.Sum
            wsheet.Cells(i, Cols.min).Value = fieldName.Min
            wsheet.Cells(i, Cols.max).Value = fieldName.Max
            wsheet.Cells(i, Cols.avg).Value = fieldName.Avg
            wsheet.Cells(i, Cols.cnt).Value = fieldName.Cnt
            i += 1
        Next
        wbView.DisplayReference = wsheet.UsedRange.Address
        wsheet.Cells("A:B").EntireColumn.AutoFit()
        ' Selecting A2 before turning freeze panes back on freezes only the header row.
        wsheet.Cells(1, 0).Select()
        wsheet.WindowInfo.FreezePanes = True
        Sort()
        SortEnabled = True
    End Sub

    ''' <summary>
    ''' Each checkbox is placed by cell coordinates, so after a sort all shapes are removed and made
    ''' again for the rows in their new places.
    ''' </summary>
    Private Sub CreateCheckBoxes()
        For Each shape As IShape In wsheet.Shapes
            shape.Delete()
        Next
        For i As Integer = 1 To wsheet.UsedRange.RowCount - 1
            Dim fieldname As String = wsheet.Cells(i, Cols.mnemonic).Text
            ' Only rows whose mnemonic is a key in SelectedFields get checkboxes.
            If ThisTemplate.SelectedFields.ContainsKey(fieldname) Then
                Dim field As QDAPI.PivotTemplate.FieldInfo = ThisTemplate.SelectedFields(fieldname)
                field.FieldName = fieldname

                CreateCheckBox(i, Cols.selected)
                CreateCheckBox(i, Cols.cnt)
                ' The Sum box appears only for fields marked IsSum. Other rows leave that cell
                ' empty.
                If field.IsSum Then
                    CreateCheckBox(i, Cols.sum)
                End If
                CreateCheckBox(i, Cols.min)
                CreateCheckBox(i, Cols.max)
                CreateCheckBox(i, Cols.avg)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Rows are matched to fields by the mnemonic text, not by their position, so this works the
    ''' same after any sort.
    ''' </summary>
    Private Sub SaveWorksheet()
        For i As Integer = 1 To wsheet.UsedRange.RowCount - 1
            Dim fieldname As String = wsheet.Cells(i, Cols.mnemonic).Text
            If ThisTemplate.SelectedFields.ContainsKey(fieldname) Then
                Dim field As QDAPI.PivotTemplate.FieldInfo = ThisTemplate.SelectedFields(fieldname)
                field.FieldName = fieldname
                field.Selected = wsheet.Cells(i, Cols.selected).Value
                field.Sum = wsheet.Cells(i, Cols.sum).Value
                field.Min = wsheet.Cells(i, Cols.min).Value
                field.Max = wsheet.Cells(i, Cols.max).Value
                field.Avg = wsheet.Cells(i, Cols.avg).Value
                field.Cnt = wsheet.Cells(i, Cols.cnt).Value
            End If
        Next
    End Sub

    ''' <summary>
    ''' Centres a 16 by 12 box in the cell. For example, column edges at 100 and 148 points give a
    ''' centre of 124 and a left edge of 116.
    ''' </summary>
    Private Sub CreateCheckBox(row As Integer, col As Integer)
        Dim cleft As Double = wsheet.WindowInfo.ColumnToPoints(col)
        Dim cRight As Double = wsheet.WindowInfo.ColumnToPoints(col + 1)
        Dim cTop As Double = wsheet.WindowInfo.RowToPoints(row)
        Dim cBottom As Double = wsheet.WindowInfo.RowToPoints(row + 1)
        Dim cwidth As Double = 16
        Dim cheight As Double = 12

        Dim shape As IShape = wsheet.Shapes.AddFormControl(FormControlType.CheckBox, (cleft + cRight) / 2 - cwidth / 2, (cTop + cBottom) / 2 - cheight / 2, cwidth, cheight)
        shape.TextFrame.Characters.Text = ""

        ' The cell value is read before the box is linked and written back afterwards, so the
        ' stored flag is kept and the box shows it.
        Dim isChecked As Boolean = wsheet.Cells(row, col).Value
        shape.ControlFormat.LinkedCell = wsheet.Cells(row, col).Address
        wsheet.Cells(row, col).Value = isChecked
    End Sub

    Private Sub btnAddMaster_Click(sender As Object, e As EventArgs) Handles btnAddMaster.Click
        Dim openDialog As OpenFileDialog = New OpenFileDialog()
        openDialog.Title = My.Resources.SelectMasterEstimate
        Dim extFilter As String = openDialog.Filter
        ' The estimate file filter is added to the dialog's current filter string.
        extFilter = extFilter + My.Resources.Resources.EstimateSettings_Dlg_Filter1
        openDialog.Filter = extFilter

        If Settings.DirEstimates <> "" Then
            openDialog.InitialDirectory = Settings.DirEstimates
        End If

        openDialog.CheckFileExists = True
        Dim ret As DialogResult = openDialog.ShowDialog()
        If ret = DialogResult.OK AndAlso IO.File.Exists(openDialog.FileName) Then
            ThisTemplate.MasterEstimate = openDialog.FileName
            txtMasterEstimate.Text = ThisTemplate.MasterEstimate

            ' After a master is picked, the user may synchronize at once. The click handler is
            ' called directly, with no sender or event arguments.
            If QDAPI.Common.MsgBox(My.Resources.SynchronizeWithEstimate, vbQuestion + MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                btnSynchronize_Click(Nothing, Nothing)
            End If
        End If

        openDialog.Dispose()
    End Sub

    ''' <summary>
    ''' A click on header row 0 sorts by that column. A second click on the same column reverses the
    ''' order.
    ''' </summary>
    Private Sub wbView_Click(sender As Object, e As EventArgs) Handles wbView.Click
        Dim mp As System.Drawing.Point = wbView.PointToClient(System.Windows.Forms.Cursor.Position)
        Dim curCell As IRange = wbView.LocationToRange(mp)

        If Not (curCell Is Nothing) AndAlso curCell.Row = 0 And SortEnabled Then
            If curCell.Column = SortColumn Then
                SortAscending = Not SortAscending
            Else
                SortColumn = curCell.Column
                ' A newly chosen checkbox column starts in descending order so that checked (True)
                ' rows come first, while the text columns start in ascending order.
                If SortColumn >= Cols.selected Then
                    SortAscending = False
                Else
                    SortAscending = True
                End If
            End If
            Sort()
        End If
    End Sub

    ''' <summary>
    ''' Sorts only when data rows exist. The range runs from row 1 to the last used row, so the
    ''' header stays in place, and the checkboxes are rebuilt afterwards.
    ''' </summary>
    Private Sub Sort()
        If wsheet.UsedRange.RowCount > 1 Then
            Dim keys(0) As SortKey
            keys(0) = New SortKey(SortColumn, If(SortAscending, SpreadsheetGear.SortOrder.Ascending, SpreadsheetGear.SortOrder.Descending), SortDataOption.TextAsNumbers)
            wsheet.Cells(1, 0, wsheet.UsedRange.RowCount - 1, 0).EntireRow.Sort(SortOrientation.Rows, False, keys)
            CreateCheckBoxes()
        End If
    End Sub
    Private Sub wbView_RangeChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs) Handles wbView.RangeChanged
        ' Reacts only to single-cell changes, such as a linked checkbox writing its cell.
        ' SortEnabled is cleared around the writes below so that they do not set this handler off
        ' again.
        If SortEnabled And e.Range.CellCount = 1 Then
            SortEnabled = False
            Dim col As Cols = e.Range.Column
            Dim row As Integer = e.Range.Row
            Select Case col
                Case Cols.selected
                    ' Unchecking Selected clears all five aggregate flags in that row.
                    If e.Range.Value = False Then
                        wsheet.Cells(row, Cols.sum, row, Cols.cnt).Value = False
                    End If
                Case Cols.sum, Cols.min, Cols.max, Cols.avg, Cols.cnt
                    ' Checking any aggregate also marks the field as Selected. For example,
                    ' ticking Min on an unselected row sets Selected to True.
                    If e.Range.Value = True Then
                        wsheet.Cells(row, Cols.selected).Value = True
                    End If
            End Select
            SortEnabled = True
        End If
    End Sub

    Private Sub btnUncheck_Click(sender As Object, e As EventArgs) Handles btnUncheck.Click
        ' Clears the flags in the template objects, then rebuilds the grid from them.
        UncheckAll()
        LoadWorksheet()
    End Sub

    Private Sub UncheckAll()
        For Each fieldname As QDAPI.PivotTemplate.FieldInfo In ThisTemplate.SelectedFields.Values
            fieldname.Selected = False
            fieldname.Sum = False
            fieldname.Min = False
            fieldname.Max = False
            fieldname.Avg = False
            fieldname.Cnt = False
        Next
    End Sub

    ''' <summary>
    ''' Default rule: fields marked IsSum get Sum and Selected, fields marked IsListOrKindId get
    ''' only Selected, and all other fields stay cleared.
    ''' </summary>
    Private Sub btnDefault_Click(sender As Object, e As EventArgs) Handles btnDefault.Click
        UncheckAll()
        For Each fieldname As QDAPI.PivotTemplate.FieldInfo In ThisTemplate.SelectedFields.Values
            If fieldname.IsSum Then
                fieldname.Sum = True
                fieldname.Selected = True
            ElseIf fieldname.IsListOrKindId Then
                fieldname.Selected = True
            End If
        Next
        LoadWorksheet()
        QDAPI.Common.MsgBox(My.Resources.SetBackToDefault, vbInformation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Information, CType(0, MsgBoxResult))
    End Sub

    ''' <summary>
    ''' The grid is saved into the template before synchronizing, so that the user's edits carry
    ''' into the synchronized fields before the grid is reloaded.
    ''' </summary>
    Private Sub btnSynchronize_Click(sender As Object, e As EventArgs) Handles btnSynchronize.Click
        If (estimate IsNot Nothing) Then
            SaveWorksheet()
            ThisTemplate.SynchronizeWithEstimate(estimate, False)
            LoadWorksheet()
            QDAPI.Common.MsgBox(My.Resources.SynchronizedWithEstimate, vbInformation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Information, CType(0, MsgBoxResult))
            Exit Sub
        End If
        If System.IO.File.Exists(ThisTemplate.MasterEstimate) Then
            SaveWorksheet()
            ' Template-file mode opens the master estimate only for this synchronization and
            ' closes it straight afterwards.
            Dim localestimate As QDAPI.Estimate = MyAPI.OpenEstimate(ThisTemplate.MasterEstimate, True, "")
            ThisTemplate.SynchronizeWithEstimate(localestimate, False)
            localestimate.CloseEstimate()
            LoadWorksheet()
            QDAPI.Common.MsgBox(My.Resources.SynchronizedWithMaster, vbInformation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Information, CType(0, MsgBoxResult))
        Else
            ' When the master file does not exist, a warning showing its path appears and nothing
            ' changes.
            QDAPI.Common.MsgBox(String.Format(My.Resources.MasterEstimateDoesNotExist, ThisTemplate.MasterEstimate), vbExclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
        End If
    End Sub


    ''' <summary>
    ''' Applies the same default rule as btnDefault_Click after synchronizing, but never touches the
    ''' grid. It returns Nothing when the form was built from a template path rather than an
    ''' estimate.
    ''' </summary>
    Public Function CreateDefaultTemplate() As QDAPI.PivotTemplate
        If (estimate IsNot Nothing) Then
            ThisTemplate.SynchronizeWithEstimate(estimate, False)
            UncheckAll()
            For Each fieldname As QDAPI.PivotTemplate.FieldInfo In ThisTemplate.SelectedFields.Values
                If fieldname.IsSum Then
                    fieldname.Sum = True
                    fieldname.Selected = True
                ElseIf fieldname.IsListOrKindId Then
                    fieldname.Selected = True
                End If
            Next

            Return ThisTemplate
        End If

        Return Nothing
    End Function
End Class
