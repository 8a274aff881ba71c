' Loads a configuration workbook that describes the project form and binds it to a workbook view
' with one sheet per view. InitializePM must run first: it records each view sheet, its visible
' area and scan markers, and fills the control, column, table, series, label and validation
' dictionaries. InitializePMWorkbookView then binds the view, and PostInitializePM builds the SQL
' texts and project control collections that DisplayProject, SaveProject and the list loaders use.
' Controls are keyed by lowercased sheet name plus merged address, with alternatives held in
' PMInactiveControls. Project state is mirrored into PM_* workbook names, and directory user
' properties are cached per login.
Imports System.Linq
Imports ProMoPlus.Common
Imports System.DirectoryServices.AccountManagement
Imports LorsaTro.Data
Imports SpreadsheetGear
Imports System.Globalization
Imports NLog
Imports SpreadsheetGear.Windows.Forms
Imports System.IO
Imports System.Reflection
Imports System.Data.Common
Imports ProMoPlus_API

Public Class PMDescriptor
    ''' <summary>
    ''' Shared by all instances; each TimeReport block below logs the duration of one named
    ''' operation through it.
    ''' </summary>
    Private Shared logger As Logger = LogManager.GetCurrentClassLogger()

    ''' <summary>
    ''' Set to "projects" in the constructor. It is both the main SQL table and the prefix of
    ''' main-table keys in PMcolumns, which GetPMColumn builds as MainTableName + "." + the
    ''' lowercased column name.
    ''' </summary>
    Public MainTableName As String
    ''' <summary>
    ''' Template workbook opened by InitializePM and Nothing until then, so every member that reads
    ''' sheets or defined names requires InitializePM first.
    ''' </summary>
    Private cfgWBook As IWorkbook
    ''' <summary>
    ''' Sheet of the current view. The ViewMode setter replaces it, and RefreshControls uses it when
    ''' refreshAll is set.
    ''' </summary>
    Private activeSheet As IWorksheet
    Private WithEvents controls As IWorksheet
    Private _PMapp As PMApplication
    ''' <summary>
    ''' Per view index, the column that holds the {SCANROWS} marker in the sheet's first row, or -1.
    ''' _scanColsRowIdxs holds the row of {SCANCOLUMNS} in the first column. ScanRowsAndColumns
    ''' reads the hide and show markers along these lines.
    ''' </summary>
    Private _scanRowsColIdxs(2) As Integer
    Private _scanColsRowIdxs(2) As Integer

    ''' <summary>
    ''' Active control per cell. The key is the lowercased sheet name, a dot, and the control's
    ''' merged-area address, which is the same key GetPMControl builds from a clicked range.
    ''' </summary>
    Public PMcontrols As New Dictionary(Of String, PMControl)
    ''' <summary>
    ''' Uses the same keys as PMcontrols, and each list holds the other controls defined for that
    ''' cell. SwitchActiveControls exchanges entries between these lists and PMcontrols.
    ''' </summary>
    Public PMInactiveControls As New Dictionary(Of String, List(Of PMControl))
    ''' <summary>
    ''' Keyed by table name, a dot and the column name, for example "projects.title".
    ''' getSelectRequest writes the alias and the SQL display text back into these entries.
    ''' </summary>
    Public PMcolumns As New Dictionary(Of String, PMColumn)
    Public PMInternalColumns As New Dictionary(Of String, PMColumn)
    Public PMhighlighting As New List(Of PMHighlighting)
    Public PMvalidations As New Dictionary(Of String, PMValidation)
    ''' <summary>
    ''' Series per control name, mapping code to display text. FillValidationLists hands each series
    ''' to its control and to the view's validation list, and UpdateSerieValues uses it to translate
    ''' codes in grid rows.
    ''' </summary>
    Public PMseries As New Dictionary(Of String, Dictionary(Of String, String))
    Public PMlabels As New Dictionary(Of String, PMLabel)
    ''' <summary>
    ''' Keyed by table name. PostInitializePM stores three generated SELECT texts on each table.
    ''' </summary>
    Public PMtables As New Dictionary(Of String, PMTable)
    ''' <summary>
    ''' Delete statements keyed by view name. "projects" is always present; "projectsVersion" and
    ''' "projectsInactiveVersions" are added only by a light initialization.
    ''' </summary>
    Public PMDeleteRequests As New Dictionary(Of String, String)
    ''' <summary>
    ''' Per view, a single-project SELECT whose WHERE clause ends in a {0} placeholder.
    ''' DisplayProject fills the placeholder with the id through String.Format.
    ''' </summary>
    Public PMViewRequests As New Dictionary(Of ViewModeE, String)
    ''' <summary>
    ''' Maps the "fieldid" + control ID aliases of the project display request to their controls, so
    ''' DisplayProject can route each result column to the control that shows it.
    ''' </summary>
    Public PMProjectControls As New Dictionary(Of ViewModeE, Dictionary(Of String, PMControl))
    ''' <summary>
    ''' Maps a column key to its worksheet column index on Balance_Data; the sheet column loader
    ''' fills it. PasteReportData writes each key's values to that index.
    ''' </summary>
    Public PMBalanceDataCols As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' The project currently shown. It is replaced on display and reloaded from the database after
    ''' each save.
    ''' </summary>
    Public CurrentProject As New PMProject

    ''' <summary>
    ''' When set, {HIDEROW} and {HIDECOLUMN} markers are ignored for inactive project versions; see
    ''' ScanRowsAndColumns.
    ''' </summary>
    Public DisplayAllRowsAndColumnsForVersions As Boolean
    Public RefreshOnApplicationActivated As Boolean
    Public MemorizeSearchOptionsForChildTables As Boolean
    Public QuickFindDefaultColumn As String
    Public QuickFindDefaultCondition As String
    Public BridgeAutoCreateFolder As Boolean

    ''' <summary>
    ''' Pixel size per view index. InitViewSize computes it from the visible area plus scroll bars
    ''' and a margin.
    ''' </summary>
    Public ViewHeight(2) As Single
    Public ViewWidth(2) As Single
    ''' <summary>
    ''' A1 address of each view's visible area, taken from the PM_VisibleArea_ name or from the
    ''' LAST_ROW and LAST_COLUMN markers.
    ''' </summary>
    Private _displayRefs(2) As String
    ''' <summary>
    ''' Set by InitializePMWorkbookView. Its MyEndEdit and MyDragDrop events feed user input into
    ''' the controls.
    ''' </summary>
    Private WithEvents ww As MyWorkbookView
    ''' <summary>
    ''' Per view index, maps control name to series. The ViewMode setter passes the current view's
    ''' dictionary to the workbook view.
    ''' </summary>
    Private _valLists(2) As Dictionary(Of String, Dictionary(Of String, String))
    ''' <summary>
    ''' First data column on Balance_Data; the columns before it hold the per-row formula template.
    ''' The value is -1 until the loader sets it.
    ''' </summary>
    Private _balanceDataStartColIdx As Integer
    ''' <summary>
    ''' Indexed by ViewModeE value: 0 is projects, 1 is filters, 2 is balance. After a light
    ''' initialization only index 0 is set.
    ''' </summary>
    Private _sheets(2) As IWorksheet
    ''' <summary>
    ''' Controls computed from a directory user property. VirtualParams(0) names the ntaccount
    ''' column and VirtualParams(1) names the property.
    ''' </summary>
    Private _virtualPMctls As List(Of PMControl)
    Private _projectReturnFieldNames As List(Of String)
    ''' <summary>
    ''' Cached by PostInitializePM. It is Nothing until then, or when no control has the built-in
    ''' name.
    ''' </summary>
    Private _builtInIDControl As PMControl
    Private _builtInUSERGROUPControl As PMControl
    ''' <summary>
    ''' Projects-view controls, inactive ones included, captured in PostInitializePM.
    ''' ViewControlList returns this list afterward.
    ''' </summary>
    Private _PMProjectControls As New List(Of PMControl)
    ''' <summary>
    ''' Two project control groups built in PostInitializePM: multiple-list controls saved to
    ''' list_relations, and main-table controls whose values are columns of the projects row.
    ''' </summary>
    Private _PMControlCollection As New Dictionary(Of PMControlCol, List(Of PMControl))

    ''' <summary>
    ''' The extension is loaded on first use. iPMSavingProjectInit makes the load attempt happen
    ''' once, even when no extension is found.
    ''' </summary>
    Private iPMSavingProject As IPMSavingProject
    Private iPMSavingProjectInit As Boolean

    ''' <summary>
    ''' Highest lastchgdate seen so far. LoadProjects and UpdateChangedProjects raise it, and
    ''' incremental loads request only newer rows.
    ''' </summary>
    Private lastLoadedChangeDate As DateTime
    ''' <summary>
    ''' Read lazily from the PMMenu sheet by GetPMMenuControls. It holds only entries whose flag is
    ''' False.
    ''' </summary>
    Private PMMenuControls As Dictionary(Of String, Boolean)

    Private _viewMode As PMDescriptor.ViewModeE
    ''' <summary>
    ''' Defined names written by AddProjectGroupNames, holding the full group path and its last
    ''' segment.
    ''' </summary>
    Friend Const PMProjectGroupPath As String = "PMProjectGroupPath"
    Friend Const PMProjectGroupName As String = "PMProjectGroupName"

    ''' <summary>
    ''' Raised by AddUserValues after the control's value is stored and the view is refreshed.
    ''' </summary>
    Public Event PMControlValueChanged(ByVal ctl As PMControl)

    Public Const BUILD_IN_ID As String = "BUILT_IN_ID"
    Public Const BUILT_IN_USERGROUP As String = "BUILT_IN_USERGROUP"
    Public Const BUILT_IN_FILTERGROUP As String = "BUILT_IN_FILTERGROUP"

    ''' <summary>
    ''' Cache of directory lookups keyed by login, a colon and the property template. A Nothing
    ''' entry records that the user was not found.
    ''' </summary>
    Private _NTUserProperties As New Dictionary(Of String, String)

    ''' <summary>
    ''' Values 0 to 2 index _sheets, _displayRefs and the other per-view arrays; all (3) stands for
    ''' every view in ViewControlList and RefreshControls. Control filters compare ToString with
    ''' lowercased sheet names, so the view sheets must carry these names.
    ''' </summary>
    Public Enum ViewModeE
        projects
        filters
        balance
        all
    End Enum

    ''' <summary>
    ''' The member names double as workbook defined names. SetWorkbookMode sets all four to FALSE
    ''' and then the chosen one to TRUE.
    ''' </summary>
    Public Enum PMProjectStatus
        PMNewProject
        PMNewCopyProject
        PMEditProject
        PMDisplayProject
    End Enum

    Public Sub New(ByVal PMapp As PMApplication)
        ' Only stores the application and the main table name; InitializePM does the loading.
        _PMapp = PMapp
        Me.MainTableName = "projects"

    End Sub

    Public ReadOnly Property Workbook As IWorkbook
        Get
            Return Me.cfgWBook
        End Get
    End Property
    Public ReadOnly Property PMApplication() As PMApplication
        Get
            Return _PMapp
        End Get
    End Property

    ''' <summary>
    ''' Requires InitializePM, because it reads cfgWBook, _sheets and _displayRefs. Setting ViewMode
    ''' pushes the projects sheet, its validation lists and its display reference to the view. The
    ''' sheets, left unprotected during loading, are protected at the end.
    ''' </summary>
    Public Sub InitializePMWorkbookView(ByVal ww As MyWorkbookView)
        Using New TimeReport("InitializePMWorkbookView", logger)
            Me.ww = ww
            ww.ActiveWorkbook = cfgWBook
            Dim b As New MyWorkbookView.ViewBehavior
            b.OwnEdit = True
            ' Cells never start a drag, because OnDragableObject returns False.
            ' OnDropableDestination vets drops, and GetDragObject supplies the drag payload.
            b.OnDragableObject = AddressOf OnDragableObject
            b.OnDropableDestination = AddressOf OnDropableDestination
            b.GetDragObject = AddressOf GetDragObject
            ww.SetBehavior(b)
            ' The view gets the live dictionary, so later swaps in PMcontrols are visible to it.
            ww.PMControls = PMcontrols
            InitViewSize()

            ViewMode = ViewModeE.projects
            For Each sheet In _sheets
                sheet.ProtectContents = True
            Next
        End Using
    End Sub

    ''' <summary>
    ''' For each of the three views, converts the visible range's size from points to pixels at the
    ''' view's DPI, then adds the scroll bar size and 10 pixels. For example, if the width converts
    ''' to 400 pixels and the vertical scroll bar is 17 pixels wide, ViewWidth is 427. All three
    ''' entries of _sheets must be set.
    ''' </summary>
    Private Sub InitViewSize()
        Using g = ww.CreateGraphics()
            For i = ViewModeE.projects To ViewModeE.balance
                ViewWidth(i) = UIUtility.Points2Pixels(_sheets(i).Range(_displayRefs(i)).Width, g.DpiX) + SystemInformation.VerticalScrollBarWidth + 10
                ViewHeight(i) = UIUtility.Points2Pixels(_sheets(i).Range(_displayRefs(i)).Height, g.DpiY) + SystemInformation.HorizontalScrollBarHeight + 10
            Next
        End Using
    End Sub

    ''' <summary>
    ''' A light initialization loads only the main sheet, its controls and the main tables. It skips
    ''' filters, balance, labels, highlighting, validations and control initialization, and
    ''' registers the two version delete requests instead. Order matters: controls load before
    ''' series because FillValidationLists matches series to controls, and tables load before the
    ''' loop that links each control to its column.
    ''' </summary>
    Public Sub InitializePM(ByVal lightInitialization As Boolean)
        Using New TimeReport("InitializePM", logger)
            cfgWBook = Me._PMapp.OpenTemplate()
            controls = cfgWBook.Worksheets("Controls")

            cfgWBook.WorkbookSet.BackgroundCalculation = False
            cfgWBook.WindowInfo.DisplayWorkbookTabs = False

            'workaround for setting the cells of the controls sheet to a read-only state
            'workaround begin

            Dim PMwshts() As IWorksheet
            If lightInitialization Then
                PMwshts = {cfgWBook.Worksheets(MainTableName)}
            Else
                PMwshts = {cfgWBook.Worksheets(MainTableName), cfgWBook.Worksheets("Filters"), cfgWBook.Worksheets("Balance")}
            End If

            CommonUtility.WriteToLog("initialize worksheets")
            For i = 0 To PMwshts.Length - 1
                ' The _sheets index equals the loop index, so the order of PMwshts must match
                ' ViewModeE. Protection is lifted here and restored by InitializePMWorkbookView.
                _sheets(i) = PMwshts(i)
                _sheets(i).WindowInfo.DisplayHeadings = False
                _sheets(i).ProtectContents = False

                'workaround to load the PMs correctly - begin
                _sheets(i).Cells(0, 0).Activate()
                'workaround to load the PMs correctly - end

                Try
                    ' A defined name PM_VisibleArea_<sheet> takes precedence over the marker
                    ' cells.
                    Dim displayName = cfgWBook.Names("PM_VisibleArea_" & _sheets(i).Name)
                    If displayName IsNot Nothing AndAlso displayName.RefersToRange IsNot Nothing Then
                        _displayRefs(i) = displayName.RefersToRange.Address
                    Else
                        ' Without the name, the area runs from B2 to the markers. Find returns
                        ' 0-based indexes, so with <LAST_ROW> on row index 40 the address ends at
                        ' A1 row 40, the row just above the marker. The column letters are those
                        ' GetSpreadsheetLetters returns for the marker column minus one.
                        Dim lastRow = _sheets(i).Cells.Find("<LAST_ROW>", Nothing, FindLookIn.Values, LookAt.Whole, SearchOrder.ByRows, SearchDirection.Next, False).Row
                        Dim lastCol = _sheets(i).Cells.Find("<LAST_COLUMN>", Nothing, FindLookIn.Values, LookAt.Whole, SearchOrder.ByRows, SearchDirection.Next, False).Column
                        _displayRefs(i) = "B2:" & CommonUtility.GetSpreadsheetLetters(lastCol - 1) & lastRow
                    End If
                    ' Markers are searched only in the sheet's first column ({SCANCOLUMNS}) and
                    ' first row ({SCANROWS}). A missing marker stores -1, which turns scanning off
                    ' for that direction.
                    Dim scanColumns = _sheets(i).Cells(0, 0).EntireColumn.Find("{SCANCOLUMNS}", Nothing, FindLookIn.Values, LookAt.Whole, SearchOrder.ByColumns, SearchDirection.Next, False)
                    Dim scanRows = _sheets(i).Cells(0, 0).EntireRow.Find("{SCANROWS}", Nothing, FindLookIn.Values, LookAt.Whole, SearchOrder.ByRows, SearchDirection.Next, False)
                    _scanColsRowIdxs(i) = If(scanColumns IsNot Nothing, scanColumns.Row, -1)
                    _scanRowsColIdxs(i) = If(scanRows IsNot Nothing, scanRows.Column, -1)
                Catch ex As Exception
                    ' Any failure in this block falls back to a fixed visible area, for example
                    ' when a missing LAST_ROW marker makes Find return Nothing.
                    _displayRefs(i) = "B2:ZZ100"
                End Try
            Next
            ' The main sheet is the initial active sheet.
            activeSheet = _sheets(0)

            'workaround end

            CommonUtility.WriteToLog("LoadPMControls")
            ' row is passed to each loader call and advanced after it: 3 for the main sheet, then
            ' 4 for Filters and 5 for Balance.
            Dim row = 3
            ' Cleared so that a repeated InitializePM starts without the previously loaded
            ' controls.
            PMcontrols.Clear()
            PMControlsLoader.LoadPMControls(Me._PMapp, cfgWBook.Worksheets("Controls"), Me.PMcontrols, cfgWBook.Worksheets(MainTableName), row)
            row += 1
            If Not lightInitialization Then
                PMControlsLoader.LoadPMControls(Me._PMapp, cfgWBook.Worksheets("Controls"), Me.PMcontrols, cfgWBook.Worksheets("Filters"), row)
                row += 1
                PMControlsLoader.LoadPMControls(Me._PMapp, cfgWBook.Worksheets("Controls"), Me.PMcontrols, cfgWBook.Worksheets("Balance"), row)
            End If


            CommonUtility.WriteToLog("LoadPMControlSeries")
            PMseries.Clear()
            ' Series must be loaded before FillValidationLists, which matches series names to
            ' control names.
            PMControlSeriesLoader.LoadPMControlSeries(Me._PMapp, cfgWBook.Worksheets("Series"), PMseries)
            FillValidationLists()

            CommonUtility.WriteToLog("LoadTables")
            PMcolumns.Clear()
            ' PMcolumns and PMtables are first filled here. The False flag marks these tables as
            ' non-internal; the internal_tables load below passes True into the same dictionaries.
            PMColumnsLoader.LoadTables(Me._PMapp, cfgWBook.Worksheets("tables"), PMcolumns, Me.PMtables, False, PMInternalColumns)

            ' Deletes the dependents of every version of a project and is stored under "projects".
            ' DeleteProject runs it with @projectid.
            PMDeleteRequests.Add(ViewModeE.projects.ToString, getDeleteRequest(True, False))
            If Not lightInitialization Then
                ' These settings come from workbook defined names, with defaults when a name is
                ' absent: refresh and memorize are off, and quick find uses no column with
                ' StartsWith.
                RefreshOnApplicationActivated = CBool(GetWorkbookDefinedName(cfgWBook, "PM_RefreshOnApplicationActivated", False))
                MemorizeSearchOptionsForChildTables = CBool(GetWorkbookDefinedName(cfgWBook, "PM_MemorizeSearchOptionsForChildTables", False))
                QuickFindDefaultColumn = GetWorkbookDefinedName(cfgWBook, "PM_QuickFindDefaultColumn", "").ToString
                QuickFindDefaultCondition = GetWorkbookDefinedName(cfgWBook, "PM_QuickFindDefaultCondition", "StartsWith").ToString
                BridgeAutoCreateFolder = CBool(GetWorkbookDefinedName(cfgWBook, "BridgeAutoCreateFolder", False))

                PMColumnsLoader.LoadTables(Me._PMapp, cfgWBook.Worksheets("internal_tables"), Me.PMcolumns, Me.PMtables, True, PMInternalColumns)

                CommonUtility.WriteToLog("LoadLabels")
                PMlabels.Clear()
                PMLabelLoader.LoadLabels(cfgWBook.Worksheets("Labels"), PMlabels)
                FillLabels()

                CommonUtility.WriteToLog("LoadHighlightingRules")
                PMhighlighting.Clear()
                PMHighlightingLoader.LoadHighlightingRules(cfgWBook.Worksheets("highlighting"), PMhighlighting)

                CommonUtility.WriteToLog("LoadValidations")
                PMvalidations.Clear()
                PMValidationsLoader.LoadValidations(cfgWBook.Worksheets("Validations"), PMvalidations, Me._PMapp)

                CommonUtility.WriteToLog("LoadBalanceDataCols")
                PMBalanceDataCols.Clear()
                _balanceDataStartColIdx = -1
                ' _balanceDataStartColIdx is reset to -1 and handed to the loader, which sets the
                ' first data column. CopyBalanceFormulaRow and PasteProjectBalanceData depend on
                ' it.
                PMSheetColumnNamesLoader.LoadSheetColumnNames(Me._PMapp, cfgWBook.Worksheets("Balance_Data"), PMBalanceDataCols, _balanceDataStartColIdx, 2, PMcolumns, True)

                ' Spaces are stripped so that a name like "Light Gray" matches the color name
                ' "LightGray". The default is LightGray.
                PMControl.BackgroundColorReadMode = Color.FromName(CStr(CommonUtility.GetWorkbookDefinedName(cfgWBook, "BackgroundColorReadMode", "LightGray")).Replace(" ", ""))

                CommonUtility.WriteToLog("Init PM controls")
                ' Links each control, inactive ones included, to its main-table column and copies
                ' the alias and type. Project controls push HasList back to the column and, when
                ' it has a list, make the control name the column's series name. The column is
                ' then stored back into PMcolumns so the dictionary entry carries the change.
                For Each ctl In Me.ViewControlList(ViewModeE.all, True)
                    Dim col = GetPMColumn(ctl.ColumnName)
                    ' GetPMColumn yields an entry without a name for unknown or empty column
                    ' names, so unbound controls skip the linking.
                    If Not String.IsNullOrEmpty(col.ColumnName) Then
                        ctl.PMColumn = col
                        ctl.ColumnAlias = col.ColumnAlias
                        ctl.ColumnType = col.ColumnType
                        If ctl.IsProjectControl Then
                            col.HasList = ctl.HasList
                            If col.HasList Then
                                col.SerieName = ctl.ControlName
                            End If
                            PMcolumns(col.ColumnId) = col
                        End If
                    End If
                    ' ntaccount controls without a default value inherit the group names of the
                    ' ntaccount table, then compute their default.
                    If ctl.TableName = ListTableEnum.ntaccount.ToString Then
                        If String.IsNullOrEmpty(CStr(ctl.DefaultValue)) Then ctl.NTGroupNames = PMDesc.PMtables(ListTableEnum.ntaccount.ToString).NTGroupNames
                        ctl.SetDefaultValue()
                    End If
                    ctl.Initialize()
                Next

                ' Kept for UpdateVirtualNTAccountControls, which refreshes these controls when
                ' their ntaccount control changes.
                Me._virtualPMctls = (From c In PMcontrols.Values
                                     Where c.VirtualExpression.StartsWith("getntuserproperty(")
                                     Select c).ToList
            Else
                ' Version-level deletes: one by @id for a single version, and one by @projectid
                ' limited to inactive versions.
                PMDeleteRequests.Add(ViewModeE.projects.ToString + "Version", getDeleteRequest(False, False))
                PMDeleteRequests.Add(ViewModeE.projects.ToString + "InactiveVersions", getDeleteRequest(True, True))
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Setting the view swaps the active sheet and pushes its validation lists and display
    ''' reference to the workbook view. ww must already be set, and the value must be 0 to 2 because
    ''' it indexes the per-view arrays.
    ''' </summary>
    Public Property ViewMode As ViewModeE
        Get
            Return _viewMode
        End Get
        Set(ByVal value As ViewModeE)
            _viewMode = value
            activeSheet = _sheets(_viewMode)
            ww.ActiveWorksheet = activeSheet
            ww.ValidationListAddress = _valLists(_viewMode)
            ' For example, a sheet named projects with area B2:K40 makes the view display
            ' "projects!B2:K40".
            ww.DisplayReference = activeSheet.Name & "!" & _displayRefs(_viewMode)
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored address without the sheet name.
    ''' </summary>
    Public Function GetDisplayRef(ByVal view As ViewModeE) As String
        Return _displayRefs(view)
    End Function
    ''' <summary>
    ''' Builds the single-project query stored in PMViewRequests: fixed project columns, then one
    ''' entry per control aliased "fieldid" + ID, plus LEFT JOINs for controls bound to other
    ''' tables. The text ends with WHERE p.id = {0}, which String.Format fills later, so the text
    ''' must contain no other braces.
    ''' </summary>
    Private Function getDisplayRequest(ByVal columns As IEnumerable(Of PMControl)) As String
        Dim joins As New List(Of String)
        ' {0} is the quoted resource text used when the owner has no tree label, {1} is the IsNull
        ' function name of the master connection, and {2} adds project_creationdate when that
        ' feature is enabled.
        Dim request = String.Format("SELECT p.id, p.number, p.creationdate{2}, p.whoown, dbo.GetUserGroupPath(p.whoown) as usergrouppath, p.lastqdvpath, " +
                                    "p.lastchgdate, p.projectid, p.projectver, p.isactive, " _
                                         & "{1}(tr.label, {0}) as ltlabel, ", SQLString(My.Resources.Resources.Tous), PMGlobal.MasterConMgr.IsNullFncName, If(_PMapp.ProjectCreationDateEnabled, ", p.project_creationdate", ""))

        For Each c In columns
            ' Controls bound to a linked table select its display fields, the raw code column
            ' p.<column>, and the linked row's number aliased <alias>_number, which DisplayProject
            ' reads into ctl.Number.
            If Not String.IsNullOrEmpty(c.TableName) AndAlso c.TableName.ToLower <> MainTableName AndAlso c.TableName <> ListTableEnum.ntaccount.ToString Then
                request += String.Format("{0} as {1}, p.{2}, {3}.number as {4},{5}",
                                         PrepareFieldName(c.FieldsDisplay, c.TableName, c.TableAlias), "fieldid" & CStr(c.ID),
                                         c.ColumnName, c.TableAlias, c.TableAlias + "_number", Environment.NewLine)

                joins.Add(String.Format(" LEFT JOIN {0} {1} ON p.{2} = {1}.{3} ",
                                        c.TableName, c.TableAlias, c.ColumnName, "id"))
            Else
                If Not String.IsNullOrEmpty(c.ColumnName) Then
                    ' ntaccount controls select the stored column itself; the display text is
                    ' resolved later through the directory.
                    If c.TableName = ListTableEnum.ntaccount.ToString Then
                        request += String.Format("{0} as {1},{2}", PrepareFieldName(c.ColumnName, c.TableName, "p"),
                        "fieldid" & CStr(c.ID), Environment.NewLine)
                    Else
                        request += String.Format("{0} as {1},{2}", PrepareFieldName(c.FieldsDisplay, c.TableName, "p"),
                        "fieldid" & CStr(c.ID), Environment.NewLine)
                    End If

                End If
            End If
        Next
        ' Every column entry ends with a comma and Environment.NewLine, which is two characters on
        ' Windows, so cutting three characters removes the last comma and line break. For example,
        ' "x as fieldid7," plus the newline becomes "x as fieldid7".
        request = request.Substring(0, request.Length - 3) + Environment.NewLine + "FROM " & MainTableName & " p"
        ' Joins the users tree to supply ltlabel for the owner.
        joins.Add(" LEFT JOIN list_tree tr ON tr.id = p.whoown AND tr.source = 'users'")
        For Each join As String In joins
            request += join + Environment.NewLine
        Next

        ' The id is left as a format placeholder and filled in DisplayProject.
        request += " WHERE p.id = {0}" + Environment.NewLine
        Return request
    End Function

    Private Function getInsertRequest(ByVal PMctls As IEnumerable(Of PMControl)) As String
        Dim request = "INSERT INTO " & MainTableName & " ( whoown, number, creationdate, lastchguser, lastchgdate, projectid, "
        Dim requestValues As String = String.Format(" VALUES ( @whoown, @number, {0}, @lastchguser, {0}, @projectid, ", MasterConMgr.GetDateFncName())

        For Each ctl In PMctls
            ' The Contains test on "@col, " drops duplicates, and also drops any control bound to
            ' a fixed column such as whoown or projectid, whose parameter text is already present.
            If Not String.IsNullOrEmpty(ctl.ColumnName) AndAlso ctl.Visible AndAlso Not requestValues.Contains("@" + ctl.ColumnName + ", ") Then
                request += ctl.ColumnName & ", "
                requestValues += "@" + ctl.ColumnName & ", "
            End If
        Next
        ' Removes the trailing ", " before closing each list.
        request = request.Substring(0, request.Length - 2)
        request += ")"

        requestValues = requestValues.Substring(0, requestValues.Length - 2)
        requestValues += ")"
        Return request + requestValues
    End Function

    ''' <summary>
    ''' Same shape for a list table, taking every named column whose TableName equals tableName.
    ''' There is no projectid column in this form.
    ''' </summary>
    Private Function getInsertRequest(ByVal tableName As String, ByVal columns As Dictionary(Of String, PMColumn)) As String
        Dim request = "INSERT INTO " & tableName & " ( whoown, number, creationdate, lastchguser, lastchgdate, "
        Dim requestValues As String = String.Format(" VALUES ( @whoown, @number, {0}, @lastchguser, {0}, ", MasterConMgr.GetDateFncName())

        For Each column In columns.Values
            If column.TableName <> tableName Then Continue For
            If Not String.IsNullOrEmpty(column.ColumnName) Then
                request += column.ColumnName & ", "
                requestValues += "@" + column.ColumnName & ", "
            End If
        Next
        request = request.Substring(0, request.Length - 2)
        request += ")"

        requestValues = requestValues.Substring(0, requestValues.Length - 2)
        requestValues += ")"
        Return request + requestValues
    End Function

    ''' <summary>
    ''' Builds the UPDATE for the current project. The WHERE clause matches only when the row is
    ''' active and still has the lastchgdate read at load time; SaveProject treats anything other
    ''' than one affected row as a concurrent change. The statement also resets being_edited_by and
    ''' editing_date_time to their column defaults.
    ''' </summary>
    Private Function getUpdateRequest(ByVal PMctls As IEnumerable(Of PMControl)) As String
        Dim request = "UPDATE " & MainTableName + String.Format(" SET whoown = @whoown, number = @number, lastchguser = @lastchguser, " +
                                                                "lastchgdate = {0}, being_edited_by = default, editing_date_time = default, ", MasterConMgr.GetDateFncName())

        For Each ctl In PMctls
            ' The Contains test skips columns already set, including whoown, number and
            ' lastchguser, whose "@name, " text appears in the fixed part.
            If Not String.IsNullOrEmpty(ctl.ColumnName) AndAlso Not request.Contains("@" + ctl.ColumnName + ", ") AndAlso ctl.Visible Then
                request += ctl.ColumnName + " = @" + ctl.ColumnName + ", "
            End If
        Next
        request = request.Substring(0, request.Length - 2)
        request += " WHERE id = @id AND lastchgdate = @oldLastChgdate AND isactive = 1"
        Return request
    End Function

    ''' <summary>
    ''' List-table UPDATE. With useNumberAsKey the row is matched by number, which is then left out
    ''' of SET; ImportList uses this form followed by an INSERT when no row matched. Otherwise the
    ''' row is matched by id and old lastchgdate.
    ''' </summary>
    Private Function getUpdateRequest(ByVal tableName As String, ByVal columns As Dictionary(Of String, PMColumn), ByVal useNumberAsKey As Boolean) As String
        Dim request = "UPDATE " & tableName + String.Format(" SET {1}whoown = @whoown, lastchguser = @lastchguser, " +
                                                            "lastchgdate = {0}, ", MasterConMgr.GetDateFncName(), If(useNumberAsKey, "", "number = @number, "))

        For Each column In columns.Values
            If column.TableName <> tableName Then Continue For
            If Not String.IsNullOrEmpty(column.ColumnName) Then
                request += column.ColumnName + " = @" + column.ColumnName + ", "
            End If
        Next
        request = request.Substring(0, request.Length - 2)
        request += If(useNumberAsKey, " WHERE number = @number", " WHERE id = @id AND lastchgdate = @oldLastChgdate")
        Return request
    End Function

    Private Function getDeleteRequest(ByVal deleteAllVersions As Boolean, ByVal deleteOnlyInactiveVersions As Boolean) As String
        Dim idString = If(deleteAllVersions, String.Format("in (select id from projects where projectid = @projectid{0})",
                                                           If(deleteOnlyInactiveVersions, " and isactive = 0", "")), "= @id")
        Dim request As String
        request = String.Format("DELETE FROM list_relations WHERE pid {0}; " +
                                "DELETE FROM list_values WHERE pid {0}; " +
                                "DELETE FROM embededdocuments WHERE estimatenumber {0};", idString)
        ' The access table is deleted from only when object_id finds it, so the batch also runs on
        ' databases without that table.
        request += String.Format(" DELETE FROM eucc_projects where pid {0}; " +
                                 "DELETE FROM eucc_projects_bu where pid {0}; " +
                                 "if object_id('dbo.eucc_projects_bu_access') is not null DELETE FROM eucc_projects_bu_access where pid {0};", idString)
        Return request
    End Function

    ''' <summary>
    ''' Second initialization stage, run after InitializePM. Besides returning text,
    ''' getSelectRequest assigns TableAlias and SQLFieldsDisplay to each column, so it must run
    ''' before the loop that copies those onto the controls. The project control collections and
    ''' display request built here are what DisplayProject and SaveProject use.
    ''' </summary>
    Public Sub PostInitializePM()
        Using New TimeReport("PostInitializePM", logger)
            For Each t In PMtables.Values
                ' Three variants are built per table: grid display with the owner tree label, a
                ' report with column names as aliases, and a display without the tree, which
                ' SaveListItem uses to reread one row.
                t.DisplayRequest = getSelectRequest(PMcolumns, t.TableName, True, False)
                t.ReportRequest = getSelectRequest(PMcolumns, t.TableName, True, True)
                t.DisplayRequestWithoutTree = getSelectRequest(PMcolumns, t.TableName, False, False)
            Next

            CommonUtility.WriteToLog("Init PM controls and columns")
            For Each ctl In Me.ViewControlList(ViewModeE.all, True)
                Dim col = GetPMColumn(ctl.ColumnName)
                If Not String.IsNullOrEmpty(col.ColumnName) Then
                    ctl.TableAlias = col.TableAlias
                    ctl.SQLFieldsDisplay = col.SQLFieldsDisplay
                    ctl.IsHyperlink = col.IsHyperlink
                End If
            Next

            Dim dict = New Dictionary(Of String, PMControl)
            Dim projCtls As New List(Of PMControl)
            Dim projMultiListCtls As New List(Of PMControl)

            ' Clearing PMProjectControls first matters. While it holds the projects key,
            ' ViewControlList returns the cached _PMProjectControls, which is cleared on the next
            ' line, so the loop below would see no controls.
            PMProjectControls.Clear()
            _PMProjectControls.Clear()
            For Each ctl As PMControl In Me.ViewControlList(ViewModeE.projects, True)
                ' The key matches the alias getDisplayRequest gives the control's column.
                dict.Add("fieldid" & CStr(ctl.ID), ctl)
                _PMProjectControls.Add(ctl)
                ' ntaccount multiple lists stay with the main-table controls, as DisplayProject
                ' reads them from a projects column; other multiple lists go to list_relations.
                ' Computed columns are left out of saving.
                If ctl.IsMultipleList AndAlso ctl.TableName <> ListTableEnum.ntaccount.ToString Then
                    projMultiListCtls.Add(ctl)
                Else
                    If Not ctl.PMColumn.IsComputed Then projCtls.Add(ctl)
                End If
            Next
            PMProjectControls(ViewModeE.projects) = dict
            _PMControlCollection(PMControlCol.PMProjectMultiListControls) = projMultiListCtls
            _PMControlCollection(PMControlCol.PMProjectMainTableControls) = projCtls
            ' Only main-table, non-computed controls appear in the display query; multiple-list
            ' values come from LoadLists.
            PMViewRequests(ViewModeE.projects) = getDisplayRequest(projCtls)

            ' Built-in controls are looked up once here, and their getters return these cached
            ' references.
            Me._builtInIDControl = (From ctlID In PMDesc.PMcontrols.Values
                                    Where ctlID.ControlName = BUILD_IN_ID
                                    Select ctlID).FirstOrDefault
            Me._builtInUSERGROUPControl = (From ctlID In PMDesc.PMcontrols.Values
                                           Where ctlID.ControlName = BUILT_IN_USERGROUP
                                           Select ctlID).FirstOrDefault

            ' A full refresh with overwrite, so every view starts with overwrite values applied,
            ' controls swapped and rows hidden.
            RefreshControls(ViewModeE.all, True, True)
        End Using
    End Sub

    ''' <summary>
    ''' Grid query for active projects: the main table's display request plus WHERE p.isactive=1, an
    ''' access restriction for users without all-branch access, and the caller's filter ANDed at the
    ''' end. With UCC the project needs a business unit in the user's list, and either a per-user
    ''' access row with settings bit 1 or a unit open to all its users.
    ''' </summary>
    Public Function getSelectRequest(ByVal filter As String) As String
        Dim currentUser = _PMapp.CurrentUser, request = PMDesc.PMtables(PMDesc.MainTableName).DisplayRequest +
                                                      " WHERE p.isactive=1 "
        If Not currentUser.HasAllBranchAccess Then
            If _PMapp.UCCEnabled Then
                request += "and exists(select * from eucc_projects_bu a where a.pid = p.id and a.bu_id in (" + currentUser.BUAccessStringList + "))"
                request += String.Format(" and (exists(select * from eucc_projects_bu_access b where b.pid = p.id and uid = {0} and b.bu_id in ({1}) and b.settings & 1 = 1) or exists(select * from eucc_projects_bu a where a.pid = p.id and a.bu_id in ({1}) and a.all_bu_users_access = 1))", currentUser.ID, currentUser.BUAccessStringList)
            Else
                ' Without UCC, the owner must start with the user's AccessLevelID (the appended %
                ' makes a prefix match), or the owner must be granted to the user in
                ' users_branch_access.
                request += String.Format("and (p.whoown LIKE {0} or p.whoown in (select bid from users_branch_access uba where uba.uid = {1}))", SQLString(currentUser.AccessLevelID & "%"), currentUser.ID)
            End If
        End If

        ' For example, filter "p.city = 'X'" yields "... WHERE p.isactive=1 AND p.city = 'X'" for
        ' a user with all-branch access.
        If Not String.IsNullOrEmpty(filter) Then
            request += " AND " + filter
        End If
        Return request
    End Function

    ''' <summary>
    ''' Generic list query for tableName, capped at the configured maximum number of grid rows.
    ''' Besides the text, it sets each column's TableAlias and SQLFieldsDisplay and stores the
    ''' column back, which PostInitializePM relies on. Confidential columns are left out of the
    ''' SELECT for users without the Projects permission, but their joins are still added.
    ''' </summary>
    Private Function getSelectRequest(ByVal columns As Dictionary(Of String, PMColumn), ByVal tableName As String,
                                      ByVal addListTree As Boolean, ByVal useColumnNameAsAlias As Boolean) As String
        Dim joins As New List(Of String)
        Dim cpt = 1

        Dim showProjectsData = _PMapp.CurrentUser.HasUserPermission(PMUserPermission.Projects)

        ' number is aliased Lnumber except in the report variant, where columns keep their own
        ' names. SaveListItem reads Lnumber back.
        Dim request = String.Format("SELECT TOP {0} p.id, p.whoown, p.number{2}, p.creationdate{1}, p.lastchguser, p.lastchgdate, ",
                                     My.Settings.PMMaxNumberOfGridRows,
                                     If(tableName = MainTableName AndAlso _PMapp.ProjectCreationDateEnabled,
                                        ", p.project_creationdate", ""),
                                     If(useColumnNameAsAlias, "", " as Lnumber"))

        If tableName = MainTableName Then
            ' Main-table extras: version fields; the estimate-workflow parent and a flag for
            ' existing children when that workflow is on; and the document indicators chosen in
            ' user settings.
            request += "p.projectver, p.lastqdvpath, p.projectid, " &
                               If(_PMapp.PMEstimateWorkflowEnabled, " p.ewf_parent_projectid, case when exists(select * from projects ep where ep.ewf_parent_projectid = p.projectid) then 1 else 0 end as ewf_children_exist, ", "")
            If _PMapp.UserSettings.DisplayHasDocument Then
                request += "(SELECT CASE WHEN EXISTS(SELECT * FROM embededdocuments ed WHERE ed.estimatenumber = p.id) THEN 'x' ELSE '' END) AS HasDocument, "
            End If
            If _PMapp.UserSettings.DisplayNumberOfDocuments Then
                request += "(SELECT COUNT(*) FROM embededdocuments ed WHERE ed.estimatenumber = p.id and reportchunk=1) AS NumberOfDocuments, "
            End If
        End If


        For Each c In columns.Values.ToList
            If c.TableName <> tableName OrElse c.IsVirtual Then Continue For

            ' Each join gets the next alias t1, t2 and so on in dictionary order. For example, a
            ' table link column followed by a multiple link column get t1 and t2.
            If c.ColumnType = PMColumnType.type_tablelink AndAlso c.TableName = MainTableName Then
                'the column is a Table Link to its related table
                c.TableAlias = "t" & CStr(cpt)
                c.SQLFieldsDisplay = PrepareFieldName(c.FieldsDisplay, c.RelatedTable, c.TableAlias)
                If showProjectsData OrElse Not c.IsConfidential Then
                    request += String.Format("{0} as {1},{2}", c.SQLFieldsDisplay,
                                             If(useColumnNameAsAlias, c.ColumnName, "fieldid" & CStr(c.ID)), Environment.NewLine)
                End If
                joins.Add(String.Format(" LEFT JOIN {0} t{1} ON p.{2} = t{1}.{3} ",
                                        c.RelatedTable, cpt, c.ColumnName, "id"))
                cpt += 1
            ElseIf c.ColumnType = PMColumnType.type_multipletablelink Then
                c.TableAlias = "t" & CStr(cpt)
                'Underlying sql SELECT FieldsDisplayed
                c.SQLFieldsDisplay = PrepareFieldName("value", c.RelatedTable, c.TableAlias)
                If showProjectsData OrElse Not c.IsConfidential Then
                    request += String.Format("{0} as {1},{2}", c.SQLFieldsDisplay, If(useColumnNameAsAlias, c.ColumnName,
                                                                                      "fieldid" & CStr(c.ID)), Environment.NewLine)
                End If
                joins.Add(String.Format(" LEFT JOIN list_values t{0} on t{0}.source = {1} and t{0}.pid = p.id ", cpt, SQLString((c.RelatedTable + "." + c.ColumnName).ToLower)))
                cpt += 1
            Else
                If Not String.IsNullOrEmpty(c.ColumnName) Then
                    c.TableAlias = "p"
                    c.SQLFieldsDisplay = PrepareFieldName(c.FieldsDisplay, c.RelatedTable, "p")
                    If showProjectsData OrElse Not c.IsConfidential Then
                        request += String.Format("{0} as {1},{2}", c.SQLFieldsDisplay, If(useColumnNameAsAlias, c.ColumnName, "fieldid" & CStr(c.ID)), Environment.NewLine)
                    End If
                End If
            End If
            ' Stores the modified column back so the alias and display expression persist in the
            ' dictionary.
            columns(c.ColumnId) = c
        Next
        ' The tree label join uses source 'users' for the main table and the table's own name for
        ' list tables.
        If addListTree Then
            request += String.Format("{2}(tr.label, {0}) as ltlabel,{1}",
                                     SQLString(My.Resources.Resources.Tous), vbCrLf, PMGlobal.MasterConMgr.IsNullFncName)
            joins.Add(String.Format(" LEFT JOIN list_tree tr ON tr.id = p.whoown AND tr.source = {0}",
                                    If(tableName = PMDesc.MainTableName, SQLString("users"), SQLString(tableName))))
        End If

        ' FieldsDisplayed comes from the first control bound to this table, or from number
        ' otherwise. Because it is appended last, its trailing comma and newline are what the cut
        ' below removes.
        Dim fieldDisplayControl = PMDesc.PMcontrols.Values.Where(Function(c) c.TableName = tableName).FirstOrDefault
        If fieldDisplayControl IsNot Nothing Then
            request += PrepareFieldName(fieldDisplayControl.FieldsDisplay, fieldDisplayControl.TableName, "p") + " as FieldsDisplayed," + Environment.NewLine
        Else
            request += PrepareFieldName("number", tableName, "p") + " as FieldsDisplayed," + Environment.NewLine
        End If
        ' Cuts the last three characters (the comma and the newline) before FROM.
        request = String.Format("{0}{1}FROM {2} p", request.Substring(0, request.Length - 3), Environment.NewLine, tableName)
        For Each join As String In joins
            request += join + Environment.NewLine
        Next

        Return request
    End Function

    ''' <summary>
    ''' Rebuilds the per-view validation lists. For each series, the control with the same name,
    ''' inactive ones included, is located and its sheet index is found in _sheets. The series is
    ''' stored under that index and as the control's ListValues. Series without a control, or whose
    ''' control sits on a sheet outside _sheets, are skipped.
    ''' </summary>
    Private Sub FillValidationLists()
        Dim maxIdx As Integer = _valLists.Length - 1
        For i = 0 To maxIdx
            _valLists(i) = New Dictionary(Of String, Dictionary(Of String, String))
        Next

        For Each kpv In PMseries
            Dim serieName = kpv.Key
            Dim ctl = (From c In ViewControlList(ViewModeE.all, True)
                       Where c.ControlName = serieName).FirstOrDefault
            If ctl IsNot Nothing Then
                Dim idx = Array.IndexOf(_sheets, ctl.Parent)
                If idx > -1 Then
                    _valLists(idx).Add(ctl.ControlName, kpv.Value)
                    ctl.ListValues = PMseries(serieName)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaces whole-cell label placeholders with the native-language text on each view sheet,
    ''' lifting protection only for the replacement. Errors are reported, not thrown. It runs only
    ''' in full initialization, when all three sheets are set.
    ''' </summary>
    Private Sub FillLabels()
        Try
            For idx = 0 To _sheets.Length - 1
                Dim [protected] As Boolean = MyWorkbookView.UnProtectContents(_sheets(idx))
                Try
                    For Each kpv In PMlabels
                        Me._sheets(idx).Cells.Replace(kpv.Value.Name, kpv.Value.NativeLanguage,
                                              LookAt.Whole, SearchOrder.ByRows, False)
                    Next
                Finally
                    MyWorkbookView.ProtectContents(_sheets(idx), [protected])
                End Try
            Next
        Catch ex As Exception
            CommonUtility.HandleGeneralError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Refresh sequence for one view or for all: overwrite values first, then swap inactive
    ''' controls, then recompute editability and colors, then apply the hide and show markers.
    ''' Filter controls stay editable regardless of edit mode.
    ''' </summary>
    Public Sub RefreshControls(ByVal mode As ViewModeE, ByVal refreshAll As Boolean, ByVal overWriteValue As Boolean)
        Using New TimeReport("RefreshControls", logger)
            Dim vm As ViewModeE = If(refreshAll, ViewModeE.all, mode)
            Dim sheet As IWorksheet = If(refreshAll, Me.activeSheet, _sheets(mode))

            Dim [protected] As Boolean = MyWorkbookView.UnProtectContents(sheet)
            Try
                If overWriteValue Then OverwriteValueOfCurrentControls(vm)
                SwitchActiveControls(vm)  'must be done before setting controls editable to avoid errors
                ' With refreshAll every active control is updated; otherwise the list for the
                ' current _viewMode is used, not the mode argument.
                For Each ctl In If(refreshAll, PMcontrols.Values.ToList, ViewControlList(_viewMode, False))
                    ctl.SetEditableAndColors(ww.EnabledEditMode OrElse ctl.IsFilterControl)

                Next

                ' For all views, each of the three sheets is scanned with its own marker indexes.
                If vm = ViewModeE.all Then
                    ScanRowsAndColumns(_sheets(ViewModeE.projects).UsedRange, _scanRowsColIdxs(ViewModeE.projects), _scanColsRowIdxs(ViewModeE.projects))
                    ScanRowsAndColumns(_sheets(ViewModeE.filters).UsedRange, _scanRowsColIdxs(ViewModeE.filters), _scanColsRowIdxs(ViewModeE.filters))
                    ScanRowsAndColumns(_sheets(ViewModeE.balance).UsedRange, _scanRowsColIdxs(ViewModeE.balance), _scanColsRowIdxs(ViewModeE.balance))
                Else
                    ScanRowsAndColumns(_sheets(vm).UsedRange, _scanRowsColIdxs(vm), _scanColsRowIdxs(vm))
                End If

            Catch ex As Exception
                CommonUtility.HandleGeneralError(ex, True)
            Finally
                MyWorkbookView.ProtectContents(sheet, [protected])
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Applies OverwriteValue to controls until a whole pass changes nothing, so overwrites that
    ''' depend on values set earlier in the same pass also get applied. "BLANK", in any case, clears
    ''' the control. Controls whose code already equals the overwrite, and empty controls with
    ''' BLANK, are skipped. For example, code "A" with overwrite "BLANK" is cleared in one pass and
    ''' skipped in the next, which ends the loop.
    ''' </summary>
    Private Sub OverwriteValueOfCurrentControls(ByVal vm As ViewModeE)
        Dim again As Boolean = True
        While again
            again = False
            For Each ctl In ViewControlList(vm, True)
                If Not String.IsNullOrEmpty(CStr(ctl.OverwriteValue)) AndAlso If(CStr(ctl.Code), "") <> CStr(ctl.OverwriteValue) AndAlso
                    (Not ctl.IsEmpty OrElse CStr(ctl.OverwriteValue).ToUpper <> "BLANK") Then
                    Dim overWriteValue = If(CStr(ctl.OverwriteValue).ToUpper = "BLANK", Nothing, ctl.OverwriteValue)
                    ctl.AddValue(overWriteValue, overWriteValue, isVirtual:=True)
                    again = True
                End If
            Next
        End While
    End Sub

    ''' <summary>
    ''' For each cell with alternatives, swaps when the active control is not visible and an
    ''' inactive one on the same sheet is. The visible control becomes the PMcontrols entry and is
    ''' marked active, the hidden one moves to the inactive list, and the new control re-adds its
    ''' own codes and values so the cell shows them.
    ''' </summary>
    Private Sub SwitchActiveControls(ByVal vm As ViewModeE)
        Dim inactifKeys As New List(Of String)(PMInactiveControls.Keys)

        For Each kcle In inactifKeys
            Dim shName As String = kcle.Substring(0, kcle.IndexOf("."))

            ' Keys split at the first dot, so "projects.<address>" gives sheet "projects". An
            ' entry applies to the requested view or, with all, to every sheet.
            If vm.ToString = shName OrElse vm = ViewModeE.all Then
                Dim cellAddress As String = kcle.Substring(kcle.IndexOf(".") + 1)
                Dim activeControl = ViewControlList(DirectCast(CommonUtility.String2Enum(GetType(ViewModeE),
                            shName), ViewModeE), False).Where(
                            Function(c) c.CellAddress = cellAddress AndAlso Not c.Visible).Select(Function(c) c).FirstOrDefault
                Dim inactifControl = PMInactiveControls(kcle).Where(
                            Function(c) c.Visible AndAlso c.Parent.Name.ToLower = shName).Select(Function(c) c).FirstOrDefault

                If activeControl IsNot Nothing AndAlso inactifControl IsNot Nothing Then
                    CommonUtility.WriteToLog(String.Format("    Switch controls {0}({1}) - {2}({3})", activeControl.ControlName, activeControl.ColumnName, inactifControl.ControlName, inactifControl.ColumnName))
                    PMcontrols(kcle) = inactifControl
                    PMInactiveControls(kcle).Remove(inactifControl)
                    PMInactiveControls(kcle).Add(activeControl)
                    activeControl.IsActive = False
                    inactifControl.IsActive = True
                    inactifControl.AddValues(inactifControl.Codes.ToList, inactifControl.Values.ToList)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the prior protection of activeSheet, so ProtectContents(locked) re-protects only a
    ''' sheet that was protected.
    ''' </summary>
    Private Function UnProtectContents() As Boolean
        Dim res As Boolean = activeSheet.ProtectContents
        If res Then
            activeSheet.ProtectContents = False
        End If
        Return res
    End Function

    Private Sub ProtectContents(ByVal locked As Boolean)
        If locked Then
            activeSheet.ProtectContents = True
        End If
    End Sub

    ''' <summary>
    ''' A finished cell edit is routed to the control under the edited range, using the edited
    ''' values as both codes and values. AddUserValues ignores ranges without a control.
    ''' </summary>
    Private Sub ww_MyEndEdit(ByVal sender As MyWorkbookView, ByVal e As MyWorkbookView.myEventParams) Handles ww.MyEndEdit
        Try
            AddUserValues(GetPMControl(e.range), e.values, e.values, False)
        Catch ex As Exception
            CommonUtility.HandleGeneralError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes 1 or 0 into the whole column returned for 14 on the Controls sheet. CInt(True) is -1,
    ''' so Math.Abs gives 1; False gives 0.
    ''' </summary>
    Public Sub ResetControls(ByVal hasBeenSetOnce As Boolean)
        Try
            Dim address As String = CommonUtility.GetSpreadsheetLetters(14)
            MyWorkbookView.SetRangeValue("ResetControls", cfgWBook.Worksheets("Controls").Range(String.Format("{0}:{0}", address)), Math.Abs(CInt(hasBeenSetOnce)))
        Catch ex As Exception
            CommonUtility.HandleGeneralError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Resets every control of the view, inactive ones included, to its default code and value, and
    ''' clears Number and OldCode. It then restores the default PM_* project names for the user's
    ''' group, clears the set-once column and refreshes with overwrite.
    ''' </summary>
    Public Sub SetDefaultValues(ByVal mode As ViewModeE)
        Dim sheet As IWorksheet = _sheets(mode)
        Dim [protected] As Boolean = MyWorkbookView.UnProtectContents(sheet)

        Try
            For Each ctl In ViewControlList(mode, True)
                ctl.AddValue(ctl.DefaultCode, ctl.DefaultValue, isVirtual:=True)
                ctl.Number = ""
                ctl.OldCode = Nothing
            Next
            SetDefaultProjectExcelNames(cfgWBook, _PMapp.CurrentUser.UserGroupPath)
            ResetControls(False)
            RefreshControls(mode, False, True)
        Catch ex As Exception
            CommonUtility.HandleGeneralError(ex, True)
        Finally
            MyWorkbookView.ProtectContents(sheet, [protected])
        End Try
    End Sub

    ''' <summary>
    ''' Switches the workbook view's edit mode and the editability of project controls only; filter
    ''' and balance controls keep their state.
    ''' </summary>
    Public Sub EnableProjectView(ByVal enabled As Boolean)
        Dim sheet As IWorksheet = _sheets(ViewModeE.projects)
        Dim [protected] As Boolean = MyWorkbookView.UnProtectContents(sheet)
        Try
            ww.EnabledEditMode = enabled
            For Each ctl In PMcontrols.Values
                If ctl.IsProjectControl Then
                    ctl.SetEditableAndColors(enabled)
                End If
            Next
        Catch ex As Exception
            CommonUtility.HandleGeneralError(ex, True)
        Finally
            MyWorkbookView.ProtectContents(sheet, [protected])
        End Try
    End Sub

    ''' <summary>
    ''' Shared drag state filled by whatever starts a drag; -1 and empty values mean unset.
    ''' OnDropableDestination, DragDrop and AddPMControlValue read it, and AddPMControlValue(rng,
    ''' id, text) hides DraggingSource.
    ''' </summary>
    Public Class DraggingObject
        Public Shared DraggingFromWhichForm As String = String.Empty
        Public Shared ChildListItemID As Integer = -1
        Public Shared ChildListParentID As Integer = -1
        Public Shared TheDraggedCustomerRow As Integer = -1
        Public Shared ChildListFieldsDisplayed As String
        Public Shared ChildListNumber As String
        Public Shared DraggingSource As Form
    End Class

    Friend Function OnDragableObject(ByVal SelectedRange As IRange) As Boolean
        ' A drag never starts from a cell.
        Return False
    End Function

    ''' <summary>
    ''' Accepts only grid-column or tree-node drags. The drop marker goes to the horizontal middle,
    ''' and the target control decides through CanPMControlReceiveValue. Any error rejects the drop.
    ''' </summary>
    Friend Function OnDropableDestination(ByVal data As System.Windows.Forms.IDataObject, ByVal selection As IRange, ByRef PositionToDrop As MyWorkbookView.DropPosition) As Boolean
        Try
            If data.GetDataPresent("ColumnDragDataGrid.ColumnDragDataGrid") OrElse
                data.GetDataPresent("System.Windows.Forms.TreeNode") Then
                PositionToDrop = MyWorkbookView.DropPosition.HorizontalMiddle
                Return CanPMControlReceiveValue(DraggingObject.DraggingFromWhichForm, DraggingObject.ChildListNumber, DraggingObject.ChildListParentID, data, selection)
            End If
            Return False
        Catch ex As Exception
            CommonUtility.HandleGeneralError(ex, False)
            Return False
        End Try
    End Function

    Friend Function GetDragObject() As System.Windows.Forms.DataObject
        Try
            Dim data As New System.Windows.Forms.DataObject
            Dim fmt = System.Windows.Forms.DataFormats.GetFormat("DragListItem")
            ' The payload carries the workbook view itself under the "DragListItem" format.
            data.SetData(fmt.Name, ww)
            Return data
        Catch ex As Exception
            CommonUtility.HandleGeneralError(ex, True)
            Return Nothing
        End Try
    End Function

    Private Sub wbView_MyDragDrop(ByVal sender As MyWorkbookView, ByVal data As System.Windows.Forms.IDataObject, ByVal range As Global.SpreadsheetGear.IRange, ByRef completed As Boolean) Handles ww.MyDragDrop
        Try
            ' If DragDrop throws, completed keeps its incoming value.
            completed = DragDrop(sender, data, range)
        Catch ex As Exception
            CommonUtility.HandleGeneralError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Grid drops pass the shared item id and number with parent 0; tree drops pass the node's Tag
    ''' as code and its Text as display. The function returns True even when neither format is
    ''' present.
    ''' </summary>
    Private Function DragDrop(ByVal sender As MyWorkbookView, ByVal data As System.Windows.Forms.IDataObject,
                              ByVal range As Global.SpreadsheetGear.IRange) As Boolean
        If data.GetDataPresent("ColumnDragDataGrid.ColumnDragDataGrid") Then
            AddPMControlValue(range, DraggingObject.ChildListItemID, DraggingObject.ChildListNumber,
                              0, DraggingObject.DraggingSource)
        ElseIf data.GetDataPresent("System.Windows.Forms.TreeNode") Then
            Dim node As System.Windows.Forms.TreeNode = DirectCast(data.GetData("System.Windows.Forms.TreeNode"), System.Windows.Forms.TreeNode)
            AddPMControlValue(range, node.Tag.ToString, node.Text)
        End If
        Return True

    End Function

    ''' <summary>
    ''' Central entry for user input. With addCode, only the first code and value go through
    ''' AddValue with that flag; otherwise AddValues receives the full lists. ntaccount changes
    ''' refresh dependent virtual controls, and the built-in user group updates the group path names
    ''' from the tree path of its first code. The view is refreshed with overwrite before
    ''' PMControlValueChanged is raised, so handlers see final values.
    ''' </summary>
    Public Sub AddUserValues(ByVal ctl As PMControl, ByVal codes As List(Of Object), ByVal values As List(Of Object), ByVal addCode As Boolean)
        If ctl Is Nothing Then Exit Sub
        If addCode Then
            ctl.AddValue(codes(0), values(0), addCode, True)
        Else
            ctl.AddValues(codes, values)
        End If

        If ctl.TableName = ListTableEnum.ntaccount.ToString Then
            UpdateVirtualNTAccountControls(ctl, False, False)
        ElseIf ctl.ControlName = BUILT_IN_USERGROUP Then
            AddProjectGroupNames(cfgWBook, _PMapp.GetTreeItemFullPath(codes(0).ToString))
        End If

        ctl.SetHasBeenSetOnce()

        RefreshControls(_viewMode, False, True)
        RaiseEvent PMControlValueChanged(ctl)
    End Sub

    Public Function GetBuiltInIDControl() As PMControl
        ' Nothing until PostInitializePM has run.
        Return Me._builtInIDControl
    End Function

    ''' <summary>
    ''' Retrieves the buildin filter group control.
    ''' </summary>
    ''' <returns>Returns the PMControl for the buildin filter group control.</returns>
    Public Function GetBuiltInFILTERGROUPControl() As PMControl
        ' Unlike the other built-in getters, this searches on every call, and only among active
        ' controls.
        Return (From ctlID In PMDesc.PMcontrols.Values
                Where ctlID.ControlName = BUILT_IN_FILTERGROUP
                Select ctlID).FirstOrDefault
    End Function

    ''' <summary>
    ''' Retrieves the buildin user group control.
    ''' </summary>
    ''' <returns>Returns the PMControl for the buildin user group control.</returns>
    ''' <remarks>Please note that a real user selection may set a value on this control but this is not the real
    ''' buildin user group control!</remarks>
    Public Function GetBuiltInUSERGROUPControl() As PMControl
        ' Set in PostInitializePM; Nothing before that.
        Return _builtInUSERGROUPControl
    End Function

    ''' <summary>
    ''' Calculates the name of the UCC lead business unit control.
    ''' </summary>
    ''' <returns>Returns the name of the lead business unit control.</returns>
    ''' <remarks>The name of the lead business unit control is stored in the EUCC_PROJECT_LEADBU workbook name.</remarks>
    Public Function GetUCCLeadBuControlName() As String
        ' Returns an empty string when the workbook name is missing.
        Return GetWorkbookDefinedName(Me.cfgWBook, "EUCC_PROJECT_LEADBU", "").ToString
    End Function

    ''' <summary>
    ''' Searches active controls only. The view matches when the control's lowercased sheet name
    ''' equals the view's name, so ViewModeE.all matches only a sheet named "all".
    ''' </summary>
    Public Function GetPMControldByColumnName(ByVal colName As String, ByVal view As ViewModeE) As PMControl
        If String.IsNullOrEmpty(colName) Then Return Nothing

        Dim ctl As PMControl = (From c As PMControl In Me.PMcontrols.Values
                                Where c.ColumnName = colName AndAlso c.Parent.Name.ToLower = view.ToString).FirstOrDefault
        Return ctl
    End Function

    ''' <summary>
    ''' Active controls are searched first, then each inactive list in turn; the first match wins.
    ''' </summary>
    Public Function GetPMControldByName(ByVal name As String) As PMControl
        If String.IsNullOrEmpty(name) Then Return Nothing

        Dim ctl As PMControl = (From c As PMControl In PMcontrols.Values
                                Where c.ControlName = name).FirstOrDefault

        If ctl Is Nothing Then
            For Each ctls In Me.PMInactiveControls.Values
                ctl = (From c As PMControl In ctls
                       Where c.ControlName = name).FirstOrDefault
                If ctl IsNot Nothing Then
                    Exit For
                End If
            Next
        End If
        Return ctl
    End Function

    ''' <summary>
    ''' Builds the PMcontrols key from the lowercased sheet name and the merged area around the
    ''' range, so any cell inside a merged control resolves to the same control. Returns Nothing for
    ''' a Nothing range or for cells without a control.
    ''' </summary>
    Public Function GetPMControl(ByVal rng As IRange) As PMControl
        If rng Is Nothing Then Return Nothing
        Dim ctl As PMControl = Nothing
        PMcontrols.TryGetValue(rng.Worksheet.Name.ToLower + "." + rng.EntireMergeArea.Address, ctl)
        Return ctl
    End Function

    ''' <summary>
    ''' Looks up main-table columns only, with the name lowercased into "projects.&lt;name&gt;".
    ''' Empty or unknown names return the default value, which callers detect through an empty
    ''' ColumnName or a Nothing ColumnId.
    ''' </summary>
    Public Function GetPMColumn(ByVal colName As String) As PMColumn
        Dim col As PMColumn = Nothing
        If String.IsNullOrEmpty(colName) Then Return col
        Me.PMcolumns.TryGetValue(MainTableName + "." + colName.ToLower, col)
        Return col
    End Function

    Public Function GetPMColumnByAlias(ByVal colAlias As String) As PMColumn
        ' The alias goes through the same sanitizing as the SerieValueColumnAlias it is compared
        ' with.
        Dim serieFieldName = SanitizeColumnName(colAlias)
        Dim col = (From c In PMcolumns.Values
                   Where c.SerieValueColumnAlias = serieFieldName
                   Select c).FirstOrDefault

        Return col
    End Function

    ''' <summary>
    ''' For example, "[Total Cost] DESC" loses its brackets and "DESC", is trimmed to "Total Cost",
    ''' and becomes "total_cost". Nothing becomes an empty string.
    ''' </summary>
    Public Shared Function SanitizeColumnName(ByVal name As String) As String
        Return If(name, "").Replace("[", "").Replace("]", "").Replace("DESC", "").Trim _
            .Replace(" ", "_").Replace("-", "_").Replace("'", "_").Replace("""", "_").ToLower
    End Function

    ''' <summary>
    ''' Row index 3 of Balance_Data is the formula template for the columns left of the data start.
    ''' Old copies below it are cleared, then row 3 is filled down over rowCount rows; with rowCount
    ''' 5, rows 4 to 7 receive the template's formulas. With one row nothing is filled.
    ''' </summary>
    Private Sub CopyBalanceFormulaRow(ByVal wsht As IWorksheet, ByVal rowCount As Integer)
        If wsht.UsedRange.RowCount > 4 Then
            wsht.Range(4, 0, wsht.UsedRange.RowCount - 1, _balanceDataStartColIdx - 1).Clear()
        End If
        If rowCount > 1 Then
            wsht.Range(3, 0, 3 + rowCount - 1, _balanceDataStartColIdx - 1).FillDown()
        End If
    End Sub


    ''' <summary>
    ''' Formulas are laid out first so each pasted data row has its template row. When balanceData
    ''' is Nothing, the array is built from dt and handed back for reuse. A defRowIdx of -1 skips
    ''' formula copying.
    ''' </summary>
    Public Sub PasteProjectBalanceData(ByVal dt As DataView, ByRef balanceData(,) As Object)
        Dim sheet As IWorksheet = cfgWBook.Worksheets("Balance_Data")
        Dim [protected] As Boolean = MyWorkbookView.UnProtectContents(sheet)
        Try
            CopyBalanceFormulaRow(sheet, dt.Count)
            PasteReportData(sheet, dt, PMBalanceDataCols, 3, _balanceDataStartColIdx, False, balanceData, -1)
        Finally
            MyWorkbookView.ProtectContents(sheet, [protected])
        End Try
    End Sub

    ''' <summary>
    ''' Pastes dt into sh at startRowIdx, mapping each key in cols to its absolute column. colCount
    ''' spans from startColIdx to the largest mapped column; for cols {a:5, b:7} and start 5 it is
    ''' 3, and the unmapped column 6 is written as empty. Without insertData the old block is
    ''' cleared first, even when dt has no rows.
    ''' </summary>
    Public Sub PasteReportData(ByVal sh As IWorksheet, ByVal dt As DataView, ByVal cols As Dictionary(Of String, Integer),
                               ByVal startRowIdx As Integer, ByVal startColIdx As Integer, ByVal insertData As Boolean,
                               ByRef projectData(,) As Object, ByVal defRowIdx As Integer)
        Dim rowCount = dt.Count
        If cols.Count = 0 Then Exit Sub

        Dim colCount = cols.Values.Max - startColIdx + 1
        If Not insertData Then
            sh.Range(startRowIdx, startColIdx, sh.UsedRange.RowCount - 1, sh.UsedRange.ColumnCount - 1).Clear()
        End If

        If rowCount < 1 Then Exit Sub
        If projectData Is Nothing Then
            ReDim projectData(0 To rowCount - 1, 0 To colCount - 1)
            Dim i = 0
            For Each drv As DataRowView In dt
                For Each kpv As KeyValuePair(Of String, Integer) In cols
                    ' Cells for formula* and percentofprojects stay empty here and get formulas
                    ' below. Keys "aggfunction=sum" and "groupby=region" read the columns
                    ' "aggfunctionsum" and "groupbyregion" from the row.
                    If kpv.Key Like "formula*" OrElse kpv.Key = "percentofprojects" Then
                        projectData(i, kpv.Value - startColIdx) = Nothing
                    ElseIf kpv.Key Like "aggfunction=*" OrElse kpv.Key Like "groupby=*" Then
                        Dim dless = kpv.Key.Split("="c)
                        projectData(i, kpv.Value - startColIdx) = drv(dless(0) + dless(1))
                    Else
                        projectData(i, kpv.Value - startColIdx) = drv(kpv.Key)
                    End If
                Next
                i += 1
            Next
        End If

        ' Inserting rowCount - 1 whole rows below the start row pushes existing content down, so
        ' the block fits and the start row is reused.
        If insertData AndAlso rowCount > 1 Then
            sh.Range(startRowIdx + 1, startColIdx, startRowIdx + rowCount - 1, startColIdx + colCount - 1).EntireRow.Insert()
        End If

        sh.Range(startRowIdx, startColIdx, startRowIdx + rowCount - 1, startColIdx + colCount - 1).Value = projectData
        ' Without a template row, no formulas are set.
        If defRowIdx < 0 Then Exit Sub
        For Each kpv As KeyValuePair(Of String, Integer) In cols
            If kpv.Key Like "formula*" Then
                ' The template row's formulas go into the first pasted row and are filled down.
                sh.Range(defRowIdx, kpv.Value).Copy(sh.Range(startRowIdx, kpv.Value, startRowIdx, kpv.Value), Global.SpreadsheetGear.PasteType.Formulas)
                If rowCount > 1 Then
                    sh.Range(startRowIdx, kpv.Value, startRowIdx + rowCount - 1, kpv.Value).FillDown()
                End If
            ElseIf kpv.Key = "percentofprojects" Then
                ' Builds a share-of-total formula against the numberofprojects column. For
                ' example, with that column's letters X, start row index 10 and 3 rows, the first
                ' cell gets "=X11/SUM(X$11:X$13)", and fill-down shifts only the numerator. It is
                ' skipped when numberofprojects is not mapped.
                Dim cstKey = "numberofprojects"
                Dim colNumberOfProjects = If(cols.ContainsKey(cstKey), cols(cstKey), -1)
                If colNumberOfProjects > -1 Then
                    Dim columName = CommonUtility.GetSpreadsheetLetters(cols(cstKey))
                    Dim rng = sh.Range(startRowIdx, kpv.Value, startRowIdx + rowCount - 1, kpv.Value)
                    rng(0, 0).Formula = String.Format("={0}{1}/SUM({0}${1}:{0}${2})", columName, rng.Row + 1, rng.Row + rng.RowCount)
                    If rowCount > 1 Then
                        rng.FillDown()
                    End If
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Writes one record down a single column. Row offsets come from cols, rowCount spans from
    ''' startRowIdx to the largest mapped row, and rows without a key stay empty. Exiting early on
    ''' an empty map still re-protects the sheet through Finally.
    ''' </summary>
    Public Sub PasteProjectDataVertically(ByVal sh As IWorksheet, ByVal dr As DataRowView, ByVal cols As Dictionary(Of String, Integer),
                                          ByVal startRowIdx As Integer, ByVal startColIdx As Integer)
        Dim [protected] As Boolean = MyWorkbookView.UnProtectContents(sh)
        Try
            If cols.Count = 0 Then Exit Sub
            Dim rowCount = cols.Values.Max - startRowIdx + 1

            Dim colCount = 1
            sh.Range(startRowIdx, startColIdx, sh.UsedRange.RowCount - 1, sh.UsedRange.ColumnCount - 1).Clear()
            Dim projectData(0 To rowCount - 1, 0 To colCount - 1) As Object
            Dim i = 0
            For Each kpv As KeyValuePair(Of String, Integer) In cols
                projectData(kpv.Value - startRowIdx, i) = dr(kpv.Key)
            Next
            sh.Range(startRowIdx, startColIdx, startRowIdx + rowCount - 1, startColIdx + colCount - 1).Value = projectData
        Finally
            MyWorkbookView.ProtectContents(sh, [protected])
        End Try
    End Sub

    ''' <summary>
    ''' After PostInitializePM, a projects request that includes inactive controls returns the
    ''' cached list itself, not a copy. Otherwise controls are filtered by their sheet's lowercased
    ''' name (all takes every control), and inactive alternatives are appended when asked for.
    ''' </summary>
    Public Function ViewControlList(ByVal view As ViewModeE, ByVal includeInactive As Boolean) As List(Of PMControl)
        If view = ViewModeE.projects AndAlso includeInactive AndAlso PMProjectControls.ContainsKey(view) Then
            Return Me._PMProjectControls
        Else
            Dim result = (From c As PMControl In PMcontrols.Values
                            Where c.Parent.Name.ToLower = view.ToString OrElse view = ViewModeE.all).Select(Function(c) c).ToList
            If includeInactive Then
                For Each ctls In Me.PMInactiveControls.Values
                    result.AddRange((From c As PMControl In ctls
                                     Where c.Parent.Name.ToLower = view.ToString OrElse view = ViewModeE.all).Select(Function(c) c).ToList)
                Next
            End If
            Return result
        End If
    End Function

    ''' <summary>
    ''' Distinct names of non-main tables that have a table link column. The list is computed on the
    ''' first call and kept in a Static local, so later changes to PMcolumns do not appear in it.
    ''' </summary>
    Public Function ListChildPMTables() As List(Of String)
        Static listPMChildTables As List(Of String)
        If listPMChildTables Is Nothing Then
            listPMChildTables = New List(Of String)
            Dim pmChildTables = (From c As PMColumn In PMcolumns.Values
                                 Where c.TableName <> MainTableName AndAlso c.ColumnType = PMColumnType.type_tablelink).ToList
            For Each child In pmChildTables
                If Not listPMChildTables.Contains(child.TableName) Then listPMChildTables.Add(child.TableName)
            Next
        End If
        Return listPMChildTables
    End Function

    ''' <summary>
    ''' Cached per related table on the first request. listTableName is compared with the lowercased
    ''' RelatedTable, so callers pass lowercase names. Unlike the parameterless overload, names are
    ''' not de-duplicated.
    ''' </summary>
    Public Function ListChildPMTables(ByVal listTableName As String) As List(Of String)
        Static dictChildPMTables As New Dictionary(Of String, List(Of String))
        If Not dictChildPMTables.ContainsKey(listTableName) Then
            dictChildPMTables.Add(listTableName, New List(Of String))
            Dim result As List(Of String) = dictChildPMTables(listTableName)
            Dim pmChildTables = (From c As PMColumn In PMDesc.PMcolumns.Values
                                 Where c.TableName <> PMDesc.MainTableName AndAlso
                                     c.RelatedTable.ToLower = listTableName AndAlso c.ColumnType = PMColumnType.type_tablelink).ToList
            For Each child In pmChildTables
                result.Add(child.TableName)
            Next
        End If
        Return dictChildPMTables(listTableName)
    End Function

    ''' <summary>
    ''' Saves CurrentProject from the main-table controls, as an insert or an update depending on
    ''' insertItem. The extension's BeforeSavingProject runs first and may supply return fields. The
    ''' row, its number, UCC rows, list relations and business-unit permissions are then written in
    ''' one transaction scope. Extension updates and documents come after that scope, so their
    ''' failures go to iClient without undoing the save.
    ''' </summary>
    Public Sub SaveProject(ByVal insertItem As Boolean, ByVal sourcePID As Integer, ByVal iClient As ISavingProjectClient)
        Dim project As PMProject = Me.CurrentProject
        Dim projectid = project.id

        Using New TimeReport("SaveProject", logger)
            Dim ucc = _PMapp.UCC
            ' whoown starts as the built-in ID control's code and later holds the project number
            ' passed to the extension hooks.
            Dim whoown = Module1.PMDesc.GetBuiltInIDControl.Code.ToString
            Dim iPMSavingPro As IPMSavingProject = Nothing
            Dim UCCProperties As Dictionary(Of String, Object) = Nothing
            Dim beforeSavingProjectRetVal As Dictionary(Of String, Object) = Nothing


            Try
                iPMSavingPro = GetPMSavingProjectExtension()
                If iPMSavingPro IsNot Nothing Then
                    UCCProperties = GetUCCProperties()
                    beforeSavingProjectRetVal = iPMSavingPro.BeforeSavingProject(whoown, UCCProperties)
                End If
            Catch ex As Exception
                ' The client decides whether a failed BeforeSavingProject stops the save. Stopping
                ' raises PMBeforeSavingProjectFailed before any database work.
                If Not iClient.ContinueOnBeforeSavingProjectFailure(ex) Then
                    Throw New PMBeforeSavingProjectFailed
                End If
            End Try

            Using conMgr = _PMapp.ConMgr
                Using cmd = conMgr.CreateCommand
                    If insertItem Then
                        ' An insert appends a query for the new row's id and assigns a fresh
                        ' projectid GUID. An update binds the id and the lastchgdate read at load
                        ' time for the optimistic check.
                        cmd.CommandText = getInsertRequest(_PMControlCollection(PMControlCol.PMProjectMainTableControls)) _
                                    + String.Format(";SELECT {0} as ID", conMgr.LastInsertIDFncName)
                        CommandAddParameter(cmd, "projectid", System.Guid.NewGuid, DbType.Guid)
                    Else
                        cmd.CommandText = getUpdateRequest(_PMControlCollection(PMControlCol.PMProjectMainTableControls))
                        CommandAddParameter(cmd, "id", projectid, DbType.Int32)
                        CommandAddParameter(cmd, "oldLastChgdate", project.lastchgdate, DbType.DateTime)
                    End If

                    ' The owner column takes the built-in user group control's value.
                    CommandAddParameter(cmd, "whoown", GetBuiltInUSERGROUPControl().ParameterValue, DbType.String)
                    CommandAddParameter(cmd, "lastchguser", _PMapp.GetChangeUserName, DbType.String)
                    For Each ctl In _PMControlCollection(PMControlCol.PMProjectMainTableControls)
                        If Not String.IsNullOrEmpty(ctl.ColumnName) AndAlso ctl.Visible Then
                            CommandAddParameter(cmd, ctl.ColumnName, ctl.ParameterValue)
                        End If
                    Next

                    ' Return fields from BeforeSavingProject overwrite their controls and add
                    ' parameters.
                    AddProjectReturnFields(cmd, beforeSavingProjectRetVal)
                    conMgr.OpenConnection()
                    Using tran = conMgr.BeginTranScope
                        Dim builtInID = Module1.PMDesc.GetBuiltInIDControl().Value.ToString
                        ' New projects, and existing ones whose ID value contains "-#", get a
                        ' number from PMNumber; other projects keep their current number.
                        Dim offlineProject = insertItem OrElse builtInID.Contains("-#")
                        If offlineProject Then
                            whoown = _PMapp.PMNumber.BuildPMNumber(insertItem, Nothing, CStr(Module1.PMDesc.GetBuiltInUSERGROUPControl().Value), offlineProject)
                            ' The new number is also written into the ID control so the form shows
                            ' it.
                            Me.GetBuiltInIDControl.AddValue(whoown, whoown, False, True)
                        Else
                            whoown = builtInID
                        End If
                        ' The number parameter is bound inside the scope, after numbering.
                        CommandAddParameter(cmd, "number", whoown, DbType.String)

                        If insertItem Then
                            ' An insert returns the new id through the appended SELECT.
                            projectid = CInt(cmd.ExecuteScalar())
                        Else
                            Dim res As Integer = cmd.ExecuteNonQuery()
                            ' Zero rows means the project changed or became inactive since it was
                            ' loaded. The exception leaves the scope before Complete, so nothing
                            ' is committed.
                            If res <> 1 Then
                                Throw New ProjectChangedException()
                            End If
                        End If

                        ' The UCC project row is written with the final id, inside the same scope.
                        ucc.InsertUCCProject(conMgr, projectid)

                        SaveLists(conMgr, projectid)
                        If _PMapp.UCCEnabled Then
                            ' The source project's UCC workbooks are copied only when creating
                            ' from an existing project, that is when sourcePID > -1.
                            If insertItem AndAlso sourcePID > -1 Then
                                _PMapp.CopyUCCWorkbooks(sourcePID, projectid)
                            End If
                            For Each bu In Module1.PMDesc.CurrentProject.BUBranches.Values
                                ' Business-unit permissions are saved when changed, and also for
                                ' copies when the unit is not open to all users.
                                If bu.IsPermissionChanged OrElse (sourcePID > -1 AndAlso Not bu.AllUsersAccess) Then
                                    bu.SaveListPermissions(conMgr, projectid)
                                End If
                            Next
                        End If
                        tran.Complete()
                    End Using
                    If iPMSavingPro IsNot Nothing Then
                        Try
                            ' AfterSavingProject runs after the transaction, and its failure is
                            ' reported to AfterSavingProjectFailureInfo.
                            Dim afterSavingProjectRetVal = iPMSavingPro.AfterSavingProject(whoown, UCCProperties)
                            If afterSavingProjectRetVal IsNot Nothing AndAlso afterSavingProjectRetVal.Count > 0 Then
                                Try
                                    ' Returned values become parameters of a TableAdapter on
                                    ' projects keyed by id, skipping the fixed project columns and
                                    ' names that are not main-table columns.
                                    Dim ta As New LorsaTro.Data.TableAdapter(conMgr, "projects", True, New List(Of String) From {"id"}, "id")
                                    Dim hasUpdates As Boolean
                                    For Each kvp In afterSavingProjectRetVal
                                        Dim fName As String = kvp.Key
                                        Select Case fName.ToLowerInvariant
                                            Case "whoown", "number", "lastchguser", "lastchgdate", "projectid",
                                                     "projectver", "lastqdvpath", "isactive"
                                            Case Else
                                                Dim c = GetPMColumn(fName)
                                                ' Unknown column names give a default column whose
                                                ' ColumnId is Nothing.
                                                If c.ColumnId Is Nothing Then Continue For
                                                'Following statement should also set the mapped field in t if type_multipletablelink
                                                ta.AddParameter(c.ColumnName, DbTypeFromPMColumnType(c.ColumnType), c.FieldSize, kvp.Value)
                                                hasUpdates = True
                                        End Select
                                    Next
                                    ' Only when at least one value was accepted is UpdateByID run
                                    ' for the saved id and the plain, non-link values mirrored
                                    ' into their projects-view controls.
                                    If hasUpdates Then
                                        ta.UpdateByID(New Dictionary(Of String, Object), projectid)
                                        'for refreshing the current project and for setting the mapped field (type_multipletablelink)
                                        For Each kvp In afterSavingProjectRetVal
                                            Dim fName As String = kvp.Key
                                            Select Case fName.ToLowerInvariant
                                                Case "whoown", "number", "lastchguser", "lastchgdate", "projectid",
                                                     "projectver", "lastqdvpath", "isactive"
                                                Case Else
                                                    Dim pmColCtl = GetPMControldByColumnName(kvp.Key, ViewModeE.projects)
                                                    If pmColCtl Is Nothing Then Continue For
                                                    If pmColCtl.ColumnType = PMColumnType.type_tablelink OrElse
                                                        pmColCtl.ColumnType = PMColumnType.type_multipletablelink Then Continue For
                                                    pmColCtl.AddValue(kvp.Value, kvp.Value, isVirtual:=True)
                                            End Select
                                        Next
                                    End If
                                Catch ex As Exception
                                    ' Failures while writing these values are reported separately
                                    ' and do not stop the document step.
                                    iClient.UpdatePMProjectAfterSavingProjectFailedInfo(ex)
                                End Try
                            End If
                        Catch ex As Exception
                            iClient.AfterSavingProjectFailureInfo(ex)
                        End Try
                        Try
                            Dim projectDocuments As List(Of ProjectDocument)

                            projectDocuments = iPMSavingPro.GetProjectDocuments(whoown, UCCProperties)
                            If projectDocuments Is Nothing Then
                                'return empty list in case of null
                                projectDocuments = New List(Of ProjectDocument)
                            End If

                            ' Each document becomes an embedded document of the saved project,
                            ' typed by GetDocType.
                            For Each projdoc In projectDocuments.ConvertAll(Of EmbeddedDocument)(
                                        Function(pd As ProjectDocument) New EmbeddedDocument() With {
                                                                          .ProjectID = projectid,
                                                                          .FilePath = pd.FullName,
                                                                          .Whoown = "",
                                                                          .DocumentType = GetDocType(pd)
                                                         }
                                        )
                                'project documents from customize extension library are embedded
                                _PMapp.AddProjectDocument(projdoc)
                            Next
                        Catch ex As Exception
                            ' Document failures are reported, and the reread below still runs.
                            iClient.GetProjectDocumentsFailureInfo(ex)
                        End Try
                    End If
                End Using
                ' Rereads the row because the database date function sets lastchgdate and
                ' creationdate, and the next update's optimistic check needs the new lastchgdate.
                Dim dt = conMgr.GetDataTable(String.Format("select id,number,creationdate{0},lastchgdate,projectid,projectver,isactive,lastqdvpath,dbo.GetUserGroupPath(whoown) as usergrouppath from projects where id = {1}", If(_PMapp.ProjectCreationDateEnabled, ",project_creationdate", ""), projectid))
                ' The reread row replaces CurrentProject and refreshes the PM_* names.
                CurrentProject = _PMapp.LoadProject(dt.Rows.Item(0))
                UpdateProjectWorkbookNames(dt.Rows.Item(0))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Deletes a project with all its versions in one transaction. Dependent rows go first, since
    ''' their subquery finds ids through projectid and must run while the projects rows exist. Then
    ''' the active row is deleted by id and must match exactly one row, then the remaining versions
    ''' by projectid. Commit is reached only if all three succeed.
    ''' </summary>
    Public Sub DeleteProject(ByVal proj As PMProject)
        Using New TimeReport("DeleteProject", logger)
            Using conMgr = MasterConMgr
                conMgr.OpenConnection()
                Using tran = conMgr.BeginTransaction
                    ' Bound with @projectid, so the dependents of every version are removed.
                    Using cmd = MasterConMgr.CreateCommand(PMDesc.PMDeleteRequests("projects"))
                        CommandAddParameter(cmd, "projectid", proj.projectid, DbType.Guid)
                        cmd.ExecuteNonQuery()
                    End Using
                    ' Exactly one active row must be deleted; otherwise the exception skips
                    ' Commit.
                    Using cmd = conMgr.CreateCommand("DELETE FROM projects WHERE id = ?id And isactive = 1")
                        CommandAddParameter(cmd, "id", proj.id, DbType.Int32)
                        Dim res As Integer = cmd.ExecuteNonQuery()
                        If res <> 1 Then
                            Throw New ProjectChangedException()
                        End If
                    End Using
                    ' Then the remaining versions that share the projectid are deleted.
                    Using cmd = conMgr.CreateCommand("DELETE FROM projects WHERE projectid = ?projectid")
                        CommandAddParameter(cmd, "projectid", proj.projectid, DbType.Guid)
                        cmd.ExecuteNonQuery()
                    End Using
                    'finalize deletion
                    tran.Commit()
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Loads project id into the projects view. Recalculation and painting are suspended, and both
    ''' the view and Controls sheets are unprotected for the duration. An id of -1 shows defaults; a
    ''' missing row shows defaults and then throws ProjectNotExistsException. The view is refreshed
    ''' without overwrite only when a project was loaded.
    ''' </summary>
    Public Sub DisplayProject(ByVal id As Integer)
        Using New TimeReport("DisplayProject", logger)
            Dim sheet As IWorksheet = _sheets(ViewModeE.projects)
            Dim controlSheet As IWorksheet = cfgWBook.Worksheets("Controls")
            Dim [protected] As Boolean = MyWorkbookView.UnProtectContents(sheet)
            Dim ctlProtected As Boolean = MyWorkbookView.UnProtectContents(controlSheet)
            ' Calculation stays manual while values are loaded; Finally sets it back to automatic
            ' and ends the update.
            ww.ActiveWorkbookSet.Calculation = Calculation.Manual
            ww.BeginUpdate()
            CurrentProject = New PMProject

            Try
                If id > -1 Then
                    Using conMgr = MasterConMgr
                        conMgr.OpenConnection()
                        ' Fills the {0} placeholder of the display request with the id.
                        Using cmd = conMgr.CreateCommand(String.Format(PMViewRequests(ViewModeE.projects), id))
                            Using da As DbDataAdapter = PMGlobal.MasterConMgr.CreateDataAdapter
                                Dim dt = New DataTable
                                da.SelectCommand = cmd
                                da.Fill(dt)
                                If dt.Rows.Count > 0 Then
                                    Dim dr = dt.Rows(0)

                                    Dim row = 0
                                    Dim colCounter = 0
                                    For Each c As DataColumn In dt.Columns
                                        Dim colName = c.ColumnName
                                        Dim ctl As PMControl = Nothing
                                        ' Only result columns aliased fieldid<ID> of known project
                                        ' controls are routed here; fixed columns such as number
                                        ' and whoown are handled after the loop.
                                        If PMProjectControls(ViewModeE.projects).TryGetValue(colName, ctl) Then
                                            Dim tableName As String = ctl.TableName
                                            Select Case tableName
                                                Case MainTableName
                                                    ctl.AddValue(dr.Item(colName), dr.Item(colName), isVirtual:=True)
                                                ' The column holds logins separated by "|". Each
                                                ' becomes a code with its directory display
                                                ' property, or the login itself when that lookup
                                                ' gives Nothing. For example, "login1|login2" yields
                                                ' two codes, and an empty value yields one empty
                                                ' code.
                                                Case ListTableEnum.ntaccount.ToString
                                                    Dim v = dr.Item(colName)
                                                    Dim ldnames As String = If(IsDBNull(v), "", CStr(v))
                                                    Dim uids As New Dictionary(Of Object, Object)
                                                    For Each ldname In ldnames.Split("|"c)
                                                        uids.Add(ldname, If(GetNTUserProperty(ldname, ctl.FieldsDisplay), ldname))
                                                    Next
                                                    ctl.AddValues(uids.Keys.ToList, uids.Values.ToList)
                                                    ' Single-login controls also fill their dependent
                                                    ' virtual controls, leaving those bound to columns
                                                    ' alone.
                                                    If Not ctl.IsMultipleList Then
                                                        UpdateVirtualNTAccountControls(ctl, True, False)
                                                    End If
                                                Case Else
                                                    ' Linked-table controls take the raw code from
                                                    ' p.<column>, the display text from the fieldid
                                                    ' alias, and the linked row's number.
                                                    ctl.AddValue(dr.Item(ctl.ColumnName), dr.Item(colName), isVirtual:=True)
                                                    ctl.Number = dr.Item(ctl.TableAlias + "_number").ToString
                                            End Select
                                            ' OldCode records the code as loaded; SetDefaultValues
                                            ' clears it.
                                            ctl.OldCode = ctl.Code
                                        End If
                                    Next

                                    Dim bldInIDControl = Module1.PMDesc.GetBuiltInIDControl
                                    Dim bldInGroupControl = Module1.PMDesc.GetBuiltInUSERGROUPControl
                                    If bldInIDControl IsNot Nothing Then
                                        bldInIDControl.AddValue(dr.Item("number"), dr.Item("number"), isVirtual:=True)
                                        bldInIDControl.OldCode = bldInIDControl.Code
                                    End If
                                    If bldInGroupControl IsNot Nothing Then
                                        ' The group control's code is the owner id and its display
                                        ' text is the tree label ltlabel.
                                        bldInGroupControl.AddValue(dt.AsEnumerable.ElementAtOrDefault(0).Item("whoown"), dr.Item("ltlabel"), isVirtual:=True)
                                        bldInGroupControl.OldCode = bldInGroupControl.Code
                                    End If

                                    'load lists
                                    LoadLists(cmd, id)

                                    ' CurrentProject is replaced only after values and lists are
                                    ' in place, so the refresh in Finally sees the loaded project.
                                    CurrentProject = _PMapp.LoadProject(dr)
                                    UpdateProjectWorkbookNames(dr)
                                Else
                                    SetDefaultValues(ViewModeE.projects)
                                    Throw New ProjectNotExistsException()
                                End If
                            End Using
                        End Using
                    End Using
                Else
                    SetDefaultValues(ViewModeE.projects)
                End If

            Finally
                ww.EndUpdate()
                ww.ActiveWorkbookSet.Calculation = Calculation.Automatic
                If CurrentProject.IsLoaded Then
                    RefreshControls(ViewModeE.projects, False, False)
                End If
                MyWorkbookView.ProtectContents(sheet, [protected])
                MyWorkbookView.ProtectContents(controlSheet, ctlProtected)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Inserts or updates one list-table row from the first row of dtChanges, reading each column
    ''' through its alias and using the column default for DBNull. For auto-numbered tables with no
    ''' number, the insert writes a UTC timestamp as number and then sets number to the new id; a
    ''' new item with id 57 gets number "57". The saved row is then reread and AcceptChanges clears
    ''' the pending changes.
    ''' </summary>
    Public Sub SaveListItem(ByVal tableName As String, ByVal insertItem As Boolean, ByVal id As Integer, ByVal dtChanges As DataTable, ByVal itemLastChgDate As DateTime)
        Using conMgr = MasterConMgr
            conMgr.OpenConnection()
            Using cmd = conMgr.CreateCommand
                If insertItem Then
                    cmd.CommandText = getInsertRequest(tableName, PMcolumns) _
                                    + String.Format(";SELECT {0} as ID", conMgr.LastInsertIDFncName)
                Else
                    cmd.CommandText = getUpdateRequest(tableName, PMcolumns, False)
                    CommandAddParameter(cmd, "id", id)
                    CommandAddParameter(cmd, "oldLastChgdate", itemLastChgDate)
                End If

                CommandAddParameter(cmd, "whoown", dtChanges.Rows(0).Item("whoown"))
                CommandAddParameter(cmd, "number", dtChanges.Rows(0).Item("Lnumber"))
                CommandAddParameter(cmd, "lastchguser", _PMapp.GetChangeUserName)
                For Each column In PMcolumns.Values
                    If column.TableName <> tableName Then Continue For
                    If Not String.IsNullOrEmpty(column.ColumnName) Then
                        Dim value = dtChanges.Rows(0).Item(column.ColumnAlias)
                        CommandAddParameter(cmd, column.ColumnName, If(IsDBNull(value), column.DefaultValue, value))
                    End If
                Next

                Dim number = CStrDb(dtChanges.Rows(0).Item("Lnumber"), "")
                If String.IsNullOrEmpty(number) AndAlso PMtables(tableName).UseAutoNumbering Then
                    cmd.Parameters("@number").Value = (DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture))
                End If

                Using tran = conMgr.BeginTransaction
                    cmd.Transaction = tran
                    If insertItem Then
                        id = CInt(cmd.ExecuteScalar())
                        ' Number is set to the id only when it was empty and the table
                        ' auto-numbers.
                        If String.IsNullOrEmpty(number) AndAlso PMtables(tableName).UseAutoNumbering Then
                            'update the number field with the id (number field was not defined in the PM settings)
                            Using updcmd = conMgr.CreateCommand("UPDATE " & tableName & " SET number = id WHERE id = " & id.ToString)
                                updcmd.ExecuteNonQuery()
                            End Using
                        End If
                    Else
                        Dim res As Integer = cmd.ExecuteNonQuery()
                        ' An update must match exactly one row with the same id and lastchgdate;
                        ' otherwise nothing is committed.
                        If res <> 1 Then
                            Throw New ProjectChangedException()
                        End If
                    End If
                    tran.Commit()
                End Using
            End Using

            ' The display request without tree returns Lnumber, FieldsDisplayed and the server
            ' dates for this id.
            Using cmd = conMgr.CreateCommand(Module1.PMDesc.PMtables(tableName).DisplayRequestWithoutTree + " WHERE p.id = " + id.ToString)
                Using reader = cmd.ExecuteReader
                    If reader.Read Then
                        ' Copies the values the database set back into the caller's row.
                        dtChanges.Rows(0).Item("id") = reader.GetInt32(reader.GetOrdinal("id"))
                        dtChanges.Rows(0).Item("Lnumber") = reader.GetString(reader.GetOrdinal("Lnumber"))
                        dtChanges.Rows(0).Item("FieldsDisplayed") = reader.GetString(reader.GetOrdinal("FieldsDisplayed"))
                        dtChanges.Rows(0).Item("creationdate") = reader.GetDateTime(reader.GetOrdinal("creationdate"))
                        dtChanges.Rows(0).Item("lastchgdate") = reader.GetDateTime(reader.GetOrdinal("lastchgdate"))
                        dtChanges.Rows(0).Item("lastchguser") = reader.GetString(reader.GetOrdinal("lastchguser"))
                        dtChanges.AcceptChanges()
                    End If
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Fills every multiple-list control of the projects view from list_relations for project id,
    ''' reusing the display command. All controls are emptied first, so a failure part-way leaves
    ''' the later ones empty rather than holding the previous project's values. Errors are reported,
    ''' not thrown.
    ''' </summary>
    Private Sub LoadLists(ByVal cmd As DbCommand, ByVal id As Integer)
        Using New TimeReport("LoadLists", logger)
            Try
                For Each c In _PMControlCollection(PMControlCol.PMProjectMultiListControls)
                    c.AddValue(Nothing, Nothing, False, True)
                Next
                ' The display command's own parameters are cleared before the list queries bind
                ' source and pid.
                cmd.Parameters.Clear()
                CommandAddParameter(cmd, "source", "")
                CommandAddParameter(cmd, "pid", id)
                Dim ld As New Dictionary(Of Object, Object)

                For Each c In _PMControlCollection(PMControlCol.PMProjectMultiListControls)
                    c.AddValue(Nothing, Nothing, False, True)
                    ld.Clear()
                    ' Rows are ordered by display text. Tree controls key each item as
                    ' "id;parentid", for example "12;3", the format SaveLists splits again.
                    cmd.CommandText = String.Format("SELECT l.id, {0} as FieldsDisplayed, lr.parentid FROM list_relations lr " _
                                                  + "JOIN {1} l ON lr.source = ?source AND lr.pid = ?pid AND lr.lid = l.id ORDER BY 2",
                                                    PrepareFieldName(c.FieldsDisplay, c.TableName, "l"), c.TableName)
                    CommandAddParameter(cmd, "source", c.ColumnID)
                    Using reader = cmd.ExecuteReader
                        Do While reader.Read
                            If c.Type = PMControlType.TREEVIEW Then
                                ld.Add(reader.GetInt32(0).ToString + ";" + reader.GetInt32(2).ToString, reader.GetString(1))
                            Else
                                ld.Add(reader.GetInt32(0), reader.GetString(1))
                            End If
                        Loop
                    End Using
                    c.AddValues(ld.Keys.ToList, ld.Values.ToList)
                Next

            Catch ex As Exception
                CommonUtility.HandleGeneralError(ex, True)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' For each multiple-list control, deletes the project's old relations and summary, inserts one
    ''' list_relations row per code, then one list_values row with the codes and values joined by "
    ''' | ". Tree codes are split into item and parent ids; ids below 1 are skipped, and each kept
    ''' id is also registered as a business unit.
    ''' </summary>
    Private Sub SaveLists(ByVal conMgr As ConnectionManager, ByVal id As Integer)
        Using New TimeReport("SaveLists", logger)
            Using cmd = conMgr.CreateCommand
                CommandAddParameter(cmd, "pid", id)

                For Each c In _PMControlCollection(PMControlCol.PMProjectMultiListControls)
                    cmd.CommandText = "DELETE FROM list_relations WHERE source = ?source AND pid = ?pid; " +
                        "DELETE FROM list_values WHERE source = ?source AND pid = ?pid"
                    CommandAddParameter(cmd, "source", c.ColumnID)
                    cmd.ExecuteNonQuery()
                    Dim codeList = ""
                    Dim valuesList = ""
                    Dim treeID As Integer
                    Dim treeParentID As Integer
                    cmd.CommandText = "INSERT INTO list_relations (source, pid, lid, parentid) VALUES (?source, ?pid, ?lid, ?parentid)"

                    For i = 0 To c.Codes.Count - 1
                        If c.Type = PMControlType.TREEVIEW Then
                            TreeViewUtility.GetTreeIDandParentID(CStr(c.Codes(i)), treeID, treeParentID)
                            ' A skipped tree code is left out of the summary as well.
                            If treeID < 1 Then Continue For
                            CommandAddParameter(cmd, "lid", treeID)
                            CommandAddParameter(cmd, "parentid", treeParentID)
                            _PMapp.UCC.InsertUCCProjectBU(conMgr, id, treeID)
                        Else
                            CommandAddParameter(cmd, "lid", c.Codes(i))
                            CommandAddParameter(cmd, "parentid", 0)
                        End If
                        cmd.ExecuteNonQuery()
                        codeList += " | " + c.Codes(i).ToString
                        valuesList += " | " + c.Values(i).ToString
                    Next
                    ' With UCC, business-unit rows that are no longer in this tree's relations are
                    ' removed.
                    If _PMapp.UCCEnabled AndAlso c.Type = PMControlType.TREEVIEW Then
                        cmd.CommandText = "delete from eucc_projects_bu " +
                            "where pid = @pid and bu_id not in (select lid from list_relations where source = @source and pid = @pid); " +
                            "delete from eucc_projects_bu_access " +
                            "where pid = @pid and bu_id not in (select lid from list_relations where source = @source and pid = @pid);"
                        cmd.ExecuteNonQuery()
                    End If
                    ' For example, codes 4 and 9 build " | 4 | 9", and Substring(3) leaves "4 |
                    ' 9". No summary row is written when nothing was inserted.
                    If codeList.Length > 0 Then
                        codeList = codeList.Substring(3)
                        valuesList = valuesList.Substring(3)
                        cmd.CommandText = "INSERT INTO list_values (pid, source, number, value) VALUES (?pid, ?source, ?codeList, ?valueList)"
                        CommandAddParameter(cmd, "codeList", codeList)
                        CommandAddParameter(cmd, "valueList", valuesList)
                        cmd.ExecuteNonQuery()
                    End If
                Next
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns the index of the user's language code in a fixed list, so "nl" gives 3; unknown
    ''' codes give 0.
    ''' </summary>
    Public Function GetLanguageNo() As Integer
        Dim lg As String = _PMapp.UserSettings.PMappLanguage
        Dim ls As String() = New String() {"en", "fr", "es", "nl", "it", "de", "sp", "zh"}

        Dim idx As Integer = Array.IndexOf(ls, lg)
        Return If(idx >= 0, idx, 0)
    End Function

    ''' <summary>
    ''' Rebuilds the main grid query so changed user settings or permissions read by
    ''' getSelectRequest take effect.
    ''' </summary>
    Public Sub UpdateProjectSelectQuery()
        PMtables(MainTableName).DisplayRequest = getSelectRequest(PMcolumns, MainTableName, True, False)
    End Sub

    ''' <summary>
    ''' Collects template errors in the application's not-passed list and returns that list. The
    ''' checks cover control bindings to tables, columns and series, control types against column
    ''' types, default values, highlighting columns, related tables, and leftover label or control
    ''' placeholders on the view sheets. Variable-name checks show a message box for the first
    ''' offending table and the first offending column only.
    ''' </summary>
    Public Function ValidateTemplate() As List(Of String)
        Using New TimeReport("ValidateTemplate", logger)
            For Each ctl In Me.PMcontrols.Values
                ' Built-in controls and whoown are exempt.
                If ctl.IsBuiltInControl OrElse ctl.ColumnName = "whoown" Then Continue For

                If ctl.TableName <> "" OrElse ctl.ColumnName <> "" Then   'both fields O.k=both filled, O.k=both empty
                    If Not PMDesc.PMtables.ContainsKey(ctl.TableName) Then
                        _PMapp.AddNotPassedValidation(New PMControlTableNameNotExistsException(ctl.ControlName, ctl.TableName))
                    End If

                    ' A filter control may use a built-in column that is not in PMcolumns; every
                    ' other control's column must exist in the main table.
                    If Not PMDesc.PMcolumns.ContainsKey("projects." + ctl.ColumnName) AndAlso
                        (Not ctl.IsFilterControl OrElse Not PMApplication.IsBuiltInColumn(ctl.ColumnName, ctl.TableName)) Then
                        _PMapp.AddNotPassedValidation(New PMControlColumnNameNotExistsException(ctl.ControlName, ctl.ColumnName))
                    ElseIf ctl.TableName <> MainTableName AndAlso
                        ctl.TableName <> ListTableEnum.ntaccount.ToString Then
                        ' Controls bound to another table, other than ntaccount, must sit on a
                        ' link column.
                        Select Case PMDesc.PMcolumns("projects." + ctl.ColumnName).ColumnType
                            Case PMColumnType.type_tablelink, PMColumnType.type_multipletablelink
                            Case Else
                                _PMapp.AddNotPassedValidation(New PMControlInvalidSourceTableException(ctl.ControlName, ctl.TableName, ctl.ColumnName))
                        End Select
                    End If

                    ' A project control on a multiple table link must be a multiple list.
                    If ctl.IsProjectControl AndAlso ctl.ColumnType = PMColumnType.type_multipletablelink AndAlso Not ctl.IsMultipleList Then
                        _PMapp.AddNotPassedValidation(New PMControlInvalidTypeException(ctl.ControlName, ctl.Type, ctl.ColumnID, ctl.ColumnType))
                    End If

                    If ctl.IsFilterControl Then

                        ' Filter controls on a multiple table link must be text boxes.
                        If ctl.ColumnType = PMColumnType.type_multipletablelink AndAlso Not (ctl.Type = PMControlType.TEXTBOX) Then
                            _PMapp.AddNotPassedValidation(New PMControlInvalidTypeException(ctl.ControlName, ctl.Type, ctl.ColumnID, ctl.ColumnType))
                        End If

                        ' FilterField is checked as "table.field" unless it is a built-in column.
                        Dim f = (ctl.TableName + "." + ctl.FilterField)
                        If Not String.IsNullOrEmpty(ctl.FilterField) AndAlso Not PMApplication.IsBuiltInColumn(ctl.FilterField, ctl.TableName) AndAlso Not PMDesc.PMcolumns.ContainsKey(f) Then
                            _PMapp.AddNotPassedValidation(New PMControlColumnNameNotExistsException(ctl.ControlName, f))
                        End If
                    End If

                    Select Case ctl.Type
                        Case PMControlType.MULTIPLELIST
                            If ctl.ColumnType <> PMColumnType.type_multipletablelink AndAlso ctl.TableName <> ListTableEnum.ntaccount.ToString Then
                                _PMapp.AddNotPassedValidation(New PMControlInvalidTypeException(ctl.ControlName, ctl.Type, ctl.ColumnID, ctl.ColumnType))
                            End If
                        Case PMControlType.COMBOLIST
                            ' Combo lists need a varchar column, and a default code must be a key
                            ' of the control's series when one exists.
                            If ctl.ColumnType <> PMColumnType.type_varchar Then

                                _PMapp.AddNotPassedValidation(New PMControlInvalidTypeException(ctl.ControlName, ctl.Type, ctl.ColumnID, ctl.ColumnType))
                            End If
                            If Not String.IsNullOrEmpty(CStr(ctl.DefaultCode)) Then
                                If PMseries.ContainsKey(ctl.ControlName) AndAlso Not PMseries(ctl.ControlName).ContainsKey(CStr(ctl.DefaultCode)) Then
                                    _PMapp.AddNotPassedValidation(New PMInvalidDefaultValueException(ctl.DefaultCode, ctl.ControlName))
                                End If
                            End If
                        Case PMControlType.CHECKEDLISTBOX
                            If ctl.ColumnType <> PMColumnType.type_varchar AndAlso ctl.ColumnType <> PMColumnType.type_boolean Then
                                _PMapp.AddNotPassedValidation(New PMControlInvalidTypeException(ctl.ControlName, ctl.Type, ctl.ColumnID, ctl.ColumnType))
                            End If
                        Case PMControlType.TEXTBOX
                            Dim col = ctl.PMColumn
                            If col.ColumnId IsNot Nothing Then
                                ' A project text box may not be wider than its varchar column.
                                If ctl.IsProjectControl AndAlso col.ColumnType = PMColumnType.type_varchar AndAlso col.FieldSize < ctl.Size Then
                                    _PMapp.AddNotPassedValidation(New PMControlTooLargeTextBoxSize(ctl.ControlName, col.ColumnName, ctl.Size, col.FieldSize))
                                End If

                                If ctl.DefaultCode IsNot Nothing Then
                                    ' Default codes are test-converted; for example, "12a" on an
                                    ' integer column makes CInt throw and is reported as invalid.
                                    Try
                                        Select Case col.ColumnType
                                            Case PMColumnType.type_integer
                                                Dim defValue = CInt(ctl.DefaultCode)
                                            Case PMColumnType.type_float
                                                Dim defValue = CDbl(ctl.DefaultCode)
                                        End Select
                                    Catch ex As Exception
                                        CommonUtility.HandleGeneralError(ex, False)
                                        _PMapp.AddNotPassedValidation(New PMInvalidDefaultValueException(ctl.DefaultCode, ctl.ControlName))
                                    End Try
                                End If
                            End If
                    End Select
                End If

                ' A linked control must have resolved its parent control.
                If Not String.IsNullOrEmpty(ctl.LinkedToControl) AndAlso ctl.ParentControl Is Nothing Then
                    _PMapp.AddNotPassedValidation(New PMControlParentNotExistsException(ctl.ControlName, ctl.LinkedToControl))
                End If
                If ctl.HasList AndAlso Not PMseries.ContainsKey(ctl.ControlName) Then
                    _PMapp.AddNotPassedValidation(New PMControlSeriesNotExistsException(ctl.ControlName))
                End If
            Next

            For Each rule In Me.PMhighlighting
                If Not Me.PMcolumns.ContainsKey(("projects." + rule.ColumnName)) Then
                    _PMapp.AddNotPassedValidation(New PMColumnNotExistsException("highlighting", rule.ColumnName))
                End If
            Next

            For Each column In PMcolumns.Values
                If Not String.IsNullOrEmpty(column.RelatedTable) AndAlso Not PMtables.ContainsKey(column.RelatedTable) Then
                    _PMapp.AddNotPassedValidation(New PMTableNotExistsException(column.ColumnId, column.RelatedTable))
                End If
                If (column.ColumnType = PMColumnType.type_tablelink OrElse column.ColumnType = PMColumnType.type_multipletablelink) _
                    AndAlso String.IsNullOrEmpty(column.RelatedTable) Then
                    _PMapp.AddNotPassedValidation(New PMColumnRelatedTableException(column.ColumnId))
                End If
            Next

            ' Find reports only the first cell per sheet that still contains "LBL_", meaning a
            ' label name FillLabels did not replace.
            Dim rng = Me.cfgWBook.Worksheets("Projects").Range.Find(("LBL_"), Nothing, FindLookIn.Values, LookAt.Part, SearchOrder.ByRows, SearchDirection.Next, False)
            If rng IsNot Nothing Then
                _PMapp.AddNotPassedValidation(New PMLabelNotExistsException(rng.Text, rng.Worksheet.Name))
            End If
            rng = Me.cfgWBook.Worksheets("Filters").Range.Find(("LBL_"), Nothing, FindLookIn.Values, LookAt.Part, SearchOrder.ByRows, SearchDirection.Next, False)
            If rng IsNot Nothing Then
                _PMapp.AddNotPassedValidation(New PMLabelNotExistsException(rng.Text, rng.Worksheet.Name))
            End If

            For Each controlType As PMControlType In [Enum].GetValues(GetType(PMControlType))
                checkViewOrphanControl(controlType)
            Next

            ' Only internal tables are exempt, and Exit For limits each of these checks to one
            ' message.
            For Each t In PMtables.Values
                If Not PMtables(t.TableName).IsInternalTable Then
                    If Not LorsaTro.Common.CommonUtility.CanNameBeUsedToNameAVariable(t.TableName) Then
                        MessageBox.Show(String.Format("Table name '{0}' is not a valid variable name. If you keep it you won’t be able to use this field in the QDV macro language!", t.TableName) + vbNewLine +
                                        vbNewLine + My.Resources.Resources.SupportedChars, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit For
                    End If
                End If
            Next

            For Each col In PMcolumns.Values
                If Not PMtables(col.TableName).IsInternalTable Then
                    If Not LorsaTro.Common.CommonUtility.CanNameBeUsedToNameAVariable(col.ColumnName) Then
                        MessageBox.Show(String.Format("Column name '{0}' is not a valid variable name. If you keep it you won’t be able to use this field in the QDV macro language!", col.ColumnName) + vbNewLine +
                                        vbNewLine + My.Resources.Resources.SupportedChars, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit For
                    End If
                End If
            Next

            Return _PMapp.NotPassedValidationsList
        End Using
    End Function

    ''' <summary>
    ''' Cell text containing the type name and "_", such as TEXTBOX_, counts as a control name
    ''' without a loaded control; text starting with "#" is ignored. Only the first match per sheet
    ''' is reported.
    ''' </summary>
    Private Sub checkViewOrphanControl(controlType As PMControlType)
        Dim rng As IRange = Me.cfgWBook.Worksheets("Projects").Range.Find((controlType.ToString & "_"), Nothing, FindLookIn.Values, LookAt.Part, SearchOrder.ByRows, SearchDirection.Next, False)

        If rng IsNot Nothing AndAlso Not rng.Text.StartsWith("#") Then
            _PMapp.AddNotPassedValidation(New PMControlNotExistsException(rng.Text, rng.Worksheet.Name))
        End If

        rng = Me.cfgWBook.Worksheets("Filters").Range.Find(controlType.ToString & "_", Nothing, FindLookIn.Values, LookAt.Part, SearchOrder.ByRows, SearchDirection.Next, False)
        If rng IsNot Nothing AndAlso Not rng.Text.StartsWith("#") Then
            _PMapp.AddNotPassedValidation(New PMControlNotExistsException(rng.Text, rng.Worksheet.Name))
        End If
    End Sub

    ''' <summary>
    ''' Bridge settings are read from workbook names on every access; missing names give empty
    ''' strings.
    ''' </summary>
    Public ReadOnly Property BridgeFullPathToTemplate As String
        Get
            Return GetWorkbookDefinedName(cfgWBook, "BridgeFullPathToTemplate", "").ToString
        End Get
    End Property

    Public ReadOnly Property BridgePathToEstimate As String
        Get
            Return GetWorkbookDefinedName(cfgWBook, "BridgePathToEstimate", "").ToString
        End Get
    End Property

    Public ReadOnly Property BridgeFileNameOfEstimate As String
        Get
            Return GetWorkbookDefinedName(cfgWBook, "BridgeFileNameOfEstimate", "").ToString
        End Get
    End Property

    ''' <summary>
    ''' False when the name is missing.
    ''' </summary>
    Public ReadOnly Property CloneProjectWithEstimate As Boolean
        Get
            Return CBool(GetWorkbookDefinedName(cfgWBook, "PM_CLONE_PROJECT_WITH_ESTIMATE", False))
        End Get
    End Property
    Public ReadOnly Property NTGroupPattern As String
        Get
            Return CStr(GetWorkbookDefinedName(cfgWBook, "NTGroupPattern", ""))
        End Get
    End Property

    ''' <summary>
    ''' Resolves a property template for a login. "ntaccount.login" returns the login without
    ''' directory access. Otherwise each ntaccount token in the lowercased template is replaced by
    ''' the user's attribute, so "ntaccount.displayname (ntaccount.email)" becomes the display name
    ''' followed by the e-mail address in parentheses. Results are cached per login and template,
    ''' including Nothing for unknown users; an inaccessible domain or any error returns Nothing
    ''' without caching.
    ''' </summary>
    Public Function GetNTUserProperty(ByVal login As String, ByVal NTUserProperty As String) As String
        ' Return login if NTUserProperty = "ntaccount.login"
        If NTUserProperty = "ntaccount.login" Then
            Return login
        Else
            If Not _PMapp.AD.IsDomainAccessible Then
                Return Nothing
            End If
            Try
                Dim lpk = login + ":" + NTUserProperty
                If _NTUserProperties.ContainsKey(lpk) Then
                    Return _NTUserProperties(lpk)
                Else
                    Using up = _PMapp.AD.GetNTUser(login)
                        If up IsNot Nothing Then
                            ' The template is lowercased so tokens match in any case. Attributes
                            ' that are Nothing remove their token, since String.Replace with a
                            ' null replacement deletes the match.
                            Dim pm As String = NTUserProperty.ToLower.Replace("ntaccount.login", login) _
                                .Replace("ntaccount.name", up.Name).Replace("ntaccount.email", up.EmailAddress) _
                                .Replace("ntaccount.displayname", up.DisplayName).Replace("ntaccount.description", up.Description)

                            _NTUserProperties.Add(lpk, pm _
                            .Replace("ntaccount.employeeid", up.EmployeeId).Replace("ntaccount.givenname", up.GivenName) _
                            .Replace("ntaccount.middlename", up.MiddleName).Replace("ntaccount.surname", up.Surname) _
                            .Replace("ntaccount.voicetelephonenumber", up.VoiceTelephoneNumber))
                        Else
                            _NTUserProperties.Add(lpk, Nothing)
                        End If
                        Return _NTUserProperties(lpk)
                    End Using
                End If
            Catch
                Return Nothing
            End Try
        End If
    End Function

    ''' <summary>
    ''' Walks the used range along the marker column and row. {HIDEROW} and {HIDECOLUMN} hide their
    ''' row or column unless the project is an inactive version and
    ''' DisplayAllRowsAndColumnsForVersions is set; {SHOWROW} and {SHOWCOLUMN} unhide. Markers
    ''' compare case-insensitively. Any visibility change recomputes the view sizes and raises
    ''' PMScanRowsAndColumnsChanged.
    ''' </summary>
    Private Sub ScanRowsAndColumns(ByVal rng As IRange, ByVal scanRowsColIdx As Integer, ByVal scanColsRowIdx As Integer)
        Dim wasChanged As Boolean
        Dim [protected] As Boolean = MyWorkbookView.UnProtectContents(rng.Worksheet)
        Try
            If scanRowsColIdx > -1 Then
                ' Marker indexes are absolute sheet positions, so they are made relative to the
                ' used range; for a used range starting at column 1 and a marker column of 3, idx
                ' is 2.
                Dim idx = scanRowsColIdx - rng.Column
                For i = 0 To rng.RowCount - 1
                    If If(rng(i, idx).Text, "").ToUpper = "{HIDEROW}" Then
                        ' An active project gives True, so the row is hidden; an inactive version
                        ' with DisplayAllRowsAndColumnsForVersions set gives False, so it is
                        ' shown.
                        Dim setHidden As Boolean = Me.CurrentProject.isactive OrElse Not DisplayAllRowsAndColumnsForVersions
                        'As hidden is a property, we need to set the property value only if modified due to a visual bug
                        '(the header and the first row were visible even if set hidden)
                        wasChanged = wasChanged OrElse rng(i, 0).EntireRow.Hidden <> setHidden
                        rng(i, 0).EntireRow.Hidden = setHidden
                    ElseIf If(rng(i, idx).Text, "").ToUpper = "{SHOWROW}" Then
                        wasChanged = wasChanged OrElse rng(i, 0).EntireRow.Hidden
                        rng(i, 0).EntireRow.Hidden = False
                    End If
                Next
            End If

            If scanColsRowIdx > -1 Then
                Dim idx = scanColsRowIdx - rng.Row
                For i = 0 To rng.ColumnCount - 1
                    If If(rng(idx, i).Text, "").ToUpper = "{HIDECOLUMN}" Then
                        Dim setHidden As Boolean = Me.CurrentProject.isactive OrElse Not DisplayAllRowsAndColumnsForVersions
                        wasChanged = wasChanged OrElse rng(0, i).EntireColumn.Hidden <> setHidden
                        rng(0, i).EntireColumn.Hidden = setHidden
                    ElseIf If(rng(idx, i).Text, "").ToUpper = "{SHOWCOLUMN}" Then
                        wasChanged = wasChanged OrElse rng(0, i).EntireColumn.Hidden
                        rng(0, i).EntireColumn.Hidden = False
                    End If
                Next
            End If
            If wasChanged Then
                InitViewSize()
                RaiseEvent PMScanRowsAndColumnsChanged()
            End If
        Finally
            MyWorkbookView.ProtectContents(rng.Worksheet, [protected])
        End Try
    End Sub

    ''' <summary>
    ''' Raised after InitViewSize, so handlers read the updated ViewWidth and ViewHeight.
    ''' </summary>
    Public Event PMScanRowsAndColumnsChanged()

    ''' <summary>
    ''' Delete a list item
    ''' </summary>
    ''' <param name="id">the item id or the item code</param>
    ''' <param name="listTable">the item type as a ListTableEnum values: Body, Section, Chapter, uom, users etc.</param>
    ''' <param name="listTableName">the name of the table</param>
    ''' <param name="itemLastChgDate">the item lastchgdate from the row of the active grid</param>
    Public Sub DeleteListItem(ByVal id As Integer, ByVal listTable As ListTableEnum, ByVal listTableName As String,
                              ByVal itemLastChgDate As DateTime)
        ' Refuses deletion while any project references the item. A reference is either a single
        ' table link column, counted in projects, or a list_relations row whose source starts with
        ' "<table>." and whose lid is the id. Admin users are removed through PMUser.Delete
        ' without the multiple-link and date checks. Other rows are deleted only when their
        ' lastchgdate still matches.
        Using New TimeReport("DeleteListItem", logger)
            Using conMgr = MasterConMgr
                conMgr.OpenConnection()
                ' cur list of projects uses the list item  as an individual item lookup
                Dim columns = From c As PMColumn In PMcolumns.Values
                              Where c.TableName = MainTableName AndAlso c.ColumnType = PMColumnType.type_tablelink AndAlso
                          c.RelatedTable = listTableName
                For Each column In columns
                    Dim cnt As Integer = CInt(conMgr.ExecuteScalar(String.Format("SELECT COUNT(*) FROM projects WHERE {0} = {1}", column.ColumnName, id)))
                    If cnt > 0 Then
                        Throw New PMListItemInUseException()
                    End If
                Next

                If listTable = ListTableEnum.UsersForAdmin Then
                    PMUser.Delete(id)
                Else
                    ' cur list of projects uses  this table in term of multiple list control
                    columns = From c As PMColumn In PMcolumns.Values
                              Where c.TableName = MainTableName AndAlso c.ColumnType = PMColumnType.type_multipletablelink AndAlso
                          c.RelatedTable = listTableName
                    For Each column In columns
                        ' ExecuteScalar gives Nothing when no row matches, and CInt turns that
                        ' into 0, meaning the item is not in use.
                        Dim pmid = CInt(conMgr.ExecuteScalar(String.Format("SELECT pid FROM list_relations WHERE source like {0} AND lid = {1}",
                                             SQLString(listTableName + ".%"), id)))
                        If pmid > 0 Then
                            Throw New PMListItemInUseException()
                        End If
                    Next

                    Using cmd = conMgr.CreateCommand(String.Format("DELETE FROM {0} WHERE id = ?id AND lastchgdate = ?oldLastChgdate", listTableName))
                        CommandAddParameter(cmd, "id", id)
                        CommandAddParameter(cmd, "oldLastChgdate", itemLastChgDate)
                        Dim res As Integer = cmd.ExecuteNonQuery()
                        If res <> 1 Then
                            Throw New ProjectChangedException()
                        End If
                    End Using
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Refreshes the virtual controls that read a directory property of PMctl's login. A control
    ''' with VirtualParams ("owner", "email") gets GetNTUserProperty(code, "ntaccount.email"), or ""
    ''' when that returns Nothing. The two flags skip controls bound to a column and controls that
    ''' already hold a value.
    ''' </summary>
    Private Sub UpdateVirtualNTAccountControls(ByVal PMctl As PMControl, ByVal updateOnlyControlsNotMappedToColumns As Boolean,
                                               ByVal updateOnlyEmptyControls As Boolean)
        Dim relatedPMCtls = (From c In _virtualPMctls
                             Where c.VirtualParams(0) = PMctl.ColumnName Select c).AsEnumerable
        For Each vpmctl In relatedPMCtls
            If updateOnlyControlsNotMappedToColumns AndAlso Not String.IsNullOrEmpty(vpmctl.ColumnName) Then
                Continue For
            End If

            If updateOnlyEmptyControls AndAlso Not String.IsNullOrEmpty(CStr(vpmctl.Code)) Then
                Continue For
            End If

            Dim pm = If(PMDesc.GetNTUserProperty(CStr(PMctl.Code), "ntaccount." + vpmctl.VirtualParams(1)), "")
            vpmctl.AddValue(pm, pm, isVirtual:=True)
        Next
    End Sub

    ''' <summary>
    ''' Fills only virtual controls that are still empty.
    ''' </summary>
    Public Sub RefreshVirtualNTAccountControls()
        For Each c In (From c2 In PMcontrols.Values Where c2.TableName = ListTableEnum.ntaccount.ToString Select c2)
            UpdateVirtualNTAccountControls(c, False, True)
        Next
    End Sub

    Public Function GetCompanyPMversion() As String
        ' A comma in the stored version becomes a dot, so "5,2" gives "5.2". The application's
        ' current version is the default.
        Return CStr(GetWorkbookDefinedName(cfgWBook, "CompanyPMversion", PMApplication.CurrentPMVersion)).Replace(",", ".")
    End Function

    ''' <summary>
    ''' Decides whether a dragged item may drop on the control under selection; a missing or
    ''' disabled control refuses. For the same table, ntaccount requires the login to belong to the
    ''' control's groups. Otherwise the item is accepted when there is no parent control, for filter
    ''' controls, or when the parent's code equals parentId, such as parentId 7 with parent code 7.
    ''' Errors, including a non-numeric parent code, refuse.
    ''' </summary>
    Public Function CanPMControlReceiveValue(ByVal listTableName As String, ByVal number As String,
                                             ByVal parentId As Integer, ByVal data As System.Windows.Forms.IDataObject,
                                             ByVal selection As IRange) As Boolean
        Try
            Dim ctl = GetPMControl(selection)

            If ctl IsNot Nothing AndAlso ctl.Enabled Then

                If ctl.TableName = listTableName Then
                    If ctl.TableName = ListTableEnum.ntaccount.ToString Then
                        Return _PMapp.AD.IsUserMemberOfNTGroupsByGroupName(number, ctl.NTGroupNames)
                    End If
                    Dim pCtl = ctl.ParentControl
                    If pCtl Is Nothing OrElse ctl.IsFilterControl OrElse CInt(pCtl.Code) = parentId Then
                        Return True
                    End If
                Else
                    ' A users tree node dropped on the built-in group control is accepted for
                    ' filters, and otherwise only at or below the current user's level.
                    If ctl.IsBuiltInGroupControl AndAlso listTableName = ListTableEnum.users.ToString Then
                        Dim node As System.Windows.Forms.TreeNode = DirectCast(data.GetData("System.Windows.Forms.TreeNode"), System.Windows.Forms.TreeNode)
                        If node IsNot Nothing Then
                            If ctl.IsFilterControl Then
                                Return True
                            End If
                            Return _PMapp.CurrentUser.IsSameOrBelowLevel(CStr(node.Tag))
                        End If
                    End If
                End If
            End If
            Return False
        Catch ex As Exception
            CommonUtility.HandleGeneralError(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns a dropped list item into code and value pairs for the control under rng. For project
    ''' controls, ntaccount maps the login to its display property, tree controls return early when
    ''' the item is already present, and other controls use the item id. Filter controls key by the
    ''' number instead. The list form is hidden after a single-value selection when the user setting
    ''' asks for it.
    ''' </summary>
    Public Sub AddPMControlValue(ByVal rng As IRange, ByVal childListItemID As Integer, ByVal childListNumber As String,
                                 ByVal childListItemParentID As Integer, Optional ByVal sourceForm As Form = Nothing)
        Dim userValues As New Dictionary(Of Object, Object)
        Dim ctl = GetPMControl(rng)
        If ctl.IsProjectControl Then
            'used by the Subcontractor Selection and the User Selection list
            If ctl.TableName = ListTableEnum.ntaccount.ToString Then
                Dim pm = childListNumber
                userValues.Add(pm, If(GetNTUserProperty(pm, ctl.FieldsDisplay), pm))
            ElseIf ctl.Type = PMControlType.TREEVIEW Then
                For Each kpv In ctl.CodesAndValues
                    Dim treeId As Integer
                    Dim parentId As Integer
                    TreeViewUtility.GetTreeIDandParentID(CStr(kpv.Key), treeId, parentId)
                    If childListItemID = treeId Then
                        Exit Sub
                    End If
                Next
                ' For example, item 12 under parent 3 becomes code "12;3".
                userValues.Add((childListItemID.ToString + ";" + childListItemParentID.ToString), DraggingObject.ChildListFieldsDisplayed)
            Else
                userValues.Add(childListItemID, DraggingObject.ChildListFieldsDisplayed)

            End If
        Else
            'filter control
            If ctl.TableName = ListTableEnum.ntaccount.ToString Then
                Dim pm = childListNumber
                userValues.Add(pm, If(GetNTUserProperty(pm, "ntaccount.name"), pm))
            Else
                userValues.Add(childListNumber, DraggingObject.ChildListFieldsDisplayed)
            End If
        End If
        ctl.Number = childListNumber

        ' IsMultipleList is passed as addCode, so multiple lists take the single AddValue path and
        ' other controls take AddValues.
        AddUserValues(ctl, userValues.Keys.ToList, userValues.Values.ToList, ctl.IsMultipleList)

        If _PMapp.UserSettings.CloseListOnSelectData AndAlso sourceForm IsNot Nothing AndAlso Not ctl.IsMultipleList Then
            sourceForm.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Tree-node drop: the node's Tag is the code and its Text the display. The shared
    ''' DraggingSource form is hidden when the setting asks for it, so the drag source must have set
    ''' it.
    ''' </summary>
    Public Sub AddPMControlValue(ByVal rng As IRange, ByVal id As String, ByVal text As String)
        Dim userValues As New Dictionary(Of Object, Object)
        Dim ctl = GetPMControl(rng)
        userValues.Add(id, text)

        AddUserValues(ctl, userValues.Keys.ToList, userValues.Values.ToList, False)
        If _PMapp.UserSettings.CloseListOnSelectData Then
            DraggingObject.DraggingSource.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Read the document references properties tabel and return a dictionary with code/properties/values.
    ''' </summary>
    ''' <returns>Returns a dictionary where the key is the code and the value is the UCC property.</returns>
    ''' <remarks>The document references properties table is the 'Excel_Editor' worksheet. Sometime the value is
    ''' in a PM control cell, when the location reference in the table is 1 (PM control input).</remarks>
    Public Function GetUCCProperties() As Dictionary(Of String, Object)
        ' Reads Excel_Editor from row index 1 until column A is empty. Column A holds the code and
        ' D the property type; type 1 is skipped. Column C is the source: 1 means B names a
        ' control whose value is used, Nothing when empty; otherwise B is the value itself. For
        ' example, code "X" with C = 1 and B = "CTRL" maps X to the value of control CTRL. A
        ' duplicate code makes Add throw.
        Dim properties As New Dictionary(Of String, Object)
        Dim sheet = cfgWBook.Worksheets("Excel_Editor")

        If sheet Is Nothing Then Return properties

        'Loop through the values codes to set values for each code
        '(normally this is called when the estimate template is opened the first time)
        Dim idxRow = 1
        While sheet.Range(idxRow, 0).Value IsNot Nothing
            Dim ucc_code = CStr(If(sheet.Range(idxRow, 0).Value, ""))

            If Not String.IsNullOrEmpty(ucc_code) Then
                Dim propertyType = CInt(sheet.Range(idxRow, 3).Value)
                'when the property is a user property, don't add it!
                If propertyType <> 1 Then
                    Dim value As Object = Nothing
                    Dim ValueFromControlOrCell = CInt(sheet.Range(idxRow, 2).Value)
                    '1: the value comes from a PM control
                    If ValueFromControlOrCell = 1 Then
                        Dim controlLabel = CStr(sheet.Range(idxRow, 1).Value)
                        Dim ctl = GetPMControldByName(controlLabel)
                        If ctl IsNot Nothing AndAlso Not ctl.IsEmpty Then value = ctl.Value
                    Else
                        value = sheet.Range(idxRow, 1).Value
                    End If
                    properties.Add(ucc_code, value)
                End If
            End If

            'finally increment idxRow to get the next UCC property
            idxRow += 1
        End While
        Return properties
    End Function

    ''' <summary>
    ''' Upserts rows of the "data" sheet into tableName inside one transaction. Every named column
    ''' of the table must have a header in row 1, matched by ShownFieldName, and so must
    ''' numberColumnName; the branch column is optional. Each row with a number is updated by number
    ''' or inserted when no row matched. Varchar values longer than FieldSize are cut, and the
    ''' display names of cut columns are returned once each.
    ''' </summary>
    Public Function ImportList(ByVal tableName As String, ByVal fileName As String, ByVal numberColumnName As String, ByVal branchColumnName As String) As List(Of String)
        Dim importWorkbook As IWorkbook = SpreadsheetGear.Factory.GetWorkbook(fileName, CultureInfo.CurrentCulture)
        Dim wsht = importWorkbook.Worksheets("data")

        If wsht Is Nothing Then
            Throw New ArgumentException(My.Resources.ListImportFromExcelMissingDataWorksheet)
        End If

        Dim columns As New List(Of PMColumn)(GetTableColumns(tableName))
        Dim colIdxes As New Dictionary(Of String, Integer)
        Dim idx As Integer
        Dim truncationdMessages As New List(Of String)

        For Each cl In columns
            idx = GetWorksheetColumnIdx(wsht, cl.ShownFieldName)
            If idx = -1 Then
                Throw New ArgumentException(String.Format(My.Resources.ListImportFromExcelMissingColumn, cl.ShownFieldName))
            End If
            colIdxes.Add(cl.ColumnName, idx)
        Next
        idx = GetWorksheetColumnIdx(wsht, numberColumnName)

        If idx = -1 Then
            Throw New ArgumentException(String.Format(My.Resources.ListImportFromExcelMissingColumn, numberColumnName))
        End If
        colIdxes.Add("number", idx)
        idx = GetWorksheetColumnIdx(wsht, branchColumnName)
        colIdxes.Add("whoown", idx)

        ' The batch is UPDATE ... WHERE number = @number followed by an INSERT that runs only when
        ' @@rowcount is 0. In both statements @whoown is then replaced by a lookup of the tree id
        ' whose label matches.
        Dim request = getUpdateRequest(tableName, PMcolumns, True) + vbCrLf + "if @@rowcount = 0" + vbCrLf + getInsertRequest(tableName, PMcolumns)
        'if not existing the whoown will be filled by empty string
        request = request.Replace("@whoown", String.Format("isnull((select id from list_tree where source = {0} and label = @whoown),'')", SQLString(tableName)))
        Using conMgr = MasterConMgr
            conMgr.OpenConnection()
            Using tran = conMgr.BeginTransaction
                Using cmd = conMgr.CreateCommand(request)
                    cmd.CommandTimeout = 120
                    ' Parameters start empty, so without a branch column @whoown keeps the empty
                    ' value.
                    cmd.AddParameter("@number", DbType.String, "")
                    cmd.AddParameter("@whoown", DbType.String, "")
                    cmd.AddParameter("@lastchguser", DbType.String, _PMapp.GetChangeUserName)
                    ' Starts one row below the used range's first row, skipping the header.
                    For rowIdx As Integer = wsht.UsedRange.Row + 1 To wsht.UsedRange.RowCount - 1
                        Dim number = CStr(wsht.Range(rowIdx, colIdxes("number")).Value)
                        If String.IsNullOrEmpty(number) Then Continue For
                        CommandAddParameter(cmd, "number", number)

                        If colIdxes("whoown") > -1 Then CommandAddParameter(cmd, "whoown", If(wsht.Range(rowIdx, colIdxes("whoown")).Value, ""))

                        For Each col In columns
                            If colIdxes(col.ColumnName) > -1 Then
                                ' Empty cells take the column default. With FieldSize 10,
                                ' "ABCDEFGHIJKL" is cut to "ABCDEFGHIJ".
                                Dim cellValue As Object = If(wsht.Range(rowIdx, colIdxes(col.ColumnName)).Value, col.DefaultValue)
                                If col.ColumnType = PMColumnType.type_varchar AndAlso cellValue IsNot Nothing Then
                                    If cellValue.ToString.Length > col.FieldSize Then
                                        cellValue = cellValue.ToString.Substring(0, col.FieldSize)
                                        If Not truncationdMessages.Contains(col.ShownFieldName) Then
                                            truncationdMessages.Add(col.ShownFieldName)
                                        End If
                                    End If
                                End If
                                CommandAddParameter(cmd, col.ColumnName, cellValue)
                            End If
                        Next

                        cmd.ExecuteNonQuery()

                    Next
                    ' Commit runs only after every row is written; an exception leaves the
                    ' transaction uncommitted.
                    tran.Commit()
                End Using
            End Using
        End Using

        Return truncationdMessages
    End Function

    Private Function GetWorksheetColumnIdx(ByVal wsht As IWorksheet, ByVal columName As String) As Integer

        ' Returns the 0-based column of the first cell in row 1 whose whole value matches, or -1.
        Dim srchRange = wsht.Range("1:1").Find(columName, Nothing, FindLookIn.Values, LookAt.Whole, SearchOrder.ByRows, SearchDirection.Next, False)
        If srchRange IsNot Nothing Then
            Return srchRange.Column
        End If
        Return -1
    End Function

    Private Function GetTableColumns(ByVal tableName As String) As IEnumerable(Of PMColumn)
        Return From c As PMColumn In PMcolumns.Values
               Where c.TableName = tableName AndAlso Not String.IsNullOrEmpty(c.ColumnName)
    End Function

    Public ReadOnly Property ProjectReturnFields As List(Of String)
        Get
            ' Project columns named returnfield_*, computed on first access and then kept.
            If Me._projectReturnFieldNames Is Nothing Then
                Dim res As New List(Of String)
                For Each col In _PMapp.PMDescriptor.PMcolumns.Values
                    If col.IsProjectColumn AndAlso col.ColumnName.StartsWith("returnfield_") Then
                        res.Add(col.ColumnName)
                    End If
                Next
                _projectReturnFieldNames = res
            End If
            Return Me._projectReturnFieldNames
        End Get
    End Property

    Public Sub SetWorkbookMode(ByVal mode As PMProjectStatus)
        ' Exactly one mode name is TRUE after this. A copy also resets the project names, so it
        ' starts without an id or number.
        SetDefaultModeExcelNames(cfgWBook)
        AddWorkbookName(Me.cfgWBook, mode.ToString, "=TRUE")
        If mode = PMProjectStatus.PMNewCopyProject Then
            SetDefaultProjectExcelNames(cfgWBook, _PMapp.CurrentUser.UserGroupPath)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the loaded row into PM_* names. PM_PROJECTVER_LETTER holds the letters
    ''' GetSpreadsheetLetters returns for the version number, and the group names come from
    ''' usergrouppath.
    ''' </summary>
    Private Sub UpdateProjectWorkbookNames(ByVal dr As DataRow)
        AddWorkbookName(Me.cfgWBook, "PM_ID", dr.Item("id"))
        AddWorkbookName(Me.cfgWBook, "PM_NUMBER", dr.Item("number"))
        AddWorkbookName(Me.cfgWBook, "PM_CREATIONDATE", dr.Item("creationdate"))
        If _PMapp.ProjectCreationDateEnabled Then
            AddWorkbookName(Me.cfgWBook, "PM_PROJECT_CREATIONDATE", dr.Item("project_creationdate"))
        End If
        AddWorkbookName(Me.cfgWBook, "PM_LASTCHGDATE", dr.Item("lastchgdate"))
        AddWorkbookName(Me.cfgWBook, "PM_LASTQDVPATH", dr.Item("lastqdvpath"))
        AddWorkbookName(Me.cfgWBook, "PM_PROJECTVER", dr.Item("projectver"))
        AddWorkbookName(cfgWBook, "PM_PROJECTVER_LETTER", CommonUtility.GetSpreadsheetLetters(CInt(dr("projectver"))))
        AddWorkbookName(Me.cfgWBook, "PM_ISACTIVE", dr.Item("isactive"))
        AddProjectGroupNames(cfgWBook, dr.Item("usergrouppath").ToString)
    End Sub

    ''' <summary>
    ''' For each returned field mapped to a projects-view control of a non-link type, the control
    ''' takes the value and the command gets a parameter from the control's ParameterValue, so the
    ''' saved value matches what the control holds.
    ''' </summary>
    Private Sub AddProjectReturnFields(ByVal cmd As DbCommand, ByVal returnFields As Dictionary(Of String, Object))
        If returnFields IsNot Nothing AndAlso returnFields.Count > 0 Then
            For Each kvp In returnFields
                Dim ctl = GetPMControldByColumnName(kvp.Key, ViewModeE.projects)
                If ctl Is Nothing Then Continue For
                If ctl.ColumnType = PMColumnType.type_tablelink OrElse ctl.ColumnType = PMColumnType.type_multipletablelink Then Continue For
                ctl.AddValue(kvp.Value, kvp.Value, isVirtual:=True)
                CommandAddParameter(cmd, kvp.Key, ctl.ParameterValue)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Grid data load. When loadAllProjects is False, only rows changed after lastLoadedChangeDate
    ''' are requested, with the date formatted to milliseconds in invariant culture. Series codes
    ''' are translated and virtual fields added, then the high-water mark moves to the largest
    ''' lastchgdate returned. An empty result gives DBNull and keeps the mark.
    ''' </summary>
    Public Function LoadProjects(ByVal conMgr As ConnectionManager, ByVal filter As String,
                                 ByVal loadAllProjects As Boolean) As DataTable
        Dim dt As New DataTable
        Using New TimeReport("LoadData.Fill", logger)
            Using cmd = conMgr.CreateCommand(Module1.PMDesc.getSelectRequest(buildSQLWhereConditions(False, filter,
                        If(Not loadAllProjects, "p.lastchgdate > " & SQLString(lastLoadedChangeDate.ToString("yyyy-MM-ddTHH:mm:ss.fff", CultureInfo.InvariantCulture)), ""))))

                cmd.CommandTimeout = 120
                Using da As DbDataAdapter = conMgr.CreateDataAdapter
                    da.SelectCommand = cmd
                    da.Fill(dt)
                End Using
            End Using
        End Using

        Me.UpdateSerieValues(dt)
        Dim o As Object = dt.Compute("max(lastchgdate)", String.Empty)
        If Not IsDBNull(o) Then
            Me.lastLoadedChangeDate = Convert.ToDateTime(o)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Merges changedProjectsDT into allProjectsDT by projectid, taking the first matching row. A
    ''' row is skipped when it has the same id and the listed lastchgdate is not older.
    ''' CurrentProject is updated and flagged when it is affected, and a change of projectver adds
    ''' the projectid to the returned list. Changed rows with no match are not added, but each one
    ''' still raises lastLoadedChangeDate.
    ''' </summary>
    Public Function UpdateChangedProjects(ByVal changedProjectsDT As DataTable, ByVal allProjectsDT As DataTable, ByRef wasChangedCurrentProject As Boolean) As List(Of Guid)
        Dim updatedProjects As New List(Of Guid)

        'For all changed projects, check whether they are newer than the one in the list and keep the newest
        'Also update CurrentProject
        For Each crp As DataRow In changedProjectsDT.Rows
            Dim dra() As DataRow = allProjectsDT.Select(String.Format("projectid = '{0}'", crp("projectid")))
            If dra.Count > 0 Then
                Dim lip As DataRow = dra(0)
                Dim pid As Integer = CInt(crp("id"))
                If pid = CInt(lip("id")) AndAlso Convert.ToDateTime(lip("lastchgdate")) >= Convert.ToDateTime(crp("lastchgdate")) Then
                    Continue For
                End If
                If crp("projectid").Equals(Me.CurrentProject.projectid) Then
                    wasChangedCurrentProject = True
                    With Me.CurrentProject
                        .id = pid
                        .number = CStr(crp("Lnumber"))
                        .projectver = CInt(crp("projectver"))
                        .lastqdvpath = CStr(crp("lastqdvpath"))
                        .lastchgdate = CDate(crp("lastchgdate"))

                    End With
                End If


                If Not crp("projectver").Equals(lip("projectver")) Then
                    updatedProjects.Add(CType(crp("projectid"), Guid))
                End If

                For Each dc As DataColumn In changedProjectsDT.Columns
                    ' whoown is not copied, so the listed row keeps its owner.
                    If dc.ColumnName = "whoown" Then Continue For
                    lip(dc.ColumnName) = crp(dc.ColumnName)
                Next
            End If

            If Convert.ToDateTime(crp("lastchgdate")) > Me.lastLoadedChangeDate Then
                Me.lastLoadedChangeDate = Convert.ToDateTime(crp("lastchgdate"))
            End If
        Next
        Return updatedProjects
    End Function

    ''' <summary>
    ''' Reads the PMMenu sheet once: the caption is in column J and the flag in column M, from row 2
    ''' through the row after the used range's last row. Only Boolean False flags are kept, keyed by
    ''' lowercased caption; text such as "FALSE" is ignored.
    ''' </summary>
    Public Function GetPMMenuControls() As Dictionary(Of String, Boolean)
        If PMMenuControls Is Nothing Then
            Dim rslt As New Dictionary(Of String, Boolean)
            Dim sh As IWorksheet = cfgWBook.Worksheets("PMMenu")

            If sh IsNot Nothing Then
                Dim lastRow = RangeLastRow(sh.UsedRange) + 1
                For rr = 2 To lastRow
                    Dim caption = sh.Range("J" + rr.ToString).Text
                    If Not String.IsNullOrEmpty(caption) Then
                        Dim v = sh.Range("M" + rr.ToString).Value
                        If TypeOf (v) Is Boolean Then
                            Dim vB As Boolean = CBool(v)
                            If Not vB Then
                                rslt.Add(caption.ToLower, vB)
                            End If
                        End If
                    End If
                Next
            End If
            PMMenuControls = rslt
        End If
        Return PMMenuControls
    End Function

    ''' <summary>
    ''' Adds a string display column, named after the column, for each projects-view series control
    ''' whose code alias is present, and adds projectver_letter when projectver exists. It then
    ''' fills these for one given row or for all rows and adds the directory-based virtual fields.
    ''' </summary>
    Public Sub UpdateSerieValues(ByVal dt As DataTable, Optional ByVal dataRow As DataRow = Nothing)
        Using New TimeReport("UpdateSeriesValues", logger)
            Dim serieCols = (From c In Module1.PMDesc.ViewControlList(ViewModeE.projects, True)
                             Where c.HasList).ToList
            Dim serieFieldNames As New List(Of PMControl)
            Dim hasProjectVersion = dt.Columns.Contains("projectver")

            For Each c In serieCols
                If dt.Columns.Contains(c.ColumnAlias) Then
                    If Not dt.Columns.Contains(c.ColumnName) Then
                        Dim dc As New DataColumn(c.ColumnName, Type.GetType("System.String"), "")
                        dt.Columns.Add(dc)
                    End If
                    serieFieldNames.Add(c)
                End If
            Next

            If hasProjectVersion AndAlso Not dt.Columns.Contains("projectver_letter") Then
                Dim dc As New DataColumn("projectver_letter", Type.GetType("System.String"), "")
                dt.Columns.Add(dc)
            End If

            Dim dataRows As IEnumerable
            If dataRow IsNot Nothing Then
                dataRows = New List(Of DataRow) From {dataRow}
            Else
                dataRows = dt.Rows
            End If
            For Each dr As DataRow In dataRows
                Me.UpdateSerieValues(dr, serieFieldNames, hasProjectVersion)
            Next

            Me.AddVirtualFields(dt, dataRows)
        End Using
    End Sub

    Private Function GetDocType(ByVal projDoc As ProjectDocument) As DocumentType
        ' A directory takes precedence over a link.
        If projDoc.IsDirectory Then
            Return DocumentType.Directory
        ElseIf projDoc.IsLink Then
            Return DocumentType.Lien
        Else
            Return DocumentType.Document
        End If
    End Function

    ''' <summary>
    ''' Translates the code in the alias column through the control's series and copies unknown
    ''' codes as they are. For example, series {"A":"Active"} turns "A" into "Active" and leaves "Z"
    ''' as "Z". A series must exist for every listed control.
    ''' </summary>
    Private Sub UpdateSerieValues(ByVal dr As DataRow, ByVal serieColList As List(Of PMControl), ByVal addProjectVersionLetter As Boolean)
        For Each c In serieColList
            Dim val = CStrDb(dr(c.ColumnAlias), "")
            If Module1.PMDesc.PMseries(c.ControlName).ContainsKey(val) Then
                dr(c.ColumnName) = Module1.PMDesc.PMseries(c.ControlName)(val)
            Else
                dr(c.ColumnName) = val
            End If
        Next

        If addProjectVersionLetter Then
            dr("projectver_letter") = CommonUtility.GetSpreadsheetLetters(CInt(dr("projectver")))
        End If
    End Sub

    ''' <summary>
    ''' Adds a string column for each virtual getntuserproperty( column. Then, for every row, it
    ''' looks up the project column named by VirtualParams(0) and stores the directory property
    ''' VirtualParams(1) of that column's login, or "" when the lookup gives Nothing.
    ''' </summary>
    Private Sub AddVirtualFields(ByVal dt As DataTable, ByVal dataRows As IEnumerable)
        Dim pmCols = (From c In Module1.PMDesc.PMcolumns.Values
                      Where c.VirtualExpression.StartsWith("getntuserproperty(") Select c).AsEnumerable
        For Each pmCol In pmCols
            If Not dt.Columns.Contains(pmCol.ColumnAlias) Then
                Dim dc As New DataColumn(pmCol.ColumnAlias, Type.GetType("System.String"), "")
                dt.Columns.Add(dc)
            End If
        Next

        For Each dr As DataRow In dataRows
            For Each pmCol In pmCols
                Dim cid = pmCol.VirtualParams(0)
                Dim ctl = (From c In Module1.PMDesc.PMcolumns.Values
                           Where c.ColumnName = cid AndAlso c.TableName = "projects").Select(Function(c3) c3).FirstOrDefault
                If Not String.IsNullOrEmpty(ctl.ColumnId) AndAlso dt.Columns.Contains(ctl.ColumnAlias) Then
                    dr(pmCol.ColumnAlias) = If(Module1.PMDesc.GetNTUserProperty(CStrDb(dr(ctl.ColumnAlias), Nothing),
                                                                    "ntaccount." + pmCol.VirtualParams(1)), "")
                End If
            Next
        Next
    End Sub

    Private Function CStrDb(ByVal value As Object, Optional ByVal nullValue As String = Nothing) As String
        ' Nothing and DBNull both give nullValue.
        If value Is Nothing OrElse TypeOf value Is DBNull Then
            Return nullValue
        End If

        Return value.ToString
    End Function

    ''' <summary>
    ''' Joins the non-empty conditions with AND and drops the first "AND", leaving a leading space.
    ''' For example, ("a", "", "b") gives " a AND b", or "WHERE  a AND b" with addWhere. If every
    ''' condition is empty, the result is an empty string.
    ''' </summary>
    Private Function buildSQLWhereConditions(ByVal addWhere As Boolean, ByVal ParamArray conditions() As String) As String
        Dim result As String = String.Empty
        For Each c As String In conditions
            If c.Length > 0 Then
                result += " AND " + c
            End If
        Next
        If result.Length > 0 Then
            result = If(addWhere, "WHERE ", "") + result.Substring(4)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Runs once per instance. When the customize library file exists, it loads the library,
    ''' creates the fixed type name and keeps the instance only if it implements IPMSavingProject.
    ''' For the listed referenced assemblies, it copies the installation folder's file into the
    ''' application's bin folder when newer. Later calls return the cached result, Nothing included.
    ''' </summary>
    Private Function GetPMSavingProjectExtension() As IPMSavingProject
        If Not iPMSavingProjectInit Then
            iPMSavingProjectInit = True
            If File.Exists(_PMapp.CustomizeLibraryFileName) Then
                Dim customizeAssembly = Assembly.LoadFile(_PMapp.CustomizeLibraryFileName)
                Dim o = customizeAssembly.CreateInstance("Customize_Excel_Editor.Customize_Excel_Editor")
                iPMSavingProject = TryCast(o, IPMSavingProject)

                If iPMSavingProject IsNot Nothing Then
                    Dim installFolder = PMApplication.GetInstallationDirectory() + "\"
                    Dim pmappBin = _PMapp.GetPMappDirectory + "\bin\"
                    Dim refdAssms = customizeAssembly.GetReferencedAssemblies
                    For Each dll As AssemblyName In refdAssms
                        Select Case dll.Name
                            Case "ProMoPlus_API", "SpreadsheetGear2012.Core", "SpreadsheetGear2012.Drawing", "SpreadsheetGear2012.Windows.Forms",
                                "SpreadsheetGear2017.Core", "SpreadsheetGear2017.Drawing", "SpreadsheetGear2017.Windows.Forms", "MySql.Data"
                                LorsaTro.Common.CommonUtility.CopyNewerFile(installFolder + dll.Name + ".dll", pmappBin + dll.Name + ".dll")
                        End Select
                    Next
                End If
            End If
        End If
        Return iPMSavingProject
    End Function

    ''' <summary>
    ''' Defaults for when no project is loaded: PM_ID -1, empty number and path, dates 1, version
    ''' -1, and PM_ISACTIVE as a FALSE formula. The group names use defaultGroupPath.
    ''' </summary>
    Friend Shared Sub SetDefaultProjectExcelNames(ByVal wbk As IWorkbook, ByVal defaultGroupPath As String)
        AddWorkbookName(wbk, "PM_ID", -1)
        AddWorkbookName(wbk, "PM_NUMBER", "")
        AddWorkbookName(wbk, "PM_CREATIONDATE", 1)
        AddWorkbookName(wbk, "PM_PROJECT_CREATIONDATE", 1)
        AddWorkbookName(wbk, "PM_LASTCHGDATE", 1)
        AddWorkbookName(wbk, "PM_LASTQDVPATH", "")
        AddWorkbookName(wbk, "PM_PROJECTVER", -1)
        AddWorkbookName(wbk, "PM_PROJECTVER_LETTER", "")
        AddWorkbookName(wbk, "PM_ISACTIVE", "=FALSE")

        AddProjectGroupNames(wbk, defaultGroupPath)
    End Sub

    Friend Shared Sub SetDefaultModeExcelNames(ByVal wbk As IWorkbook)

        AddWorkbookName(wbk, PMProjectStatus.PMNewProject.ToString, "=FALSE")
        AddWorkbookName(wbk, PMProjectStatus.PMNewCopyProject.ToString, "=FALSE")
        AddWorkbookName(wbk, PMProjectStatus.PMEditProject.ToString, "=FALSE")
        AddWorkbookName(wbk, PMProjectStatus.PMDisplayProject.ToString, "=FALSE")
    End Sub

    ''' <summary>
    ''' For example, "A\B\C" stores "A\B\C" as the path and "C" as the name; a path without a
    ''' backslash is its own name.
    ''' </summary>
    Private Shared Sub AddProjectGroupNames(ByVal wbk As IWorkbook, ByVal groupPath As String)
        Dim grps = groupPath.Split("\"c)

        AddWorkbookName(wbk, PMProjectGroupPath, groupPath)
        AddWorkbookName(wbk, PMProjectGroupName, grps(grps.Length - 1))
    End Sub

    ''' <summary>
    ''' Link columns hold integer ids, so they bind as Int32, and memo binds as Binary. Any other
    ''' type throws NotImplementedException.
    ''' </summary>
    Private Shared Function DbTypeFromPMColumnType(ByVal colType As PMColumnType) As DbType
        Select Case colType
            Case PMColumnType.type_varchar
                Return DbType.String
            Case PMColumnType.type_integer, PMColumnType.type_tablelink, PMColumnType.type_multipletablelink
                Return DbType.Int32
            Case PMColumnType.type_float
                Return DbType.Double
            Case PMColumnType.type_boolean
                Return DbType.Boolean
            Case PMColumnType.type_date
                Return DbType.DateTime
            Case PMColumnType.type_memo
                Return DbType.Binary
            Case Else
                Throw New System.NotImplementedException("ColumType not supported")
        End Select
    End Function
End Class
