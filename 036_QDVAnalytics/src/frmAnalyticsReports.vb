' Runs a Windows form that manages two user lists, data-source workbooks and report templates, and
' combines them. The checked data sources are merged into one file. That file is then shown in a
' selected Stimulsoft report, opened in a designer, appended to an Excel workbook, or opened on
' its own. Both lists are loaded from XML files in the user profile on the first timer tick after
' the form loads, and are saved back when it closes; protected report templates found in
' configured folders and a read-only samples tab are added alongside. EnableDisableButtons runs
' after every list, selection, check or tab change to keep button states and captions in step, and
' every temporary file produced along the way is collected in one list and deleted on closing.
Imports System.Xml.Serialization
Imports System.IO
Imports QDAPI

Public Class frmAnalyticsReports

    ''' <summary>
    ''' Starts True so that checks made while the lists are filled at startup do not run the check
    ''' handlers. TimerStart_Tick clears it after loading, and code that changes checks or rebuilds
    ''' rows raises it around the change.
    ''' </summary>
    Private _DontFireCheckBoxEvent As Boolean = True
    ''' <summary>
    ''' Last column clicked in the data-source, report and sample lists. The value -1 means none
    ''' yet, so the first header click on a list always sorts ascending.
    ''' </summary>
    Private sortColumnDS As Integer = -1, sortColumnREP As Integer = -1, sortColumnSAMP As Integer = -1
    ''' <summary>
    ''' Kind of report a list row stands for, derived from its type column by GetTypeOfReport. It
    ''' decides whether a Stimulsoft report, an Excel workbook or the demo-data path for generic
    ''' reports is used.
    ''' </summary>
    Private Enum TypeOfReport
        RegularBI = 0
        Generic = 1
        Excel = 2
        ExcelMacros = 3
    End Enum

    ''' <summary>
    ''' Orders ListView rows by the text of one subitem; all three lists use it for header-click
    ''' sorting, and column 4 is tried as a date first.
    ''' </summary>
    Public Class ListViewItemComparer
        Implements IComparer
        Private col As Integer
        Private order As SortOrder
        Public Sub New()
            col = 0
            order = SortOrder.Ascending
        End Sub
        Public Sub New(ByVal column As Integer, ByVal order As SortOrder)
            col = column
            Me.order = order
        End Sub
        ''' <summary>
        ''' Returns negative, zero or positive as IComparer requires. Only x's subitem count is
        ''' checked against the column. When x has no subitem at that index the result stays 0, so
        ''' such rows compare as equal.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
           Implements System.Collections.IComparer.Compare
            Dim returnVal As Integer

            If Me.col = 4 Then
                Try
                    ' For the DateCreated column.
                    If CType(x, ListViewItem).SubItems.Count > Me.col Then
                        ' In the data-source list, column 4 holds the issue date written as short
                        ' date plus long time, so parsing it with the current culture gives
                        ' chronological rather than alphabetical order.
                        Dim firstDate As DateTime = DateTime.Parse(CType(x, ListViewItem).SubItems(Me.col).Text)
                        Dim secondDate As DateTime = DateTime.Parse(CType(y, ListViewItem).SubItems(Me.col).Text)
                        returnVal = DateTime.Compare(firstDate, secondDate)
                    End If
                Catch ex As Exception
                    ' Text that does not parse as a date, such as the "?" shown for an invalid
                    ' source, makes both rows compare as plain strings instead.
                    If CType(x, ListViewItem).SubItems.Count > Me.col Then
                        returnVal = [String].Compare(CType(x, ListViewItem).SubItems(Me.col).Text, CType(y, ListViewItem).SubItems(Me.col).Text)
                    End If
                End Try
            Else
                ' Compare the other columns.
                If CType(x, ListViewItem).SubItems.Count > Me.col Then
                    ' String.Compare without options uses the current culture and is
                    ' case-sensitive.
                    returnVal = [String].Compare(CType(x, ListViewItem).SubItems(Me.col).Text, CType(y, ListViewItem).SubItems(Me.col).Text)
                End If
            End If

            ' Determine whether the sort order is descending.
            If Me.order = SortOrder.Descending Then
                ' Invert the value returned by Compare.
                returnVal *= -1
            End If
            ' Descending order just negates the ascending result, for example 1 becomes -1, while
            ' ties stay 0.
            Return returnVal
        End Function
    End Class

    ''' <summary>
    ''' One persisted row of the data-source list. SaveDataSourceList serializes a list of these to
    ''' the user-profile XML and LoadDataSourceList reads it back; the fields mirror subitems 1 to 5
    ''' of a row.
    ''' </summary>
    Public Structure DataSourceInfo
        Public FullFileName As String
        Public SourceEstimate As String
        Public SourceVersion As String
        Public HeadItem As String
        Public DateOfIssue As String
        ''' <summary>
        ''' Taken from a gray row. On reload such a row shows placeholders instead of the stored
        ''' values.
        ''' </summary>
        Public IsInvalid As Boolean
    End Structure

    ''' <summary>
    ''' Data source handed in by the calling form. LoadDataSourceList puts it first, blue and
    ''' checked, and SaveDataSourceList never stores blue rows, so it is rebuilt from this field on
    ''' each load rather than persisted.
    ''' </summary>
    Private _ItemPassedFromAnalyticForm As clQDVAnalytics.ItemDataSourceInfo
    ''' <summary>
    ''' Every temporary file made by merging, appending or creating a blank workbook is registered
    ''' here and deleted on closing by DeleteAllTempBuiltFiles.
    ''' </summary>
    Private TempFilesToKill As New List(Of String)
    ''' <summary>
    ''' Set only when the user adds or removes reports, so SaveReportList rewrites the report XML
    ''' only after such a change.
    ''' </summary>
    Private _ReportListChanged As Boolean = False
    ''' <summary>
    ''' Estimate the form was opened for, or Nothing. When it is present and more than one data
    ''' source is checked, the merged file is announced to it through a user event before use.
    ''' </summary>
    Private _Estimate As Estimate = Nothing
    ''' <summary>
    ''' Host API supplying the interface language and the user profile folder where both lists are
    ''' saved.
    ''' </summary>
    Private MyAPI As Common

#Region "form"
    ''' <summary>
    ''' Only stores its arguments; the lists are filled later, on the first timer tick after Load,
    ''' not here.
    ''' </summary>
    Public Sub New(ByVal MyAPI As Common, Optional ByVal ItemPassedFromAnalyticForm As clQDVAnalytics.ItemDataSourceInfo = Nothing, Optional ByRef Estimate As Estimate = Nothing)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.MyAPI = MyAPI

        '*************************************************************
        Me._Estimate = Estimate

        ListViewDataSources.OwnerDraw = False

        _ItemPassedFromAnalyticForm = ItemPassedFromAnalyticForm

    End Sub
#End Region

#Region "Data Sources"

    ''' <summary>
    ''' Adds or refreshes one row per chosen workbook. A file is accepted only when its data-source
    ''' defined names can be read and its issue date converts; otherwise a message names the file
    ''' and it is skipped. A path already listed, compared case-insensitively, has its subitems
    ''' rebuilt in place instead of gaining a duplicate row, so each path appears once.
    ''' </summary>
    Private Sub ButtonAddDataSource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddDataSource.Click

        ' Create a new OpenFileDialog instance
        Dim openFileDialog As OpenFileDialog = New OpenFileDialog()

        ' Setup filters and other settings (as needed)
        openFileDialog.Title = My.Resources.SelectDataSourceFile
        openFileDialog.Filter = My.Resources.ExcelFilesFormat
        openFileDialog.FilterIndex = 1
        openFileDialog.RestoreDirectory = False
        ' Several workbooks can be chosen at once; each goes through the loop below on its own.
        openFileDialog.Multiselect = True

        ' Display the dialog and wait for response
        If (openFileDialog.ShowDialog() = DialogResult.OK) AndAlso _
            openFileDialog.FileNames.Count > 0 Then
            Dim itemToFocus As ListViewItem = Nothing
            For Each FullPathToFile In openFileDialog.FileNames
                ' Get the report properties from the file
                Dim SourceWorkbookInfo As WorkbookInfo = GetInfoFromWorkbook(FullPathToFile)

                ' GetInfoFromWorkbook returns an empty structure on any failure, so a Nothing
                ' source or version means the file is unreadable or lacks a required name. The
                ' structure itself is a value type and is never Nothing.
                If IsNothing(SourceWorkbookInfo) OrElse IsNothing(SourceWorkbookInfo.EstimateSource) OrElse IsNothing(SourceWorkbookInfo.EstimateVersion) Then
                    MsgBox(String.Format(My.Resources.TheFileIsNotADataSource, Path.GetFileNameWithoutExtension(FullPathToFile)), MsgBoxStyle.Exclamation, My.Resources.NotAValidDSTitleOrNotAccessible)
                Else
                    Dim DateOfIssue As Date = Date.Now

                    Try
                        ' The issue date is stored as an OLE Automation day number in text,
                        ' possibly quoted and written with a point as decimal mark. The point is
                        ' swapped for the current culture's separator before the implicit
                        ' conversion to Double, so the number reads correctly under the user's
                        ' culture. For example, a fraction of .5 becomes a time of 12:00.
                        DateOfIssue = Date.FromOADate(SourceWorkbookInfo.DateOfIssue.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.ToString()).Replace("""", ""))
                    Catch ex As Exception
                        MsgBox(String.Format(My.Resources.TheFileIsNotADataSource, Path.GetFileNameWithoutExtension(FullPathToFile)), MsgBoxStyle.Exclamation, My.Resources.NotAValidDSTitle)
                        ' Continue For skips only this file, without touching the list; files
                        ' earlier in the same selection stay added.
                        Continue For
                    End Try

                    ' Raised before the row is added or rebuilt and cleared afterwards, so any
                    ' check event raised in between is ignored.
                    _DontFireCheckBoxEvent = True

                    Dim ItemToUpdate As ListViewItem = Nothing
                    For Each item As ListViewItem In ListViewDataSources.Items
                        ' Subitem 5 is the full path in every row and serves as the key for
                        ' finding an existing entry.
                        If item.SubItems(5).Text.ToLower = FullPathToFile.ToLower Then
                            ItemToUpdate = item
                            Exit For
                        End If
                    Next

                    If IsNothing(ItemToUpdate) Then
                        ItemToUpdate = ListViewDataSources.Items.Add(Path.GetFileNameWithoutExtension(FullPathToFile))
                    Else
                        ' Keeps only the name column so the six-column layout (name, source,
                        ' version, head item, date, path) can be appended afresh below.
                        Do While ItemToUpdate.SubItems.Count > 1
                            ItemToUpdate.SubItems.RemoveAt(1)
                        Loop
                    End If

                    ItemToUpdate.SubItems.Add(SourceWorkbookInfo.EstimateSource.Replace("""", ""))
                    ItemToUpdate.SubItems.Add(SourceWorkbookInfo.EstimateVersion.Replace("""", ""))
                    ItemToUpdate.SubItems.Add(SourceWorkbookInfo.HeadItem.Replace("""", ""))
                    ItemToUpdate.SubItems.Add(DateOfIssue.ToShortDateString() & " " & DateOfIssue.ToLongTimeString())
                    ItemToUpdate.SubItems.Add(FullPathToFile)
                    ' Black marks a valid source; this also clears a gray invalid state left from
                    ' an earlier load.
                    ItemToUpdate.ForeColor = Color.Black
                    itemToFocus = ItemToUpdate

                    _DontFireCheckBoxEvent = False
                End If
            Next

            ' Selects and focuses the last file accepted in this batch. Files rejected with a
            ' message do not change which row is chosen.
            If Not IsNothing(itemToFocus) Then
                ListViewDataSources.SelectedIndices.Clear()
                ListViewDataSources.SelectedIndices.Add(itemToFocus.Index)
                ListViewDataSources.Focus()
            End If
            EnableDisableButtons()
        End If
    End Sub

    ''' <summary>
    ''' Raw RefersTo texts of the four data-source defined names in a workbook, so they may still
    ''' carry quotes. An all-Nothing value means the read failed.
    ''' </summary>
    Private Structure WorkbookInfo
        Dim EstimateSource As String
        Dim HeadItem As String
        Dim EstimateVersion As String
        Dim DateOfIssue As String
    End Structure

    ''' <summary>
    ''' Reads only the defined names that start with the data-source prefix, then requires all four.
    ''' Any missing name, or any exception while opening or reading, returns an empty structure;
    ''' callers detect this through a Nothing EstimateSource.
    ''' </summary>
    Private Function GetInfoFromWorkbook(ByVal FullPathToWorkbook As String) As WorkbookInfo
        Dim XMLTools As clFastExcelXMLTools = Nothing
        Try
            ' Open the workbook
            XMLTools = New clFastExcelXMLTools(FullPathToWorkbook, False)
            Dim definednames As Dictionary(Of String, clFastExcelXMLTools.DefinedNameInfo) = XMLTools.GetAllNames("QDVDS_")
            ' Released right after the names are in memory, before the dictionary is examined.
            XMLTools.Dispose()
            Dim ReportInfo As New WorkbookInfo

            ' Transfer the data to the dialog box variables
            If definednames.ContainsKey("QDVDS_EstimateSource") Then
                ReportInfo.EstimateSource = definednames("QDVDS_EstimateSource").RefersTo
            Else
                Return New WorkbookInfo
            End If
            If definednames.ContainsKey("QDVDS_HeadItem") Then
                ReportInfo.HeadItem = definednames("QDVDS_HeadItem").RefersTo
            Else
                Return New WorkbookInfo
            End If
            If definednames.ContainsKey("QDVDS_EstimateVersion") Then
                ReportInfo.EstimateVersion = definednames("QDVDS_EstimateVersion").RefersTo
            Else
                Return New WorkbookInfo
            End If
            If definednames.ContainsKey("QDVDS_DateOfIssue") Then
                ReportInfo.DateOfIssue = definednames("QDVDS_DateOfIssue").RefersTo
            Else
                Return New WorkbookInfo
            End If
            Return ReportInfo
        Catch ex As Exception
            Return New WorkbookInfo
        Finally
            ' Also reached when construction or reading throws, so the workbook is released on the
            ' failure path too.
            If Not IsNothing(XMLTools) Then
                XMLTools.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Maps the type column (subitem 1) of the selected row on the active tab to a TypeOfReport. On
    ''' the first tab a row must be selected, because SelectedItems(0) is read without a count
    ''' check. There, Regular and Encrypted both give RegularBI and Generic is never returned. On
    ''' the samples tab, an empty selection or a type text matching none of the three resources
    ''' gives RegularBI.
    ''' </summary>
    Private Function GetTypeOfReport() As TypeOfReport
        Dim CurrentListView As ListView = Nothing
        If TabControl1.SelectedTab Is TabControl1.TabPages(0) Then
            'Reports mine
            CurrentListView = ListViewReports
            Dim item As ListViewItem = CurrentListView.SelectedItems(0)
            If item.SubItems(1).Text = My.Resources.Excel Then
                Return TypeOfReport.Excel
            ElseIf item.SubItems(1).Text = My.Resources.ExcelMacros Then
                Return TypeOfReport.ExcelMacros
            Else
                Return TypeOfReport.RegularBI
            End If
        Else
            'Sample reports
            CurrentListView = ListViewSamples
            If CurrentListView.SelectedItems.Count > 0 Then
                Dim item As ListViewItem = CurrentListView.SelectedItems(0)
                If item.SubItems(1).Text = My.Resources.Generic Then
                    Return TypeOfReport.Generic
                End If
                If item.SubItems(1).Text = My.Resources.Excel Then
                    Return TypeOfReport.Excel
                End If
                If item.SubItems(1).Text = My.Resources.ExcelMacros Then
                    Return TypeOfReport.ExcelMacros
                End If
            End If
            Return TypeOfReport.RegularBI
        End If
    End Function

    ''' <summary>
    ''' Shows the selected report filled with data. The checked sources are first merged into one
    ''' file. For Stimulsoft and Excel reports, the report's needs for accurate selling prices and
    ''' collapsed groups are then compared with flags stored in that file, and only then is the
    ''' report shown or an Excel copy opened and refreshed. Generic sample reports still require a
    ''' checked source but are shown with bundled demo data instead of the merged file.
    ''' </summary>
    Private Sub ButtonViewReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonViewReport.Click
        ' The Stimulsoft key must be set before any Stimulsoft report object is used, so each
        ' entry point that may load a report calls this first.
        InitLicense()
        Dim ReportToEdit As String = ReportSelected()
        If ReportToEdit = "" Then
            MsgBox(My.Resources.MustSelectReportFirst, MsgBoxStyle.Exclamation, My.Resources.MustSelectReportFirstTitle)
            Exit Sub
        End If

        Dim DataSourceToMergeWithReport As String
        ' Returns "" when nothing is checked and "ERROR" after the merge failure has already been
        ' reported, so only the empty case needs a message here.
        DataSourceToMergeWithReport = GetReportAccordingToCheckBoxes()
        If DataSourceToMergeWithReport = "" Then
            MsgBox(My.Resources.MustSelectAtLeastOneDS, MsgBoxStyle.Exclamation, My.Resources.NoSelectedDS)
            Exit Sub
        End If
        If DataSourceToMergeWithReport = "ERROR" Then
            Exit Sub
        End If

        Dim TypeOfReportSelected As TypeOfReport = GetTypeOfReport()

        '--------------------------------------------------------
        'CHECK PRESENCE FLAGS FOR POSITIONING DATA SOURCE IN REPORT
        '--------------------------------------------------------

        ' TIP: We did not treat the case when making changes in a DS file and then calling the "New DS file" command.
        '**********************************************************************************************
        ' IN that case new selling prices has to be recalculated and flags are not yet present.
        ' Since the DS file is already present with flags present, we could then fire the next test n°3.
        ' However, this test will always fail and the next step will be to create a new temp DS (which must be done).
        ' So this time, users will not see any different message.

        ' If the report needs the flags
        ' everything is done within  the AppendDataSourceToExcelReport function
        ' but because the test failed, changes made by the user to the existing DS file will be lost
        ' since it is overwriten by the newly created temp DS file (much faster without flags later on
        ' and definitly purge all old files on the machine).

        Try
            ' From here on, every exit resets the cursor to Default, including each early Exit Sub
            ' and the outer handler.
            Me.Cursor = Cursors.WaitCursor
            ' Makes Stimulsoft's own windows follow the host's interface language.
            clQDVAnalytics.SetLanguageForStimulsoftUserInterface(MyAPI.CommonSettings.UserInterfaceLanguageCode.ToUpper)

            If TypeOfReportSelected = TypeOfReport.RegularBI Or TypeOfReportSelected = TypeOfReport.Excel Or TypeOfReportSelected = TypeOfReport.ExcelMacros Then
                Dim RG As Stimulsoft.Report.StiReport = Nothing
                ' Defaults assume the strictest need; each branch below overwrites both flags from
                ' the report itself.
                Dim NeedsAccurateSellingPrices As Boolean = True
                ' Filled only for Excel reports, with the name of a macro to run after the
                ' refresh; it stays empty for Stimulsoft reports.
                Dim CodeOfBI As String = ""
                Dim NeedsCollapsedGroups As Boolean = False
                Dim SourceDatabaseName As String = ""
                If TypeOfReportSelected = TypeOfReport.RegularBI Then
                    RG = New Stimulsoft.Report.StiReport
                    RG.ScriptLanguage = Stimulsoft.Report.StiReportLanguageType.VB
                    RG.Load(ReportToEdit)
                    ' Name of the report's database entry whose file path will be pointed at the
                    ' merged data. An empty name means the report has no such entry and cannot be
                    ' fed.
                    SourceDatabaseName = clQDVAnalytics.GetQDVDatabaseNameFromReport(RG)
                    If SourceDatabaseName = "" Then
                        Me.Cursor = Cursors.Default
                        MsgBox(String.Format(My.Resources.MissingQDVDatabase, vbCrLf, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.CannotSetDataSource)
                        Return
                    End If
                    NeedsAccurateSellingPrices = clQDVAnalytics.DoesReportRequiresAccurateSellingPrices(RG)
                    NeedsCollapsedGroups = clQDVAnalytics.DoesReportRequiresCollapsedGroups(RG)
                Else
                    ' Reads the reserved fields of the Excel report through ByRef arguments,
                    ' setting both need flags and the macro name. A non-empty return is an error
                    ' message to show.
                    Dim ErrorMsg As String = clQDVAnalytics.GetFieldsReservedNamesInExcelReport(ReportToEdit, NeedsCollapsedGroups, NeedsAccurateSellingPrices, CodeOfBI)
                    If Not ErrorMsg = "" Then
                        Me.Cursor = Cursors.Default
                        MsgBox(ErrorMsg, MsgBoxStyle.Exclamation, "")
                        Exit Sub
                    End If
                End If

                ' The data-source file is opened only when the report has at least one requirement
                ' to check.
                If NeedsAccurateSellingPrices Or NeedsCollapsedGroups Then
                    ' A flag absent from the file keeps its default. A file without any flags
                    ' therefore passes both checks and is treated as having no groups.
                    Dim DataSourceHasAccurateSellingPrices As Boolean = True
                    Dim DataSourceHasCollapsedGroups As Boolean = True
                    Dim DataSourceContainsGroups As Boolean = False

                    Try
                        Dim XMLTools As clFastExcelXMLTools = Nothing
                        Try
                            XMLTools = New clFastExcelXMLTools(DataSourceToMergeWithReport, False)

                            Dim definednames As Dictionary(Of String, clFastExcelXMLTools.DefinedNameInfo) = XMLTools.GetAllNames("QDVDS_")

                            If Not IsNothing(definednames) Then
                                For Each item In definednames.Values

                                    ' Names are matched case-insensitively and values by
                                    ' substring, so a quoted RefersTo such as "NO" with its quotes
                                    ' still counts.
                                    If item.Name.ToLower = "QDVDS_HasAccurateSelling".ToLower Then
                                        If item.RefersTo.Contains("NO") Then
                                            DataSourceHasAccurateSellingPrices = False
                                        End If
                                        Continue For
                                    End If

                                    If item.Name.ToLower = "QDVDS_GroupsAreCollapsed".ToLower Then
                                        If item.RefersTo.Contains("NO") Then
                                            DataSourceHasCollapsedGroups = False
                                        End If
                                        Continue For
                                    End If

                                    If item.Name.ToLower = "QDVDS_ContainsGroups".ToLower Then
                                        If item.RefersTo.Contains("YES") Then
                                            DataSourceContainsGroups = True
                                        End If
                                        Continue For
                                    End If
                                Next
                            End If


                        Catch ex As Exception
                            Me.Cursor = Cursors.Default
                            MsgBox(String.Format(My.Resources.CannotReadNamesFromDS, DataSourceToMergeWithReport), MsgBoxStyle.Exclamation, My.Resources.CannotReadNames)
                            Exit Sub
                        Finally
                            If Not IsNothing(XMLTools) Then
                                XMLTools.Dispose()
                            End If
                        End Try
                    Catch ex As Exception
                        ' Catches what escapes the inner block, such as an exception from Dispose
                        ' in its Finally, and reports it the same way.
                        Me.Cursor = Cursors.Default
                        MsgBox(String.Format(My.Resources.CannotReadNamesFromDS, DataSourceToMergeWithReport), MsgBoxStyle.Exclamation, My.Resources.CannotReadNames)
                        Exit Sub
                    End Try

                    ' Selling prices are checked first, so a file failing both checks shows only
                    ' this message.
                    If NeedsAccurateSellingPrices And Not DataSourceHasAccurateSellingPrices Then
                        Me.Cursor = Cursors.Default
                        MsgBox(String.Format(My.Resources.ReportRequireSPAndDSDoesntHave, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.AccurateSellingPricesRequired)
                        Exit Sub

                    ElseIf NeedsCollapsedGroups And (Not DataSourceHasCollapsedGroups And DataSourceContainsGroups) Then
                        ' Collapsed groups matter only when the file has groups. For example,
                        ' GroupsAreCollapsed NO with ContainsGroups NO passes, while NO with YES
                        ' is refused here.
                        Me.Cursor = Cursors.Default
                        MsgBox(String.Format(My.Resources.ReportRequireCollapsedGroupsAndDSDoesntHave, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.CollapsedGroupsRequired)
                        Exit Sub
                    End If
                End If

                If TypeOfReportSelected = TypeOfReport.RegularBI Then
                    ' CASE REGULAR REPORT
                    Try
                        ' Points the report's Excel database at the merged file. If the entry is
                        ' not an Excel database, TryCast yields Nothing and the resulting
                        ' exception lands in the handler below, together with a hint to check the
                        ' report.
                        TryCast(RG.Dictionary.Databases(SourceDatabaseName), Stimulsoft.Report.Dictionary.StiExcelDatabase).PathData = DataSourceToMergeWithReport

                        RG.Show()
                    Catch ex As Exception
                        Me.Cursor = Cursors.Default
                        MsgBox(My.Resources.MakeSureContainsQDV & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, My.Resources.CannotSetDataSource)
                        Exit Sub
                    End Try
                Else
                    ' CASE EXCEL (MACRO ENABLED TEMPLATE OR NOT)
                    Try
                        ' The merged path is fetched again through the same merge call before
                        ' appending.
                        DataSourceToMergeWithReport = GetReportAccordingToCheckBoxes()

                        ' Builds the workbook to open from the report and the merged data,
                        ' registering its temporaries in TempFilesToKill. An empty result means
                        ' nothing is opened and no message is shown here.
                        Dim ExcelFileName As String = clQDVAnalytics.AppendDataSourceToExcelReport(DataSourceToMergeWithReport, ReportToEdit, True, True, True, TempFilesToKill)
                        If ExcelFileName <> "" Then
                            Dim xlApp As Microsoft.Office.Interop.Excel.Application = Nothing
                            Dim xlWorkBook As Microsoft.Office.Interop.Excel.Workbook = Nothing

                            Try
                                xlApp = New Microsoft.Office.Interop.Excel.Application()
                                ' Visible together with UserControl hands the instance to the
                                ' user, so Excel stays open after this method ends.
                                xlApp.Visible = True
                                xlApp.UserControl = True

                                xlWorkBook = xlApp.Workbooks.Open(ExcelFileName)
                                ' Refreshes every connection so the sheets reflect the appended
                                ' data before any macro runs.
                                xlWorkBook.RefreshAll()

                                If CodeOfBI <> "" Then
                                    ' Runs the report's own macro by name, only for reports that
                                    ' declare one.
                                    xlApp.Run(CodeOfBI)
                                End If

                                Me.Cursor = Cursors.Default

                            Catch ex As Exception
                                If Not IsNothing(xlWorkBook) Then
                                    Try
                                        ' Marking the workbook as saved lets Close proceed without
                                        ' a save prompt. Each cleanup step swallows its own
                                        ' errors, so both Close and Quit are attempted.
                                        xlWorkBook.Saved = True
                                        xlWorkBook.Close()
                                    Catch exTemp As Exception
                                    End Try
                                End If
                                If Not IsNothing(xlApp) Then
                                    Try
                                        xlApp.Quit()
                                    Catch exTemp As Exception
                                    End Try
                                End If

                                Me.Cursor = Cursors.Default
                                MsgBox(My.Resources.ErrorWhileComputingReport & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, My.Resources.CannotComputeAllAndRefreh)
                                Exit Sub
                            End Try
                        End If
                    Catch ex As Exception
                        Me.Cursor = Cursors.Default
                        MsgBox(My.Resources.CannotMergeDataSourceWithReport & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, My.Resources.CannotMergeDS)
                        Exit Sub
                    End Try
                End If
            Else
                ' CASE GENERIC REPORT
                Dim RG As New Stimulsoft.Report.StiReport
                RG.ScriptLanguage = Stimulsoft.Report.StiReportLanguageType.VB
                RG.Load(ReportToEdit)
                Dim BaseReportPath As String = ""
                ' Demo data comes from a fixed installation folder only when a debugger is
                ' attached under one specific account; otherwise it comes from the Samples folder
                ' under the application path.
                If Debugger.IsAttached Then
                    If Environment.UserName = "devuser1" Then
                        ' Case development
                        BaseReportPath = "C:\program files\QDV 7\Samples\Reports\Analytics\DataSource\"
                    End If
                End If
                ' Case production
                If BaseReportPath = "" Then
                    BaseReportPath = LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\Samples\Reports\Analytics\DataSource\"
                End If

                'Load report with sample data
                Dim DS As New Data.DataSet("Demo")
                ' The schema is read before the data so the columns get their declared types.
                DS.ReadXmlSchema(BaseReportPath & "Demo.xsd")
                DS.ReadXml(BaseReportPath & "\Demo.xml")
                ' RegData registers the data set with the report, and Synchronize brings the
                ' report dictionary in line with its tables and columns before showing.
                RG.RegData(DS)
                RG.Dictionary.Synchronize()
                RG.Show()
            End If

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(My.Resources.CannotLoadReport & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, My.Resources.CannotLoadReportTitle)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the path of one file holding the data of every checked source: "" when none is
    ''' checked, "ERROR" after showing the merge's message, otherwise the merge output. Even a
    ''' single checked source goes through MergeAllFiles, and its temporaries are listed in
    ''' TempFilesToKill for deletion on closing.
    ''' </summary>
    Private Function GetReportAccordingToCheckBoxes() As String
        If ListViewDataSources.CheckedItems.Count = 0 Then
            Return ""
        Else
            Me.Cursor = Cursors.WaitCursor

            Dim ListFiles As New List(Of String)
            For Each LvwItm As ListViewItem In ListViewDataSources.CheckedItems
                ' Subitem 5 holds the full path; it is trimmed before merging.
                ListFiles.Add(LvwItm.SubItems(5).Text.Trim)
            Next

            '-------------------Merge all files data------------------
            Dim destinationFile As String = ""

            Me.Cursor = Cursors.WaitCursor
            ' On failure the returned list carries the message text at index 0 and its title at
            ' index 1.
            Dim Result As List(Of String) = clQDVAnalytics.MergeAllFiles(ListFiles, destinationFile, TempFilesToKill, Nothing, True)
            Me.Cursor = Cursors.Default

            ' Success means an output path came back and no message list was returned.
            If Not destinationFile = "" And IsNothing(Result) Then
                Return destinationFile
            Else
                MsgBox(Result(0), MsgBoxStyle.Exclamation, Result(1))
                Return "ERROR"
            End If
        End If
    End Function


    ''' <summary>
    ''' Opens the selected report for editing, with the checked sources attached where the report
    ''' type allows. Unlike viewing, having no checked source is accepted. In that case a Stimulsoft
    ''' report opens without its database being repointed, and an Excel report is prepared with an
    ''' empty data path. Stimulsoft reports also gain any missing flag variables before the designer
    ''' opens.
    ''' </summary>
    Private Sub ButtonOpenInDesigner_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOpenInDesigner.Click
        InitLicense()
        Dim ReportToEdit As String = ReportSelected()
        If ReportToEdit = "" Then
            MsgBox(My.Resources.MustSelectReportFirst, MsgBoxStyle.Exclamation, My.Resources.MustSelectReportFirstTitle)
            Exit Sub
        End If

        Dim TypeOfReportSelected As TypeOfReport = GetTypeOfReport()

        '--------------------------------------------------------
        'GET DATA SOURCE TO INCLUDE IN REPORT
        '--------------------------------------------------------

        Dim DataSourceToMerge As String = ""

        If TypeOfReportSelected = TypeOfReport.RegularBI Or TypeOfReportSelected = TypeOfReport.Excel Or TypeOfReportSelected = TypeOfReport.ExcelMacros Then

            ' Only "ERROR" stops here; "" means design without data.
            DataSourceToMerge = GetReportAccordingToCheckBoxes()

            If DataSourceToMerge = "ERROR" Then
                Exit Sub
            Else
                ' A merged file built from several sources is announced to the estimate before
                ' use. The three properties describe the new file only for the duration of the
                ' user event and are cleared afterwards on both outcomes.
                If ListViewDataSources.CheckedItems.Count > 1 AndAlso Not IsNothing(_Estimate) Then
                    '*************files association management**********************
                    _Estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                    _Estimate._InterfaceFrmEstimate.DataSourceFileName = DataSourceToMerge
                    _Estimate._InterfaceFrmEstimate.DataSourceCaller = Ixdaza.UserApi.DataSourceOrigin.BaseReportCurrentDataSource
                    ' A True return from the event means its post-processing failed, so the action
                    ' is abandoned once the properties are reset.
                    If _Estimate._InterfaceFrmEstimate.FireUserEvent("On_After_Create_DataSource") Then
                        _Estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                        _Estimate._InterfaceFrmEstimate.DataSourceFileName = ""
                        _Estimate._InterfaceFrmEstimate.DataSourceCaller = Ixdaza.UserApi.DataSourceOrigin.BaseReportNone
                        MsgBox(My.Resources.ErrorPostProcessing, MsgBoxStyle.Critical, My.Resources.ErrorProcessingData)
                        Exit Sub
                    End If
                    _Estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                    _Estimate._InterfaceFrmEstimate.DataSourceFileName = ""
                    _Estimate._InterfaceFrmEstimate.DataSourceCaller = Ixdaza.UserApi.DataSourceOrigin.BaseReportNone
                    '************* end of files association management******************
                End If
            End If
        End If

        Dim IDUser As Integer = QDVReportFunctions.QDVFunctions.QDVFunctions.GetCustomFunctionsVersion()



        Try
            Me.Cursor = Cursors.WaitCursor
            clQDVAnalytics.SetLanguageForStimulsoftUserInterface(MyAPI.CommonSettings.UserInterfaceLanguageCode.ToUpper)

            If TypeOfReportSelected = TypeOfReport.RegularBI Then

                Dim RG As Stimulsoft.Report.StiReport
                RG = New Stimulsoft.Report.StiReport
                RG.ScriptLanguage = Stimulsoft.Report.StiReportLanguageType.VB
                RG.Load(ReportToEdit)
                ' As when viewing, a report lacking this database entry cannot be designed with
                ' data.
                Dim SourceDatabaseName As String = clQDVAnalytics.GetQDVDatabaseNameFromReport(RG)
                If SourceDatabaseName = "" Then
                    Me.Cursor = Cursors.Default
                    MsgBox(String.Format(My.Resources.MissingQDVDatabase, vbCrLf, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.CannotSetDataSource)
                    Exit Sub
                End If

                Dim VariableAdded As String = ""

                ' Makes sure both flag variables exist so the report author can set them. Names
                ' are compared case-insensitively, and a variable that already exists keeps its
                ' value.
                If Not IsNothing(RG.Dictionary.Variables) Then
                    Dim NeedsAccurateSellingPrices As Boolean = False
                    Dim NeedsCollapsedGroups As Boolean = False

                    For Each Variable As Stimulsoft.Report.Dictionary.StiVariable In RG.Dictionary.Variables

                        If Variable.Name.ToLower = "_NeedsAccurateSellingPrices".ToLower Then
                            NeedsAccurateSellingPrices = True
                            Continue For
                        ElseIf Variable.Name.ToLower = "_NeedsCollapsedGroups".ToLower Then
                            NeedsCollapsedGroups = True
                            Continue For
                        End If
                    Next

                    If Not NeedsCollapsedGroups Then
                        Dim V As New Stimulsoft.Report.Dictionary.StiVariable
                        ' Added read-only with value NO, so a report that never declared it does
                        ' not demand collapsed groups.
                        V.Name = "_NeedsCollapsedGroups"
                        V.ReadOnly = True
                        V.Alias = "_NeedsCollapsedGroups"
                        V.Description = "Set this flag to YES when you want this report to check that provided data sources were created with collapsed groups. Otherwise, set it to NO."
                        V.InitBy = Stimulsoft.Report.Dictionary.StiVariableInitBy.Value
                        V.Value = "NO"
                        RG.Dictionary.Variables.Add(V)
                    End If

                    If Not NeedsAccurateSellingPrices Then
                        Dim V As New Stimulsoft.Report.Dictionary.StiVariable
                        ' Added with value YES. Only this addition produces the information
                        ' message shown before the designer opens.
                        V.Name = "_NeedsAccurateSellingPrices"
                        V.ReadOnly = True
                        V.Alias = "_NeedsAccurateSellingPrices"
                        V.Description = "Set this flag to NO when you don't want this report to trigger a full selling price calculation before it is built. Otherwise, set it to YES."
                        V.InitBy = Stimulsoft.Report.Dictionary.StiVariableInitBy.Value
                        V.Value = "YES"
                        RG.Dictionary.Variables.Add(V)

                        VariableAdded = My.Resources.VariableAddedSellingPrices
                    End If
                End If

                ' With no checked source, the report keeps its stored database path.
                If Not DataSourceToMerge = "" Then
                    Try
                        TryCast(RG.Dictionary.Databases(SourceDatabaseName), Stimulsoft.Report.Dictionary.StiExcelDatabase).PathData = DataSourceToMerge
                    Catch ex As Exception
                        MsgBox(My.Resources.MakeSureContainsQDV & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, My.Resources.CannotSetDataSource)
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    End Try
                End If

                If Not VariableAdded = "" Then
                    MsgBox(VariableAdded, MsgBoxStyle.Information, My.Resources.VariableAdded)
                End If
                RG.Design()

            Else
                If TypeOfReportSelected = TypeOfReport.Excel Or TypeOfReportSelected = TypeOfReport.ExcelMacros Then


                    Dim WantMakeACopy As Boolean
                    ' Yes edits a copy, No edits the report file itself, and Cancel leaves without
                    ' changes.
                    Dim ResultOfDialogBox = MsgBox(My.Resources.WantToUseACopyOfReport & vbCrLf & vbCrLf & My.Resources.WarningGenuine, MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, "Use a copy of the report?")
                    Try
                        WantMakeACopy = True

                        If ResultOfDialogBox = MsgBoxResult.No Then
                            WantMakeACopy = False

                        ElseIf ResultOfDialogBox = MsgBoxResult.Yes Then
                            WantMakeACopy = True
                        Else
                            Me.Cursor = Cursors.Default
                            Exit Sub
                        End If

                        Me.Cursor = Cursors.WaitCursor
                        ' The merged path is fetched again through the same merge call before
                        ' appending.
                        DataSourceToMerge = GetReportAccordingToCheckBoxes()

                        ' Passes the user's copy choice. The returned file is opened through its
                        ' shell association rather than through Excel automation.
                        Dim ExcelFileName As String = clQDVAnalytics.AppendDataSourceToExcelReport(DataSourceToMerge, ReportToEdit, False, False, WantMakeACopy, TempFilesToKill)
                        If Not ExcelFileName = "" Then
                            Process.Start(ExcelFileName)
                        End If
                    Finally
                        ' Resets the cursor on every path, including the Cancel exit inside the
                        ' Try.
                        Me.Cursor = Cursors.Default
                    End Try

                Else
                    ' Generic reports are designed against the same bundled demo data used when
                    ' they are viewed.
                    Dim RG As New Stimulsoft.Report.StiReport
                    RG.ScriptLanguage = Stimulsoft.Report.StiReportLanguageType.VB
                    RG.Load(ReportToEdit)
                    Dim BaseReportPath As String = ""
                    If Debugger.IsAttached Then
                        If Environment.UserName = "devuser1" Then
                            ' Case development
                            BaseReportPath = "C:\program files\QDV 7\Samples\Reports\Analytics\DataSource\"
                        End If
                    End If
                    ' Case production
                    If BaseReportPath = "" Then
                        BaseReportPath = LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\Samples\Reports\Analytics\DataSource\"
                    End If

                    'Load report with sample data
                    Dim DS As New Data.DataSet("Demo")
                    DS.ReadXmlSchema(BaseReportPath & "Demo.xsd")
                    DS.ReadXml(BaseReportPath & "\Demo.xml")
                    RG.RegData(DS)
                    RG.Dictionary.Synchronize()
                    RG.Design()
                End If
            End If

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(My.Resources.CannotLoadReport & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, My.Resources.CannotLoadReportTitle)
        End Try

    End Sub

    ''' <summary>
    ''' Starts a new report from scratch: Yes opens a Stimulsoft designer and No creates an empty
    ''' Excel workbook. The merged checked sources are attached when any are checked, and Cancel
    ''' does nothing further after the merge.
    ''' </summary>
    Private Sub ButtonBlankDesigner_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBlankDesigner.Click
        InitLicense()
        Dim DataSourceToMerge As String
        DataSourceToMerge = GetReportAccordingToCheckBoxes()
        If DataSourceToMerge = "ERROR" Then
            Exit Sub
        Else
            If ListViewDataSources.CheckedItems.Count > 1 AndAlso Not IsNothing(_Estimate) Then
                '*************files association management**********************
                _Estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                _Estimate._InterfaceFrmEstimate.DataSourceFileName = DataSourceToMerge
                ' The origin value tells the user event that the blank designer produced this
                ' merged file.
                _Estimate._InterfaceFrmEstimate.DataSourceCaller = Ixdaza.UserApi.DataSourceOrigin.BlankReportCurrentDataSource
                If _Estimate._InterfaceFrmEstimate.FireUserEvent("On_After_Create_DataSource") Then
                    _Estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                    _Estimate._InterfaceFrmEstimate.DataSourceFileName = ""
                    _Estimate._InterfaceFrmEstimate.DataSourceCaller = Ixdaza.UserApi.DataSourceOrigin.BaseReportNone
                    MsgBox(My.Resources.ErrorPostProcessing, MsgBoxStyle.Critical, My.Resources.ErrorProcessingData)
                    Exit Sub
                End If
                _Estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                _Estimate._InterfaceFrmEstimate.DataSourceFileName = ""
                _Estimate._InterfaceFrmEstimate.DataSourceCaller = Ixdaza.UserApi.DataSourceOrigin.BaseReportNone
                '************* end of files association management******************
            End If
        End If

        Dim ResultOfDialogBox = MsgBox(My.Resources.CreateStimulsoftOrExcel & vbCrLf & vbCrLf & My.Resources.CreateBlankStimulsoft, MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, My.Resources.CreateStimulsoftReport)
        If ResultOfDialogBox = MsgBoxResult.Yes Then
            Dim RptDesigner As New StimulsoftReportDesigner
            ' The blank Stimulsoft designer receives the merged path, which is empty when nothing
            ' is checked.
            RptDesigner.LaunchBlankReportDesigner(MyAPI, DataSourceToMerge)
        ElseIf ResultOfDialogBox = MsgBoxResult.No Then
            Try
                Me.Cursor = Cursors.Default

                ' SpreadsheetGear builds and saves an empty .xlsx without starting Excel; the
                ' workbook set is disposed once the file is written.
                Dim workbookSet As SpreadsheetGear.IWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet()
                Dim workbook As SpreadsheetGear.IWorkbook = workbookSet.Workbooks.Add()
                ' GetTempFileName creates a zero-length file, so both it and the .xlsx built from
                ' its name are listed for deletion on closing.
                Dim TempBase As String = IO.Path.GetTempFileName
                TempFilesToKill.Add(TempBase)
                Dim TempFile As String = TempBase & ".xlsx"
                TempFilesToKill.Add(TempFile)
                workbook.SaveAs(TempFile, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
                workbook.Close()
                DirectCast(workbookSet, IDisposable).Dispose()

                Dim ExcelFileName As String = ""
                ' With nothing checked, the empty workbook itself is opened; otherwise the data is
                ' appended into a new file and that file is opened.
                If ListViewDataSources.CheckedItems.Count > 0 Then
                    ExcelFileName = clQDVAnalytics.AppendDataSourceToExcelReport(DataSourceToMerge, TempFile, False, False, False, TempFilesToKill)
                Else
                    ExcelFileName = TempFile
                End If

                If Not ExcelFileName = "" Then
                    Process.Start(ExcelFileName)
                End If

            Finally
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes every row except the blue one passed in by the caller to the user-profile XML,
    ''' recording gray rows as invalid. A failed write deletes the file so the next load does not
    ''' meet half-written XML. Errors from closing or deleting are ignored.
    ''' </summary>
    Private Sub SaveDataSourceList()
        ' List of all data sources
        Dim ListOfAllDataSources As New List(Of DataSourceInfo)
        For Each lvwItem As ListViewItem In ListViewDataSources.Items
            If Not lvwItem.ForeColor = Color.Blue Then
                Dim DataSource As New DataSourceInfo
                ' Subitems 1 to 5 are copied as displayed, so the issue date is saved as formatted
                ' text, not as a Date.
                DataSource.FullFileName = lvwItem.SubItems(5).Text
                DataSource.DateOfIssue = lvwItem.SubItems(4).Text
                DataSource.HeadItem = lvwItem.SubItems(3).Text
                DataSource.SourceVersion = lvwItem.SubItems(2).Text
                DataSource.SourceEstimate = lvwItem.SubItems(1).Text
                If lvwItem.ForeColor = Color.Gray Then
                    DataSource.IsInvalid = True
                Else
                    DataSource.IsInvalid = False
                End If

                ListOfAllDataSources.Add(DataSource)
            End If
        Next

        ' Save file
        Dim FullPath As String = MyAPI.GetUserProfilePath & "QDVAnalyticsAllDataSources.xml"

        Dim writer As StreamWriter = Nothing
        Dim MustDeleteFile As Boolean = False
        Try
            writer = New StreamWriter(FullPath)
            Dim ser As XmlSerializer = New XmlSerializer(ListOfAllDataSources.GetType())
            ser.Serialize(writer, ListOfAllDataSources)
        Catch ex As Exception
            MustDeleteFile = True
        Finally
            Try
                ' Closing is attempted on every path and its errors are ignored.
                writer.Close()
            Catch
            End Try
        End Try
        If MustDeleteFile Then
            Try
                File.Delete(FullPath)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the data-source list. The row passed in by the caller comes first, blue and
    ''' checked, followed by the rows saved in the user-profile XML. A file that fails to
    ''' deserialize is deleted and contributes nothing. Every row gets the same six columns with the
    ''' path last, so code reading subitem 5 works for all of them.
    ''' </summary>
    Private Sub LoadDataSourceList()
        ListViewDataSources.Items.Clear()
        If Not IsNothing(_ItemPassedFromAnalyticForm) AndAlso Not _ItemPassedFromAnalyticForm.FullFileName = "" Then
            Dim ItemToUpdate As ListViewItem = Nothing

            ItemToUpdate = ListViewDataSources.Items.Add(Path.GetFileNameWithoutExtension(_ItemPassedFromAnalyticForm.FullFileName))
            ItemToUpdate.SubItems.Add(_ItemPassedFromAnalyticForm.SourceEstimate)
            ItemToUpdate.SubItems.Add(_ItemPassedFromAnalyticForm.Version)
            ItemToUpdate.SubItems.Add(_ItemPassedFromAnalyticForm.HeadItem)
            ItemToUpdate.SubItems.Add(_ItemPassedFromAnalyticForm.DateOfIssue.ToShortDateString() & " " & _ItemPassedFromAnalyticForm.DateOfIssue.ToLongTimeString())
            ItemToUpdate.SubItems.Add(_ItemPassedFromAnalyticForm.FullFileName)
            ItemToUpdate.ForeColor = Color.Blue
            ' Checked while check events are still suppressed at startup, so the workbook is not
            ' re-read at this point.
            ItemToUpdate.Checked = True
        End If

        Dim FullPath As String = MyAPI.GetUserProfilePath & "QDVAnalyticsAllDataSources.xml"
        If File.Exists(FullPath) Then
            Dim MustDeleteFile As Boolean = False
            ' List of all data sources
            Dim ListOfAllDataSources As New List(Of DataSourceInfo)
            If File.Exists(FullPath) Then
                Dim reader As StreamReader = Nothing
                Try
                    reader = New StreamReader(FullPath)

                    Dim serializer As XmlSerializer = New XmlSerializer(ListOfAllDataSources.GetType())
                    ListOfAllDataSources = CType(serializer.Deserialize(reader), List(Of DataSourceInfo))
                Catch ex As Exception
                    MustDeleteFile = True
                Finally
                    Try
                        reader.Close()
                    Catch
                    End Try
                End Try
                If MustDeleteFile Then
                    Try
                        File.Delete(FullPath)
                    Catch
                    End Try
                End If
            End If

            For Each DSInfo As DataSourceInfo In ListOfAllDataSources

                Dim ItemToUpdate As ListViewItem = ListViewDataSources.Items.Add(Path.GetFileNameWithoutExtension(DSInfo.FullFileName))
                ' Invalid rows show placeholders instead of their stored values and stay gray
                ' until a check re-reads the workbook.
                If DSInfo.IsInvalid = False Then
                    ItemToUpdate.SubItems.Add(DSInfo.SourceEstimate)
                    ItemToUpdate.SubItems.Add(DSInfo.SourceVersion)
                    ItemToUpdate.SubItems.Add(DSInfo.HeadItem)
                    ItemToUpdate.SubItems.Add(DSInfo.DateOfIssue)
                    ItemToUpdate.ForeColor = Color.Black
                Else
                    ItemToUpdate.SubItems.Add(My.Resources.InvalidOrMissing)
                    ItemToUpdate.SubItems.Add("?")
                    ItemToUpdate.SubItems.Add("?")
                    ItemToUpdate.SubItems.Add("?")
                    ItemToUpdate.ForeColor = Color.Gray
                End If
                ItemToUpdate.SubItems.Add(DSInfo.FullFileName)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Runs once, because the timer disables itself; then both lists load and the buttons are set.
    ''' Check events are enabled only afterwards, so rows checked during loading do not trigger
    ''' workbook reads.
    ''' </summary>
    Private Sub TimerStart_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerStart.Tick
        TimerStart.Enabled = False

        LoadDataSourceList()
        LoadReportsList()
        EnableDisableButtons()

        _DontFireCheckBoxEvent = False
    End Sub

    Private Sub frmAnalyticsReports_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Defers list loading to TimerStart_Tick.
        TimerStart.Enabled = True
    End Sub

    ''' <summary>
    ''' Opens the checked data, merged into one file when several sources are checked, with the
    ''' program registered for its file type. A merged file is announced to the estimate in the same
    ''' way as in the other entry points.
    ''' </summary>
    Private Sub ButtonOpenDataSource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOpenDataSource.Click
        Dim DataSourcePath As String = GetReportAccordingToCheckBoxes()
        If DataSourcePath = "" Then
            MsgBox(My.Resources.MustSelectAtLeastOneDS, MsgBoxStyle.Exclamation, My.Resources.NoSelectedDS)
            Exit Sub
        End If

        If DataSourcePath = "ERROR" Then
            Exit Sub
        Else
            If ListViewDataSources.CheckedItems.Count > 1 AndAlso Not IsNothing(_Estimate) Then
                '*************files association management**********************
                _Estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                _Estimate._InterfaceFrmEstimate.DataSourceFileName = DataSourcePath
                _Estimate._InterfaceFrmEstimate.DataSourceCaller = Ixdaza.UserApi.DataSourceOrigin.DataSourceManager
                If _Estimate._InterfaceFrmEstimate.FireUserEvent("On_After_Create_DataSource") Then
                    _Estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                    _Estimate._InterfaceFrmEstimate.DataSourceFileName = ""
                    _Estimate._InterfaceFrmEstimate.DataSourceCaller = Ixdaza.UserApi.DataSourceOrigin.BaseReportNone
                    MsgBox(My.Resources.ErrorPostProcessing, MsgBoxStyle.Critical, My.Resources.ErrorProcessingData)
                    Exit Sub
                End If
                _Estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = ""
                _Estimate._InterfaceFrmEstimate.DataSourceFileName = ""
                _Estimate._InterfaceFrmEstimate.DataSourceCaller = Ixdaza.UserApi.DataSourceOrigin.BaseReportNone
                '************* end of files association management******************
            End If
        End If

        Dim FileExist As Boolean
        Try
            ' A missing output stops here with a message instead of being handed to Process.Start.
            FileExist = File.Exists(DataSourcePath)
            If FileExist = False Then MsgBox(My.Resources.SelectedDSFileDoesntExist, MsgBoxStyle.Exclamation, My.Resources.TheDataSourceIsMissing) : Exit Sub
        Catch
            MsgBox(My.Resources.SelectedDSFileDoesntExist, MsgBoxStyle.Exclamation, My.Resources.TheDataSourceIsMissing) : Exit Sub
        End Try


        Process.Start(DataSourcePath)
    End Sub

    ''' <summary>
    ''' Full path of the first selected data-source row, or "" when nothing is selected.
    ''' </summary>
    Private Function DataSourceSelected() As String
        If ListViewDataSources.SelectedItems.Count > 0 Then
            Return ListViewDataSources.SelectedItems(0).SubItems(5).Text
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Full path (subitem 2) of the first selected row in the list on the active tab, or "" when
    ''' nothing is selected. The first tab page holds the user's reports and the other page the
    ''' samples.
    ''' </summary>
    Private Function ReportSelected() As String
        Dim CurrentListView As ListView = Nothing
        If TabControl1.SelectedTab Is TabControl1.TabPages(0) Then
            CurrentListView = ListViewReports
        Else
            CurrentListView = ListViewSamples
        End If

        If CurrentListView.SelectedItems.Count > 0 Then
            Return CurrentListView.SelectedItems(0).SubItems(2).Text
        Else
            Return ""
        End If
    End Function

    Private Sub ButtonRemoveDataSource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveDataSource.Click
        If ListViewDataSources.SelectedItems.Count = 0 Then
            MsgBox(My.Resources.MustSelectDSToBeRemoved, MsgBoxStyle.Exclamation, My.Resources.PleaseSelectDS) : Exit Sub
        End If

        ' Only the first selected row is removed; the change reaches disk when the form closes.
        ListViewDataSources.SelectedItems(0).Remove()
        EnableDisableButtons()
    End Sub

#End Region

#Region "My Reports"
    ''' <summary>
    ''' Adds the chosen report files to the user's list, one row each. Paths already present,
    ''' compared case-insensitively, are skipped but still focused. The type column follows the
    ''' extension: .mrt gives Regular, .xlsx Excel, .xlsm ExcelMacros and anything else Encrypted.
    ''' New rows have three columns and no protection marker, so they can be removed and are saved.
    ''' </summary>
    Private Sub ButtonAddReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddReport.Click
        ' Create a new OpenFileDialog instance
        Dim openFileDialog As OpenFileDialog = New OpenFileDialog()

        ' Setup filters and other settings (as needed)
        openFileDialog.Title = My.Resources.SelectReportTemplateFiles
        openFileDialog.Filter = My.Resources.ReportTemplateFiles
        openFileDialog.FilterIndex = 1
        openFileDialog.RestoreDirectory = False
        openFileDialog.Multiselect = True

        ' Display the dialog and wait for response
        If (openFileDialog.ShowDialog() = DialogResult.OK) AndAlso _
            openFileDialog.FileNames.Count > 0 Then

            Dim itemToFocus As ListViewItem = Nothing
            For Each FullPathToFile In openFileDialog.FileNames
                ' Get the report properties from the file
                Dim Found As Boolean = False
                For Each ItemFound As ListViewItem In ListViewReports.Items
                    If ItemFound.SubItems(2).Text.ToLower = FullPathToFile.ToLower Then
                        itemToFocus = ItemFound
                        Found = True
                        Exit For
                    End If
                Next
                If Not Found Then

                    Dim NewItem As ListViewItem = ListViewReports.Items.Add(Path.GetFileNameWithoutExtension(FullPathToFile))
                    If Path.GetExtension(FullPathToFile).ToLower = ".mrt" Then
                        ' Case regular BI or generic reports
                        NewItem.SubItems.Add(My.Resources.Regular)

                    ElseIf Path.GetExtension(FullPathToFile).ToLower = ".xlsx" Then
                        ' Case Excel file
                        NewItem.SubItems.Add(My.Resources.Excel)

                    ElseIf Path.GetExtension(FullPathToFile).ToLower = ".xlsm" Then
                        ' Case Excel Macros file
                        NewItem.SubItems.Add(My.Resources.ExcelMacros)
                    Else
                        ' Case Unknown
                        NewItem.SubItems.Add(My.Resources.Encrypted)
                    End If
                    NewItem.SubItems.Add(FullPathToFile)

                    _ReportListChanged = True

                    itemToFocus = NewItem
                End If
            Next

            If Not IsNothing(itemToFocus) Then
                ListViewReports.SelectedIndices.Clear()
                ListViewReports.SelectedIndices.Add(itemToFocus.Index)
                ListViewReports.Focus()
            End If
            EnableDisableButtons()
        End If
    End Sub

    ''' <summary>
    ''' Writes the paths of unprotected rows only, since protected rows are rediscovered from the
    ''' report folders on each load. Nothing is written when the list did not change, and a failed
    ''' write deletes the file.
    ''' </summary>
    Private Sub SaveReportList()
        If _ReportListChanged Then
            ' Save list of reports
            Dim ListOfAllReports As New List(Of String)
            For Each lvwItem As ListViewItem In ListViewReports.Items
                ' A row with only three subitems has no marker and is kept.
                If lvwItem.SubItems.Count <= 3 OrElse Not lvwItem.SubItems(3).Text = "PROTECTED" Then
                    Dim FullPath As String = lvwItem.SubItems(2).Text
                    ListOfAllReports.Add(FullPath)
                End If
            Next

            ' Save file
            Dim ReportsListPath As String = MyAPI.GetUserProfilePath & "QDVAnalyticsReports.xml"

            Dim writer As StreamWriter = Nothing
            Dim MustDeleteFile As Boolean = False
            Try
                writer = New StreamWriter(ReportsListPath)
                Dim ser As XmlSerializer = New XmlSerializer(ListOfAllReports.GetType())
                ser.Serialize(writer, ListOfAllReports)
            Catch ex As Exception
                MustDeleteFile = True
            Finally
                Try
                    writer.Close()
                Catch
                End Try
            End Try
            If MustDeleteFile Then
                Try
                    File.Delete(ReportsListPath)
                Catch
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the reports tab from the saved user list. It then adds every .mrt, .xlsx and .xlsm
    ''' file found at the top level of each configured folder as a protected row, and finally
    ''' rebuilds the samples tab from two fixed sample folders. Protected rows carry "PROTECTED" in
    ''' subitem 3, which blocks their removal and keeps them out of the saved list.
    ''' </summary>
    Private Sub LoadReportsList()

        '*******************Load private reports*********************************

        Dim FullPath As String = MyAPI.GetUserProfilePath & "QDVAnalyticsReports.xml"
        If File.Exists(FullPath) Then
            Dim MustDeleteFile As Boolean = False
            ' List of reports
            Dim ListOfAllReports As New List(Of String)
            If File.Exists(FullPath) Then
                Dim reader As StreamReader = Nothing
                Try
                    reader = New StreamReader(FullPath)
                    Dim serializer As XmlSerializer = New XmlSerializer(ListOfAllReports.GetType())
                    ListOfAllReports = CType(serializer.Deserialize(reader), List(Of String))
                Catch ex As Exception
                    MustDeleteFile = True
                Finally
                    Try
                        reader.Close()
                    Catch
                    End Try
                End Try
                If MustDeleteFile Then
                    Try
                        File.Delete(FullPath)
                    Catch
                    End Try
                End If
            End If

            ' Cleared only inside this branch, when a saved file exists.
            ListViewReports.Items.Clear()

            For Each Report As String In ListOfAllReports

                Dim NewItem As ListViewItem = ListViewReports.Items.Add(Path.GetFileNameWithoutExtension(Report))
                ' The extension mapping is the same as in ButtonAddReport_Click, so saved rows and
                ' newly added rows look alike.
                If Path.GetExtension(Report).ToLower = ".mrt" Then
                    ' Case regular BI or generic reports
                    NewItem.SubItems.Add(My.Resources.Regular)

                ElseIf Path.GetExtension(Report).ToLower = ".xlsx" Then
                    ' Case Excel file
                    NewItem.SubItems.Add(My.Resources.Excel)

                ElseIf Path.GetExtension(Report).ToLower = ".xlsm" Then
                    ' Case Excel Macros file
                    NewItem.SubItems.Add(My.Resources.ExcelMacros)
                Else
                    ' Case Unknown
                    NewItem.SubItems.Add(My.Resources.Encrypted)
                End If
                NewItem.SubItems.Add(Report)
            Next
        End If

        '*************************************************************************

        Dim BaseReportPath As String = LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\Samples\Reports\Analytics\Reports"
        Dim BaseGenericReportPath As String = LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\Samples\Reports\Analytics\GenericReports"
        ' Optional text file beside the application that names the folders to scan for protected
        ' reports.
        Dim PathToDefaultFolderForReports As String = LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\DefaultFolderForReports.inf"

        ' When a debugger is attached under particular accounts, fixed installation folders
        ' replace the application path.
        If Debugger.IsAttached Then
            If Environment.UserName = "devuser1" OrElse Environment.UserName = "devuser2" Then
                ' Case development
                BaseReportPath = "C:\program files\QDV 7\Samples\Reports\Analytics\Reports"
                BaseGenericReportPath = "C:\program files\QDV 7\Samples\Reports\Analytics\GenericReports"
                PathToDefaultFolderForReports = "C:\Program Files\QDV 7\DefaultFolderForReports.inf"
            ElseIf Environment.UserName = "devuser3" Then
                BaseReportPath = "D:\program files\QDV 7\Samples\Reports\Analytics\Reports"
                BaseGenericReportPath = "D:\program files\QDV 7\Samples\Reports\Analytics\GenericReports"
                PathToDefaultFolderForReports = "D:\Program Files\QDV 7\DefaultFolderForReports.inf"
            End If
        End If
        'Check for path folder exist
        Dim FileEx As New FileInfo(PathToDefaultFolderForReports)

        Dim ListPathFolder As New List(Of String)
        ' The .inf file lists one folder per line; without it, only the samples report folder is
        ' scanned.
        If FileEx.Exists Then
            ListPathFolder = ExtractPath(PathToDefaultFolderForReports)
        Else
            ListPathFolder.Add(BaseReportPath)
        End If
        Dim ListPathFolderNotExist As New List(Of String)
        Try
            For Each Value As String In ListPathFolder
                Dim i As New FileInfo(Value)
                ' FileInfo.Directory is the folder itself when the path ends in a separator, as
                ' ExtractPath ensures, but the parent folder otherwise. For example, "C:\R\"
                ' checks C:\R, while the base path, which has no trailing separator, checks its
                ' parent.
                If Not i.Directory.Exists = True Then
                    ListPathFolderNotExist.Add(Value)
                End If
            Next

            For Each Value As String In ListPathFolderNotExist
                ListPathFolder.Remove(Value)
            Next
            ' If no listed folder exists, or the check throws, the samples report folder is
            ' scanned instead.
            If ListPathFolder.Count = 0 Then
                ListPathFolder.Add(BaseReportPath)
            End If
        Catch ex As Exception
            ListPathFolder.Add(BaseReportPath)
        End Try

        For Each Value As String In ListPathFolder
            ' Files are added type by type across all folders, so rows are grouped by extension
            ' before any sorting.
            For Each sFile As String In My.Computer.FileSystem.GetFiles(Value, FileIO.SearchOption.SearchTopLevelOnly, "*.mrt")
                Dim NewItem As ListViewItem = ListViewReports.Items.Add(Path.GetFileNameWithoutExtension(sFile))
                NewItem.SubItems.Add(My.Resources.Regular)
                NewItem.SubItems.Add(sFile)
                NewItem.SubItems.Add("PROTECTED")
            Next
        Next

        For Each Value As String In ListPathFolder
            For Each sFile As String In My.Computer.FileSystem.GetFiles(Value, FileIO.SearchOption.SearchTopLevelOnly, "*.xlsx")
                Dim NewItem As ListViewItem = ListViewReports.Items.Add(Path.GetFileNameWithoutExtension(sFile))
                NewItem.SubItems.Add(My.Resources.Excel)
                NewItem.SubItems.Add(sFile)
                NewItem.SubItems.Add("PROTECTED")
            Next
        Next

        For Each Value As String In ListPathFolder
            For Each sFile As String In My.Computer.FileSystem.GetFiles(Value, FileIO.SearchOption.SearchTopLevelOnly, "*.xlsm")
                Dim NewItem As ListViewItem = ListViewReports.Items.Add(Path.GetFileNameWithoutExtension(sFile))
                NewItem.SubItems.Add(My.Resources.ExcelMacros)
                NewItem.SubItems.Add(sFile)
                NewItem.SubItems.Add("PROTECTED")
            Next
        Next
        '*************************************************************'
        ListViewSamples.Items.Clear()
        ' The samples tab is always rebuilt from the samples report folder. .mrt rows get a fixed
        ' type text and both Excel extensions get the text Excel, which GetTypeOfReport compares
        ' with the resource strings.
        For Each sFile As String In My.Computer.FileSystem.GetFiles(BaseReportPath, FileIO.SearchOption.SearchTopLevelOnly, "*.mrt")
            Dim NewItem As ListViewItem = ListViewSamples.Items.Add(Path.GetFileNameWithoutExtension(sFile))
            NewItem.SubItems.Add("QDV")
            NewItem.SubItems.Add(sFile)
        Next

        For Each sFile As String In My.Computer.FileSystem.GetFiles(BaseReportPath, FileIO.SearchOption.SearchTopLevelOnly, "*.xlsx")
            Dim NewItem As ListViewItem = ListViewSamples.Items.Add(Path.GetFileNameWithoutExtension(sFile))
            NewItem.SubItems.Add("Excel")
            NewItem.SubItems.Add(sFile)
        Next

        For Each sFile As String In My.Computer.FileSystem.GetFiles(BaseReportPath, FileIO.SearchOption.SearchTopLevelOnly, "*.xlsm")
            Dim NewItem As ListViewItem = ListViewSamples.Items.Add(Path.GetFileNameWithoutExtension(sFile))
            NewItem.SubItems.Add("Excel")
            NewItem.SubItems.Add(sFile)
        Next

        ' Only files in the generic folder get the Generic type. That type makes GetTypeOfReport
        ' return Generic and switches viewing and design to demo data.
        For Each sFile As String In My.Computer.FileSystem.GetFiles(BaseGenericReportPath, FileIO.SearchOption.SearchTopLevelOnly, "*.mrt")
            Dim NewItem As ListViewItem = ListViewSamples.Items.Add(Path.GetFileNameWithoutExtension(sFile))
            NewItem.SubItems.Add(My.Resources.Generic)
            NewItem.SubItems.Add(sFile)
        Next

    End Sub

    ''' <summary>
    ''' Reads folder paths from the given text file, one per line, stopping at the first empty line
    ''' or the end of the file, and adds a trailing backslash where missing; for example "C:\A"
    ''' becomes "C:\A\". If reading fails, the application path is appended to whatever lines were
    ''' already read, and the Finally block returns that list.
    ''' </summary>
    Private Function ExtractPath(ByVal AppPathDefaultFolderForReports As String) As List(Of String)
        Dim Path As New List(Of String)
        Try
            Using sr As New StreamReader(AppPathDefaultFolderForReports)
                Do
                    Dim line As String
                    line = sr.ReadLine()
                    ' At end of file ReadLine returns Nothing, which VB treats as equal to "", so
                    ' this one test ends the loop in both cases. It also keeps Last from being
                    ' called on an empty line.
                    If line = "" Then Exit Do
                    If line.Last = "\" Then
                        Path.Add(line)
                    Else
                        Path.Add(line & "\")
                    End If
                Loop
            End Using

        Catch ex As Exception
            Path.Add(LorsaTro.Common.CommonUtility.ApplicationStartupPath)
        Finally
            ExtractPath = Path
        End Try
    End Function

    ''' <summary>
    ''' Removes the first selected row unless it carries the protection marker, and flags the list
    ''' for saving.
    ''' </summary>
    Private Sub ButtonRemoveReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveReport.Click
        If ListViewReports.SelectedItems.Count = 0 Then MsgBox(My.Resources.SelectReportFirst, MsgBoxStyle.Exclamation, My.Resources.PleaseSelectReport) : Exit Sub

        Dim itemToDelete As ListViewItem = ListViewReports.SelectedItems(0)
        'Protection remove or change report path
        If itemToDelete.SubItems.Count > 3 Then
            If itemToDelete.SubItems(3).Text = "PROTECTED" Then
                MsgBox(My.Resources.DeleteProfiles, MsgBoxStyle.Exclamation, "")
                Exit Sub
            End If
        End If

        ListViewReports.SelectedItems(0).Remove()
        _ReportListChanged = True
        EnableDisableButtons()
    End Sub

    ''' <summary>
    ''' After confirmation, removes every row without the protection marker; reports found in the
    ''' folders stay.
    ''' </summary>
    Private Sub ButtonRemoveAllReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveAllReports.Click
        If MsgBox(My.Resources.RemoveAllReports, MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.RemoveAllReportsTitle) = MsgBoxResult.Yes Then
            For Each lvwItem As ListViewItem In ListViewReports.Items
                If lvwItem.SubItems.Count <= 3 OrElse Not lvwItem.SubItems(3).Text = "PROTECTED" Then
                    lvwItem.Remove()
                End If
            Next
            _ReportListChanged = True
            EnableDisableButtons()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Derives every button's enabled state and caption from the active tab, its selection and the
    ''' data-source checks. Viewing needs a selected report and at least one checked source, and on
    ''' the samples tab a Generic sample disables it. Captions switch between merge wording for two
    ''' or more checked sources, single-source wording for one, and plain wording for none.
    ''' </summary>
    Private Sub EnableDisableButtons()
        Dim CurrentListView As ListView = Nothing
        If TabControl1.SelectedTab Is TabControl1.TabPages(0) Then
            CurrentListView = ListViewReports
            ButtonAddReport.Enabled = True
        Else
            CurrentListView = ListViewSamples
            ButtonAddReport.Enabled = False
        End If

        ' Stays RegularBI on the reports tab; only a selection on the samples tab changes it.
        Dim MyTypeOfReport As TypeOfReport = TypeOfReport.RegularBI

        '-------------report Mine-----------------
        If Not IsNothing(CurrentListView.Items) AndAlso CurrentListView.Items.Count > 0 Then

            If CurrentListView Is ListViewReports Then
                ButtonRemoveAllReports.Enabled = True
            Else
                ButtonRemoveAllReports.Enabled = False
            End If

            If CurrentListView.SelectedItems.Count > 0 Then
                If CurrentListView Is ListViewReports Then
                    ButtonRemoveReport.Enabled = True

                Else
                    ButtonRemoveReport.Enabled = False
                    MyTypeOfReport = GetTypeOfReport()
                End If

                If ListViewDataSources.Items.Count > 0 Then
                    If Not IsNothing(ListViewDataSources.CheckedItems) AndAlso ListViewDataSources.CheckedItems.Count > 0 Then
                        If TabControl1.SelectedTab Is TabControl1.TabPages(0) Then
                            ButtonViewReport.Enabled = True
                        Else
                            If MyTypeOfReport = TypeOfReport.Generic Then
                                ButtonViewReport.Enabled = False
                            Else
                                ButtonViewReport.Enabled = True
                            End If
                        End If
                    Else
                        ButtonViewReport.Enabled = False
                    End If
                Else
                    ButtonViewReport.Enabled = False
                End If


                ' Design needs only a selected report, not a checked source.
                ButtonOpenInDesigner.Enabled = True
            Else
                ButtonRemoveReport.Enabled = False
                ButtonViewReport.Enabled = False
                ButtonOpenInDesigner.Enabled = False
            End If
        Else
            ButtonRemoveAllReports.Enabled = False
            ButtonRemoveReport.Enabled = False
            ButtonViewReport.Enabled = False
            ButtonOpenInDesigner.Enabled = False
        End If

        If Not IsNothing(ListViewDataSources.Items) AndAlso ListViewDataSources.Items.Count > 0 Then
            ButtonRemoveAllDataSources.Enabled = True

            If ListViewDataSources.SelectedItems.Count > 0 Then
                ButtonRemoveDataSource.Enabled = True
            Else
                ButtonRemoveDataSource.Enabled = False
            End If


            If Not IsNothing(ListViewDataSources.CheckedItems) AndAlso ListViewDataSources.CheckedItems.Count > 0 Then
                ButtonOpenDataSource.Enabled = True
            Else
                ButtonOpenDataSource.Enabled = False
            End If
        Else
            ButtonRemoveAllDataSources.Enabled = False
            ButtonRemoveDataSource.Enabled = False
            ButtonOpenDataSource.Enabled = False
        End If

        ' On the samples tab, a Generic sample keeps plain design captions even with sources
        ' checked, because it is designed on demo data.
        If Not IsNothing(ListViewDataSources.CheckedItems) AndAlso ListViewDataSources.CheckedItems.Count > 1 Then
            ButtonViewReport.Text = My.Resources.MergeDSToSelectedReport
            If TabControl1.SelectedTab Is TabControl1.TabPages(0) _
                OrElse MyTypeOfReport = TypeOfReport.RegularBI _
                OrElse MyTypeOfReport = TypeOfReport.Excel _
                OrElse MyTypeOfReport = TypeOfReport.ExcelMacros Then
                ButtonOpenInDesigner.Text = My.Resources.EditReportWithMergedDS
                ButtonBlankDesigner.Text = My.Resources.BlankDesignerWithMergedDS
            Else
                ButtonOpenInDesigner.Text = My.Resources.EditReport
                ButtonBlankDesigner.Text = My.Resources.OpenBlankDesigner
            End If
            ButtonOpenDataSource.Text = My.Resources.MergeAndOpenDS
        Else
            If Not IsNothing(ListViewDataSources.CheckedItems) AndAlso ListViewDataSources.CheckedItems.Count = 1 Then
                ButtonViewReport.Text = My.Resources.ViewDSInSelectedReport
                If TabControl1.SelectedTab Is TabControl1.TabPages(0) _
                    OrElse MyTypeOfReport = TypeOfReport.RegularBI _
                    OrElse MyTypeOfReport = TypeOfReport.Excel _
                    OrElse MyTypeOfReport = TypeOfReport.ExcelMacros Then
                    ButtonOpenInDesigner.Text = My.Resources.EditReportWithDS
                    ButtonBlankDesigner.Text = My.Resources.BlankDesignerWithSelectedDS
                Else
                    ButtonOpenInDesigner.Text = My.Resources.EditReport
                    ButtonBlankDesigner.Text = My.Resources.OpenBlankDesigner
                End If
                ButtonOpenDataSource.Text = My.Resources.OpenDS
            Else
                ButtonViewReport.Text = My.Resources.ViewDSInSelectedReport
                ButtonOpenInDesigner.Text = My.Resources.EditReport
                ButtonBlankDesigner.Text = My.Resources.OpenBlankDesigner
                ButtonOpenDataSource.Text = My.Resources.OpenDS
            End If
        End If

    End Sub

    Private Sub ListViewDataSources_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewDataSources.SelectedIndexChanged
        EnableDisableButtons()
    End Sub

    Private Sub ListViewReports_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewReports.SelectedIndexChanged
        EnableDisableButtons()
    End Sub

    Private Sub ListViewSamples_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewSamples.SelectedIndexChanged
        EnableDisableButtons()
    End Sub

#Region "datasources list"
    ''' <summary>
    ''' ItemCheck is raised before the state changes, so buttons computed here still see the old
    ''' checks; ItemChecked follows and recomputes them with the new state.
    ''' </summary>
    Private Sub ListViewDataSources_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListViewDataSources.ItemCheck
        If _DontFireCheckBoxEvent = True Then Exit Sub
        EnableDisableButtons()
    End Sub

    ''' <summary>
    ''' Re-reads a row's workbook whenever its check changes, in either direction, so the row shows
    ''' the file's current state. An unreadable file turns the row gray with placeholders and
    ''' unchecks it, with events suppressed so the uncheck does not re-enter this handler. A bad
    ''' issue date replaces only the date with "?".
    ''' </summary>
    Private Sub ListViewDataSources_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListViewDataSources.ItemChecked
        If _DontFireCheckBoxEvent = True Then Exit Sub

        Dim FileName As String = e.Item.SubItems(5).Text
        ' A row without a path cannot be used and is unchecked at once.
        If FileName = "" Then
            e.Item.Checked = False
        Else
            Dim SourceWorkbookInfo As WorkbookInfo = GetInfoFromWorkbook(FileName)
            Dim itemToUpdate As ListViewItem = e.Item

            If IsNothing(SourceWorkbookInfo) OrElse IsNothing(SourceWorkbookInfo.EstimateSource) OrElse IsNothing(SourceWorkbookInfo.EstimateVersion) Then
                itemToUpdate.SubItems(1).Text = My.Resources.InvalidOrMissing
                itemToUpdate.SubItems(2).Text = "?"
                itemToUpdate.SubItems(3).Text = "?"
                itemToUpdate.SubItems(4).Text = "?"
                itemToUpdate.ForeColor = Color.Gray
                _DontFireCheckBoxEvent = True
                itemToUpdate.Checked = False
                _DontFireCheckBoxEvent = False
            Else
                itemToUpdate.SubItems(1).Text = SourceWorkbookInfo.EstimateSource.Replace("""", "")
                itemToUpdate.SubItems(2).Text = SourceWorkbookInfo.EstimateVersion.Replace("""", "")
                itemToUpdate.SubItems(3).Text = SourceWorkbookInfo.HeadItem.Replace("""", "")
                Dim DateOfIssue As Date = Date.Now
                Try
                    ' Same decimal-separator conversion as when a file is added.
                    DateOfIssue = Date.FromOADate(SourceWorkbookInfo.DateOfIssue.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.ToString()).Replace("""", ""))
                    itemToUpdate.SubItems(4).Text = DateOfIssue.ToShortDateString() & " " & DateOfIssue.ToLongTimeString()
                Catch EX As Exception
                    itemToUpdate.SubItems(4).Text = "?"
                End Try

                itemToUpdate.ForeColor = Color.Black
            End If
        End If

        EnableDisableButtons()
    End Sub
#End Region

    ''' <summary>
    ''' Clears every data-source row, including the one passed in by the caller.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveAllDataSources.Click
        If MsgBox(My.Resources.RemoveAllDataSources, MsgBoxStyle.YesNo + MsgBoxStyle.Question, My.Resources.RemoveAllDataSourcesTitle) = MsgBoxResult.Yes Then
            ListViewDataSources.Items.Clear()
            EnableDisableButtons()
        End If
    End Sub

    ''' <summary>
    ''' Runs on every close, including one from the close button; both lists are saved before the
    ''' temporary files are deleted.
    ''' </summary>
    Private Sub frmAnalyticsReports_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        SaveDataSourceList()

        SaveReportList()

        ' Delete all temp files created by the merging process
        DeleteAllTempBuiltFiles()
    End Sub

    ''' <summary>
    ''' Deletion errors are ignored per file, so a file still open elsewhere stays while the rest
    ''' are still removed.
    ''' </summary>
    Private Sub DeleteAllTempBuiltFiles()
        For Each TempFile In TempFilesToKill
            Try
                File.Delete(TempFile)
            Catch
            End Try
        Next
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Clicking the sorted column again flips the direction; any other column starts ascending. A
    ''' new comparer carries the column and direction, and Sort is called so the list reorders at
    ''' once.
    ''' </summary>
    Private Sub ListViewDataSources_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListViewDataSources.ColumnClick
        If e.Column = sortColumnDS Then
            ' Reverse the current sort direction for this column.
            If Me.ListViewDataSources.Sorting = SortOrder.Ascending Then
                Me.ListViewDataSources.Sorting = SortOrder.Descending
            Else
                Me.ListViewDataSources.Sorting = SortOrder.Ascending
            End If
        Else
            ' Set the column number that is to be sorted; default to ascending.
            sortColumnDS = e.Column
            Me.ListViewDataSources.Sorting = SortOrder.Ascending
        End If

        ' Perform the sort with these new sort options.
        Me.ListViewDataSources.ListViewItemSorter = New ListViewItemComparer(e.Column, Me.ListViewDataSources.Sorting)
        Me.ListViewDataSources.Sort()
    End Sub

    ''' <summary>
    ''' Same scheme as for the data-source list, with the reports list's own remembered column.
    ''' </summary>
    Private Sub ListViewReports_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListViewReports.ColumnClick
        If e.Column = sortColumnREP Then
            ' Reverse the current sort direction for this column.
            If Me.ListViewReports.Sorting = SortOrder.Ascending Then
                Me.ListViewReports.Sorting = SortOrder.Descending
            Else
                Me.ListViewReports.Sorting = SortOrder.Ascending
            End If
        Else
            ' Set the column number that is to be sorted; default to ascending.
            sortColumnREP = e.Column
            Me.ListViewReports.Sorting = SortOrder.Ascending
        End If

        ' Perform the sort with these new sort options.
        Me.ListViewReports.ListViewItemSorter = New ListViewItemComparer(e.Column, Me.ListViewReports.Sorting)
        Me.ListViewReports.Sort()
    End Sub

    ''' <summary>
    ''' Same scheme as for the data-source list, with the samples list's own remembered column.
    ''' </summary>
    Private Sub ListViewSamples_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListViewSamples.ColumnClick
        If e.Column = sortColumnSAMP Then
            ' Reverse the current sort direction for this column.
            If Me.ListViewSamples.Sorting = SortOrder.Ascending Then
                Me.ListViewSamples.Sorting = SortOrder.Descending
            Else
                Me.ListViewSamples.Sorting = SortOrder.Ascending
            End If
        Else
            ' Set the column number that is to be sorted; default to ascending.
            sortColumnSAMP = e.Column
            Me.ListViewSamples.Sorting = SortOrder.Ascending
        End If

        ' Perform the sort with these new sort options.
        Me.ListViewSamples.ListViewItemSorter = New ListViewItemComparer(e.Column, Me.ListViewSamples.Sorting)
        Me.ListViewSamples.Sort()
    End Sub

    Private Sub ButtonUsersManual_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUsersManual.Click
        ' Opens the user manual beside the application through its shell association; a missing
        ' file produces a message instead.
        If File.Exists(LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\Analytic_Reports_User_Manual.pdf") Then

            Try
                System.Diagnostics.Process.Start(LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\Analytic_Reports_User_Manual.pdf")
            Catch ex As Exception
                MsgBox(My.Resources.ErrorSmall & " " & ex.Message, MsgBoxStyle.Exclamation, "")
            End Try
        Else
            MsgBox(My.Resources.MissingFile, MsgBoxStyle.Critical, My.Resources.MissingFileTitle)
        End If

    End Sub

    ''' <summary>
    ''' Button states depend on the active tab, so they are recomputed on each switch.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        EnableDisableButtons()
    End Sub

    ''' <summary>
    ''' Sets the Stimulsoft license key; called at the start of each handler that may create a
    ''' Stimulsoft report or designer.
    ''' </summary>
    Private Sub InitLicense()
        Stimulsoft.Base.StiLicense.Key = "YOUR_STIMULSOFT_LICENSE_KEY"
    End Sub
End Class
