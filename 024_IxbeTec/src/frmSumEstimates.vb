' Collects a sorted list of estimate file paths and a pivot template picked from a
' recent-templates list. It loads their combined data into a DataTable through the common API and
' turns date fields from Julian day doubles into DateTime. It then shows the result in a pivot or
' raw-data grid. The table is cached in dt and reused until the estimate list or template changes,
' which is tracked through LoadedFromFile. The single-estimate constructor serves the public
' functions, which load one estimate's data and return an adapted template or an exported workbook
' without using the list.
Imports System.IO
Imports DevExpress.Export
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Native
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing.Printing
Imports SpreadsheetGear.Windows.Forms
Imports MelneRia
Imports QDAPI
Public Class frmSumEstimates
    ''' <summary>
    ''' Kept free of duplicates and re-sorted after every add or remove; the list box is always
    ''' rebuilt from this list, never edited directly.
    ''' </summary>
    Private estimates As New List(Of String)
    ''' <summary>
    ''' Set only by the single-estimate constructor; when it is Nothing, the public functions return
    ''' their input or Nothing without loading data.
    ''' </summary>
    Private estimate As QDAPI.Estimate
    Private commonApi As QDAPI.Common
    ''' <summary>
    ''' Last loaded data, reused by GetData and rewritten in place by AdaptDataTable; set to Nothing
    ''' after a failed load so the next call reloads.
    ''' </summary>
    Dim dt As DataTable
    ''' <summary>
    ''' Template path dt was built from; reset to "" whenever the estimates or the template content
    ''' change, so GetData reloads even if the path is unchanged.
    ''' </summary>
    Dim LoadedFromFile As String
    Private Settings As IXDAZASettingsMain

    ''' <summary>
    ''' Settings must be read before AdaptTemplateCombo runs, because the combo fill needs the user
    ''' path from the API.
    ''' </summary>
    Sub New(ByVal MyAPI As QDAPI.Common)

        commonApi = MyAPI
        Settings = MyAPI.IXDAZAModuleSettings
        InitializeComponent()

        Call AdaptTemplateCombo("")
        ' Common.Progress is a shared event, so it holds a reference to this form until the
        ' handler is removed in the Disposed handler.
        AddHandler Common.Progress, AddressOf ProgressEstimate

    End Sub

    ''' <summary>
    ''' Does not subscribe to progress events, so the waiting bar is driven only by StopAllProcesses
    ''' calls in the public functions.
    ''' </summary>
    Sub New(ByVal estimate As QDAPI.Estimate)

        ' This call is required by the designer.
        Me.estimate = estimate
        commonApi = estimate.MyAPI
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Only LoadingData is handled, with Text carrying the full file path; for "C:\d\a.qdv" the bar
    ''' shows "a.qdv". Protected files stop the bar instead of starting it.
    ''' </summary>
    Private Sub ProgressEstimate(ProgressId As QDAPI.Estimate.ProgressEvents, Text As String)
        Select Case ProgressId
            Case QDAPI.Estimate.ProgressEvents.LoadingData
                Dim FileName As String = Path.GetFileName(Text)
                If commonApi.IsFileProtected(Text) Then
                    If clGuiWrapper.MainWaitingBar IsNot Nothing Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
                Else
                    If clGuiWrapper.MainWaitingBar IsNot Nothing Then clGuiWrapper.MainWaitingBar.StartProcess(String.Format(My.Resources.Resources.LoadingDataFrom, FileName), 100, True, False)

                End If
        End Select
    End Sub

    Private Sub btnAddEstimates_Click(sender As Object, e As EventArgs) Handles btnAddEstimates.Click
        Try
            Dim OpenFileDlg As New OpenFileDialog()
            OpenFileDlg.Title = My.Resources.Resources.SelectEstimates

            'l'object OpenFileDlg doit disposer d'un filtre sur les fichiers d'évaluation
            With OpenFileDlg
                ' The dialog starts with an empty filter, so this yields just the estimate filter.
                .Filter = .Filter & My.Resources.Resources.EstimateSettings_Dlg_Filter1

            End With

            OpenFileDlg.Multiselect = True
            If Settings.DirEstimates <> "" Then
                OpenFileDlg.InitialDirectory = Settings.DirEstimates
            End If

            OpenFileDlg.CheckFileExists = True
            OpenFileDlg.ShowDialog()
            ' A cancelled dialog leaves FileNames empty, so the list is only rebuilt. Any
            ' genuinely new path clears LoadedFromFile so the cached table is discarded.
            For Each file As String In OpenFileDlg.FileNames
                If Not estimates.Contains(file) Then
                    LoadedFromFile = ""
                    estimates.Add(file)
                End If
            Next
            estimates.Sort()
            lstEstimates.Items.Clear()
            lstEstimates.Items.AddRange(estimates.ToArray)
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
        ' Runs outside the Try so the buttons reflect the list even after an error.
        EnableButtons()
    End Sub

    Private Sub btnRemoveEstimate_Click(sender As Object, e As EventArgs) Handles btnRemoveEstimate.Click
        ' Only the backing list changes inside the loop; the list box items are cleared
        ' afterwards, so SelectedItems stays valid while iterating.
        For Each item As String In lstEstimates.SelectedItems
            If estimates.Contains(item) Then
                LoadedFromFile = ""
                estimates.Remove(item)
            End If
        Next
        estimates.Sort()
        lstEstimates.Items.Clear()
        lstEstimates.Items.AddRange(estimates.ToArray)
        EnableButtons()
    End Sub

    ''' <summary>
    ''' A cancelled dialog returns an empty FileName and changes nothing; otherwise the folder is
    ''' remembered and the file becomes the selected recent template.
    ''' </summary>
    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Dim file As String

        Dim OpenFileDlg As OpenFileDialog
        OpenFileDlg = New OpenFileDialog()

        OpenFileDlg.Title = My.Resources.Resources.LoadPivotTemplate
        OpenFileDlg.Filter = My.Resources.Resources.PivotTemplates
        If Settings.DirPivotTemplates <> "" Then
            OpenFileDlg.InitialDirectory = Settings.DirPivotTemplates
        End If
        OpenFileDlg.ShowDialog()

        file = OpenFileDlg.FileName
        OpenFileDlg.Dispose()
        If OpenFileDlg.FileName <> "" Then
            If Path.GetDirectoryName(OpenFileDlg.FileName) <> "" Then Settings.DirPivotTemplates = Path.GetDirectoryName(OpenFileDlg.FileName)
            AdaptTemplateCombo(OpenFileDlg.FileName)

        End If
    End Sub

    ''' <summary>
    ''' LoadedFromFile is cleared because the template file may have been edited under the same
    ''' path, which GetData's path comparison alone would miss.
    ''' </summary>
    Private Sub btnEditTemplate_Click(sender As Object, e As EventArgs) Handles btnEditTemplate.Click
        Dim templateDialog As New frmPivotTemplate(commonApi, Settings, cmbTemplate.Text)

        If templateDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK And templateDialog.template <> "" Then
            AdaptTemplateCombo(templateDialog.template)
            LoadedFromFile = ""
        End If
        templateDialog.Dispose()
    End Sub

    Private Sub btnNewTemplate_Click(sender As Object, e As EventArgs) Handles btnNewTemplate.Click
        Dim templateDialog As New frmPivotTemplate(commonApi, Settings, "")

        If templateDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK And templateDialog.template <> "" Then
            AdaptTemplateCombo(templateDialog.template)
            LoadedFromFile = ""
        End If
        templateDialog.Dispose()
    End Sub
    ''' <summary>
    ''' The recent list lives in RecentPivotTemplates.dat under the user path. The given template is
    ''' selected if the list contains it, else the first entry; an empty list leaves nothing
    ''' selected. Passing "" only refreshes the list and selects the first entry.
    ''' </summary>
    Private Sub AdaptTemplateCombo(CurrentTemplate As String)
        Dim recent As New clRecentTemplates(commonApi.GetUserPath() & "RecentPivotTemplates.dat")

        If CurrentTemplate <> "" Then
            recent.ProfileUsed(CurrentTemplate)
        End If
        cmbTemplate.Items.Clear()
        Dim files As List(Of String) = recent.ProfileFiles


        cmbTemplate.Items.AddRange(files.ToArray)
        If files.Contains(CurrentTemplate) Then
            cmbTemplate.SelectedItem = CurrentTemplate
        Else
            If cmbTemplate.Items.Count > 0 Then cmbTemplate.SelectedIndex = 0
        End If


    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

    ''' <summary>
    ''' Columns are copied to an array first because the loop adds and removes columns, which would
    ''' break enumeration of the live collection. Each date field is renamed to a temporary name,
    ''' and a new DateTime column under the original name is added at the end. Converted values are
    ''' copied in and the temporary column is dropped, so date columns move to the end of the column
    ''' order. DBNull cells stay empty.
    ''' </summary>
    Private Sub AdaptDataTable(template As QDAPI.PivotTemplate)
        ' The bar started here is stopped by the caller, either in GetData's Finally or in the
        ' public functions.
        If clGuiWrapper.MainWaitingBar IsNot Nothing Then clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.Resources.ConvertJulianDates, 100, True, False)

        Dim cols As DataColumn() = New DataColumn(dt.Columns.Count - 1) {}
        dt.Columns.CopyTo(cols, 0)
        dt.BeginLoadData()
        For Each col As DataColumn In cols
            'convert all the dates from julian doubles to datetime
            If template.SelectedFields.ContainsKey(col.ColumnName) AndAlso template.SelectedFields(col.ColumnName).FieldFormat = Ixdaza.CommonApi.FieldFormat.Date Then
                Dim dateColumnName As String = col.ColumnName
                Dim dateColumn As New DataColumn(dateColumnName, GetType(DateTime))
                dt.Columns.Item(col.ColumnName).ColumnName = "IXDAZA123456TMP"
                dt.Columns.Add(dateColumn)
                For Each row As DataRow In dt.Rows
                    If Not IsDBNull(row.Item("IXDAZA123456TMP")) Then
                        ' The Julian day double is passed to Common.DateTimeFromJulianDay with 0
                        ' as its second argument.
                        row.Item(dateColumnName) = Common.DateTimeFromJulianDay(CDbl(row.Item("IXDAZA123456TMP")), 0)
                        row.AcceptChanges()
                    End If
                Next
                dt.Columns.Remove("IXDAZA123456TMP")
            End If
        Next
        dt.EndLoadData()
        dt.AcceptChanges()

    End Sub

    ''' <summary>
    ''' Reloads when nothing is cached, the template text differs from the one used, or dt is
    ''' Nothing. LoadedFromFile is set before fetching, so a failed fetch relies on dt being Nothing
    ''' to force the next reload. Errors are reported here and not rethrown; callers must test dt
    ''' afterwards.
    ''' </summary>
    Private Sub GetData()
        'If the Datatable has not been loaded yet, we load it
        Try

            If LoadedFromFile = "" OrElse (LoadedFromFile <> cmbTemplate.Text) OrElse dt Is Nothing Then
                Dim template As QDAPI.PivotTemplate = QDAPI.PivotTemplate.Load_template(cmbTemplate.Text)
                LoadedFromFile = cmbTemplate.Text
                dt = commonApi.GetDataFromEstimates(estimates, template, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                ' Exit Sub inside Try still runs the Finally, so the waiting bar is stopped.
                If dt Is Nothing Then Exit Sub
                Call AdaptDataTable(template)
            End If
        Catch ex As OutOfMemoryException
            dt = Nothing
            GC.Collect()
            Common.MsgBox(String.Format(My.Resources.Resources.OutOfMemory, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)

        Catch ex As Exception
            dt = Nothing
            GC.Collect()

            Common.MsgBox(My.Resources.Resources.CantGetDataFromEstimates & vbCrLf & ex.Message, MsgBoxStyle.Critical, My.Resources.Resources.General_Error, Nothing)

        Finally
            If clGuiWrapper.MainWaitingBar IsNot Nothing Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
        End Try
    End Sub

    ''' <summary>
    ''' A Retry result means another template was requested from the grid. The combo then selects it
    ''' and the loop goes back to GetData, which reloads because the text now differs. An empty
    ''' WantedTemplate ends the loop.
    ''' </summary>
    Private Sub btnPivot_Click(sender As Object, e As EventArgs) Handles btnPivot.Click
        Dim piv As frmPivotGrid
        Try
retry:
            GetData()
            If dt Is Nothing Then Exit Sub
            piv = New frmPivotGrid(dt, cmbTemplate.Text, False, commonApi, Settings.DirPivotTemplates, commonApi.GetUserPath() & "RecentPivotTemplates.dat", Nothing)

            'If the result is DialogResult.Retry
            If piv.ShowDialog(Me) = System.Windows.Forms.DialogResult.Retry Then
                Dim template As String = piv.WantedTemplate
                Settings.DirPivotTemplates = piv.LastUsedTemplatePath
                piv.Dispose()
                If template = "" Then

                    Exit Sub
                Else
                    AdaptTemplateCombo(template)
                    GoTo retry
                End If
            Else
                Settings.DirPivotTemplates = piv.LastUsedTemplatePath
                ' Refreshes the recent list and resets the selection to its first entry, not to
                ' the template just used.
                AdaptTemplateCombo("")
                piv.Dispose()
            End If

        Catch ex As OutOfMemoryException
            Common.MsgBox(String.Format(My.Resources.Resources.OutOfMemory, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
            dt = Nothing
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as the pivot button with the raw-data flag set, except that a normal close does
    ''' not refresh the template combo.
    ''' </summary>
    Private Sub btnRawdata_Click(sender As Object, e As EventArgs) Handles btnRawdata.Click
        Dim piv As frmPivotGrid
        Try
retry:
            GetData()
            If dt Is Nothing Then Exit Sub


            piv = New frmPivotGrid(dt, cmbTemplate.Text, True, commonApi, Settings.DirPivotTemplates, commonApi.GetUserPath() & "RecentPivotTemplates.dat", Nothing)
            'If the result is DialogResult.Retry
            If piv.ShowDialog(Me) = System.Windows.Forms.DialogResult.Retry Then
                Dim template As String = piv.WantedTemplate
                Settings.DirPivotTemplates = piv.LastUsedTemplatePath
                piv.Dispose()
                If template = "" Then
                    Exit Sub
                Else
                    AdaptTemplateCombo(template)
                    GoTo retry
                End If
            Else
                Settings.DirPivotTemplates = piv.LastUsedTemplatePath
                piv.Dispose()
            End If
        Catch ex As OutOfMemoryException
            GC.Collect()
            dt = Nothing
            Common.MsgBox(String.Format(My.Resources.Resources.OutOfMemory, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Drops the cached table and detaches from the shared progress event so the form can be
    ''' collected.
    ''' </summary>
    Private Sub frmSumEstimates_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        dt = Nothing
        RemoveHandler Common.Progress, AddressOf ProgressEstimate
    End Sub

    Private Sub lstEstimates_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstEstimates.SelectedIndexChanged
        EnableButtons()
    End Sub
    ''' <summary>
    ''' Needs at least one estimate and non-empty template text; whether the text names an existing
    ''' file is checked only when GetData loads it.
    ''' </summary>
    Private Sub EnableButtons()
        If lstEstimates.Items.Count > 0 AndAlso cmbTemplate.Text <> "" Then
            btnPivot.Enabled = True
            btnRawdata.Enabled = True
        Else
            btnPivot.Enabled = False
            btnRawdata.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Loads the single estimate's data and builds a pivot grid that is never shown, only to let it
    ''' adapt the template; the grid is built even when dt is Nothing.
    ''' </summary>
    Public Function AdaptDefaultTemplate(PivotTemplate As QDAPI.PivotTemplate) As QDAPI.PivotTemplate
        If estimate IsNot Nothing Then
            dt = commonApi.GetDataFromEstimates(Nothing, PivotTemplate, estimate, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            If dt IsNot Nothing Then AdaptDataTable(PivotTemplate)
            If clGuiWrapper.MainWaitingBar IsNot Nothing Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
            Dim PivGrid As New frmPivotGrid(dt, "", False, commonApi, "", "", PivotTemplate)
            PivotTemplate = PivGrid.AdaptDefaultTemplate()
            PivGrid.Dispose()
        End If
        Return PivotTemplate
    End Function
    ''' <summary>
    ''' The grid is exported WYSIWYG to a temporary xlsx and post-processed by CorrectFormatting.
    ''' The file is then opened with SpreadsheetGear using the current culture. PivotTemplate is
    ''' typed Object, so it is converted at runtime where a PivotTemplate is expected.
    ''' </summary>
    Public Function GetWorkbook(PivotTemplate As Object) As IWorkbook
        If estimate IsNot Nothing Then
            dt = commonApi.GetDataFromEstimates(Nothing, PivotTemplate, estimate, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            If dt IsNot Nothing Then AdaptDataTable(PivotTemplate)
            If clGuiWrapper.MainWaitingBar IsNot Nothing Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
            Dim PivGrid As frmPivotGrid = New frmPivotGrid(dt, "", False, commonApi, "", "", PivotTemplate)
            Dim FileName As String = commonApi.GetIxdazaTempFileName("xlsx", "QDVtemp_", True)
            Dim options As XlsxExportOptionsEx = New XlsxExportOptionsEx()
            options.ExportType = DevExpress.Export.ExportType.WYSIWYG
            PivGrid.Grid.ExportToXlsx(FileName, options)
            PivGrid.CorrectFormatting(FileName)
            PivGrid.Dispose()
            Return Factory.GetWorkbook(FileName, System.Windows.Forms.Application.CurrentCulture)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Like GetWorkbook, but the grid is shown modally first. The export reflects the grid's state
    ''' after the dialog closes, whatever its result.
    ''' </summary>
    Public Function AdaptInGrid(PivotTemplate As Object) As IWorkbook
        If estimate IsNot Nothing Then
            dt = commonApi.GetDataFromEstimates(Nothing, PivotTemplate, estimate, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            If dt IsNot Nothing Then AdaptDataTable(PivotTemplate)
            If clGuiWrapper.MainWaitingBar IsNot Nothing Then clGuiWrapper.MainWaitingBar.StopAllProcesses()
            Dim PivGrid As frmPivotGrid = New frmPivotGrid(dt, "", False, commonApi, "", "", PivotTemplate)

            PivGrid.ShowDialog(Me)
            Dim FileName As String = commonApi.GetIxdazaTempFileName("xlsx", "QDVtemp_", True)
            Dim options As XlsxExportOptionsEx = New XlsxExportOptionsEx()
            options.ExportType = DevExpress.Export.ExportType.WYSIWYG
            PivGrid.Grid.ExportToXlsx(FileName, options)
            PivGrid.CorrectFormatting(FileName)
            PivGrid.Dispose()
            Return Factory.GetWorkbook(FileName, System.Windows.Forms.Application.CurrentCulture)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Typed text counts as well as a selection, so the buttons follow each keystroke.
    ''' </summary>
    Private Sub cmbTemplate_TextChanged(sender As Object, e As EventArgs) Handles cmbTemplate.TextChanged
        EnableButtons()
    End Sub
End Class
