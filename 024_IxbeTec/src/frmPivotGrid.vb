' Shows an estimate DataTable either as a DevExpress pivot grid built from a PivotTemplate or as a
' flat data grid, and lets the user load, save, export and print those views. The constructor
' picks the template and row filter, and the Load handler builds the pivot with CreatePivotTable,
' or the flat grid in RawMode. The AdaptFormatting overloads copy captions, formats, alignment and
' colours from the template's FieldInfo entries onto pivot fields and grid columns. Both controls
' fill the same area, and DataGridVisible records which one is in front so export, print, filter
' and customization commands act on it. Layouts live as streams in ThisTemplate: StoreLayouts
' captures them from whichever control is bound, and CreatePivotTable, LoadTemplate and
' SwitchToDataGrid restore them.
Option Strict On
Imports QDAPI.clGlobalization
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views
Imports Ixdaza.CommonApi
Imports DevExpress.XtraPivotGrid
Imports DevExpress.Data
Imports DevExpress.Data.PivotGrid
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports Elegant.Ui
Imports DevExpress.XtraPrinting

Public Class frmPivotGrid
    ''' <summary>
    ''' Source rows. Its DefaultView is the data source for the pivot and for the flat grid in
    ''' RawMode, and its RowFilter carries the overhead switch.
    ''' </summary>
    Private tbl As DataTable
    ''' <summary>
    ''' Path of the current template file. An empty value puts the form in configure mode, with the
    ''' template passed in and the template controls hidden. A non-empty value makes
    ''' CreatePivotTable add the EstimateFile row field and start collapsed.
    ''' </summary>
    Private template As String
    ''' <summary>
    ''' When True the data grid shows the whole table instead of the pivot, and SwitchToDataGrid
    ''' ignores its argument.
    ''' </summary>
    Private RawMode As Boolean
    Private MyAPI As QDAPI.Common
    ''' <summary>
    ''' Folder used by the load and save dialogs. Save As updates it, and LastUsedTemplatePath
    ''' exposes it.
    ''' </summary>
    Private templatePath As String
    Private RecentTemplateFile As String
    ''' <summary>
    ''' Template currently driving the form. Its SelectedFields, keyed by field name, give captions
    ''' and formats, and its PivotLayout and DataLayout streams hold the saved layouts.
    ''' </summary>
    Private ThisTemplate As QDAPI.PivotTemplate
    ''' <summary>
    ''' Filled only when the user accepts an incompatible template in LoadTemplate; the form then
    ''' closes with DialogResult.Retry.
    ''' </summary>
    Public WantedTemplate As String
    ''' <summary>
    ''' Starts True so that cmbTemplate selection changes made while the form is constructed and
    ''' loaded do not load a template. AdaptTemplateCombo raises it again while it refills the list.
    ''' </summary>
    Private Busy As Boolean = True
    ''' <summary>
    ''' Maps template date-format keys to format strings and is filled once in the constructor. A
    ''' key that is not found is used as a format string unchanged.
    ''' </summary>
    Private Formats As Dictionary(Of String, String)
    ''' <summary>
    ''' True while the data grid is in front. The export, print, filter, customization and closing
    ''' handlers branch on it.
    ''' </summary>
    Private DataGridVisible As Boolean = False
    ''' <summary>
    ''' Mirrors the pivot's expand state. btnExpand flips it and CreatePivotTable sets it.
    ''' </summary>
    Public collapsed As Boolean = False
    ReadOnly Property LastUsedTemplatePath As String
        Get
            Return templatePath
        End Get
    End Property
    ''' <summary>
    ''' Re-captions every pivot field whose name is in the template, appending the localized Min,
    ''' Max, Avg or Count suffix as AddField does, and then applies formatting. CreatePivotTable
    ''' calls it after restoring a layout, so restored fields follow the current template rather
    ''' than the captions saved in the stream. Fields not in the template, such as EstimateFile, are
    ''' left alone.
    ''' </summary>
    Private Sub AdaptFormatting()
        For Each fld As PivotGridField In Me.Grid.Fields
            If ThisTemplate.SelectedFields.ContainsKey(fld.FieldName) Then
                Dim fieldinfo As QDAPI.PivotTemplate.FieldInfo = ThisTemplate.SelectedFields(fld.FieldName)
                Select Case fld.SummaryType
                    Case DevExpress.Data.PivotGrid.PivotSummaryType.Min
                        fld.Caption = fieldinfo.ShownNameCurNoSlash(MyAPI) & " " & My.Resources.Min
                    Case DevExpress.Data.PivotGrid.PivotSummaryType.Max
                        fld.Caption = fieldinfo.ShownNameCurNoSlash(MyAPI) & " " & My.Resources.Max
                    Case DevExpress.Data.PivotGrid.PivotSummaryType.Average
                        fld.Caption = fieldinfo.ShownNameCurNoSlash(MyAPI) & " " & My.Resources.Avg
                    Case DevExpress.Data.PivotGrid.PivotSummaryType.Count
                        fld.Caption = fieldinfo.ShownNameCurNoSlash(MyAPI) & " " & My.Resources.Count
                    Case Else
                        fld.Caption = fieldinfo.ShownNameCurNoSlash(MyAPI)
                End Select
                AdaptFormatting(fld, fieldinfo)
            End If
        Next
    End Sub
    Private Sub AdaptFormatting(ByVal field As PivotGridField, ByVal fieldinfo As QDAPI.PivotTemplate.FieldInfo)
        ' Count fields keep the grid's default number format and alignment; only the background
        ' colour below applies to them.
        If field.SummaryType <> PivotSummaryType.Count Then

            ' A "general" format becomes an empty format string, meaning default formatting. This
            ' writes back into fieldinfo, so the template entry itself keeps the empty value.
            If fieldinfo.NumberFormat = "general" Then
                fieldinfo.NumberFormat = ""
            End If
            Select Case fieldinfo.FieldFormat
                ' Currency and text fields both get numeric formatting with the template's format
                ' string.
                Case FieldFormat.currencyFormat, FieldFormat.Textformat
                    field.CellFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                    field.CellFormat.FormatString = fieldinfo.NumberFormat
                Case FieldFormat.Dateformat
                    field.CellFormat.FormatType = DevExpress.Utils.FormatType.DateTime
                    ' Date formats are looked up in Formats. A key found there is replaced by its
                    ' mapped string, and an unknown key is passed on as it is.
                    If Formats.ContainsKey(fieldinfo.NumberFormat) Then
                        field.CellFormat.FormatString = Formats(fieldinfo.NumberFormat)
                    Else
                        field.CellFormat.FormatString = fieldinfo.NumberFormat     'If no format has been filled in, set to default
                    End If

            End Select

            ' Alignment is set on data cells, subtotals and grand totals alike, so total rows line
            ' up with the values above them. The UseTextOptions lines below make these settings
            ' take effect.
            Select Case fieldinfo.HAlign
                Case Ixdaza.CommonApi.ColumnHalign.Center
                    field.Appearance.Cell.TextOptions.HAlignment = HorzAlignment.Center
                    field.Appearance.CellTotal.TextOptions.HAlignment = HorzAlignment.Center
                    field.Appearance.CellGrandTotal.TextOptions.HAlignment = HorzAlignment.Center
                Case Ixdaza.CommonApi.ColumnHalign.Left
                    field.Appearance.Cell.TextOptions.HAlignment = HorzAlignment.Near
                    field.Appearance.CellTotal.TextOptions.HAlignment = HorzAlignment.Near
                    field.Appearance.CellGrandTotal.TextOptions.HAlignment = HorzAlignment.Near
                Case Ixdaza.CommonApi.ColumnHalign.Right
                    field.Appearance.Cell.TextOptions.HAlignment = HorzAlignment.Far
                    field.Appearance.CellTotal.TextOptions.HAlignment = HorzAlignment.Far
                    field.Appearance.CellGrandTotal.TextOptions.HAlignment = HorzAlignment.Far
                Case Else
                    field.Appearance.Cell.TextOptions.HAlignment = HorzAlignment.Default
                    field.Appearance.CellTotal.TextOptions.HAlignment = HorzAlignment.Default
                    field.Appearance.CellGrandTotal.TextOptions.HAlignment = HorzAlignment.Default
            End Select
            field.Appearance.Cell.Options.UseTextOptions = True
            field.Appearance.CellTotal.Options.UseTextOptions = True
            field.Appearance.CellGrandTotal.Options.UseTextOptions = True

        End If
        ' Back colour applies to every field, Count fields included.
        field.Appearance.Cell.BackColor = fieldinfo.BackColor
        field.Appearance.Cell.Options.UseBackColor = True
    End Sub
    ''' <summary>
    ''' Applies the same formatting as the pivot overload to a data grid column's display format and
    ''' cell appearance. There is no summary type here, so every column gets number format and
    ''' alignment.
    ''' </summary>
    Private Sub AdaptFormatting(ByVal column As GridColumn, ByVal fieldinfo As QDAPI.PivotTemplate.FieldInfo)

        If fieldinfo.NumberFormat = "general" Then
            fieldinfo.NumberFormat = ""
        End If
        Select Case fieldinfo.FieldFormat
            Case FieldFormat.currencyFormat, FieldFormat.Textformat
                column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                column.DisplayFormat.FormatString = fieldinfo.NumberFormat
            Case FieldFormat.Dateformat
                column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
                column.DisplayFormat.FormatString = fieldinfo.NumberFormat
                If Formats.ContainsKey(fieldinfo.NumberFormat) Then
                    column.DisplayFormat.FormatString = Formats(fieldinfo.NumberFormat)
                Else
                    column.DisplayFormat.FormatString = fieldinfo.NumberFormat     'If no format has been filled in, set to default
                End If
        End Select
        Select Case fieldinfo.HAlign
            Case Ixdaza.CommonApi.ColumnHalign.Center
                column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
            Case Ixdaza.CommonApi.ColumnHalign.Left
                column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Near
            Case Ixdaza.CommonApi.ColumnHalign.Right
                column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Far
            Case Else
                column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Default

        End Select
        column.AppearanceCell.Options.UseTextOptions = True
        column.AppearanceCell.BackColor = fieldinfo.BackColor
        column.AppearanceCell.Options.UseBackColor = True

    End Sub
    ''' <summary>
    ''' Creates a hidden pivot field in the filter area for one template entry and summary type, so
    ''' the user must place it before it shows. Formatting is applied before the duplicate check. If
    ''' a field with the same name and summary type already exists, for example from a restored
    ''' layout, the new one is dropped and the existing field is kept.
    ''' </summary>
    Private Sub AddField(ByVal fieldinfo As QDAPI.PivotTemplate.FieldInfo, Optional ByVal summarytype As PivotSummaryType = PivotSummaryType.Sum)

        Dim newfield As New PivotGridField(fieldinfo.FieldName, PivotArea.FilterArea)
        Select Case summarytype
            Case PivotSummaryType.Min
                newfield.Caption = fieldinfo.ShownNameCurNoSlash(MyAPI) & " " & My.Resources.Min
            Case PivotSummaryType.Max
                newfield.Caption = fieldinfo.ShownNameCurNoSlash(MyAPI) & " " & My.Resources.Max
            Case PivotSummaryType.Average
                newfield.Caption = fieldinfo.ShownNameCurNoSlash(MyAPI) & " " & My.Resources.Avg
            Case PivotSummaryType.Count
                newfield.Caption = fieldinfo.ShownNameCurNoSlash(MyAPI) & " " & My.Resources.Count
            Case Else
                newfield.Caption = fieldinfo.ShownNameCurNoSlash(MyAPI)
        End Select
        newfield.SummaryType = summarytype
        newfield.Visible = False
        AdaptFormatting(newfield, fieldinfo)
        For Each fld As PivotGridField In Grid.Fields
            If fld.FieldName = newfield.FieldName AndAlso fld.SummaryType = newfield.SummaryType Then
                Exit Sub
            End If
        Next
        Grid.Fields.Add(newfield)
    End Sub


    ''' <summary>
    ''' Builds the pivot fields from the saved layout and the template, then binds the data. It
    ''' clears the fields first, so it can run more than once; the constructor and the Load handler
    ''' both call it in configure mode. It restores PivotLayout and remembers the restored names,
    ''' adds EstimateFile and any missing selected fields, and removes restored fields that are no
    ''' longer selected. It then re-captions, places default fields if nothing was restored, binds
    ''' tbl.DefaultView, and collapses or expands.
    ''' </summary>
    Private Sub CreatePivotTable()

        Grid.Fields.Clear()
        Grid.AllowDrop = True
        Dim AlreadyAdded As New List(Of String)
        Dim tobeRemoved As New List(Of PivotGridField)
        Dim LayoutRestored As Boolean = False
        If ThisTemplate.PivotLayout IsNot Nothing Then
            ' A layout that fails to restore is ignored. LayoutRestored then stays False and the
            ' default arrangement is used instead.
            Try
                ' The stream may already have been read or written, so it is rewound before
                ' restoring.
                ThisTemplate.PivotLayout.Position = 0
                Grid.RestoreLayoutFromStream(ThisTemplate.PivotLayout, OptionsLayoutBase.FullLayout)
                LayoutRestored = True
                ' Each name is collected once, even when the layout holds several summary variants
                ' of one field.
                For Each pvf As PivotGridField In Grid.Fields
                    If Not AlreadyAdded.Contains(pvf.FieldName) Then
                        AlreadyAdded.Add(pvf.FieldName)
                    End If
                Next
            Catch ex As Exception
            End Try
        End If
        ' With a template file loaded, the estimate file name becomes a row field unless the
        ' restored layout already has it.
        If template <> "" AndAlso Not AlreadyAdded.Contains("EstimateFile") Then
            Dim newfield As New PivotGridField("EstimateFile", PivotArea.RowArea)
            newfield.Caption = My.Resources.EstimateFile
            newfield.Appearance.Value.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            newfield.Appearance.Value.TextOptions.Trimming = DevExpress.Utils.Trimming.None
            newfield.Appearance.Value.Options.UseTextOptions = True
            Grid.Fields.Add(newfield)
        End If

        ' Each selected entry yields a Sum field plus one field per Min, Max, Avg and Cnt flag.
        ' For example, an entry with Min and Cnt set gives three fields: one with no suffix, one
        ' with the Min suffix and one with the Count suffix.
        For Each fieldinfo As QDAPI.PivotTemplate.FieldInfo In ThisTemplate.SelectedFields.Values
            If fieldinfo.Selected Then
                AddField(fieldinfo)
                If fieldinfo.Min Then
                    AddField(fieldinfo, PivotSummaryType.Min)
                End If
                If fieldinfo.Max Then
                    AddField(fieldinfo, PivotSummaryType.Max)
                End If
                If fieldinfo.Avg Then
                    AddField(fieldinfo, PivotSummaryType.Average)
                End If
                If fieldinfo.Cnt Then
                    AddField(fieldinfo, PivotSummaryType.Count)
                End If
            End If
        Next

        ' A restored field whose name is absent from the template or no longer selected is removed
        ' in every summary variant. EstimateFile is exempt because this method adds it, not the
        ' template. Removal is collected first and done after the loop, so Grid.Fields is not
        ' changed while it is being iterated.
        For Each fieldname As String In AlreadyAdded
            If Not ThisTemplate.SelectedFields.ContainsKey(fieldname) OrElse Not ThisTemplate.SelectedFields(fieldname).Selected Then
                If fieldname <> "EstimateFile" Then

                    For Each field As PivotGridField In Grid.Fields
                        If field.FieldName = fieldname Then
                            tobeRemoved.Add(field)
                        End If
                    Next
                End If
            End If
        Next
        For Each PGF As PivotGridField In tobeRemoved
            Grid.Fields.Remove(PGF)

        Next
        AdaptFormatting()
        ' The default arrangement applies only when no saved pivot layout was restored. Names absent from the
        ' grid simply match nothing.
        If Not LayoutRestored Then
            For Each fld As PivotGridField In Grid.Fields
                Select Case fld.FieldName
                    Case "Manufacturer", "Family"
                        fld.Area = PivotArea.RowArea
                        fld.Visible = True
                    Case "TotalCost", "LineSellingTotalPrice"
                        fld.Area = PivotArea.DataArea
                        fld.Visible = True
                End Select
            Next
        End If
        ' Binding comes after the fields are set up, and the view already carries the overhead
        ' RowFilter.
        Grid.DataSource = tbl.DefaultView
        Grid.Update()
        Grid.Refresh()
        ' Template files open collapsed, and configure mode opens fully expanded.
        If template <> "" Then
            Grid.CollapseAll()
            collapsed = True
        Else
            Grid.ExpandAll()
            collapsed = False
        End If

    End Sub


    ''' <summary>
    ''' The control in front may own an open customization window; it is destroyed so it does not
    ''' outlive the form.
    ''' </summary>
    Private Sub frmPivotGrid_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'If closing, always close any customisation form
        If DataGridVisible Then
            If GridView1.CustomizationForm IsNot Nothing Then
                GridView1.DestroyCustomization()
            End If

        Else
            If Grid.CustomizationForm IsNot Nothing Then
                Grid.DestroyCustomization()
            End If
        End If


    End Sub

    ''' <summary>
    ''' An empty template means configure mode, and PivotTemplate must then be supplied because
    ''' ThisTemplate is read at the end of the constructor. Otherwise the template is loaded from
    ''' that file and PivotTemplate is ignored.
    ''' </summary>
    Sub New(ByVal tbl As DataTable, ByVal template As String, ByVal RawMode As Boolean, ByVal MyAPI As QDAPI.Common, Optional ByVal templatePath As String = "", Optional ByVal RecentTemplateFile As String = "", Optional ByVal PivotTemplate As QDAPI.PivotTemplate = Nothing)

        Me.tbl = tbl
        Me.template = template
        Me.RawMode = RawMode
        Me.MyAPI = MyAPI
        Me.templatePath = templatePath
        Me.RecentTemplateFile = RecentTemplateFile
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Grid.Dock = DockStyle.Fill
        ' Both grids fill the same client area, and BringToFront decides which one is visible. The
        ' pivot starts in front, so btnPivot begins disabled.
        DataGrid.Dock = DockStyle.Fill
        Grid.BringToFront()
        btnPivot.Enabled = False
        Grid.OptionsCustomization.CustomizationFormStyle = DevExpress.XtraPivotGrid.Customization.CustomizationFormStyle.Excel2007
        Grid.OptionsCustomization.AllowFilterInCustomizationForm = True
        Grid.OptionsCustomization.AllowSortInCustomizationForm = True
        Grid.OptionsCustomization.AllowHideFields = AllowHideFieldsType.Always
        Formats = GetDateTimeFormatsNative()


        ' Configure mode builds the pivot right away and hides the template group and the export,
        ' print and pivot buttons. Clear Filters moves to the checkbox's horizontal position to
        ' fill the gap.
        If template = "" Then
            ThisTemplate = PivotTemplate
            CreatePivotTable()
            GroupBox1.Visible = False
            btnExpand.Visible = False
            btnExport.Visible = False
            btnPrint.Visible = False
            btnPivot.Visible = False
            btnClearFilters.Location = New Point(chkOverhead.Location.X, btnClearFilters.Location.Y)
            Me.Text = My.Resources.ConfigurePivotReport

        Else


            ' The combo is filled with Busy raised, so selecting the current file there does not
            ' trigger LoadTemplate.
            AdaptTemplateCombo(template)
            ThisTemplate = QDAPI.PivotTemplate.Load_template(template)
        End If


        ' Rows whose BoQHexIndex equals this marker value are hidden unless the template includes
        ' overhead. chkOverhead_CheckedChanged applies the same filter later.
        If Not ThisTemplate.IncludeOverhead Then
            tbl.DefaultView.RowFilter = "[BoQHexIndex] <> 'ZZZZZZZZZZZZZZZZZZZZZZZZ'"
        Else
            tbl.DefaultView.RowFilter = Nothing
        End If

    End Sub

    Private Sub frmPivot_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ' Setting the checkbox raises CheckedChanged when the value changes, which reapplies
            ' the row filter and refreshes the grid.
            chkOverhead.Checked = ThisTemplate.IncludeOverhead
            If RawMode Then
                SwitchToDataGrid(tbl)
            Else
                CreatePivotTable()
                AdaptflagsAccordingToGrid()
            End If
            ' Busy is cleared only after the view is built, so that later combo selections load
            ' templates.
            Busy = False
        Catch ex As OutOfMemoryException
            ' Any load failure, including running out of memory, is reported and the form closes.
            QDAPI.Common.MsgBox(String.Format(My.Resources.OutOfMemory, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Me.Close()

        Catch ex As Exception
            QDAPI.Common.MsgBox(My.Resources.CantLoadPivotGrid & vbCrLf & ex.Message, MsgBoxStyle.Critical, My.Resources.General_Error)
            Me.Close()
        End Try

    End Sub

    Private Sub btnExport_Click(sender As Object, e As System.EventArgs) Handles btnExport.Click
        Dim filename As String = ""
        Try
            ' An Excel version of 11 gets the older xls format and any other value gets xlsx. Both
            ' use WYSIWYG export.
            If MainForm.ExcelVersion = 11 Then
                Dim options As XlsExportOptionsEx = New XlsExportOptionsEx()
                'QDV 2017-10 DO not exportFormulas, as these will not be translated by Excelgear
                options.ExportType = DevExpress.Export.ExportType.WYSIWYG
                filename = MyAPI.GetQdvTempFileName("xls", "QDVtemp_", True)
                If DataGridVisible Then
                    DataGrid.ExportToXls(filename, options)
                Else
                    Grid.ExportToXls(filename, options)
                    ' Only pivot exports are post-processed by CorrectFormatting, which sets
                    ' number formats on the data cells. Data grid exports are left as written.
                    CorrectFormatting(filename)
                End If

            Else
                Dim options As XlsxExportOptionsEx = New XlsxExportOptionsEx()
                'QDV 2017-10 DO not export Formulas, as these will not be translated by Excelgear
                options.ExportType = DevExpress.Export.ExportType.WYSIWYG
                filename = MyAPI.GetQdvTempFileName("xlsx", "QDVtemp_", True)
                If DataGridVisible Then
                    DataGrid.ExportToXlsx(filename, options)
                Else
                    Grid.ExportToXlsx(filename, options)
                    CorrectFormatting(filename)
                End If
            End If
            ' The exported file is opened with the program Windows associates with its extension.
            If IO.File.Exists(filename) Then
                System.Diagnostics.Process.Start(filename)
            End If
        Catch ex As OutOfMemoryException
            QDAPI.Common.MsgBox(String.Format(My.Resources.OutOfMemory, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
        Catch ex As Exception
            QDAPI.Common.MsgBox(My.Resources.CantExport & vbCrLf & ex.Message, MsgBoxStyle.Critical, My.Resources.General_Error)
        End Try


    End Sub
    ''' <summary>
    ''' Captures layouts into fresh MemoryStreams on ThisTemplate, but only for a control that
    ''' currently has a data source; the other stream is left as it was. The streams are rewound so
    ''' later restores and saves read from the start. It must run before SwitchToPivotGrid clears
    ''' the data grid's source, as btnPivot does.
    ''' </summary>
    Private Sub StoreLayouts()
        If Grid.DataSource IsNot Nothing Then
            ThisTemplate.PivotLayout = New System.IO.MemoryStream
            Grid.SaveLayoutToStream(ThisTemplate.PivotLayout, OptionsLayoutBase.FullLayout)
            ThisTemplate.PivotLayout.Position = 0
        End If
        If GridView1.DataSource IsNot Nothing Then
            ThisTemplate.DataLayout = New System.IO.MemoryStream
            GridView1.SaveLayoutToStream(ThisTemplate.DataLayout, OptionsLayoutBase.FullLayout)
            ThisTemplate.DataLayout.Position = 0

        End If
    End Sub
    ''' <summary>
    ''' Layouts are captured before writing so the file holds the current arrangement. The file
    ''' written is the current template path.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As System.EventArgs) Handles btnSave.Click
        Try
            StoreLayouts()
            ThisTemplate.Save(template)
        Catch ex As Exception
            QDAPI.Common.MsgBox(My.Resources.CantSaveTemplate & vbCrLf & ex.Message, MsgBoxStyle.Critical, My.Resources.General_Error)
        End Try

    End Sub

    ''' <summary>
    ''' After a successful save, the new file becomes the current template, is recorded as recently
    ''' used and is selected in the combo. Its folder becomes templatePath. Cancelling changes
    ''' nothing.
    ''' </summary>
    Private Sub btnSaveAs_Click(sender As System.Object, e As System.EventArgs) Handles btnSaveAs.Click
        Try
            Dim dlgSaveLayout As New SaveFileDialog
            dlgSaveLayout.Title = My.Resources.SavePivotTemplate
            Dim filter As String = My.Resources.PivotTemplates
            dlgSaveLayout.Filter = filter
            dlgSaveLayout.CheckPathExists = True
            If templatePath <> "" Then
                dlgSaveLayout.InitialDirectory = templatePath
            End If
            If dlgSaveLayout.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The chosen name is read before the dialog is disposed.
                Dim filename As String = dlgSaveLayout.FileName
                dlgSaveLayout.Dispose()
                If dlgSaveLayout.FileName = "" Then
                    Exit Sub
                End If
                If System.IO.Path.GetDirectoryName(dlgSaveLayout.FileName) <> "" Then
                    templatePath = System.IO.Path.GetDirectoryName(dlgSaveLayout.FileName)
                End If
                StoreLayouts()
                ThisTemplate.Save(filename)
                template = filename
                Dim rcent As New clRecentTemplates(RecentTemplateFile)
                If template <> "" Then
                    rcent.ProfileUsed(template)
                End If
                AdaptTemplateCombo(template)
            Else
                dlgSaveLayout.Dispose()
                Exit Sub
            End If
            Exit Sub

        Catch ex As Exception
            QDAPI.Common.MsgBox(My.Resources.CantSaveTemplate & vbCrLf & ex.Message, MsgBoxStyle.Critical, My.Resources.General_Error)
        End Try
    End Sub
    ''' <summary>
    ''' Switches to another template file in place when it is compatible with the fields already
    ''' built. Compatible means the same MasterEstimate, the same number of entries, and every entry
    ''' present with the same Selected, Sum, Min, Max, Avg and Cnt flags. Only then can its saved
    ''' layout be restored over the current pivot fields. Otherwise the user chooses between keeping
    ''' the current template and closing the form with DialogResult.Retry and WantedTemplate set.
    ''' </summary>
    Private Sub LoadTemplate(filename As String)
        Dim newtemplate As QDAPI.PivotTemplate = QDAPI.PivotTemplate.Load_template(filename)
        Dim incompatible As Boolean = False


        If newtemplate.MasterEstimate <> ThisTemplate.MasterEstimate Then
            incompatible = True
        Else
            ' Equal counts plus every new name being found means both templates hold the same set
            ' of names.
            If newtemplate.SelectedFields.Count <> ThisTemplate.SelectedFields.Count Then
                incompatible = True
            Else
                For Each newfield As QDAPI.PivotTemplate.FieldInfo In newtemplate.SelectedFields.Values
                    If Not ThisTemplate.SelectedFields.ContainsKey(newfield.FieldName) Then
                        incompatible = True
                        Exit For

                    Else
                        Dim OldField As QDAPI.PivotTemplate.FieldInfo = ThisTemplate.SelectedFields(newfield.FieldName)

                        If newfield.Avg <> OldField.Avg OrElse newfield.Sum <> OldField.Sum OrElse newfield.Min <> OldField.Min OrElse newfield.Max <> OldField.Max OrElse newfield.Cnt <> OldField.Cnt OrElse newfield.Selected <> OldField.Selected Then
                            incompatible = True
                            Exit For
                        End If
                    End If
                Next

            End If

        End If

        If incompatible Then
            ' No is the default answer. Declining re-selects the current template in the combo,
            ' undoing the user's pick without another load because Busy is raised there.
            If QDAPI.Common.MsgBox(My.Resources.NotCompatible, MsgBoxStyle.YesNo, "", MsgBoxResult.No) = MsgBoxResult.Yes Then
                WantedTemplate = filename
                Me.DialogResult = DialogResult.Retry
                Me.Close()
                Exit Sub
            Else
                AdaptTemplateCombo(template)
                Exit Sub
            End If
        End If
        template = filename
        AdaptTemplateCombo(template)

        AdaptflagsAccordingToGrid()
        ' In RawMode only the flat layout is restored. Otherwise the pivot layout is restored and
        ' collapsed, and the pivot comes back to the front if drill-down rows were showing.
        If RawMode Then
            If newtemplate.DataLayout IsNot Nothing Then
                newtemplate.DataLayout.Position = 0
                GridView1.RestoreLayoutFromStream(newtemplate.DataLayout, OptionsLayoutBase.FullLayout)
            End If
        Else
            If newtemplate.PivotLayout IsNot Nothing Then
                newtemplate.PivotLayout.Position = 0
                Grid.RestoreLayoutFromStream(newtemplate.PivotLayout, OptionsLayoutBase.FullLayout)
                Grid.CollapseAll()
            End If
            SwitchToPivotGrid()
        End If
        ' ThisTemplate is replaced before the checkbox changes, so its CheckedChanged handler
        ' writes the flag into the new template and refilters. When the flags match, the checkbox
        ' is untouched and no event fires.
        If ThisTemplate.IncludeOverhead <> newtemplate.IncludeOverhead Then
            ThisTemplate = newtemplate
            chkOverhead.Checked = ThisTemplate.IncludeOverhead
        Else
            ThisTemplate = newtemplate
        End If
    End Sub
    Private Sub AdaptflagsAccordingToGrid()
    End Sub
    ''' <summary>
    ''' The dialog starts in templatePath when one is known. Any failure, including an unreadable
    ''' template, is reported with the load error message.
    ''' </summary>
    Private Sub btnLoad_Click(sender As Object, e As System.EventArgs) Handles btnLoad.Click
        Try
            Dim dlgLoadLayout As New OpenFileDialog
            dlgLoadLayout.Title = My.Resources.LoadPivotTemplate
            Dim filter As String = My.Resources.PivotTemplates
            dlgLoadLayout.Filter = filter

            If templatePath <> "" Then
                dlgLoadLayout.InitialDirectory = templatePath
            End If
            If dlgLoadLayout.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim FileName As String = dlgLoadLayout.FileName
                dlgLoadLayout.Dispose()
                LoadTemplate(FileName)
            Else
                dlgLoadLayout.Dispose()
            End If
            Exit Sub

        Catch ex As Exception
            QDAPI.Common.MsgBox(My.Resources.CantLoadTemplate & vbCrLf & ex.Message, MsgBoxStyle.Critical, My.Resources.General_Error)

        End Try
    End Sub

    ''' <summary>
    ''' Flips the remembered state and applies it to every pivot row and column group.
    ''' </summary>
    Private Sub btnExpand_Click(sender As System.Object, e As System.EventArgs) Handles btnExpand.Click
        Try
            collapsed = Not collapsed
            If collapsed Then
                Grid.CollapseAll()
            Else
                Grid.ExpandAll()
            End If
        Catch ex As Exception
            QDAPI.Common.MsgBox(My.Resources.CantExpandGrid & vbCrLf & ex.Message, MsgBoxStyle.Critical, My.Resources.General_Error)

        End Try
    End Sub

    ''' <summary>
    ''' Previews whichever control is in front.
    ''' </summary>
    Private Sub btnPrint_Click(sender As System.Object, e As System.EventArgs) Handles btnPrint.Click
        Try

            If DataGridVisible Then
                DataGrid.ShowRibbonPrintPreview()
            Else
                Grid.ShowRibbonPrintPreview()
            End If
        Catch ex As OutOfMemoryException
            QDAPI.Common.MsgBox(String.Format(My.Resources.OutOfMemory, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
        Catch ex As Exception
            QDAPI.Common.MsgBox(My.Resources.ErrorDuringPrinting & vbCrLf & ex.Message, MsgBoxStyle.Critical, My.Resources.General_Error)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the field list of the control in front: an open, visible list is destroyed, and
    ''' otherwise a new one is shown.
    ''' </summary>
    Private Sub btnShowList_Click(sender As System.Object, e As System.EventArgs) Handles btnShowList.Click

        Try

            If DataGridVisible Then
                If GridView1.CustomizationForm IsNot Nothing AndAlso GridView1.CustomizationForm.Visible Then
                    GridView1.DestroyCustomization()
                Else
                    GridView1.ShowCustomization()
                End If


            Else
                If Grid.CustomizationForm IsNot Nothing AndAlso Grid.CustomizationForm.Visible Then
                    Grid.DestroyCustomization()
                Else
                    Grid.FieldsCustomization()
                End If


            End If
        Catch ex As Exception
            QDAPI.Common.MsgBox(My.Resources.CannotShowTheList & vbCrLf & ex.Message, MsgBoxStyle.Critical, My.Resources.General_Error)
        End Try

    End Sub

    ''' <summary>
    ''' Items are template file paths. Changes made while Busy is True are ignored.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbTemplate.SelectedIndexChanged
        Try
            If Not Busy Then
                LoadTemplate(CStr(cmbTemplate.SelectedItem))
            End If
        Catch ex As Exception
            QDAPI.Common.MsgBox(My.Resources.CantLoadTemplate & vbCrLf & ex.Message, MsgBoxStyle.Critical, My.Resources.General_Error)
        End Try
    End Sub
    ''' <summary>
    ''' Records CurrentTemplate as used, refills the combo from the recent-template list and selects
    ''' it, or selects the first item when it is not listed. Busy stays True throughout, so these
    ''' programmatic selection changes do not reload a template.
    ''' </summary>
    Private Sub AdaptTemplateCombo(CurrentTemplate As String)
        Busy = True
        Dim rcent As New clRecentTemplates(RecentTemplateFile)
        If CurrentTemplate <> "" Then
            rcent.ProfileUsed(CurrentTemplate)
        End If
        cmbTemplate.Items.Clear()
        Dim filelist As List(Of String) = rcent.ProfileFiles
        cmbTemplate.Items.AddRange(filelist.ToArray)
        If filelist.Contains(CurrentTemplate) Then
            cmbTemplate.SelectedItem = CurrentTemplate
        Else
            If cmbTemplate.Items.Count > 0 Then
                cmbTemplate.SelectedIndex = 0
            End If
        End If
        Busy = False
    End Sub

    ''' <summary>
    ''' In configure mode the layouts are written into ThisTemplate before closing. Template files
    ''' are written only by the save buttons.
    ''' </summary>
    Private Sub btnClose_Click(sender As System.Object, e As System.EventArgs) Handles btnClose.Click
        If template = "" Then
            StoreLayouts()
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Clears every filter on the control in front.
    ''' </summary>
    Private Sub btnClearFilters_Click(sender As System.Object, e As System.EventArgs) Handles btnClearFilters.Click
        Try
            If DataGridVisible Then
                For Each colm As GridColumn In GridView1.Columns
                    colm.ClearFilter()
                Next
                GridView1.ActiveFilter.Clear()
            Else
                For Each colm As PivotGridField In Grid.Fields
                    ' An empty list of excluded values excludes nothing, so all values show again.
                    colm.FilterValues.Clear()
                    colm.FilterValues.FilterType = PivotFilterType.Excluded
                    colm.SummaryFilter.Clear()
                Next
                ' The prefilter is switched off rather than cleared, so its criteria remain.
                Grid.Prefilter.Enabled = False
            End If

        Catch ex As Exception
            QDAPI.Common.MsgBox(My.Resources.ErrorClearingFilters & vbCrLf & ex.Message, MsgBoxStyle.Critical, My.Resources.General_Error)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the choice in the template and refilters tbl.DefaultView, which both the pivot and
    ''' the RawMode grid read. The checkbox is disabled while drill-down rows are shown, since those
    ''' come from a cell's drill-down source instead.
    ''' </summary>
    Private Sub chkOverhead_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkOverhead.CheckedChanged
        Try
            ThisTemplate.IncludeOverhead = chkOverhead.Checked
            If Not chkOverhead.Checked Then
                tbl.DefaultView.RowFilter = "[BoQHexIndex] <> 'ZZZZZZZZZZZZZZZZZZZZZZZZ'"
            Else
                tbl.DefaultView.RowFilter = Nothing
            End If
            If DataGridVisible Then
                GridView1.RefreshData()
            Else
                Grid.RefreshData()
            End If
        Catch ex As Exception
            QDAPI.Common.MsgBox(My.Resources.ErrorOverheadIncluding & vbCrLf & ex.Message, MsgBoxStyle.Critical, My.Resources.General_Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the records behind the double-clicked cell in the data grid. On failure the data grid
    ''' is unbound so no partial data stays.
    ''' </summary>
    Private Sub Grid_CellDoubleClick(sender As Object, e As DevExpress.XtraPivotGrid.PivotCellEventArgs) Handles Grid.CellDoubleClick
        Try
            Dim dataSource As PivotDrillDownDataSource = e.CreateDrillDownDataSource()
            SwitchToDataGrid(dataSource)
        Catch ex As OutOfMemoryException
            DataGrid.DataSource = Nothing
            QDAPI.Common.MsgBox(String.Format(My.Resources.OutOfMemory, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
        Catch ex As Exception
            DataGrid.DataSource = Nothing
            QDAPI.Common.MsgBox(My.Resources.ErrorLoadingDataGrid & vbCrLf & ex.Message, MsgBoxStyle.Critical, My.Resources.General_Error)
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing if the pivot is already in front. Otherwise it unbinds the data grid, restores
    ''' the pivot-only buttons and closes the data grid's field list.
    ''' </summary>
    Private Sub SwitchToPivotGrid()
        If DataGridVisible Then
            DataGrid.DataSource = Nothing
            Grid.BringToFront()
            DataGridVisible = False
            btnPivot.Enabled = False
            btnExpand.Enabled = True
            chkOverhead.Enabled = True
            If GridView1.CustomizationForm IsNot Nothing AndAlso GridView1.CustomizationForm.Visible Then
                GridView1.DestroyCustomization()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Brings the data grid to the front, bound either to the whole view in RawMode or to the given
    ''' drill-down source. A saved DataLayout is restored if present; otherwise a default column
    ''' order is built. Captions and formats then come from the template and, outside RawMode,
    ''' missing columns are added from the pivot fields.
    ''' </summary>
    Private Sub SwitchToDataGrid(datasource As Object)
        If RawMode Then
            DataGrid.DataSource = tbl.DefaultView
        Else
            DataGrid.DataSource = datasource
            btnPivot.Enabled = True
        End If

        btnExpand.Enabled = False
        If Not RawMode Then
            chkOverhead.Enabled = False
        End If
        If Grid.CustomizationForm IsNot Nothing AndAlso Grid.CustomizationForm.Visible Then
            Grid.DestroyCustomization()
        End If
        ' Rewound because the stream may already have been read.
        If ThisTemplate.DataLayout IsNot Nothing Then
            ThisTemplate.DataLayout.Position = 0
            GridView1.RestoreLayoutFromStream(ThisTemplate.DataLayout, OptionsLayoutBase.FullLayout)
        Else
            For Each column As GridColumn In GridView1.Columns
                column.Visible = False
            Next
            ' Keys give the column order: EstimateFile is 1, WBS_Item 2, LineNumber 3, and other
            ' fields 100 plus their position. Keys must be distinct, because SortedList.Add throws
            ' on a duplicate key.
            Dim sortedlist As New SortedList(Of Integer, GridColumn)
            If RawMode Then
                For Each dtc As DataColumn In tbl.Columns
                    Select Case dtc.ColumnName
                        Case "EstimateFile"
                            GridView1.Columns(dtc.ColumnName).Visible = True
                            sortedlist.Add(1, GridView1.Columns(dtc.ColumnName))
                        Case "WBS_Item"
                            GridView1.Columns(dtc.ColumnName).Visible = True
                            sortedlist.Add(2, GridView1.Columns(dtc.ColumnName))
                        Case "LineNumber"
                            GridView1.Columns(dtc.ColumnName).Visible = True
                            sortedlist.Add(3, GridView1.Columns(dtc.ColumnName))
                        Case Else
                            If ThisTemplate.SelectedFields.ContainsKey(dtc.ColumnName) Then
                                Dim fieldinfo As QDAPI.PivotTemplate.FieldInfo = ThisTemplate.SelectedFields(dtc.ColumnName)
                                If fieldinfo.PositionOfField > 0 Then
                                    GridView1.Columns(dtc.ColumnName).Visible = True
                                    ' Only template fields with a positive PositionOfField are
                                    ' shown; position 4, for example, becomes key 104.
                                    sortedlist.Add(100 + fieldinfo.PositionOfField, GridView1.Columns(dtc.ColumnName))
                                End If
                            End If


                    End Select


                Next
            Else
                ' Columns follow pivot placement, with row fields before column fields before data
                ' fields. For example, row fields Manufacturer (area index 0) and Family (1) plus
                ' data field TotalCost (0) get keys 100, 101 and 2000, shown after EstimateFile at
                ' key 1. Fields in the filter area, and hidden fields, stay hidden.
                For Each fld As PivotGridField In Grid.Fields
                    If GridView1.Columns(fld.FieldName) IsNot Nothing Then
                        Select Case fld.FieldName
                            Case "EstimateFile"
                                GridView1.Columns(fld.FieldName).Visible = True
                                sortedlist.Add(1, GridView1.Columns(fld.FieldName))
                            Case "WBS_Item"
                                GridView1.Columns(fld.FieldName).Visible = True
                                sortedlist.Add(2, GridView1.Columns(fld.FieldName))
                            Case "LineNumber"
                                GridView1.Columns(fld.FieldName).Visible = True
                                sortedlist.Add(3, GridView1.Columns(fld.FieldName))
                            Case Else
                                If fld.Area <> PivotArea.FilterArea AndAlso fld.Visible Then
                                    GridView1.Columns(fld.FieldName).Visible = True
                                    Select Case fld.Area
                                        Case PivotArea.RowArea
                                            sortedlist.Add(fld.AreaIndex + 100, GridView1.Columns(fld.FieldName))
                                        Case PivotArea.ColumnArea
                                            sortedlist.Add(fld.AreaIndex + 1000, GridView1.Columns(fld.FieldName))
                                        Case PivotArea.DataArea
                                            sortedlist.Add(fld.AreaIndex + 2000, GridView1.Columns(fld.FieldName))
                                    End Select

                                End If
                        End Select
                    End If

                Next
            End If
            ' Visible indexes count up from 0 in key order. Keys below 10, the three fixed
            ' columns, also become ascending sort columns in that order.
            Dim counter As Integer = 0
            For Each order As Integer In sortedlist.Keys
                Dim column As GridColumn = sortedlist(order)
                column.VisibleIndex = counter
                If order < 10 Then
                    column.SortIndex = order
                    column.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
                End If
                counter += 1
            Next


        End If

        ' Columns not in the template are hidden from the customization form, except EstimateFile,
        ' which stays available.
        For Each column As GridColumn In GridView1.Columns
            If ThisTemplate.SelectedFields.ContainsKey(column.FieldName) Then
                Dim fieldinfo As QDAPI.PivotTemplate.FieldInfo = ThisTemplate.SelectedFields(column.FieldName)
                column.Caption = fieldinfo.ShownNameCurNoSlash(MyAPI)
                AdaptFormatting(column, fieldinfo)
            ElseIf column.FieldName <> "EstimateFile" Then
                column.OptionsColumn.ShowInCustomizationForm = False
            End If
        Next
        If Not RawMode Then
            'copy formatting from PivotGrid to datagrid
            For Each fld As PivotGridField In Grid.Fields
                ' Adds a data grid column for each pivot field that is available in the field list
                ' and is not a Min, Max, Avg or Count variant, if the grid lacks one. Caption,
                ' format, back colour and alignment are copied from the pivot field with that
                ' name.
                If fld.Options.ShowInCustomizationForm AndAlso fld.SummaryType <> PivotSummaryType.Max AndAlso fld.SummaryType <> PivotSummaryType.Min AndAlso fld.SummaryType <> PivotSummaryType.Average AndAlso fld.SummaryType <> PivotSummaryType.Count Then
                    If GridView1.Columns(fld.FieldName) Is Nothing Then
                        GridView1.Columns.AddField(fld.FieldName)
                        GridView1.Columns(fld.FieldName).Caption = Grid.Fields.Item(fld.FieldName).Caption
                        GridView1.Columns(fld.FieldName).DisplayFormat.FormatType = Grid.Fields.Item(fld.FieldName).CellFormat.FormatType
                        GridView1.Columns(fld.FieldName).DisplayFormat.FormatString = Grid.Fields.Item(fld.FieldName).CellFormat.FormatString
                        GridView1.Columns(fld.FieldName).AppearanceCell.BackColor = Grid.Fields.Item(fld.FieldName).Appearance.Cell.BackColor
                        GridView1.Columns(fld.FieldName).AppearanceCell.TextOptions.HAlignment = Grid.Fields.Item(fld.FieldName).Appearance.Cell.TextOptions.HAlignment

                    End If
                End If
            Next
        Else
            'copy formatting from template
            For Each dtc As DataColumn In tbl.Columns
                ' In RawMode, template fields without a column get one formatted from the
                ' template.
                If GridView1.Columns(dtc.ColumnName) Is Nothing AndAlso ThisTemplate.SelectedFields.ContainsKey(dtc.ColumnName) Then
                    GridView1.Columns.AddField(dtc.ColumnName)
                    AdaptFormatting(GridView1.Columns(dtc.ColumnName), ThisTemplate.SelectedFields(dtc.ColumnName))
                End If
            Next
        End If

        DataGrid.Refresh()
        DataGrid.BringToFront()

        ' Set last, so the flag changes only after the data grid is fully prepared.
        DataGridVisible = True
    End Sub

    ''' <summary>
    ''' Layouts are stored while the data grid is still bound, because SwitchToPivotGrid unbinds it
    ''' and StoreLayouts skips unbound controls.
    ''' </summary>
    Private Sub btnPivot_Click(sender As System.Object, e As System.EventArgs) Handles btnPivot.Click
        If DataGridVisible AndAlso Not RawMode Then
            StoreLayouts()

            SwitchToPivotGrid()

        End If
    End Sub

    ''' <summary>
    ''' Builds the view as the Load handler does, captures the resulting layouts and returns
    ''' ThisTemplate. Build errors are reported, but the template is still returned with whatever
    ''' layouts could be stored.
    ''' </summary>
    Public Function AdaptDefaultTemplate() As QDAPI.PivotTemplate
        Try
            chkOverhead.Checked = ThisTemplate.IncludeOverhead
            If RawMode Then
                SwitchToDataGrid(tbl)
            Else
                CreatePivotTable()
                AdaptflagsAccordingToGrid()
            End If
        Catch ex As OutOfMemoryException
            QDAPI.Common.MsgBox(String.Format(My.Resources.OutOfMemory, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning)

        Catch ex As Exception
            QDAPI.Common.MsgBox(My.Resources.CantLoadPivotGrid & vbCrLf & ex.Message, MsgBoxStyle.Critical, My.Resources.General_Error)
        End Try
        StoreLayouts()
        Return ThisTemplate

    End Function
    ''' <summary>
    ''' The export to Excel routine of DevExpress does not export number formatting
    ''' This sub corrects the formating
    ''' </summary>
    ''' <param name="filename">Complete path of temporary exported file to correct</param>
    Public Sub CorrectFormatting(ByVal filename As String)
        ' The pivot fields in each area determine where the exported header rows and columns end.
        Dim Vfields As List(Of PivotGridField) = Grid.GetFieldsByArea(PivotArea.RowArea)
        Dim HFields As List(Of PivotGridField) = Grid.GetFieldsByArea(PivotArea.ColumnArea)
        Dim THfields As List(Of PivotGridField) = Grid.GetFieldsByArea(PivotArea.FilterArea)
        Dim Datafields As List(Of PivotGridField) = Grid.GetFieldsByArea(PivotArea.DataArea)
        ' Opens the exported file with SpreadsheetGear using the application culture. It then
        ' rewrites number formats and saves over the same file.
        Dim wbtmp As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook(filename, System.Windows.Forms.Application.CurrentCulture)
        Dim wshtmp As SpreadsheetGear.IWorksheet = wbtmp.ActiveWorksheet
        Select Case Datafields.Count
            ' Without data fields nothing is changed and the file is not saved.
            Case 0
                Exit Sub
            Case 1
                Dim datafieldname As String = Datafields(0).FieldName
                If ThisTemplate.SelectedFields.ContainsKey(datafieldname) Then
                    Dim fieldinfo As QDAPI.PivotTemplate.FieldInfo = ThisTemplate.SelectedFields(datafieldname)
                    ' The merge width of the bottom-left used cell is taken as the number of
                    ' row-header columns; an unmerged cell gives 1. For example, a width of 2 with
                    ' one filter field and three column fields makes TitleRows 4 + 2 = 6.
                    ' Formatting then covers rows from zero-based index 6 and columns from index 2
                    ' to the end.
                    Dim Hrows As Integer = wshtmp.Cells(wshtmp.UsedRange.RowCount - 1, 0).MergeArea.ColumnCount
                    Dim TitleRows As Integer = 2 '2 standard + 2 extra for filter values
                    If THfields.Count > 0 Then
                        TitleRows = 4
                    End If
                    If HFields.Count > 1 Then
                        TitleRows += (HFields.Count() - 1)
                    End If
                    ' The range is formatted only when the sheet extends past the header rows and
                    ' columns.
                    If wshtmp.UsedRange.RowCount > TitleRows AndAlso wshtmp.UsedRange.ColumnCount > Hrows Then
                        Dim rng = wshtmp.Cells(TitleRows, Hrows, wshtmp.UsedRange.RowCount - 1, wshtmp.UsedRange.ColumnCount - 1)
                        ' FormatNumberToGlobal turns the template's field format and number format
                        ' into the workbook number format.
                        rng.NumberFormat = QDAPI.clGlobalization.FormatNumberToGlobal(fieldinfo.FieldFormat, fieldinfo.NumberFormat)
                    End If
                End If
            Case Else
                ' With several data fields, their captions form a header row at index Titlerows.
                ' Each data field is located by matching that row's text to its caption.
                Dim Titlerows As Integer = 2
                If THfields.Count > 0 Then
                    Titlerows = 4
                End If
                If Datafields.Count > 1 AndAlso HFields.Count > 1 Then
                    Titlerows += (HFields.Count() - 1)
                End If
                For Each datafield As PivotGridField In Datafields
                    Dim datafieldname As String = datafield.FieldName
                    If ThisTemplate.SelectedFields.ContainsKey(datafieldname) Then
                        Dim fieldinfo As QDAPI.PivotTemplate.FieldInfo = ThisTemplate.SelectedFields(datafieldname)
                        For i As Integer = 0 To wshtmp.UsedRange.ColumnCount - 1
                            ' Every column whose header equals the caption is formatted from the
                            ' next row down. A data field repeated under several column values is
                            ' therefore covered each time.
                            If wshtmp.Cells(Titlerows, i).Text = datafield.Caption Then
                                Dim rng As SpreadsheetGear.IRange = wshtmp.Cells(Titlerows + 1, i, wshtmp.UsedRange.RowCount - 1, i)
                                rng.NumberFormat = QDAPI.clGlobalization.FormatNumberToGlobal(fieldinfo.FieldFormat, fieldinfo.NumberFormat)
                            End If
                        Next
                    End If
                Next
        End Select
        wbtmp.Save()
    End Sub
End Class
